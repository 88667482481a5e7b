' Builds the visado report as a PDF with iTextSharp and writes it to a file path.
' GenerarInformeVisado copies its arguments into instance fields and runs the argument-less
' loading helpers. It then lays out an A4 page: a logo table, an opening paragraph, a data table,
' and one of two fixed text bodies chosen by m_bDocumentoCustodiaIteVigo. Each body is a numbered
' list of headings with lettered or unmarked sublists under them. A page-event handler gets the
' same identifiers and date, documents in FDB_Digital format get an extra annex page listing
' files, and failures are logged once and surface as LogSavedException.
Imports System.Drawing.Image
Imports System.Drawing.Imaging
Imports System.IO

Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf

Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log.Server
Imports Generic.Log
Imports Generic.WorkFlow
Imports Generic.Databases
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports Generic
Imports System.Drawing
Partial Public Class PdfManager
    Inherits MarshalByRefObject

#Region " Constantes "
    ''' <summary>
    ''' Marker for the dash sublist in the general branch. It is a hyphen followed by four spaces,
    ''' so the spaces set the gap between the dash and the item text.
    ''' </summary>
    Private Const SIMBOLO_LISTA_RAYA As String = "-    "
    ''' <summary>
    ''' Font size in points for the bold name and the regular text of the opening paragraph. The
    ''' list bodies below use a literal 7 instead, so changing this does not resize them.
    ''' </summary>
    Private Const TAMAÑO_LETRA As Double = 8.5
    ''' <summary>
    ''' In this method it is passed as the font size of the annex heading list's empty marker, not
    ''' as a line leading.
    ''' </summary>
    Private Const LEADING As Double = 10.0
    ''' <summary>
    ''' Id_Tipo_Documento_Titulo value that, together with 7, selects the alternative regulatory
    ''' reference in the formal-correctness item of the general branch.
    ''' </summary>
    Private Const ID_TIPO_DOCUMENTO_TITULO_CFO_NUEVO As Integer = 74
#End Region

#Region " Atributos "
#End Region


