' Builds the footers that iTextSharp stamps onto each page of two kinds of generated certificate,
' and adds two small helpers and some private enums to PdfManager. EventsCertVisado and
' EventsCertRegistro are page-event handlers that the PdfWriter calls in a fixed order:
' OnOpenDocument once, OnEndPage after every page, and OnCloseDocument once at the end. In
' EventsCertVisado, OnOpenDocument creates a template and a font that the later events reuse, so
' the "page/total" counter can be drawn before the total is known. In both classes every method
' logs an unexpected exception once and rethrows it as LogSavedException.
Imports System, System.Collections, System.Text, System.Text.RegularExpressions
Imports System.Runtime.CompilerServices, System.Runtime.InteropServices
Imports System.Data, System.Data.SqlClient, System.Reflection, System.ComponentModel, System.IO
Imports iTextSharp.text, iTextSharp.text.pdf
Imports iTextSharp.text.xml

Imports Generic.Log.Server
Imports Generic.Databases

Partial Public Class PdfManager
    Inherits MarshalByRefObject

#Region "DataSets auxiliares"

    ''' <summary>
    ''' Runs the query for the task types in the "other works" group and fills table
    ''' cTblOtrosTrabajos of a new DataSet. The query runs without a transaction.
    ''' </summary>
    Private Function getOtrosTrabajos() As DataSet
        Try
            Dim dtsOtrosTrabajos As New DataSet
            Dim cmd As IDbCommand

            'Vamos a rellenar un conjunto con los tipos de trabajos que se corresponden con otros trabajos
            cmd = Consultas.dbCmdSelectTiposTrabajosDeGrupo(eGrupoTipoTrabajo.OtrosTrabajos)
            Generic.Databases.Database.DBCentral.GetDataSetFromQuery(cmd, dtsOtrosTrabajos, cTblOtrosTrabajos)

            Return dtsOtrosTrabajos
        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException has already been logged, so it passes through unchanged to avoid
            ' logging it twice.
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            ' Any other error is written to the log file first. The caller then receives only a
            ' LogSavedException.
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Replaces Spanish month and weekday words with their Galician forms by plain substring
    ''' replacement. Replace is case-sensitive, so "Enero" with a capital letter is left as it is.
    ''' Words not listed, such as "marzo", pass through unchanged. A Nothing input fails on the
    ''' first Replace and ends up as a LogSavedException.
    ''' </summary>
    Private Function TraducirFecha(ByVal sFecha As String) As String
        Try
            sFecha = sFecha.Replace("enero", "xaneiro")
            sFecha = sFecha.Replace("febrero", "febreiro")
            sFecha = sFecha.Replace("mayo", "maio")
            sFecha = sFecha.Replace("junio", "xuño")
            sFecha = sFecha.Replace("julio", "xullo")
            sFecha = sFecha.Replace("septiembre", "setembro")
            sFecha = sFecha.Replace("octubre", "outubro")
            sFecha = sFecha.Replace("noviembre", "novembro")
            sFecha = sFecha.Replace("diciembre", "decembro")
            sFecha = sFecha.Replace("lunes", "luns")
            sFecha = sFecha.Replace("miércoles", "mércores")
            sFecha = sFecha.Replace("jueves", "xoves")
            sFecha = sFecha.Replace("viernes", "venres")

            Return sFecha
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

#Region "Constantes, Enumerados, Variables Globales"

    ''' <summary>
    ''' Classifies each file in a submission by comparing its number and date with what is stored in
    ''' the database.
    ''' </summary>
    Private Enum TiposArchivosVersion
        Nuevo = 0 'Ni el número ni la fecha existen en BBDD
        Versioneado = 1 'Número o Fecha con distinto valor en BBDD
        Sustituido = 2 'Número o Fecha con igual valor en BBDD
        Excluido = 3 'Archivo ya existente en Maqueta y archivo repetido en envío que no es sustitución
    End Enum

    Private Enum tipoSello
        selloVisado = 1
        estudiosPreviosAnteproyecto = 8
        proyectoBasico = 9
        diligenciaDT4CTE = 10
        finesInteresGeneralLOUGA = 11
    End Enum

    ''' <summary>
    ''' Colour codes used when choosing fonts inside PdfManager, separate from the enums declared
    ''' inside the event classes below.
    ''' </summary>
    Private Enum colorFuente
        negro = 0
        azul = 1
        gris = 2
        azulOscuro = 3
    End Enum

    Private Enum tipoCelda
        carpeta = 0
        archivo = 1
    End Enum

