' Builds fixed parts of a certificate PDF: a block of legal references, a document-code stamp
' drawn at a fixed page position, a PDF417 barcode holding the text of xml, and the header tables
' for the main certificate and its annex. All of them write either into the shared Documento or
' into the writer's direct content. The flag m_bDocumentoCustodiaIteVigo chooses both the stamped
' code and the main header title. The header builders also place the barcode as a side effect, so
' calling one of them is what puts the barcode on the page. Every method logs an unexpected
' exception once and rethrows it as LogSavedException.
Option Strict Off
Imports System.Xml
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports Generic.Reports.Pages
Imports Generic.Reports.Pdf
Imports Generic.Security
Imports System.Web
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Exceptions
Imports Generic.Files
Imports System.Text
Partial Public Class PdfManager
    Inherits MarshalByRefObject


#Region "Variables Globales de la Clase"

    ''' <summary>
    ''' Chosen by ImprimirCodigoDocumentoISO when m_bDocumentoCustodiaIteVigo is False.
    ''' </summary>
    Private Const CODIGO_DOCUMENTO_CERTIFICADO_VISADO As String = "F-VIS-03.VT-02.v02.g"           'IDENTIFICADOR DOCUMENTO ISO
    ''' <summary>
    ''' Chosen by ImprimirCodigoDocumentoISO when m_bDocumentoCustodiaIteVigo is True.
    ''' </summary>
    Private Const CODIGO_DOCUMENTO_CERTIFICADO_CUSTODIA_ITE_VIGO As String = "F-VIS-03.VT-03.v00.g"     'IDENTIFICADOR DOCUMENTO ISO DE INFORME DE REXISTRO/CUSTODIA DOCUMENTAL DE ITE's DO CONCELLO DE VIGO

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Añade la parte correspondiente a la normativa del visado
    ''' </summary>
    ''' <remarks>
    ''' Se crea un objeto list para que se coloque un simbolo al principio de la misma y aplicar margenes y indentacion
    ''' Se crea un objeto ListItem para añadir los objetos Paragraph creados
    ''' </remarks>
    Private Sub AñadirNormativa()
        ' Any failure aborts the whole block. A LogSavedException passes through unchanged, and
        ' anything else is logged once and converted, so outer handlers that follow the same
        ' pattern do not log it again.
        Try
            'Cabecera del certificado
            Dim _parrafo As Paragraph
            ' The heading is the only item of an unnumbered list, so the list's margins and
            ' indentation apply to it in the same way as to the numbered lists below.
            Dim lst As New List(False)
            Dim li As ListItem
            ' An empty symbol chunk hides the list bullet, so only the list's indentation stays
            ' visible.
            lst.ListSymbol = New Chunk("", GetFuente(TipoLetra.Arial_Bold, 9, colorFuente.negro))
            ' The heading uses LEADING for line spacing with a bold 9-point font. The body
            ' paragraphs below drop to 7 points and the legal entries drop to 6.
            _parrafo = New Paragraph(New Phrase(LEADING, "RELACIÓN DE NORMATIVA TÉCNICA LEGAL VIXENTE NA QUE SE REFIRE A ESIXENCIA DO VISADO COLEXIAL:", GetFuente(TipoLetra.Arial_Bold, 9, colorFuente.negro)))
            _parrafo.SpacingBefore = 16
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            Documento.Add(lst)

            'Párrafo 1
            _parrafo = New Paragraph(New Phrase(LEADING, "A necesidade do visado colexial, recoñécese non só a efecto de ", GetFuente(TipoLetra.Arial_Normal, 7, colorFuente.negro)))
            ' Each paragraph is built from normal and bold phrases appended in order, so the bold
            ' runs highlight parts of one continuous justified sentence. Reordering the Add calls
            ' would reorder the text.
            _parrafo.Add(New Phrase(LEADING, "lexitimar a sinatura do colexiado acreditando á súa habilitación ", GetFuente(TipoLetra.Arial_Bold, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, "para a concreta actuación profesional, senón tamén como ", GetFuente(TipoLetra.Arial_Normal, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, "comprobación de que o proxecto cumpre coas esixencias formais previstas na lexislación técnica vixente.", GetFuente(TipoLetra.Arial_Bold, 7, colorFuente.negro)))
            _parrafo.SpacingBefore = 8
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            ' These paragraphs go straight into Documento, outside any list, so they start at the
            ' page margin rather than at the list indentation.
            Documento.Add(_parrafo)

            'Párrafo 2
            _parrafo = New Paragraph(New Phrase(LEADING, "O devandito labor de indubidable interese xeral, polo ", GetFuente(TipoLetra.Arial_Normal, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, "servizo que se presta ao propio profesional; polas garantías e seguridade ao consumidor final", GetFuente(TipoLetra.Arial_Bold, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, "; como ", GetFuente(TipoLetra.Arial_Normal, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, "Fonte estatística e indicador económico da actividade construtiva; de rexistro, arquivo e custodia dos traballos profesionais; e de colaboración e unificación de criterios coas Administracións públicas", GetFuente(TipoLetra.Arial_Bold, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, ", en especial a Local e a Autonómica; consígnase nunha longa serie de ", GetFuente(TipoLetra.Arial_Normal, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, "disposicións xerais estatais e autonómicas vixentes, ", GetFuente(TipoLetra.Arial_Bold, 7, colorFuente.negro)))
            _parrafo.Add(New Phrase(LEADING, "que a xeito de recordatorio se relaciona a continuación:", GetFuente(TipoLetra.Arial_Normal, 7, colorFuente.negro)))
            _parrafo.SpacingBefore = 8
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            Documento.Add(_parrafo)

            'Disposiciones estatales
            _parrafo = New Paragraph(New Phrase(7, "DISPOSICIÓNS DE ORIXE ESTATAL:", GetFuente(TipoLetra.Arial_Bold, 6, colorFuente.negro)))
            ' SpacingBefore of 14 separates the state-level block from the introductory
            ' paragraphs.
            _parrafo.SpacingBefore = 14
            Documento.Add(_parrafo)

            'Lista con numeros
            lst = New List(True, 20)

            ' The new numbered list indents its numbers by 20 points and receives ten entries.
            ' Only the first entry gets SpacingBefore 1, which keeps it just below the heading.
            _parrafo = New Paragraph(New Phrase(7, "DECRETO 462/1971, DE 11 DE MARZO SOBRE PROXECTOS E OBRAS DE EDIFICACIÓN, ART. 2º E 5º, EN RELACIÓN COAS ORDES DE 9/06/1971 E 17/07/1971, SOBRE O LIBRO DE ORDES E ASISTENCIAS, E DE 28/01/1972 SOBRE CERTIFICACIÓN FINAL DE OBRAS.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.SpacingBefore = 1
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "LEI ESTATAL 2/1974, DE COLEXIOS PROFESIONAIS ART. 13, ÚLTIMAMENTE MODIFICADA POLA LEI 25/2009 DE MODIFICACIÓN DE DIVERSAS LEIS PARA Á SÚA ADAPTACIÓN Á LEI SOBRE O LIBRE ACCESO ÁS ACTIVIDADES DE SERVIZOS E O SEU EXERCICIO.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 2.512/1977 DE 17 DE XUÑO, ART. 1.5, SOBRE DOCUMENTACIÓN DAS FASES DE PROXECTO, EN PARTE DECLARADA EN VIGOR, POLA DISPOSICIÓN DERROGATORIA DA LEI 7/1997 DE 14 DE ABRIL.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 3.148/1978 DE 10 DE DECEMBRO, SOBRE VIVENDAS DE PROTECCIÓN OFICIAL, ART. 17.B.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 1837/2008, DE 8 DE NOVEMBRO, POLO QUE SE INCORPORAN AO ORDENAMENTO XURÍDICO ESPAÑOL A DIRECTIVA 2005/36/CE, DO PARLAMENTO EUROPEO E DO CONSELLO, DE 7 DE SETEMBRO DE 2005, E A DIRECTIVA 2006/100/CE, DO CONSELLO, DE 20 DE NOVEMBRO DE 2006, RELATIVAS AO RECOÑECEMENTO DE CUALIFICACIÓNS PROFESIONAIS, ART. 70.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 1.627/1997 DE 24 DE OUTUBRO, DE DISPOSICIÓNS MÍNIMAS DE SEGURIDADE E SAÚDE EN OBRAS DE CONSTRUCCIÓN. ART. 17.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 327/2002 DE ESTATUTOS XERAIS DOS COLEXIOS DE ARQUITECTOS E DO SEU CONSEllO SUPERIOR. ART 7.3.e.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 997/2002 DE 27 DE SETEMBRO, NORMA SISMO- RESISTENTE. PARTE XERAL E EDIFICACIÓN. NCSR-02, ART. 1.3.1.1.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 314/2006 DE 17 DE MARZO DO CÓDIGO TÉCNICO DA EDIFICACIÓN, ART. 6.1.3. EPÍGRAFE A, DA SÚA PARTE I. E ART. 6.2. PARTE I, EN RELACIÓN CO ANEXO III DE DEFINICIÓNS DO CTE.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 1.027/2007 DE REGULAMENTO DE INSTALACIÓNS TÉRMICAS EN EDIFICIOS, ART. 3 e 16.4.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            ' The ten entries are written in one Add, so they are numbered 1 to 10.
            Documento.Add(lst)

            'Disposiciones estatales complementarias
            _parrafo = New Paragraph(New Phrase(7, "Ademais, complementariamente:", GetFuente(TipoLetra.Arial_Bold, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            _parrafo.SpacingBefore = 4
            ' IndentationLeft of 20 matches the 20-point list indentation, so this line aligns
            ' with the list entries rather than with the page margin.
            _parrafo.IndentationLeft = 20
            Documento.Add(_parrafo)

            'Lista con numeros
            lst = New List(True, 20)
            ' Numbering continues from the previous list. That list held ten entries, so setting
            ' First to 11 numbers these three entries 11, 12 and 13 instead of restarting at 1.
            lst.First = 11

            _parrafo = New Paragraph(New Phrase(7, "LEI 39/1988 DE 28 DE DECEMBRO DE FACENDAS LOCAIS, A EFECTOS DA FISCALIDADE MUNICIPAL, ART. 104. 1º, E REAL DECRETO 2/2004 DE 5 DE MARZO SOBRE REGULAMENTO DO IMPOSTO SOBRE CONSTRUCCIÓNS, INSTALACIÓNS E OBRAS (ICIO). ART. 103.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.SpacingBefore = 1
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REAL DECRETO 281/2003 DE 7 DE MARZO, APROBATORIO DO REGULAMENTO DE REXISTRO XERAL DA PROPIEDADE INTELECTUAL, ART. 14.K.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "LEI 38/1998 DE 5 DE NOVEMBRO DE ORDENACIÓN DA EDIFICACIÓN, ART. 10.2.b.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            Documento.Add(lst)

            'Disposiciones autonómicas
            _parrafo = New Paragraph(New Phrase(7, "DISPOSICIÓNS DO PARLAMENTO E DA XUNTA DE GALICIA:", GetFuente(TipoLetra.Arial_Bold, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            _parrafo.SpacingBefore = 8
            Documento.Add(_parrafo)

            'Lista con numeros
            lst = New List(True, 20)

            ' This fresh list has no First setting, so its seven entries restart at 1. Setting
            ' SpacingBefore after Alignment here has the same effect as the reverse order used
            ' elsewhere.
            _parrafo = New Paragraph(New Phrase(7, "DECRETO 232/1993 DE 30 DE SETEMBRO POLO QUE SE REGULA O CONTROL DE CALIDADE DA EDIFICACIÓN NA COMUNIDADE AUTÓNOMA DE GALICIA, ART. 6º.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            _parrafo.SpacingBefore = 1
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "LEI 7/1997 DE 11 DE AGOSTO DE PROTECCIÓN CONTRA A CONTAMINACIÓN ACÚSTICA EN GALICIA, ART. 4. E DECRETO 150/1999 DE 7 DE MAIO, REGULAMENTO DE PROTECCIÓN CONTRA A CONTAMINACIÓN ACÚSTICA EN GALICIA.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "LEI 8/1997 DE 20 DE AGOSTO DE ACCESIBILIDADE E SUPRESIÓN DE BARREIRAS NA COMUNIDAD AUTÓNOMA, ART. 34. E DECRETO 35/2000 DE 28 DE XANEIRO, REGULAMENTO DE ELIMINACIÓN DE BARREIRAS EN GALICIA. ART. 64", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            ' In Visual Basic a doubled quotation mark is a literal quote, so the quoted passage
            ' prints with its quotation marks.
            _parrafo = New Paragraph(New Phrase(7, "DECRETO 28/1999 DE 21 DE XANEIRO, REGULAMENTO DE DISCIPLINA URBANÍSTICA, O CAL SINALA NO SEU ARTIGO 14, QUE ""AS SOLICITUDES DE LICENZA QUE SE REFIRAN Á EXECUCIÓN DE OBRAS OU INSTALACIÓNS DEBERÁN ACHEGAR PROXECTO TÉCNICO REDACTADO POR TÉCNICO COMPETENTE, CON EXEMPLARES PARA CADA UN DOS ORGANISMOS QUE DEBAN EMITIR INFORME SOBRE A SOLICITUDE"" (NO MESMO SENTIDO, O ARTIGO 9-1, 1º DO REGULAMENTO DE SERVIZOS DAS CORPORACIÓNS LOCAIS DE 17 DE XUÑO DE 1955) ", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "DECRETO 293/1999 DE 28 DE OUTUBRO, DE ESTATUTOS DO COLEXIO DE ARQUITECTOS DE GALICIA. ART. 16.3.j E ARTS. 17 a 20.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "LEI 11/ 2001 DE 18 DE SETEMBRO DE COLEXIOS PROFESIONAIS DE GALICIA, ÚLTIMAMENTE MODIFICADA POLA LEI 1/2010 DE MODIFICACIÓN DE DIVERSAS LEIS DE GALICIA PARA A SÚA ADAPTACIÓN Á DIRECTIVA 2006/123/CE DO PARLAMENTO EUROPEO E DO CONSELLO, DE 12 DE DECEMBRO DE 2006, RELATIVA AOS SERVIZOS NO MERCADO INTERIOR", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "ORDE 3/09/2009 SOBRE PROCEDEMENTO, ORGANIZACIÓN E FUNCIONAMENTO DO REXISTRO DE CERTIFICADOS DE EFICIENCIA ENERXÉTICA DE EDIFICIOS DA COMUNIDADE AUTÓNOMA DE GALICIA. ART 5, 8 E ANEXOS.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            Documento.Add(lst)

            'Obligaciones de los colegiados
            _parrafo = New Paragraph(New Phrase(7, "OBRIGAS DOS COLEXIADOS:", GetFuente(TipoLetra.Arial_Bold, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            _parrafo.SpacingBefore = 8
            Documento.Add(_parrafo)

            'Lista con numeros
            lst = New List(True, 20)

            ' The last list has three entries and also restarts at 1. Nothing follows it in this
            ' method, so whatever comes next in Documento is up to the caller.
            _parrafo = New Paragraph(New Phrase(7, "ESTATUTOS DO TORTAFEN APROBADOS POLA XUNTA XERAL EXTRAORDINARIA DE 12 DE XUÑO DE 1998 E NA XUNTA XERAL ORDINARIA DE 18 DE DECEMBRO DE 1998. DECRETO 293/1999 DE 28 DE OUTUBRO. ART. 16 e 19.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.SpacingBefore = 1
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "ESTATUTOS DO IXMEVIO. REAL DECRETO 327/2002 DE 5 DE ABRIL. ART. 27 e 31.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            _parrafo = New Paragraph(New Phrase(7, "REGULAMENTO DE VISADO COLEXIAL. APROBADO POR XUNTA XERAL DO TORTAFEN DE 20 DE DECEMBRO DE 2002.", GetFuente(TipoLetra.Arial_Normal, 6, colorFuente.negro)))
            _parrafo.Alignment = Element.ALIGN_JUSTIFIED
            li = New ListItem(_parrafo)
            lst.Add(li)
            Documento.Add(lst)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other failure is written to the log file first and then replaced by a new
            ' LogSavedException. The original exception is not passed to it, so only the log file
            ' holds its details.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Crea el objeto PdfContentByte necesario para dibujar la marca que identifica al pdf en el iso
    ''' </summary>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Private Sub ImprimirCodigoDocumentoISO(ByVal writer As PdfWriter)
        Try
            ' Drawing on the writer's direct content places the code at fixed page coordinates,
            ' wherever the document flow currently stands.
            Dim _canvas As PdfContentByte = writer.DirectContent
            Dim _layer As PdfTemplate
            _layer = writer.DirectContent.CreateTemplate(100, 100)
            ' The bounding box is widened to start at -20 on both axes, so parts of glyphs that
            ' fall below or to the left of the origin are not clipped by the template.
            _layer.BoundingBox = New iTextSharp.text.Rectangle(-20, -20, 100, 100)
            ' Only the BaseFont of this font is used below, and its size is set again explicitly
            ' as 8 points.
            Dim _fuente As Font = GetFuente(TipoLetra.Arial_Bold, 8, colorFuente.negro)
            Dim _cb2 As PdfContentByte = _layer
            _cb2.BeginText()
            ' PDF text operators need a font selected inside the text object, so SetFontAndSize
            ' must come after BeginText and before ShowText.
            _cb2.SetFontAndSize(_fuente.BaseFont, 8)
            ' Text starts at the template origin (0, 0), which becomes the page point (420, 20)
            ' once the template is placed.
            _cb2.SetTextMatrix(0, 0)
            ' With the flag False, the visado code is printed.
            If m_bDocumentoCustodiaIteVigo Then
                _cb2.ShowText(CODIGO_DOCUMENTO_CERTIFICADO_CUSTODIA_ITE_VIGO)
            Else
                _cb2.ShowText(CODIGO_DOCUMENTO_CERTIFICADO_VISADO)
            End If

            ' EndText closes the text object opened by BeginText. Leaving it open would give an
            ' invalid content stream.
            _cb2.EndText()

            ' PDF page coordinates start at the bottom-left corner, so the code lands 20 points
            ' above the bottom edge and 420 points from the left edge.
            _canvas.AddTemplate(_layer, 420, 20)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Proceso que sitúa el código de barras en el pdf
    ''' </summary>
    ''' <remarks>
    ''' Se introduce el Xml en el codigo de barras para que el programa lector pueda leerlo
    ''' </remarks>
    Private Sub CrearBarCode(ByVal bAnexo As Boolean)
        Try
            ' PDF417 is a stacked two-dimensional barcode that can hold the whole XML text.
            Dim barCode As New iTextSharp.text.pdf.BarcodePDF417()
            barCode.Options = CVE_BARCODE_COORDENADA_Y
            ' These three macro settings add a Macro PDF417 control block. It marks this symbol as
            ' segment 0 of a two-segment set with file id "1".
            barCode.MacroFileId = "1"
            barCode.MacroSegmentCount = 2
            barCode.MacroSegmentId = 0
            Dim code As iTextSharp.text.Image
            ' The whole XML, markup included, is encoded, so the amount of data grows with the
            ' size of the document.
            Dim cod_barras As String = xml.OuterXml
            Dim ascii As System.Text.ASCIIEncoding = New System.Text.ASCIIEncoding()
            ' ASCIIEncoding replaces every character outside 7-bit ASCII with a question mark, so
            ' accented letters in the XML reach the reader as "?".
            barCode.Text = ascii.GetBytes(cod_barras)
            ' Error-correction level 2 adds 8 correction codewords (2 to the power of the level
            ' plus one). This allows moderate damage while keeping the symbol small.
            barCode.ErrorLevel = 2
            code = barCode.GetImage
            ' ScaleAbsolute forces the image into 150 by 35 points whatever its row and column
            ' count, so larger XML gives denser modules rather than a larger image.
            code.ScaleAbsolute(150, 35)
            ' The annex header shifts the barcode 5 points left, to x 245 instead of 250. Both
            ' variants sit 755 points above the bottom edge.
            If bAnexo = True Then
                code.SetAbsolutePosition(245, 755)
            Else
                code.SetAbsolutePosition(250, 755)
            End If
            ' Because the image has an absolute position, adding it to Documento places it at
            ' those coordinates rather than at the current flow position.
            Documento.Add(code)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Petición 8321
    ''' Tabla que contiene el logo y el código de barra
    ''' </summary>
    ''' <returns></returns>
    Private Function CrearTablaLogo() As PdfPTable
        Try
            ' The header is a ten-column table stretched to the full text width.
            Dim tabla As New PdfPTable(10)
            tabla.WidthPercentage = 100
            tabla.AddCell(GetCeldaLogo)
            ' The same flag that chooses the stamped ISO code chooses this title, so the header
            ' and the stamp stay consistent.
            If m_bDocumentoCustodiaIteVigo Then
                ' The custody title passes LEADING as its font size, while the visado title below
                ' uses 20.
                tabla.AddCell(GetCelda("INFORME DE REXISTRO/CUSTODIA DOCUMENTAL DE ITE's DO CONCELLO DE VIGO", GetFuente(TipoLetra.Arial_Bold, LEADING, colorFuente.azulOscuro), 5, 1, 0, 0, 0, 0, 2, 2, 2, 2))
            Else
                tabla.AddCell(GetCelda("CERTIFICADO DE VISADO", GetFuente(TipoLetra.Arial_Bold, 20, colorFuente.azulOscuro), 5, 1, 0, 0, 0, 0, 2, 2, 2, 2))
            End If

            tabla.AddCell(GetCeldaLogoAenor)
            ' The barcode is not a cell of this table. CrearBarCode adds it directly to Documento
            ' at its own absolute position, so it is placed as soon as this method runs, even
            ' before the caller adds the returned table.
            CrearBarCode(False)
            Return tabla
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Tabla que contiene el logo y el código de barra
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Se añade el tipo de certificado de visado a la cabeceara del fichero PDF
    ''' </remarks>
    Private Function CrearTablaLogoAnexo(Optional ByVal bVisado As Boolean = True) As PdfPTable
        Try
            ' The outer layout is the same as in CrearTablaLogo, but the middle cell holds a
            ' nested table.
            Dim tabla As New PdfPTable(10)
            tabla.WidthPercentage = 100
            tabla.AddCell(GetCeldaLogo)
            ' The nested table carries the word ANEXO together with the certificate-type text.
            Dim tablaInsert As New PdfPTable(10)
            tablaInsert.AddCell(GetCelda("ANEXO", GetFuente(TipoLetra.Arial_Bold, 20, colorFuente.azulOscuro), 4, 2, 0, 0, 0, 0, 2, 2, 2, 2))
            Dim sTextoCabecera As String
            ' bVisado defaults to True. Passing False switches the header to the registry wording.
            If bVisado Then
                sTextoCabecera = "certificado de VISADO"
            Else
                sTextoCabecera = "certificado de REXISTRO"
            End If
            tablaInsert.AddCell(GetCelda(sTextoCabecera, GetFuente(TipoLetra.Arial_Bold, LEADING, colorFuente.azulOscuro), 6, 0, 0, 0, 0, 0, 2, 2, 12, 2))
            ' Wrapping the nested table in a PdfPCell lets it fill the middle span of the outer
            ' row.
            Dim celda As New PdfPCell(tablaInsert)
            ' Colspan 5 matches the span of the title cell in CrearTablaLogo.
            celda.Colspan = 5
            celda.HorizontalAlignment = Element.ALIGN_CENTER
            ' All four borders are set to zero, so no frame is drawn around the nested block.
            celda.BorderWidthRight = 0
            celda.BorderWidthLeft = 0
            celda.BorderWidthTop = 0
            celda.BorderWidthBottom = 0
            tabla.AddCell(celda)
            tabla.AddCell(GetCeldaLogoAenor)
            ' Only the visado variant gets a barcode, so a registry annex header has none. Passing
            ' True places the barcode at x 245.
            If bVisado Then
                CrearBarCode(True)
            End If
            Return tabla
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
