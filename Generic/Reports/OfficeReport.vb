' Turns an XML data file into PDF bytes in two stages: an XSLT template produces an XSL-FO
' document, and a hand-written layout walks that FO tree and adds iTextSharp elements to a
' Document. Bloques dispatches each FO element by its local name, Bloque splits a block into
' paragraphs around any nested blocks, and Tabla, Lista and Imagen build tables, two-column lists
' and pictures, calling back into Bloques for their content. Text properties flow down the tree
' through Estilo.Hereda, which copies the parent style for each element, while Contexto carries
' the document, the writer, the template folder and whether anything has been emitted yet.
' Elements that Bloques does not recognise produce nothing, content included.
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports System.Xml.Xsl
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Namespace Generic.Reports

    ''' <summary>
    ''' Builds PDF reports from XML data and an XSL-FO template: the template turns the data into
    ''' XSL-FO, which is laid out as PDF. Handled: simple-page-master (size and margins), blocks
    ''' with their font and alignment, inlines, tables, lists, external graphics, page numbers
    ''' and page breaks.
    ''' </summary>
    Public Class OfficeReport

        ''' <summary>
        ''' Only elements in this namespace are laid out; elements in any other namespace are
        ''' skipped.
        ''' </summary>
        Private Const FO As String = "http://www.w3.org/1999/XSL/Format"
        ''' <summary>
        ''' Base font size in points, also the size that "em" lengths use by default.
        ''' </summary>
        Private Const TAMAÑO_LETRA As Single = 12.0F

        ''' <summary>The PDF of the data file sRutaXml laid out by the XSL-FO template sRutaPlantilla.</summary>
        Public Function oGetBytesInformeXslFo(ByVal sRutaXml As String, ByVal sRutaPlantilla As String) As Byte()
            Dim oTransformacion As New XslCompiledTransform()
            ' The settings enable the XSLT document() function and disable embedded script; the
            ' resolver finds includes and imports relative to the template.
            oTransformacion.Load(sRutaPlantilla, New XsltSettings(True, False), New XmlUrlResolver())
            Dim oFo As New XmlDocument()
            Using oEscritor As New StringWriter()
                ' The whole FO output is held as a string and then parsed, so the full FO tree is
                ' in memory before layout starts.
                oTransformacion.Transform(sRutaXml, Nothing, oEscritor)
                oFo.LoadXml(oEscritor.ToString())
            End Using
            ' The template's folder is passed on so that relative image paths resolve against the
            ' template, not against the working directory.
            Return Maqueta(oFo, Path.GetDirectoryName(Path.GetFullPath(sRutaPlantilla)))
        End Function

        Private Function Maqueta(ByVal oFo As XmlDocument, ByVal sCarpetaPlantilla As String) As Byte()
            Dim oNs As New XmlNamespaceManager(oFo.NameTable)
            oNs.AddNamespace("fo", FO)
            ' Only the first simple-page-master is read; its size and margins apply to every page
            ' of the document.
            Dim oMaestra As XmlElement = CType(oFo.SelectSingleNode("//fo:simple-page-master", oNs), XmlElement)
            ' Defaults when the template gives nothing: A4, and margins ordered top, right,
            ' bottom, left as in Margenes.
            Dim oPagina As Rectangle = PageSize.A4
            Dim aMargenes() As Single = {56.7F, 56.7F, 56.7F, 56.7F}
            If Not oMaestra Is Nothing Then
                If oMaestra.HasAttribute("page-width") AndAlso oMaestra.HasAttribute("page-height") Then
                    ' Both dimensions are required; a template that gives only one keeps A4.
                    oPagina = New Rectangle(Medida(oMaestra.GetAttribute("page-width"), 0), Medida(oMaestra.GetAttribute("page-height"), 0))
                End If
                Margenes(oMaestra, aMargenes)
                Dim oCuerpo As XmlElement = CType(oMaestra.SelectSingleNode("fo:region-body", oNs), XmlElement)
                If Not oCuerpo Is Nothing Then
                    Dim aCuerpo() As Single = {0, 0, 0, 0}
                    ' Region-body margins add to the page master's: a margin-top of 1cm on the
                    ' master plus 2cm on the body gives 28.35 + 56.69 = 85.04pt at the top.
                    Margenes(oCuerpo, aCuerpo)
                    For i As Integer = 0 To 3
                        aMargenes(i) += aCuerpo(i)
                    Next
                End If
            End If
            Using oSalida As New MemoryStream()
                ' Document takes left, right, top, bottom, so indices 3, 1, 0, 2 reorder the
                ' top-right-bottom-left array.
                Dim oDocumento As New Document(oPagina, aMargenes(3), aMargenes(1), aMargenes(0), aMargenes(2))
                Dim oEscritor As PdfWriter = PdfWriter.GetInstance(oDocumento, oSalida)
                ' The writer has to be attached before Open, and Open has to come before any Add.
                oDocumento.Open()
                Dim oContexto As New Contexto(oDocumento, oEscritor, sCarpetaPlantilla)
                ' The flows of all page sequences run on one after another in a single document;
                ' static-content regions are not selected here.
                For Each oFlujo As XmlElement In oFo.SelectNodes("//fo:page-sequence/fo:flow", oNs)
                    For Each oHijo As XmlNode In oFlujo.ChildNodes
                        For Each oElemento As IElement In Bloques(oHijo, New Estilo(), oContexto)
                            oDocumento.Add(oElemento)
                        Next
                    Next
                Next
                ' A document with nothing in it cannot be closed by the PDF writer.
                If oDocumento.PageNumber = 0 AndAlso Not oContexto.HayContenido Then oDocumento.Add(New Chunk(" "))
                ' Close makes the writer finish the file into oSalida; a MemoryStream still
                ' returns its bytes after it has been closed.
                oDocumento.Close()
                Return oSalida.ToArray()
            End Using
        End Function