#End Region

End Class

''' <summary>
''' Page-event handler for the visado certificate. Page 1 gets a signature line and the place and
''' date of the visado. Every page gets a legal legend and an "n/total" counter in the bottom right.
''' </summary>
Public Class EventsCertVisado
    Inherits PdfPageEventHelper

#Region "Constantes, variables globales y enumerados"

    'Constantes
    Private Const TIPO_FUENTE As String = "C:\WINDOWS\Fonts\GOTHIC.TTF"
    Private Const TIPO_FUENTE_BOLD As String = "C:\WINDOWS\Fonts\GOTHICB.TTF"

    ''' <summary>
    ''' Stored in m_iIdidioma by the constructor, so the language is fixed to Galician whatever the
    ''' caller passes.
    ''' </summary>
    Private Const ID_IDIOMA_GALLEGO As Integer = 2
    Private Const TAMAÑO_LETRA As Double = 8.5 'Letra Certificado
    Private Const TAMAÑO_LETRA_PIE As Double = 5.0 'Leyenda final custodia
    Private Const TAMAÑO_LETRA_NUMERACION As Single = 7.0

    Private Const TEXTO_XUNTA_DIRECTIVA As String = "XUNTA DIRECTIVA"

    'Parámetros del método
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    Private m_iIdEntidad As Integer
    ''' <summary>
    ''' Given to the visador queries so that they read inside the caller's open transaction.
    ''' </summary>
    Private m_dbTrans As IDbTransaction
    Private m_iIdidioma As Integer
    ''' <summary>
    ''' Chooses which of the two legal legends OnEndPage prints.
    ''' </summary>
    Private m_bDocumentoCustodia As Boolean

    'Variables del método
    Private tpl As PdfTemplate
    ''' <summary>
    ''' Both tpl and fuente are set in OnOpenDocument and read in OnEndPage and OnCloseDocument.
    ''' Those events fail if OnOpenDocument has not run first.
    ''' </summary>
    Private fuente As Font
    Private m_sNombreDelegacionVisador As String
    Private m_sNombreVisador As String
    Private m_dtFechaVisado As Date
    ''' <summary>
    ''' Indexed by entity id minus one: id 1 gives "A Coruña", id 5 gives "Vigo" and id 9 gives
    ''' "Delegación Dixital". Id 8 maps to an empty name, and ids outside 1..9 raise an index error.
    ''' </summary>
    Private m_delegaciones() As String = {"A Coruña", "Lugo", "Ourense", "Pontevedra", "Vigo", "Santiago", "Ferrol", "", "Delegación Dixital"}
    ''' <summary>
    ''' Indexed by month minus one, so March (3) reads "Marzo".
    ''' </summary>
    Private m_meses() As String = {"Xaneiro", "Febreiro", "Marzo", "Abril", "Maio", "Xuño", "Xullo", "Agosto", "Setembro", "Outubro", "Novembro", "Decembro"}

    Private Enum colorFuente
        negro = 0
        azul = 1
        gris = 2
    End Enum

#End Region

    ''' <summary>
    ''' Only stores its arguments. No database work happens here, so a transaction that is already
    ''' closed is noticed only when a query uses it.
    ''' </summary>
    Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEntidad As Integer, ByVal dtFechaVisado As Date, ByVal bDocumentoCustodia As Boolean, ByVal dbtrans As IDbTransaction)
        MyBase.New()
        Try
            'Asignación de los parámetros a las globales
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            m_iIdEntidad = iIdEntidad
            m_dtFechaVisado = dtFechaVisado
            m_dbTrans = dbtrans
            m_iIdidioma = ID_IDIOMA_GALLEGO
            m_bDocumentoCustodia = bDocumentoCustodia
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Overrides Sub OnOpenDocument(ByVal writer As PdfWriter, ByVal document As Document)
        Try
            ' One shared template is placed on every page. Text written into it at close therefore
            ' appears on all pages at once.
            tpl = writer.DirectContent.CreateTemplate(100, 100)
            ' Widens the template's visible area by 20 units to the left of and below its origin,
            ' so glyph parts drawn past the origin are not clipped.
            tpl.BoundingBox = New Rectangle(-20, -20, 100, 100)

            ' Created once and reused for the page counter, so its BaseFont is loaded a single
            ' time.
            fuente = GetFuente(0, 8, colorFuente.azul)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-column table of footer rows and writes it directly onto the page content above
    ''' the bottom margin, then draws the page counter below it.
    ''' </summary>
    Public Overrides Sub OnEndPage(ByVal writer As PdfWriter, ByVal document As Document)
        Try
            Dim pagesize As Rectangle = document.PageSize
            Dim myTable As PdfPTable
            Dim myCell As PdfPCell
            Dim myPhrase As Paragraph
            ' The table is placed at BottomMargin plus the first row's height times this factor.
            ' The first row is the legend on most pages, but on page 1 it is the signature row,
            ' with two extra rows, which is why page 1 uses the larger factor.
            Dim lineas As Double = 1.2999999999999998 'Incremento de líneas respecto a las del final con Pie de Autenticación

            myTable = New PdfPTable(1)

            'Si estamos en la primera página insertamos el Decano, Lugar y Fecha
            If document.PageNumber = 1 Then
                ' Signature-by-delegation line, printed only on the first page.
                myPhrase = New Paragraph(New Phrase(11.0, "Asinado por delegación do Decano da Entidade Profesional Exemplo,", GetFuente(eFont.Normal, TAMAÑO_LETRA, colorFuente.negro)))
                myCell = New PdfPCell(myPhrase)
                myCell.HorizontalAlignment = Element.ALIGN_CENTER
                myCell.PaddingBottom = 10
                myCell.Border = 0
                myTable.AddCell(myCell)

                myPhrase = New Paragraph(New Phrase(11.0, "en Santiago de Compostela a ", GetFuente(eFont.Normal, TAMAÑO_LETRA, colorFuente.negro)))
                myPhrase.Add(New Phrase(11.0, m_dtFechaVisado.Day.ToString & " de ", GetFuente(eFont.Normal, TAMAÑO_LETRA, colorFuente.negro)))
                ' The date comes from the visado date passed to the constructor, not from the
                ' clock. A date of 7 March 2023 reads "7 de Marzo de 2023".
                myPhrase.Add(New Phrase(11.0, m_meses(m_dtFechaVisado.Month.ToString - 1) & " de ", GetFuente(eFont.Normal, TAMAÑO_LETRA, colorFuente.negro)))
                myPhrase.Add(New Phrase(11.0, m_dtFechaVisado.Year.ToString, GetFuente(eFont.Normal, TAMAÑO_LETRA, colorFuente.negro)))
                myCell = New PdfPCell(myPhrase)
                myCell.HorizontalAlignment = Element.ALIGN_CENTER
                myCell.PaddingBottom = 20
                myCell.Border = 0
                myTable.AddCell(myCell)
                ' Worked example: with a first row 20 units high, the table top sits 64 units
                ' above the bottom margin on page 1 and 26 units above it on other pages.
                lineas = 3.2 'Incremento de líneas respecto a las del final con Pie de Autenticación
            End If

            'Leyenda del documento
            If m_bDocumentoCustodia Then
                ' The custody legend refers to the sealed documentation. The other branch refers
                ' to the visado and the law on professional associations.
                myPhrase = New Paragraph(New Phrase(8.0, "A validez deste informe adxunto, está supeditado ao SELADO da documentación, o cal acredita que o traballo profesional que se identifica foi tramitado polo TORTAFEN, conforme ao previsto no artigo 200.2 da LOUGA e dos artigos 3.2 e 6.1 da ordenanza I.T.E. de Vigo.", GetFuente(0, TAMAÑO_LETRA_PIE, colorFuente.negro)))
            Else
                myPhrase = New Paragraph(New Phrase(8.0, "A validez deste certificado e informe adxunto, está supeditado ao SELADO que debe incluír, este, o cal acredita que o traballo profesional que se identifica foi visado polo TORTAFEN, conforme ao previsto na Lei Estatal 2/1974 e na Lei Autonómica 11/2001 de Colexios Profesionais.", GetFuente(0, TAMAÑO_LETRA_PIE, colorFuente.negro)))
            End If
            myCell = New PdfPCell(myPhrase)
            myCell.Border = 0
            myCell.HorizontalAlignment = Element.ALIGN_JUSTIFIED
            myTable.AddCell(myCell)

            ' WriteSelectedRows needs a total width. This one spans the page between the left and
            ' right margins.
            myTable.TotalWidth = pagesize.Width - document.LeftMargin - document.RightMargin
            ' Rows 0 to -1 means all rows. The y value is the top edge of the table, so the rows
            ' hang down from that point.
            myTable.WriteSelectedRows(0, -1, document.LeftMargin, document.BottomMargin + (myTable.GetRowHeight(0) * lineas), writer.DirectContent)

            'Insertamos la numeración
            Dim cb As PdfContentByte = writer.DirectContent
            cb.SaveState()
            ' Only "n/" is drawn now. The total goes into the template, which is filled in
            ' OnCloseDocument.
            Dim text As String = document.PageNumber & "/"

            ' Width of "n/" at the counter size, used to right-align it against the template's
            ' position.
            Dim len As Double = fuente.BaseFont.GetWidthPoint(text, TAMAÑO_LETRA_NUMERACION)
            ' myPhrase here is the legend paragraph, so the counter sits below the bottom margin
            ' by the legend's font size.
            Dim numY As Double = document.Bottom - myPhrase.Font.CalculatedSize
            ' The width of one "0" is reserved to the left of the right margin so that a one-digit
            ' total fits inside it.
            Dim corX As Double = fuente.BaseFont.GetWidthPoint("0", TAMAÑO_LETRA_NUMERACION)

            cb.BeginText()
            cb.SetFontAndSize(fuente.BaseFont, TAMAÑO_LETRA_NUMERACION)
            ' Right-aligns "n/" so that it ends exactly where the template starts.
            cb.SetTextMatrix((document.Right - len - corX), numY)
            cb.ShowText(text)
            cb.EndText()
            ' Places the shared template where the total will appear after OnCloseDocument writes
            ' it.
            cb.AddTemplate(tpl, (document.Right - corX), numY)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Writes the total page count into the shared template. Every page that placed the template
    ''' then shows the same total.
    ''' </summary>
    Public Overrides Sub OnCloseDocument(ByVal writer As PdfWriter, ByVal document As Document)
        Try
            tpl.BeginText()
            tpl.SetFontAndSize(fuente.BaseFont, TAMAÑO_LETRA_NUMERACION)
            tpl.SetTextMatrix(0, 0)
            ' At close the writer's page number is already one past the last page. After 3 pages
            ' it reads 4, so "3" is written.
            tpl.ShowText((writer.PageNumber - 1).ToString)
            tpl.EndText()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds a 12-point-style font from the Century Gothic files in the Windows fonts folder, so
    ''' those files must exist on the server. IDENTITY_H with embedding lets characters such as "ñ"
    ''' and "ú" render.
    ''' </summary>
    Private Function GetFuente(ByVal estilo As Integer, ByVal size As Double, ByVal color As colorFuente)
        Try
            Dim f As Font
            Dim c As BaseColor

            'Color del texto
            Select Case color
                ' Colours as RGB triples. Any colour value without a case leaves c unset.
                Case colorFuente.negro
                    c = New BaseColor(0, 0, 0)
                Case colorFuente.azul
                    c = New BaseColor(51, 102, 255)
                Case colorFuente.gris
                    c = New BaseColor(128, 128, 128)
            End Select

            'Estilo del texto
            If estilo = eFont.Normal Then
                f = FontFactory.GetFont(TIPO_FUENTE, BaseFont.IDENTITY_H, True, size, eFont.Normal, c)
            ElseIf estilo = eFont.Bold Then
                ' Bold comes from the bold font file, so the style flag stays Normal. Underline
                ' and BoldItalic combine the bold file with the underline or italic flag.
                f = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, eFont.Normal, c)
            ElseIf estilo = eFont.Underline Then
                f = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, eFont.Underline, c)
            ElseIf estilo = eFont.Italic Then
                f = FontFactory.GetFont(TIPO_FUENTE, BaseFont.IDENTITY_H, True, size, eFont.Italic, c)
            ElseIf estilo = eFont.BoldItalic Then
                f = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, eFont.Italic, c)
            End If

            Return f
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Finds the visador's name and delegation for this document and stores them in
    ''' m_sNombreVisador and m_sNombreDelegacionVisador.
    ''' </summary>
    Private Sub GetDatosVisador()
        Try
            Dim dtsDatosVisador As New DataSet
            Dim drBusquedaVisador() As DataRow
            Dim cmd As IDbCommand

            ' First looks up the visador recorded for this specific file and document.
            cmd = Consultas.dbCmdDatosVisadorDocumento(m_iIdExpediente, m_iIdDocumento)
            cmd.Transaction = m_dbTrans
            Generic.Databases.Database.DBCentral.GetDataSetFromQuery(cmd, dtsDatosVisador, cTblDatosVisador)

            ' Falls back to the visador data of the entity when the document lookup returns no
            ' rows or a first row with no entity id.
            If dtsDatosVisador.Tables(cTblDatosVisador).Rows.Count = 0 OrElse dtsDatosVisador.Tables(cTblDatosVisador).Rows(0)(cFld_IdEntidad) Is DBNull.Value Then
                dtsDatosVisador = New DataSet
                cmd = Consultas.dbCmdDatosVisador(m_iIdEntidad)
                cmd.Transaction = m_dbTrans
                Generic.Databases.Database.DBCentral.GetDataSetFromQuery(cmd, dtsDatosVisador, cTblDatosVisador)
            End If

            ' Only a first row with an entity id counts as a real visador. Otherwise the fallback
            ' values below are used.
            If dtsDatosVisador.Tables(cTblDatosVisador).Rows.Count > 0 AndAlso Not dtsDatosVisador.Tables(cTblDatosVisador).Rows(0)(cFld_IdEntidad) Is DBNull.Value Then
                m_sNombreVisador = dtsDatosVisador.Tables(cTblDatosVisador).Rows(0)(cFld_NombreVisador)

                If dtsDatosVisador.Tables(cTblDatosVisador).Rows.Count > 1 Then
                    ' With several rows, the delegation is taken from the first row marked active.
                    ' If no row is active, the delegation name keeps its previous value.
                    drBusquedaVisador = dtsDatosVisador.Tables(cTblDatosVisador).Select(cFld_Activa & "=1")

                    If drBusquedaVisador.GetLength(0) > 0 Then
                        m_sNombreDelegacionVisador = m_delegaciones(drBusquedaVisador(0)(cFld_IdEntidad) - 1)
                    End If
                Else
                    ' With a single row, its entity id picks the delegation. For example, id 4
                    ' gives "Pontevedra".
                    m_sNombreDelegacionVisador = m_delegaciones(dtsDatosVisador.Tables(cTblDatosVisador).Rows(0)(cFld_IdEntidad) - 1)
                End If
            Else
                ' Fallback when neither query identifies a visador: the name reads "Sen visar" and
                ' the delegation is empty.
                m_sNombreVisador = "Sen visar"
                m_sNombreDelegacionVisador = ""
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class