#Region "Visado"
    ''' <summary>
    ''' Writes the report to sRutaCertificado and returns nothing. dtFechaVisado is used only by the
    ''' page-event handler. dbtrans is kept in m_dbtrans and also handed to that handler. Any
    ''' failure ends with LogSavedException after logging, and a partly written file can remain at
    ''' the path.
    ''' </summary>
    Public Sub GenerarInformeVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer, ByVal iIdSello As Integer, ByVal dtFechaVisado As DateTime, ByVal sRutaCertificado As String, ByVal dbtrans As IDbTransaction)
        Dim oLista As iTextSharp.text.List
        Dim oParrafo As iTextSharp.text.Paragraph
        Dim oListaItem As iTextSharp.text.ListItem
        Dim oListaAux As iTextSharp.text.List
        Dim oListaAux2 As iTextSharp.text.List
        ' writer and fsCertificado start as Nothing so the Finally block can tell whether each was
        ' created before a failure.
        Dim writer As iTextSharp.text.pdf.PdfWriter = Nothing
        Dim fsCertificado As IO.FileStream = Nothing

        Try
            ' The helpers called next take no arguments, so whatever state they work from has to
            ' be assigned here first. Because this state lives in fields, one instance should
            ' build one report at a time, or concurrent calls would overwrite each other's
            ' identifiers and transaction.
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdEntidad = iIdEntidad
            m_iIdSello = iIdSello
            m_sRutaCertificado = sRutaCertificado
            m_dbtrans = dbtrans
            m_iIdIdioma = 2
            ' Later code reads m_dtDocumento.Rows(0) for Id_Tipo_Documento_Titulo, Obligatorio and
            ' id_tratamiento_formato, so at least one row must be present once these calls finish.
            ' An empty table makes Rows(0) throw, which lands in the generic catch and is logged.
            GetInfoDocumento()
            getDatosConfig(iIdExpediente, iIdDocumento)
            CrearXmlInfo()

            ' Documento is an instance field, not a local, so the Finally block and the other
            ' members of the partial class see the same object.
            Documento = New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)

            ' Metadata is added before Open so iTextSharp can write it into the document
            ' information when the document starts.
            Documento.AddAuthor("Corporación Profesional Exemplo")
            Documento.AddCreator("Corporación Profesional Exemplo")
            Documento.AddCreationDate()
            Documento.AddTitle("Certificado de Visado")
            Documento.AddSubject("Certificado de Visado")
            Documento.AddKeywords("Certificado, Visado; Documento; Expediente; Colexio; Arquitecto; TORTAFEN")

            'Cear a instancia para poder meter eventos
            fsCertificado = New IO.FileStream(m_sRutaCertificado, IO.FileMode.Create)
            ' GetInstance ties Documento to this stream. Everything added after Open is written to
            ' the file through the writer.
            writer = iTextSharp.text.pdf.PdfWriter.GetInstance(Documento, fsCertificado)
            ' The page event must be attached before Documento.Open, or the open-document and
            ' first-page events are not raised. The served iTextSharp's writer leaves the
            ' FileStream created above open; the Finally closes it.
            writer.PageEvent = New EventsCertVisado(m_iIdExpediente, m_iIdDocumento, m_iIdEntidad, dtFechaVisado, m_bDocumentoCustodiaIteVigo, m_dbtrans)
            ' Margins are left 50, right 50, top 22 and bottom 25 points. In iTextSharp they take
            ' effect from the next page started, so they must be set before Open to apply to page
            ' one.
            Documento.SetMargins(50, 50, 22, 25)
            Documento.Open()

            ' Page-one order is the visual order: logo table, the opening sentence assembled from
            ' three phrases, then the data table. Each Phrase uses leading 9, so lines stay 9
            ' points apart whether the run is 7 or 8.5 points.
            Documento.Add(CrearTablaLogo())
            oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "O ", GetFuente(fuente.normal, 7, colorFuente.negro)))
            oParrafo.Add(New iTextSharp.text.Phrase(9, "Corporación Profesional Exemplo", GetFuente(fuente.negrita, TAMAÑO_LETRA, colorFuente.negro)))
            oParrafo.Add(New iTextSharp.text.Phrase(9, ", corporación de dereito público, con CIF Q0000000A e con domicilio na Rúa Exemplo nº 1 de Cidade Exemplo, en referencia ao seguinte expediente:", GetFuente(fuente.normal, TAMAÑO_LETRA, colorFuente.negro)))
            oParrafo.SpacingBefore = 4
            oParrafo.Alignment = Element.ALIGN_JUSTIFIED
            Documento.Add(oParrafo)

            Documento.Add(CrearTablaDatos())
            ' m_bDocumentoCustodiaIteVigo chooses between two fixed bodies. Both are built as a
            ' numbered list added in one call and are followed by ImprimirCodigoDocumentoISO, so a
            ' structural change to one branch usually needs the same change in the other.
            If m_bDocumentoCustodiaIteVigo Then
                ' One centred paragraph mixes a 14-point heading run with a 7-point run.
                ' SpacingBefore 8 separates it from the data table above.
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "INFORMA", GetFuente(fuente.negrita, 14, colorFuente.azulOscuro)))
                oParrafo.Add(New iTextSharp.text.Phrase(9, " que:", GetFuente(fuente.negrita, 7, colorFuente.azulOscuro)))
                oParrafo.Alignment = PdfContentByte.ALIGN_CENTER
                oParrafo.SpacingBefore = 8
                Documento.Add(oParrafo)

                'Parrafo
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "En cumprimento do establecido no artigo 200.2 da Lei 9/2002 de Ordeación Urbanística e de Protección do Medio Rural de Galicia, segundo o cal: ""a eficacia do informe esixe remitir copia do mesmo ao concello e ao colexio profesional correspondinte"", e en cumprimento dos artigos 3.2 e 6.1 da ordenanza I.T.E. de Vigo de 1 de abril de 2005 (BOP 16 de Maio de 2005), a Oficina de Visado do TORTAFEN procedeu, no ámbito da súa competencia, ao rexistro do informe correspondente ao traballo profesional de Inspección Técnica de Edificio e a comprobación dos seguintes aspectos:", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                Documento.Add(oParrafo)

                ' Top-level list: numbered, not lettered, with an 8-point symbol indent. Each
                ' heading is a ListItem followed by a nested List holding its detail items, so the
                ' order of headings fixes their numbers. The conclusion text points back to
                ' section 1, which is the first heading added here.
                oLista = New iTextSharp.text.List(True, False, 8)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "NO EXPEDIENTE DE REFERENCIA, COMPROBÁRONSE OS SEGUINTES EXTREMOS:", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 6
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                ' List(False, True, 16) makes a lettered sublist with a 16-point symbol indent.
                ' IndentationLeft 8 shifts it to the right of the numbered headings.
                oListaAux = New iTextSharp.text.List(False, True, 16)
                oListaAux.IndentationLeft = 8

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A identidade e habilitación profesional do autor do traballo, utilizando para iso os rexistros de colexiados previstos no Artigo 10.2 da Lei Estatal 2/1974 modificada pola Lei Estatal 25/2009.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A coherencia da documentación do traballo profesional presentado.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED

                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                ' Adding the lettered group right after its heading item and before the next
                ' heading is what places these items under that heading.
                oLista.Add(oListaAux)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "SOBRE A RESPONSABILIDAE E CUSTODIA INFÓRMASE QUE:", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                oListaAux = New iTextSharp.text.List(False, True, 16)
                oListaAux.IndentationLeft = 8

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "No caso de danos derivados da corrección e integridade do traballo profesional dos que resulte responsable o seu autor, o Corporación Profesional Exemplo NON responderá subsidiariamente de ditos daño, ao non ser obxecto deste rexistro a comprobación deses extremos.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Que o traballo está composto polos arquivos que a continuación se relacionan ou acompañan no anexo deste informe ou no seu caso impresos, REXISTRADOS POR ESTE COLEGIO a través dun CERTIFICADO DIXITAL RECOÑECIDO, conforme ao artigo 3.3 da Lei 59/2003 de Firma Dixital.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Que nas oficinas ou no sistema informático colexial, se custodiará un exemplar do traballo profesional ao que se refire o presente informe durante un prazo non menor de dez años, como garantía para os interesados e consumidores autorizados que acrediten un interese lexítimo.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                oLista.Add(oListaAux)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "EN RELACIÓN ÁS SALVEDADES E LIMITACIÓNS DE ALCANCE:", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                ' Unmarked sublist: neither numbered nor lettered, and the marker is replaced by
                ' an empty chunk so its single paragraph shows no symbol. The paragraph's
                ' IndentationLeft of 20 supplies the indent a marker would otherwise give.
                oListaAux = New iTextSharp.text.List(False, False, 16)
                oListaAux.IndentationLeft = 8
                oListaAux.ListSymbol = New iTextSharp.text.Chunk("", GetFuente(fuente.normal, 7, colorFuente.negro))

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A responsabilidade do TORTAFEN é a de emitir o informe do traballo rexistrado, baseado no control dos extremos indicados no apartado 1, coa salvidade de que se procedeu á revisión do traballo en base á documentación e datos presentados polo/os autor/es do mesmo.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oParrafo.IndentationLeft = 20
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                oLista.Add(oListaAux)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "CONCLUSIÓN", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                oListaAux = New iTextSharp.text.List(False, False, 16)
                oListaAux.IndentationLeft = 8
                oListaAux.ListSymbol = New iTextSharp.text.Chunk("", GetFuente(fuente.normal, 7, colorFuente.negro))

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Visto todo o anterior infórmase que: ""O traballo profesional indicado referenciado, cumpre cos extremos do apartado 1, os cales se atopan satisfactoriamente cumprimentados de acordo co procedemento de control propio do Departamento de Visado do TORTAFEN"", segundo habilitación, composición e procedementos certificados en 2010 mediante a NORMA ISO 9001.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                oLista.Add(oListaAux)

                Documento.Add(oLista)
                ' Runs after the whole list is added and while the document is still open. It
                ' receives the writer rather than Documento.
                ImprimirCodigoDocumentoISO(writer)

            Else


                'Parrafo
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase("CERTIFICA,", GetFuente(fuente.negrita, 14, colorFuente.azulOscuro)))
                ' Unlike the other branch, this one opens with a centred CERTIFICA heading and an
                ' introductory paragraph before the INFORMA heading.
                oParrafo.Alignment = PdfContentByte.ALIGN_CENTER
                Documento.Add(oParrafo)

                'Parrafo
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Que en cumprimento do establecido no Artigo 5 punto trece da Lei Estatal 25/2009 e do Artigo 2 punto dezda Lei Autonómica 1/2010, que modifican respectivamente a Lei de Colexios Profesionais Estatal 2/1974, e da Lei 11/2001 Autonómica, así como o previsto no Real Decreto 1000/2010 de 5 de agosto, sobre visado colexial, a Oficina de Visado do TORTAFEN procedeu, no ámbito da súa competencia, á revisión do seguinte traballo profesional nos seguintes aspectos e por tanto:", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                Documento.Add(oParrafo)

                'Parrafo
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "INFORMA", GetFuente(fuente.negrita, 14, colorFuente.azulOscuro)))
                oParrafo.Add(New iTextSharp.text.Phrase(9, " que:", GetFuente(fuente.negrita, 7, colorFuente.azulOscuro)))
                oParrafo.Alignment = PdfContentByte.ALIGN_CENTER
                oParrafo.SpacingBefore = 8
                Documento.Add(oParrafo)

                ' Same heading-then-sublist structure as the other branch. Here the first lettered
                ' group also carries a dash sublist and an item that depends on Obligatorio.
                oLista = New iTextSharp.text.List(True, False, 8)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "NO VISADO COLEXIAL DO EXPEDIENTE DE REFERENCIA, COMPROBÁRONSE OS SEGUINTES EXTREMOS:", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                oListaAux = New iTextSharp.text.List(False, True, 16)
                oListaAux.IndentationLeft = 8

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A identidade e habilitación profesional do autor do traballo, utilizando para iso os rexistros de colexiados previstos no Artigo 10 da Lei Estatal 2/1974 modificada, e do artigo 10bis da Lei Autonómica 11/2001 modificada.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)


                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A corrección e integridade formal da documentación do traballo profesional de acordo coa normativa aplicable ao traballo do que se trate, no marco de referencia de control definido no ", GetFuente(fuente.normal, 7, colorFuente.negro)))

                'if para testos novos + Modificación Patologías de nova construción
                If CInt(m_dtDocumento.Rows(0).Item("Id_Tipo_Documento_Titulo")) = 7 OrElse CInt(m_dtDocumento.Rows(0).Item("Id_Tipo_Documento_Titulo")) = ID_TIPO_DOCUMENTO_TITULO_CFO_NUEVO Then
                    ' Reached when Id_Tipo_Documento_Titulo is 7 or
                    ' ID_TIPO_DOCUMENTO_TITULO_CFO_NUEVO (74); any other value, for example 12,
                    ' takes the Else reference. The sentence is split into three phrases so only
                    ' this middle reference changes. A DBNull in that column makes CInt throw into
                    ' the generic catch.
                    oParrafo.Add(New iTextSharp.text.Phrase(9, "Artigo 7.1 e no Anexo II.3 apartados 1 e 3", GetFuente(fuente.normal, 7, colorFuente.negro)))
                Else
                    oParrafo.Add(New iTextSharp.text.Phrase(9, "Artigo 6.1.3b e no  Anexo I", GetFuente(fuente.normal, 7, colorFuente.negro)))
                End If
                ' The closing phrase ends with a colon because the dash sublist built next lists
                ' the specific regulations.
                oParrafo.Add(New iTextSharp.text.Phrase(9, ", do R.D. 314/2006 de 17 de marzo, polo que se aproba o Código Técnico da Edificación, CTE, e a lexislación vixente en Galicia en canto a normativa de carácter técnico, en concreto:", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'creamos una lista á que lle cambiamos o simbolo a guion e incializamos sen lettos
                oListaAux2 = New iTextSharp.text.List(False)
                ' List(False) is an unnumbered symbol list. Replacing its default marker with
                ' SIMBOLO_LISTA_RAYA gives each regulation a dash at 7 points.
                oListaAux2.ListSymbol = New iTextSharp.text.Chunk(SIMBOLO_LISTA_RAYA, GetFuente(fuente.normal, 7, colorFuente.negro))

                'meto o 1º item en la lista de guions
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A Lei 8/1997, de Accesibilidade en Galicia e o Regulamento que a desenvolve, Decreto 35/2000, conforme ao disposto no seu artigo 34 da Lei, e 64 do Regulamento.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux2.Add(oListaItem)

                'meto o item en la lista de guions
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A Lei 7/1997, de Protección contra a Contaminación Acústica en Galicia e Regulamento que o desenvolve, Decreto 150/1999, conforme ao disposto no articulo 4 da Lei.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux2.Add(oListaItem)
                'Fin inclusion de la lista de guio dentro de la primera lista
                oListaAux.Add(oListaAux2)

                'Continuamos metiendo items en la 1ª lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "No suposto de que os proxectos parciais e documentación técnica que se inclúen no traballo principal non houberan sido visados polo colexio profesional correspondente ao técnico que os asina, comprobouse a identidade e a habilitación profesional do autor do traballo, e a corrección e a integridade formal de dita documentación de acordo co previsto no Artigo 5 punto trece da Lei 25/2009 Estatal, e do artigo 2 punto dez da Lei 1/2010 Autonómica de Galicia.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                ' The dash sublist was added to oListaAux just before this item, so it sits
                ' between two lettered items, directly under the formal-correctness one.
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'Si es obligatorio el info insertamos aclaracion de que es en relación a lo sometido ao visado obligatorio.
                If Not m_dtDocumento.Rows(0).Item("Obligatorio") Is DBNull.Value AndAlso CInt(m_dtDocumento.Rows(0).Item("Obligatorio")) = 1 Then
                    ' Added only when Obligatorio is non-null and equals 1. AndAlso keeps CInt
                    ' from running on DBNull, so a null or any other value simply leaves this item
                    ' out. As the last item of its group, leaving it out shifts no other letters.
                    oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "En relación aos aspectos sometidos ao visado colexial por existir unha relación de causalidade directa entre o traballo profesional e a afección á integridade física e seguridade das persoas (RD 1000/2010, de 5 de agosto), someteuse a control a documentación gráfica e escrita presentada, todo iso segundo o procedemento de comprobación propio do Departamento de Visado do Corporación Profesional Exemplo.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                    oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                    oListaItem = New iTextSharp.text.ListItem(oParrafo)
                    oListaAux.Add(oListaItem)

                End If
                'End Obligatorio
                oLista.Add(oListaAux)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "OS EXTREMOS NON SOMETIDOS A CONTROL COLEXIAL SON:", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                oListaAux = New iTextSharp.text.List(False, True, 16)
                oListaAux.IndentationLeft = 8

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "O visado colexial non comprende: A determinación dos honorarios profesionais a percibir polo/s Arquitecto/s ou Sociedade profesional, nin as demais condicións contractuais pactadas entre as partes para a realización do traballo profesional.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "O control técnico dos elementos facultativos do presente traballo profesional, como son, entre outros, a corrección das determinacións funcionais, técnicas, económicas ou construtivas, así como a súa adecuación á normativa urbanística vixente, nin a congruencia do presuposto de execución material das obras co contido das previsións do proxecto.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                oLista.Add(oListaAux)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "SOBRE A RESPONSABILIDAE E CUSTODIA:", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                oListaAux = New iTextSharp.text.List(False, True, 16)
                oListaAux.IndentationLeft = 8

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Infórmase que no caso de danos derivados do traballo profesional obxecto deste visado dos que, no seu caso, resulte responsable o seu autor, o TORTAFEN responderá subsidiariamente dos danos que teñan a súa orixe en defectos que houberan debido de ser postos de manifesto polo Colexio e que garden relación directa cos elementos obxecto deste visado concreto.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Que o traballo está composto polos arquivos que a continuación se relacionan ou acompañan no anexo deste informe ou no seu caso impresos, VISADOS REGULAMENTARIAMENTE POR ESTE COLEGIO a través dun CERTIFICADO DIXITAL RECOÑECIDO, conforme ao artigo 3.3 da Lei 59/2003 de Firma Dixital.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Que nas oficinas ou no sistema informático colexial, se custodiará un exemplar do traballo profesional ao que se refire o presente informe durante un prazo non menor de dez años, contado a partir da expedición do Certificado Final de Obra visado, custodiándose segundo o disposto no Anexo II do RD 314/2006 do Código Técnico da Edificación, como garantía para os interesados e consumidores autorizados que acrediten un interese lexítimo.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                oLista.Add(oListaAux)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "EN RELACIÓN ÁS SALVEDADES E LIMITACIÓNS DE ALCANCE:", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                oListaAux = New iTextSharp.text.List(False, False, 16)
                oListaAux.IndentationLeft = 8
                oListaAux.ListSymbol = New iTextSharp.text.Chunk("", GetFuente(fuente.normal, 7, colorFuente.negro))

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "A responsabilidade do TORTAFEN é a de emitir o informe de visado do proxecto referenciado, baseado no control dos extremos indicados no apartado 1, coa salvidade de que se procedeu á revisión do proxecto en base á documentación presentada polo/os autor/es do proxecto e dos datos contidos no mesmo.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                ' As in the unmarked sublist of the other branch, IndentationLeft 20 on the
                ' paragraph replaces the missing marker's indent.
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oParrafo.IndentationLeft = 20
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                oLista.Add(oListaAux)

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "CONCLUSIÓN", GetFuente(fuente.negrita, 7, colorFuente.negro)))
                oParrafo.SpacingBefore = 2
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)

                oListaAux = New iTextSharp.text.List(False, False, 16)
                oListaAux.IndentationLeft = 8
                oListaAux.ListSymbol = New iTextSharp.text.Chunk("", GetFuente(fuente.normal, 7, colorFuente.negro))

                'Lista
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(9, "Visto todo o anterior infórmase que: ""O traballo profesional indicado referenciado, cumpre cos extremos do apartado 1, os cales se atopan satisfactoriamente cumprimentados de acordo co procedemento de control propio do Departamento de Visado do TORTAFEN"", segundo habilitación, composición e procedementos certificados en 2010 mediante a NORMA ISO 9001.", GetFuente(fuente.normal, 7, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oListaAux.Add(oListaItem)
                oLista.Add(oListaAux)

                Documento.Add(oLista)
                ImprimirCodigoDocumentoISO(writer)
            End If
            ' Only documents whose id_tratamiento_formato equals TiposFormatos.FDB_Digital get the
            ' annex. The raw column value is compared with the enum member, and any other format
            ' ends the report after page one.
            If m_dtDocumento.Rows(0).Item("id_tratamiento_formato") = TiposFormatos.FDB_Digital Then
                'Página de anexos
                Documento.NewPage()

                ' Documento.NewPage above forces the annex onto a fresh page, which starts with
                ' its own logo table.
                Documento.Add(CrearTablaLogoAnexo(True))
                ' A list with an empty marker wraps the annex heading as a ListItem. The marker
                ' chunk takes LEADING (10) as its font size, while the heading phrase has leading
                ' 10, a 9-point bold font and 16 points of space before it.
                oLista = New iTextSharp.text.List(False)

                oLista.ListSymbol = New iTextSharp.text.Chunk("", GetFuente(fuente.negrita, LEADING, colorFuente.negro))
                oParrafo = New iTextSharp.text.Paragraph(New iTextSharp.text.Phrase(10, "RELACIÓN DE ARQUIVOS DIXITAIS VISADOS", GetFuente(fuente.negrita, 9, colorFuente.negro)))
                oParrafo.Alignment = Element.ALIGN_JUSTIFIED
                oParrafo.SpacingBefore = 16
                oListaItem = New iTextSharp.text.ListItem(oParrafo)
                oLista.Add(oListaItem)
                Documento.Add(oLista)
                ' The file table is added after the heading list, so it appears below it on the
                ' annex page.
                Documento.Add(CrearTablaArchivos(True))
            End If


            ' Version and compression are set after all content and before Close, while the writer
            ' is still open. Full compression uses object streams, a PDF 1.5 feature that version
            ' 1.6 includes.
            writer.PdfVersion = PdfWriter.VERSION_1_6

            writer.SetFullCompression()

            ' Closing the document completes the PDF through the writer. The Finally block still
            ' runs afterwards.
            Documento.Close()
        Catch ex As Generic.Log.LogSavedException
            ' An exception already logged elsewhere is passed on as is, so it is not logged a
            ' second time.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged here and replaced by LogSavedException. Callers
            ' therefore only ever see that type, and the details remain in the log.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Cleanup runs on success and on failure, in the order document, writer, file stream,
            ' so the stream is closed last. writer and fsCertificado are closed only when they
            ' were created before the failure.
            If Not Documento Is Nothing Then
                Documento.Close()
            End If
            If Not writer Is Nothing Then
                writer.Close()
            End If
            If Not fsCertificado Is Nothing Then fsCertificado.Close()
        End Try
    End Sub

#End Region

End Class