#Region "Bloques"
        Private Function Bloques(ByVal oNodo As XmlNode, ByVal oPadre As Estilo, ByVal oContexto As Contexto) As List(Of IElement)
            Dim oLista As New List(Of IElement)
            ' Text, comments and foreign elements give an empty list, so whitespace between blocks
            ' adds nothing.
            If oNodo.NodeType <> XmlNodeType.Element OrElse oNodo.NamespaceURI <> FO Then Return oLista
            Dim oElemento As XmlElement = CType(oNodo, XmlElement)
            Dim oEstilo As Estilo = oPadre.Hereda(oElemento)
            ' A page break before the very first content is dropped because HayContenido is still
            ' false, which keeps the first page from being blank.
            If oElemento.GetAttribute("break-before") = "page" AndAlso oContexto.HayContenido Then oLista.Add(New Paragraph(Chunk.Nextpage))
            Select Case oElemento.LocalName
                Case "block", "block-container"
                    oLista.AddRange(Bloque(oElemento, oEstilo, oContexto))
                Case "table"
                    oLista.Add(Tabla(oElemento, oEstilo, oContexto))
                Case "table-and-caption"
                    For Each oHijo As XmlNode In oElemento.ChildNodes
                        oLista.AddRange(Bloques(oHijo, oEstilo, oContexto))
                    Next
                Case "list-block"
                    oLista.Add(Lista(oElemento, oEstilo, oContexto))
                Case "external-graphic"
                    Dim oImagen As Image = Imagen(oElemento, oContexto)
                    If Not oImagen Is Nothing Then oLista.Add(oImagen)
            End Select
            ' Set only after the element's own content has been built; once true, it stays true.
            oContexto.HayContenido = oContexto.HayContenido OrElse oLista.Count > 0
            ' Added after the content whatever came before.
            If oElemento.GetAttribute("break-after") = "page" Then oLista.Add(New Paragraph(Chunk.Nextpage))
            Return oLista
        End Function

        ''' <summary>A block: its text and inlines make paragraphs; its inner blocks, tables and lists stand between them.</summary>
        Private Function Bloque(ByVal oElemento As XmlElement, ByVal oEstilo As Estilo, ByVal oContexto As Contexto) As List(Of IElement)
            Dim oLista As New List(Of IElement)
            ' Consecutive inline content collects in this paragraph, and each block-level child
            ' closes it first, so order is kept: <block>A<block>B</block>C</block> gives paragraph
            ' A, then paragraph B, then paragraph C.
            Dim oParrafo As Paragraph = NuevoParrafo(oEstilo)
            Dim bPrimero As Boolean = True
            For Each oHijo As XmlNode In oElemento.ChildNodes
                If EsEnLinea(oHijo) Then
                    Textos(oHijo, oEstilo, oParrafo, oContexto)
                Else
                    If oParrafo.Chunks.Count > 0 Then
                        oLista.Add(oParrafo)
                        oParrafo = NuevoParrafo(oEstilo)
                    End If
                    oLista.AddRange(Bloques(oHijo, oEstilo, oContexto))
                End If
            Next
            ' An empty block still yields one paragraph holding a space, so <block/> takes up a
            ' line of height.
            If oParrafo.Chunks.Count > 0 OrElse oLista.Count = 0 Then
                If oParrafo.Chunks.Count = 0 Then oParrafo.Add(New Chunk(" ", oEstilo.Letra()))
                oLista.Add(oParrafo)
            End If
            ' Spacing goes only to a paragraph at either end; when a block starts or ends with a
            ' table or list, that element keeps its own spacing and the block's is not applied
            ' there.
            If oLista.Count > 0 AndAlso TypeOf oLista(0) Is Paragraph Then CType(oLista(0), Paragraph).SpacingBefore = oEstilo.EspacioAntes
            If oLista.Count > 0 AndAlso TypeOf oLista(oLista.Count - 1) Is Paragraph Then CType(oLista(oLista.Count - 1), Paragraph).SpacingAfter = oEstilo.EspacioDespues
            Return oLista
        End Function

        Private Shared Function EsEnLinea(ByVal oNodo As XmlNode) As Boolean
            ' Whitespace nodes count as inline so that their text joins the paragraph; Textos
            ' collapses it.
            If oNodo.NodeType = XmlNodeType.Text OrElse oNodo.NodeType = XmlNodeType.CDATA OrElse oNodo.NodeType = XmlNodeType.SignificantWhitespace OrElse oNodo.NodeType = XmlNodeType.Whitespace Then Return True
            If oNodo.NodeType <> XmlNodeType.Element OrElse oNodo.NamespaceURI <> FO Then Return False
            Select Case oNodo.LocalName
                Case "inline", "page-number", "leader", "basic-link", "character", "wrapper"
                    Return True
            End Select
            Return False
        End Function

        Private Sub Textos(ByVal oNodo As XmlNode, ByVal oEstilo As Estilo, ByVal oParrafo As Paragraph, ByVal oContexto As Contexto)
            Select Case oNodo.NodeType
                Case XmlNodeType.Text, XmlNodeType.CDATA, XmlNodeType.SignificantWhitespace, XmlNodeType.Whitespace
                    ' Runs of whitespace, newlines included, become one space: "  Hello\n   world
                    ' " gives " Hello world ".
                    Dim sTexto As String = Text.RegularExpressions.Regex.Replace(oNodo.Value, "\s+", " ")
                    ' Leading space is dropped only at the start of a paragraph; spaces between
                    ' and after words are kept.
                    If oParrafo.Chunks.Count = 0 Then sTexto = sTexto.TrimStart()
                    If sTexto <> "" Then oParrafo.Add(New Chunk(sTexto, oEstilo.Letra()))
                Case XmlNodeType.Element
                    Dim oElemento As XmlElement = CType(oNodo, XmlElement)
                    Dim oHijoEstilo As Estilo = oEstilo.Hereda(oElemento)
                    Select Case oElemento.LocalName
                        Case "page-number"
                            ' The number is the writer's page number at the moment the paragraph
                            ' is built.
                            oParrafo.Add(New Chunk(oContexto.Escritor.PageNumber.ToString(CultureInfo.InvariantCulture), oHijoEstilo.Letra()))
                        Case "leader"
                            ' A leader is drawn as four spaces, with no dot fill.
                            oParrafo.Add(New Chunk("    ", oHijoEstilo.Letra()))
                        Case "character"
                            oParrafo.Add(New Chunk(oElemento.GetAttribute("character"), oHijoEstilo.Letra()))
                        Case Else
                            ' inline, wrapper and basic-link pass their children on with their own
                            ' style, so nested formatting adds up: bold inside italic gives bold
                            ' italic.
                            For Each oHijo As XmlNode In oElemento.ChildNodes
                                Textos(oHijo, oHijoEstilo, oParrafo, oContexto)
                            Next
                    End Select
            End Select
        End Sub

        Private Shared Function NuevoParrafo(ByVal oEstilo As Estilo) As Paragraph
            Dim oParrafo As New Paragraph()
            oParrafo.Font = oEstilo.Letra()
            oParrafo.Alignment = oEstilo.Alineacion
            ' No fixed part plus 1.2 times the font size: a 12pt font gives 14.4pt between lines.
            oParrafo.SetLeading(0, 1.2F)
            oParrafo.IndentationLeft = oEstilo.SangriaIzquierda
            Return oParrafo
        End Function

        ''' <summary>A table: its columns take the widths of fo:table-column (proportions), else equal.</summary>
        Private Function Tabla(ByVal oElemento As XmlElement, ByVal oEstilo As Estilo, ByVal oContexto As Contexto) As PdfPTable
            ' Widths are gathered from table-column elements in document order; SetWidths treats
            ' them as relative, so proportional-column-width(1) and (3) give 25% and 75%, and 2cm
            ' and 4cm give a 1:2 split.
            Dim oColumnas As New List(Of Single)
            Dim oFilas As New List(Of XmlElement)
            Dim iCabecera As Integer = 0
            For Each oHijo As XmlNode In oElemento.ChildNodes
                If oHijo.NodeType <> XmlNodeType.Element OrElse oHijo.NamespaceURI <> FO Then Continue For
                Select Case oHijo.LocalName
                    Case "table-column"
                        Dim iRepetir As Integer = 1
                        Dim sRepetir As String = CType(oHijo, XmlElement).GetAttribute("number-columns-repeated")
                        ' number-columns-repeated repeats the same width that many times.
                        If sRepetir <> "" Then iRepetir = CInt(sRepetir)
                        For i As Integer = 1 To iRepetir
                            ' A missing or percentage width counts as one part.
                            oColumnas.Add(Medida(CType(oHijo, XmlElement).GetAttribute("column-width"), 1))
                        Next
                    Case "table-header", "table-body", "table-footer"
                        Dim iAntes As Integer = oFilas.Count
                        FilasDe(CType(oHijo, XmlElement), oFilas)
                        ' Header rows become the table's header rows, which iTextSharp repeats at
                        ' the top of each page; footer rows stay in place as ordinary rows.
                        If oHijo.LocalName = "table-header" Then iCabecera += oFilas.Count - iAntes
                End Select
            Next
            ' The column count is the larger of the declared columns and the widest row's sum of
            ' spans: two declared columns and a row with spans 1 and 2 give 3 columns, the third
            ' with width 1.
            Dim iNumColumnas As Integer = oColumnas.Count
            For Each oFila As XmlElement In oFilas
                Dim iCeldas As Integer = 0
                For Each oCelda As XmlElement In Celdas(oFila)
                    iCeldas += Math.Max(1, Entero(oCelda.GetAttribute("number-columns-spanned")))
                Next
                iNumColumnas = Math.Max(iNumColumnas, iCeldas)
            Next
            ' With no columns and no cells at all, one column is used, since a PdfPTable needs at
            ' least one.
            If iNumColumnas = 0 Then iNumColumnas = 1
            While oColumnas.Count < iNumColumnas
                oColumnas.Add(1)
            End While
            Dim oTabla As New PdfPTable(iNumColumnas)
            oTabla.WidthPercentage = 100
            oTabla.SetWidths(oColumnas.GetRange(0, iNumColumnas).ToArray())
            oTabla.HeaderRows = iCabecera
            oTabla.SpacingBefore = oEstilo.EspacioAntes
            oTabla.SpacingAfter = oEstilo.EspacioDespues
            For Each oFila As XmlElement In oFilas
                ' Each cell's style inherits from its row and the row's from the table, but Hereda
                ' clears borders and background at every level, so only a cell's own borders and
                ' background-color show.
                Dim oEstiloFila As Estilo = oEstilo.Hereda(oFila)
                Dim iCeldas As Integer = 0
                For Each oCelda As XmlElement In Celdas(oFila)
                    Dim oEstiloCelda As Estilo = oEstiloFila.Hereda(oCelda)
                    Dim oPdfCelda As New PdfPCell()
                    oPdfCelda.Colspan = Math.Max(1, Entero(oCelda.GetAttribute("number-columns-spanned")))
                    ' Any border attribute other than none draws a box on all four sides; border
                    ' widths and colours are not read.
                    oPdfCelda.Border = If(oEstiloCelda.ConBorde, Rectangle.BOX, Rectangle.NO_BORDER)
                    oPdfCelda.Padding = oEstiloCelda.Relleno
                    If Not oEstiloCelda.Fondo Is Nothing Then oPdfCelda.BackgroundColor = oEstiloCelda.Fondo
                    For Each oHijo As XmlNode In oCelda.ChildNodes
                        For Each oContenido As IElement In Bloques(oHijo, oEstiloCelda, oContexto)
                            oPdfCelda.AddElement(oContenido)
                        Next
                    Next
                    oTabla.AddCell(oPdfCelda)
                    iCeldas += oPdfCelda.Colspan
                Next
                ' A row with fewer cells than columns is closed with empty cells.
                While iCeldas Mod iNumColumnas <> 0
                    ' With 3 columns and one cell of span 1, iCeldas goes 1, 2, 3 and two empty
                    ' borderless cells are added.
                    Dim oVacia As New PdfPCell(New Phrase(""))
                    oVacia.Border = Rectangle.NO_BORDER
                    oTabla.AddCell(oVacia)
                    iCeldas += 1
                End While
            Next
            Return oTabla
        End Function

        Private Shared Sub FilasDe(ByVal oParte As XmlElement, ByVal oFilas As List(Of XmlElement))
            For Each oHijo As XmlNode In oParte.ChildNodes
                If oHijo.NodeType = XmlNodeType.Element AndAlso oHijo.NamespaceURI = FO Then
                    If oHijo.LocalName = "table-row" Then
                        oFilas.Add(CType(oHijo, XmlElement))
                    ElseIf oHijo.LocalName = "table-cell" Then
                        ' Cells straight in the body make one row.
                        oFilas.Add(oParte)
                        ' The first cell found directly in the part makes the whole part one row,
                        ' whose cells Celdas then gathers; rows added before it are kept.
                        Exit Sub
                    End If
                End If
            Next
        End Sub

        Private Shared Function Celdas(ByVal oFila As XmlElement) As List(Of XmlElement)
            Dim oLista As New List(Of XmlElement)
            For Each oHijo As XmlNode In oFila.ChildNodes
                ' Only direct table-cell children count; any other content of a row is ignored.
                If oHijo.NodeType = XmlNodeType.Element AndAlso oHijo.NamespaceURI = FO AndAlso oHijo.LocalName = "table-cell" Then oLista.Add(CType(oHijo, XmlElement))
            Next
            Return oLista
        End Function

        ''' <summary>A list: label and body of each item side by side.</summary>
        Private Function Lista(ByVal oElemento As XmlElement, ByVal oEstilo As Estilo, ByVal oContexto As Contexto) As PdfPTable
            ' The label column takes 1/13 of the full width and the body column takes the
            ' remaining 12/13.
            Dim oTabla As New PdfPTable(2)
            oTabla.WidthPercentage = 100
            oTabla.SetWidths(New Single() {1, 12})
            For Each oItem As XmlNode In oElemento.ChildNodes
                ' Children other than list-item elements are skipped.
                If oItem.NodeType <> XmlNodeType.Element OrElse oItem.LocalName <> "list-item" Then Continue For
                Dim oEstiloItem As Estilo = oEstilo.Hereda(CType(oItem, XmlElement))
                ' Each element child of an item becomes one cell in order, so a label followed by
                ' a body fills one row.
                For Each oParte As XmlNode In oItem.ChildNodes
                    If oParte.NodeType <> XmlNodeType.Element Then Continue For
                    Dim oCelda As New PdfPCell()
                    oCelda.Border = Rectangle.NO_BORDER
                    For Each oHijo As XmlNode In oParte.ChildNodes
                        ' The part's style inherits from the item's style.
                        For Each oContenido As IElement In Bloques(oHijo, oEstiloItem.Hereda(CType(oParte, XmlElement)), oContexto)
                            oCelda.AddElement(oContenido)
                        Next
                    Next
                    oTabla.AddCell(oCelda)
                Next
            Next
            Return oTabla
        End Function

        ''' <summary>The picture of src ("url(...)" or a path, relative to the template's folder), sized by content-width/height.</summary>
        Private Function Imagen(ByVal oElemento As XmlElement, ByVal oContexto As Contexto) As Image
            Dim sOrigen As String = oElemento.GetAttribute("src").Trim()
            ' "url('logo.png')" loses "url(" and the closing parenthesis, then the quotes below,
            ' leaving logo.png, which is then looked for in the template's folder.
            If sOrigen.StartsWith("url(", StringComparison.OrdinalIgnoreCase) Then sOrigen = sOrigen.Substring(4).TrimEnd(")"c)
            sOrigen = sOrigen.Trim("'"c, """"c)
            If sOrigen = "" Then Return Nothing
            ' A file: URI is turned into a local path before the rooted check.
            If sOrigen.StartsWith("file:", StringComparison.OrdinalIgnoreCase) Then sOrigen = New Uri(sOrigen).LocalPath
            If Not Path.IsPathRooted(sOrigen) Then sOrigen = Path.Combine(oContexto.CarpetaPlantilla, sOrigen)
            Dim oImagen As Image = Image.GetInstance(File.ReadAllBytes(sOrigen))
            Dim fAncho As Single = Medida(oElemento.GetAttribute("content-width"), 0)
            Dim fAlto As Single = Medida(oElemento.GetAttribute("content-height"), 0)
            ' Both sizes stretch the picture to fit them; one size scales the other in proportion:
            ' a 200×100 image with content-width 50pt gets a height of 100 × 50 / 200 = 25pt.
            ' Values such as auto give 0 here and leave the natural size.
            If fAncho > 0 AndAlso fAlto > 0 Then
                oImagen.ScaleAbsolute(fAncho, fAlto)
            ElseIf fAncho > 0 Then
                oImagen.ScaleAbsolute(fAncho, oImagen.Height * fAncho / oImagen.Width)
            ElseIf fAlto > 0 Then
                oImagen.ScaleAbsolute(oImagen.Width * fAlto / oImagen.Height, fAlto)
            End If
            Return oImagen
        End Function
#End Region

#Region "Medidas y estilos"
        ''' <summary>A length in points ("2cm", "10mm", "1in", "12pt", "16px", "1.5em"); fPorDefecto when empty or a percentage.</summary>
        Friend Shared Function Medida(ByVal sMedida As String, ByVal fPorDefecto As Single, Optional ByVal fLetra As Single = TAMAÑO_LETRA) As Single
            If sMedida Is Nothing Then Return fPorDefecto
            sMedida = sMedida.Trim().ToLowerInvariant()
            ' AndAlso binds tighter than OrElse, so a bare "proportional-column-width" without
            ' parentheses falls back to the default, as do an empty value and a percentage.
            If sMedida = "" OrElse sMedida.EndsWith("%") OrElse sMedida.StartsWith("proportional-column-width") AndAlso sMedida.IndexOf("("c) < 0 Then Return fPorDefecto
            If sMedida.StartsWith("proportional-column-width(") Then
                ' The prefix is 26 characters long: "proportional-column-width(3)" leaves "3)",
                ' and trimming the parenthesis gives 3.
                Return Single.Parse(sMedida.Substring(26).TrimEnd(")"c), CultureInfo.InvariantCulture)
            End If
            ' Points per unit: 72 per inch, so 1cm = 72 / 2.54 ≈ 28.3465; px counts 96 to the
            ' inch, giving 0.75pt; em is the font size passed in. "2cm" gives 56.69 and "1.5em" at
            ' 12pt gives 18.
            Dim oUnidades As New Dictionary(Of String, Single) From {{"cm", 28.3465F}, {"mm", 2.83465F}, {"in", 72.0F}, {"pt", 1.0F}, {"pc", 12.0F}, {"px", 0.75F}, {"em", fLetra}}
            For Each oUnidad As KeyValuePair(Of String, Single) In oUnidades
                If sMedida.EndsWith(oUnidad.Key) Then
                    Return Single.Parse(sMedida.Substring(0, sMedida.Length - oUnidad.Key.Length), CultureInfo.InvariantCulture) * oUnidad.Value
                End If
            Next
            Dim fValor As Single
            ' A bare number is taken as points: "14" gives 14; text with no recognised unit gives
            ' the default.
            If Single.TryParse(sMedida, NumberStyles.Float, CultureInfo.InvariantCulture, fValor) Then Return fValor
            Return fPorDefecto
        End Function

        ''' <summary>Margins top, right, bottom, left from margin and margin-top/-right/-bottom/-left.</summary>
        Private Shared Sub Margenes(ByVal oElemento As XmlElement, ByVal aMargenes() As Single)
            ' The shorthand sets all four sides and each side attribute then overrides it:
            ' margin="1cm" with margin-left="2cm" gives {28.35, 28.35, 28.35, 56.69}. An
            ' unreadable side keeps its current value through Medida's default.
            If oElemento.HasAttribute("margin") Then
                Dim fMargen As Single = Medida(oElemento.GetAttribute("margin"), 0)
                For i As Integer = 0 To 3
                    aMargenes(i) = fMargen
                Next
            End If
            Dim asLados() As String = {"margin-top", "margin-right", "margin-bottom", "margin-left"}
            For i As Integer = 0 To 3
                If oElemento.HasAttribute(asLados(i)) Then aMargenes(i) = Medida(oElemento.GetAttribute(asLados(i)), aMargenes(i))
            Next
        End Sub

        Private Shared Function Entero(ByVal sValor As String) As Integer
            Dim iValor As Integer
            ' An empty or invalid value gives 0, which the column-span callers raise to 1.
            If Integer.TryParse(sValor, iValor) Then Return iValor
            Return 0
        End Function

        ''' <summary>The inherited text properties of an FO element.</summary>
        Private Class Estilo
            ''' <summary>
            ''' Defaults for the root: Helvetica at 12pt in black, left aligned, with 2pt cell
            ''' padding.
            ''' </summary>
            Public Familia As String = FontFactory.HELVETICA
            Public Tamaño As Single = TAMAÑO_LETRA
            Public Negrita As Boolean
            Public Cursiva As Boolean
            Public Subrayado As Boolean
            Public Color As BaseColor = BaseColor.Black
            Public Alineacion As Integer = Element.ALIGN_LEFT
            Public EspacioAntes As Single
            Public EspacioDespues As Single
            Public SangriaIzquierda As Single
            Public ConBorde As Boolean
            Public Relleno As Single = 2
            Public Fondo As BaseColor

            Public Function Hereda(ByVal oElemento As XmlElement) As Estilo
                ' Each element gets a copy, so changes made for a child never reach its parent or
                ' its siblings.
                Dim oHijo As Estilo = CType(MemberwiseClone(), Estilo)
                ' Spacing, borders and backgrounds belong to the element itself.
                oHijo.EspacioAntes = Medida(oElemento.GetAttribute("space-before"), 0, Tamaño)
                oHijo.EspacioDespues = Medida(oElemento.GetAttribute("space-after"), 0, Tamaño)
                oHijo.ConBorde = False
                oHijo.Fondo = Nothing
                ' Relative sizes resolve against the parent's size: "1.5em" under 12pt gives 18,
                ' while a percentage keeps the parent's size.
                If oElemento.HasAttribute("font-size") Then oHijo.Tamaño = Medida(oElemento.GetAttribute("font-size"), Tamaño, Tamaño)
                If oElemento.HasAttribute("font-family") Then oHijo.Familia = FamiliaPdf(oElemento.GetAttribute("font-family"))
                If oElemento.HasAttribute("font-weight") Then
                    Dim sPeso As String = oElemento.GetAttribute("font-weight")
                    ' "700" and "bolder" give bold; "400", "normal" and "lighter" clear it.
                    oHijo.Negrita = (sPeso = "bold" OrElse sPeso = "bolder" OrElse (IsNumeric(sPeso) AndAlso CInt(sPeso) >= 600))
                End If
                If oElemento.HasAttribute("font-style") Then oHijo.Cursiva = (oElemento.GetAttribute("font-style") = "italic" OrElse oElemento.GetAttribute("font-style") = "oblique")
                If oElemento.HasAttribute("text-decoration") Then oHijo.Subrayado = oElemento.GetAttribute("text-decoration").Contains("underline")
                If oElemento.HasAttribute("color") Then oHijo.Color = ColorPdf(oElemento.GetAttribute("color"))
                If oElemento.HasAttribute("background-color") Then oHijo.Fondo = ColorPdf(oElemento.GetAttribute("background-color"))
                If oElemento.HasAttribute("start-indent") Then oHijo.SangriaIzquierda = Medida(oElemento.GetAttribute("start-indent"), 0, Tamaño)
                ' margin-left is read after start-indent, so it wins when both are given; a nested
                ' indent replaces the inherited one rather than adding to it.
                If oElemento.HasAttribute("margin-left") Then oHijo.SangriaIzquierda = Medida(oElemento.GetAttribute("margin-left"), 0, Tamaño)
                ' Padding is inherited and defaults to the parent's value when the attribute
                ' cannot be read.
                If oElemento.HasAttribute("padding") Then oHijo.Relleno = Medida(oElemento.GetAttribute("padding"), Relleno, Tamaño)
                For Each sBorde As String In New String() {"border", "border-style", "border-width", "border-top-style", "border-bottom-style"}
                    ' Any of these attributes with a value other than none turns the border on;
                    ' border-width="0.5pt" on its own is enough.
                    If oElemento.HasAttribute(sBorde) AndAlso oElemento.GetAttribute(sBorde) <> "none" Then oHijo.ConBorde = True
                Next
                ' Alignment is inherited; values not listed here keep the parent's alignment.
                Select Case oElemento.GetAttribute("text-align")
                    Case "center" : oHijo.Alineacion = Element.ALIGN_CENTER
                    Case "right", "end" : oHijo.Alineacion = Element.ALIGN_RIGHT
                    Case "justify" : oHijo.Alineacion = Element.ALIGN_JUSTIFIED
                    Case "left", "start" : oHijo.Alineacion = Element.ALIGN_LEFT
                End Select
                Return oHijo
            End Function

            Public Function Letra() As Font
                Dim iEstilo As Integer = Font.NORMAL
                If Negrita Then iEstilo = iEstilo Or Font.BOLD
                If Cursiva Then iEstilo = iEstilo Or Font.ITALIC
                If Subrayado Then iEstilo = iEstilo Or Font.UNDERLINE
                ' Only the built-in PDF fonts are used, with CP1252 encoding and without
                ' embedding.
                Return FontFactory.GetFont(Familia, BaseFont.CP1252, BaseFont.NOT_EMBEDDED, Tamaño, iEstilo, Color)
            End Function

            Private Shared Function FamiliaPdf(ByVal sFamilias As String) As String
                ' Only the first family in the list is used: "'Times New Roman', serif" becomes
                ' "times new roman" and maps to Times-Roman; Arial maps to Helvetica.
                Dim sFamilia As String = sFamilias.Split(","c)(0).Trim().Trim("'"c, """"c).ToLowerInvariant()
                If sFamilia.Contains("times") OrElse sFamilia = "serif" Then Return FontFactory.TIMES_ROMAN
                If sFamilia.Contains("courier") OrElse sFamilia = "monospace" Then Return FontFactory.COURIER
                Return FontFactory.HELVETICA
            End Function

            Private Shared Function ColorPdf(ByVal sColor As String) As BaseColor
                Dim oColor As Drawing.Color
                sColor = sColor.Trim()
                If sColor.StartsWith("rgb(", StringComparison.OrdinalIgnoreCase) Then
                    ' "rgb(255, 0, 0)" is split into its three components; any alpha is not read.
                    Dim asPartes() As String = sColor.Substring(4).TrimEnd(")"c).Split(","c)
                    Return New BaseColor(CInt(asPartes(0).Trim()), CInt(asPartes(1).Trim()), CInt(asPartes(2).Trim()))
                End If
                ' Other forms, such as #RRGGBB or a colour name like red, go through the HTML
                ' colour parser; its alpha is dropped.
                oColor = Drawing.ColorTranslator.FromHtml(sColor)
                Return New BaseColor(oColor.R, oColor.G, oColor.B)
            End Function
        End Class

        ''' <summary>What the layout of one document shares.</summary>
        Private Class Contexto
            Public ReadOnly Documento As Document
            Public ReadOnly Escritor As PdfWriter
            Public ReadOnly CarpetaPlantilla As String
            ''' <summary>
            ''' The only mutable shared state: set by Bloques, and read both for break-before and
            ''' for the empty-document guard before Close.
            ''' </summary>
            Public HayContenido As Boolean

            Public Sub New(ByVal oDocumento As Document, ByVal oEscritor As PdfWriter, ByVal sCarpetaPlantilla As String)
                Documento = oDocumento
                Escritor = oEscritor
                CarpetaPlantilla = sCarpetaPlantilla
            End Sub
        End Class
#End Region

    End Class

End Namespace