''' <summary>
''' Page-event handler for the registry certificate. Page 1 gets the current date and the
''' secretary's line, and every page gets a form identifier in the bottom right.
''' </summary>
Public Class EventsCertRegistro
    Inherits PdfPageEventHelper

#Region "Constantes, variables globales y enumerados"

    'Constantes
    Private Const TIPO_FUENTE As String = "C:\WINDOWS\Fonts\GOTHIC.TTF"
    Private Const TIPO_FUENTE_BOLD As String = "C:\WINDOWS\Fonts\GOTHICB.TTF"

    Private Const ID_IDIOMA_GALLEGO As Integer = 2
    Private Const TAMAÑO_LETRA As Double = 8.5 'Letra Certificado
    Private Const TAMAÑO_LETRA_PIE As Double = 5.0 'Leyenda final custodia
    Private Const TAMAÑO_LETRA_NUMERACION As Single = 7.0

    'Parámetros del método
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

    'Variables del método
    Private tpl As PdfTemplate
    Private fuente As Font
    ''' <summary>
    ''' Indexed by month minus one, as in EventsCertVisado.
    ''' </summary>
    Private m_meses() As String = {"Xaneiro", "Febreiro", "Marzo", "Abril", "Maio", "Xuño", "Xullo", "Agosto", "Setembro", "Outubro", "Novembro", "Decembro"}

    Private Enum colorFuente
        negro = 0
        azul = 1
        gris = 2
        azulOscuro = 3
    End Enum

#End Region

    ''' <summary>
    ''' Stores only the file and document ids. This class runs no queries.
    ''' </summary>
    Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        MyBase.New()
        Try
            'Asignación de los parámetros a las globales
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a template and a font in the same way as EventsCertVisado.
    ''' </summary>
    Public Overrides Sub OnOpenDocument(ByVal writer As PdfWriter, ByVal document As Document)
        Try
            tpl = writer.DirectContent.CreateTemplate(100, 100)
            tpl.BoundingBox = New Rectangle(-20, -20, 100, 100)

            fuente = GetFuente(0, 8, colorFuente.azul)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Writes the footer table above the bottom margin. The height is the first row's height times
    ''' lineas: 2 on most pages and 5.3 on page 1, where two extra rows come before the identifier.
    ''' </summary>
    Public Overrides Sub OnEndPage(ByVal writer As PdfWriter, ByVal document As Document)
        Try
            Dim pagesize As Rectangle = document.PageSize
            Dim myTable As PdfPTable
            Dim myCell As PdfPCell
            Dim myPhrase As Paragraph
            Dim lineas As Double = 2

            myTable = New PdfPTable(1)

            'Si estamos en la primera página insertamos el Lugar, la Fecha y el Secretario
            If document.PageNumber = 1 Then
                ' Uses the server's current date (Now), not a stored date, so regenerating the
                ' document on another day changes this line.
                myPhrase = New Paragraph(New Phrase(11.0, "En Santiago de Compostela a " & Now.Day & " de " & m_meses(Now.Month - 1) & " de " & Now.Year, GetFuente(eFont.Normal, 9.5, colorFuente.negro)))
                myCell = New PdfPCell(myPhrase)
                myCell.HorizontalAlignment = Element.ALIGN_CENTER
                myCell.Border = 0
                myTable.AddCell(myCell)

                myPhrase = New Paragraph(New Phrase(11.0, "O Secretario da Xunta de Goberno do TORTAFEN", GetFuente(eFont.Normal, 9.5, colorFuente.negro)))
                myCell = New PdfPCell(myPhrase)
                myCell.HorizontalAlignment = Element.ALIGN_CENTER
                myCell.PaddingBottom = 30
                myCell.Border = 0
                myTable.AddCell(myCell)
                ' Example: with a first row 15 units high, the table top is 79.5 units above the
                ' bottom margin on page 1 and 30 units above it on other pages.
                lineas = 5.3
            End If

            'Identificador de formulario
            myPhrase = New Paragraph(New Phrase(8.0, "F-VIS-03.VT-03.v00.c", GetFuente(eFont.Bold, 9.5, colorFuente.negro)))
            ' The form identifier is right-aligned and printed on every page, including page 1,
            ' below the signature rows.
            myCell = New PdfPCell(myPhrase)
            myCell.Border = 0
            myCell.HorizontalAlignment = Element.ALIGN_RIGHT
            myTable.AddCell(myCell)

            myTable.TotalWidth = pagesize.Width - document.LeftMargin - document.RightMargin
            ' All rows are written with their top edge at the computed height, across the full
            ' width between the margins.
            myTable.WriteSelectedRows(0, -1, document.LeftMargin, document.BottomMargin + (myTable.GetRowHeight(0) * lineas), writer.DirectContent)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is written at close. The page counter used by EventsCertVisado has no counterpart
    ''' here.
    ''' </summary>
    Public Overrides Sub OnCloseDocument(ByVal writer As PdfWriter, ByVal document As Document)
        Try

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same font choice as EventsCertVisado.GetFuente, with an extra dark-blue colour (0, 0, 128)
    ''' for azulOscuro.
    ''' </summary>
    Private Function GetFuente(ByVal estilo As Integer, ByVal size As Double, ByVal color As colorFuente)
        Try
            Dim f As Font
            Dim c As BaseColor

            'Color del texto
            Select Case color
                Case colorFuente.negro
                    c = New BaseColor(0, 0, 0)
                Case colorFuente.azul
                    c = New BaseColor(51, 102, 255)
                Case colorFuente.gris
                    c = New BaseColor(128, 128, 128)
                Case colorFuente.azulOscuro
                    c = New BaseColor(0, 0, 128)
            End Select

            'Estilo del texto
            If estilo = eFont.Normal Then
                f = FontFactory.GetFont(TIPO_FUENTE, BaseFont.IDENTITY_H, True, size, eFont.Normal, c)
            ElseIf estilo = eFont.Bold Then
                f = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, eFont.Normal, c)
            ElseIf estilo = eFont.Underline Then
                f = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, eFont.Underline, c)
            ElseIf estilo = eFont.Italic Then
                f = FontFactory.GetFont(TIPO_FUENTE, BaseFont.IDENTITY_H, True, size, eFont.Italic, c)
            ElseIf estilo = eFont.BoldItalic Then
                f = FontFactory.GetFont(TIPO_FUENTE_BOLD, BaseFont.IDENTITY_H, True, size, eFont.Italic, c)
            End If

            Return f
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch e As Exception
            'Tratamiento de errores
            LogServer.SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

End Class
