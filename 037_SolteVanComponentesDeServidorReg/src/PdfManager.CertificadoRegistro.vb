' Builds two signed PDF documents for a given expediente and document and returns their bytes. The
' registry certificate is laid out from scratch. GetInfoRegistroDocumento fills member DataTables
' through getDatosCertificadoRegistro, and then the header, the data table, the CERTIFICA list
' and, for digital documentation, a file annex are written to a temporary file. That file is
' passed to a signing web service, read back and deleted. The CFO diligence instead fills the form
' fields of a configured PDF template, flattens them, signs the result and reads it through
' GetBytesFromPdf. Both paths log unexpected errors once and rethrow them as LogSavedException.
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports System.IO
Imports Generic
Imports Generic.Databases
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Class PdfManager
    Inherits MarshalByRefObject

#Region "Constantes"
    ''' <summary>
    ''' Bullet used as the marker of the CERTIFICA list; the trailing spaces set the gap between the
    ''' marker and the item text.
    ''' </summary>
    Private Const SIMBOLO_LISTA As String = "•    "
    ''' <summary>
    ''' Font size shared by nearly all body text of the registry certificate, passed to getFuente as
    ''' a Double.
    ''' </summary>
    Private Const TAMAÑO_LETRA_REGISTRO As Double = 9.5
#End Region

#Region "Variables"
#End Region


#Region "Función de generación del certificado de registro"

    ''' <summary>
    ''' Returns the signed certificate bytes, or Nothing if no file exists at the temporary path
    ''' after signing. The identifiers must be stored before getInfoRegistroDocumento, because the
    ''' queries read them from the member fields. The layout methods then read the member tables
    ''' that call filled.
    ''' </summary>
    Public Function GenerarCertificadoRegistro(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte()
        ' Declared outside the Try so the Finally block can close them when a step fails before
        ' the explicit Close calls.
        Dim wr As PdfWriter = Nothing
        Dim fsCertificado As FileStream = Nothing
        Try
            'Inicializar Información de dirección del registro
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento
            ' The language id is fixed at 2 and passed to the address and document queries. When
            ' two document rows come back, CrearTablaDatosRegistro also picks the row whose
            ' Id_Idioma is 2.
            m_iIdIdioma = 2
            'Obtener toda la información del registro
            getInfoRegistroDocumento()

            'Obtener Datos de Configuración
            getDatosConfig(iIdExpediente, iIdDocumento)

            'Cargar documento y crear metadatos.
            Documento = New Document(PageSize.A4)
            Documento.AddAuthor("Consello Profesional Exemplo")
            Documento.AddCreator("Consello Profesional Exemplo")
            ' Stamps the current time as the PDF creation date in the metadata.
            Documento.AddCreationDate()
            Documento.AddTitle("Certificado de Visado")
            Documento.AddSubject("Certificado de Visado")
            Documento.AddKeywords("Certificado, Registro; Documento; Expediente; Colexio; Arquitecto; TORTAFEN")
            ' Creates the temporary folder on first use, so the FileStream below does not fail on
            ' a missing directory.
            If Not Directory.Exists(m_sDirectorioTemporal) Then Directory.CreateDirectory(m_sDirectorioTemporal)
            ' The file name is unique for each call. FileMode.Create below
            ' overwrites any file that already has that name.
            Dim sNombreArchivo As String = Path.Combine(m_sDirectorioTemporal, Guid.NewGuid().ToString("N") & ".pdf")

            fsCertificado = New FileStream(sNombreArchivo, FileMode.Create)
            ' Binds the writer to the document and the stream. This must happen before
            ' Documento.Open, and nothing is written to the file until content is added after
            ' Open.
            wr = PdfWriter.GetInstance(Documento, fsCertificado)
            ' The page event handler is attached before Open, so it also receives the events of
            ' the first page.
            wr.PageEvent = New EventsCertRegistro(m_iIdExpediente, m_iIdDocumento)
            ' Margins in points (left 50, right 50, top 22, bottom 25). They are set before Open
            ' so they already apply to the first page.
            Documento.SetMargins(50, 50, 22, 25)
            Documento.Open()
            'Añado la cabecera con el escudo y el texto de registro. (Título)
            Documento.Add(Me.CrearTablaLogoRegistro)

            'Añado el párrafo introductorio.
            Dim oParrafoIntroductorio As New Paragraph(New Phrase(10, "O Consello Profesional Exemplo", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
            ' The paragraph is built from phrases with a leading of 10: a bold opening phrase
            ' followed by the regular legal text.
            oParrafoIntroductorio.Add(New Phrase(10, ", entidade de dereito e interese público, con CIF Q0000000A, con domicilio central na Rúa Exemplo nº 1 de Vilaexemplo, conforme á Lei 2/1974 de colexios profesionais, art. 5q, (BOE do 15 de febreiro de 1974); ao Capítulo V dos Estatutos de Ordenación Do Exercicio Profesional dos arquitectos en Galicia, aprobados na súa Xunta Xeral celebrada o 16 de decembro de 1998, (DOG Do 16 de novembro de 1999) e en relación co art. 31.2 dos Do IXMEVIO, aprobados polo RD 327/2002 (BOE Do 20 de abril de 2002), en referencia ao seguinte expediente:", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
            ' Spacing before leaves 25 points between the header table and this paragraph.
            oParrafoIntroductorio.SpacingBefore = 25
            oParrafoIntroductorio.Alignment = Element.ALIGN_JUSTIFIED
            Me.Documento.Add(oParrafoIntroductorio)

            'Añado la tabla con los datos del expediente y el documento principal.
            Me.Documento.Add(Me.CrearTablaDatosRegistro)

            'Añado el título certifica.
            oParrafoIntroductorio = New Paragraph(New Phrase("CERTIFICA:", getFuente(eFuentes.Helvetica_Bold, 14, colorFuente.azulOscuro)))
            oParrafoIntroductorio.SpacingBefore = 22
            oParrafoIntroductorio.Alignment = Element.ALIGN_CENTER
            Me.Documento.Add(oParrafoIntroductorio)

            'Añado la información textual de la entrada en registro del documento.
            Dim oListCertifica As New List(False)
            ' An unnumbered list (False) whose default marker is replaced by the bold bullet
            ' constant.
            oListCertifica.ListSymbol = New Chunk(SIMBOLO_LISTA, getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro))
            'Primer elemento
            oParrafoIntroductorio = New Paragraph(New Phrase(10, "Aos efectos oportunos, ", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
            oParrafoIntroductorio.Add(New Phrase(10, "que dito traballo tivo entrada no REXISTRO COLEXIAL con data: ", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
            ' The entry date is converted to text and parsed with CDate, so parsing follows the
            ' current culture. An empty or null value makes CDate throw, and the generic catch
            ' logs and rethrows that error.
            Dim dFecha As Date = CDate(m_dtDocumento.Rows(0).Item("Fecha_Entrada").ToString)
            ' The date is printed in the current culture's short format, followed by a period.
            oParrafoIntroductorio.Add(New Phrase(10, dFecha.ToShortDateString & ".", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro)))
            oParrafoIntroductorio.Alignment = Element.ALIGN_JUSTIFIED
            ' Only the first item gets spacing before it, which separates the list from the
            ' CERTIFICA title.
            oParrafoIntroductorio.SpacingBefore = 16
            Dim itemList As New ListItem(oParrafoIntroductorio)
            oListCertifica.Add(itemList)
            'Segundo elemento.Que se comprobó la acreditación de la entidad del colegiado responsable que lo subscribe.
            oParrafoIntroductorio = New Paragraph(New Phrase(10, "Que se comprobou a acreditación da entidade do Arquitecto ou Arquitectos, ", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
            oParrafoIntroductorio.Add(New Phrase(10, "ou Sociedade Profesional responsable que o subscribe.", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
            oParrafoIntroductorio.Alignment = Element.ALIGN_JUSTIFIED
            itemList = New ListItem(oParrafoIntroductorio)
            oListCertifica.Add(itemList)
            ' The third item refers to the annex, so the same id_tratamiento_formato test guards
            ' the annex below. The item and the annex appear together or not at all.
            If Me.m_dtDocumento.Rows(0).Item("id_tratamiento_formato") = TiposFormatos.Digital Then
                'Tercer elemento. (si hay documentación digital sólo). Que se compone de los ficheros que se detallan en el anexo.
                oParrafoIntroductorio = New Paragraph(New Phrase(10, "Que se compón da lista de arquivos que se detalla no anexo.", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
                oParrafoIntroductorio.Alignment = Element.ALIGN_JUSTIFIED
                itemList = New ListItem(oParrafoIntroductorio)
                oListCertifica.Add(itemList)
            End If
            ' The list is added to the document only after all of its items are built.
            Me.Documento.Add(oListCertifica)

            'Si hay documentación digital se crea el anexo para enumerar los ficheros que se detallan en el anexo.
            If Me.m_dtDocumento.Rows(0).Item("id_tratamiento_formato") = TiposFormatos.Digital Then
                'Salto de página.
                Me.Documento.NewPage()
                'Añado la cabecera con la leyenda de anexo y los datos de expediente y trabajo.
                Me.Documento.Add(Me.CrearTablaLogoAnexo(False))
                'Añado la leyenda de documentación DIXITAL.
                Dim oListaSoporte As New List(False)
                ' An empty marker chunk keeps the list layout for the heading without printing a
                ' bullet.
                oListaSoporte.ListSymbol = New Chunk("", getFuente(eFuentes.Helvetica_Bold, LEADING, colorFuente.negro))
                Dim paraSoporte As New Paragraph(New Phrase(10, "RELACIÓN DE ARQUIVOS DIXITAIS PRESENTADOS", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro)))
                paraSoporte.Alignment = Element.ALIGN_JUSTIFIED
                paraSoporte.SpacingBefore = 16
                Dim itemSoporte As New ListItem(paraSoporte)
                oListaSoporte.Add(itemSoporte)
                Me.Documento.Add(oListaSoporte)

                'Añado la tabla con el listado de archivos de documentación digital.Se pasa parámetro para que no nos los saque zippeados
                Me.Documento.Add(Me.CrearTablaArchivos(False))
            End If

            ' Version and full compression must be set before Documento.Close, because the writer
            ' emits the file when the document closes.
            wr.PdfVersion = iTextSharp.text.pdf.PdfWriter.VERSION_1_6
            wr.SetFullCompression()


            ' Closing the document also closes the writer; the served iTextSharp leaves its
            ' FileStream open, so it is closed here. The file must be complete on disk and
            ' released before the signing service reads it.
            Documento.Close()
            fsCertificado.Close()

            ' The service works on the file at the given path, and the method reads its result
            ' back from that same path. The signed output must therefore end up at sNombreArchivo.
            ' The expediente code and today's short date are passed along.
            Dim objService As New TortafenWSEstampadorSelloNuevo.Service
            objService.FirmarArchivo(sNombreArchivo, "", m_dtExpediente.Rows(0).Item("expediente_codigo").ToString, Now.ToShortDateString, False, True, False, True, 1, False)
            If File.Exists(sNombreArchivo) Then
                Dim fs As FileStream = New FileStream(sNombreArchivo, FileMode.Open)
                ' An upper bound of Length - 1 gives an array of exactly Length bytes; a
                ' zero-length file gives an empty array.
                Dim c(fs.Length - 1) As Byte
                fs.Read(c, 0, fs.Length)
                fs.Close()
                ' The temporary file is deleted only after its bytes have been read. A failure
                ' earlier in the method leaves the file in the folder.
                IO.File.Delete(sNombreArchivo)
                Return c
            End If
            Return Nothing
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            ' The Finally block also runs on the normal path, after the explicit Close calls. Its
            ' purpose is to release the document, writer and stream when an exception interrupts
            ' the build.
            If Me.Documento IsNot Nothing Then Me.Documento.Close()
            If wr IsNot Nothing Then wr.Close()
            If fsCertificado IsNot Nothing Then fsCertificado.Close()
        End Try
    End Function

    ''' <summary>
    ''' Header row of the certificate on a 10-column grid. The title cell spans 7 columns, and the
    ''' rest of the row comes from the cell returned by GetCeldaLogo.
    ''' </summary>
    Private Function CrearTablaLogoRegistro() As PdfPTable
        Try
            Dim otablalogo As New PdfPTable(10)
            otablalogo.WidthPercentage = 100
            otablalogo.AddCell(Me.GetCeldaLogo())
            otablalogo.AddCell(Me.GetCelda("CERTIFICADO DE REXISTRO", getFuente(eFuentes.Helvetica_Bold, 20, colorFuente.azulOscuro), 7, Element.ALIGN_CENTER, 0, 0, 0, 0, 2, 2, 2, 2))
            Return otablalogo
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Copies each named table out of the dataset into its member field. The layout code reads only
    ''' these fields afterwards. A missing table name gives Nothing, and the Copy call then fails
    ''' through the generic catch.
    ''' </summary>
    Private Sub GetInfoRegistroDocumento()
        Try
            Dim oDocumento As New Documento
            Dim dsDocumento As New DataSet
            dsDocumento = getDatosCertificadoRegistro()
            ' DataTable.Copy copies both structure and rows, so the member tables do not depend on
            ' the dataset that is discarded afterwards.
            m_dtDirecciones = dsDocumento.Tables("Direcciones").Copy()
            m_dtExpediente = dsDocumento.Tables("Expediente").Copy()
            m_dtDocumento = dsDocumento.Tables("Documento").Copy()
            m_dtTiposModificaciones = dsDocumento.Tables("Documento_Tipos_Modificaciones").Copy()
            m_dtColegiados = dsDocumento.Tables("Colegiados").Copy()
            m_dtEncargantes = dsDocumento.Tables("Encargantes").Copy()

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Runs six queries against the DBCentral database into one DataSet. Each query loads a table
    ''' whose name is the key GetInfoRegistroDocumento reads back. The queries use m_iIdExpediente,
    ''' m_iIdDocumento and m_iIdIdioma, so these must be set before the call.
    ''' </summary>
    Private Function getDatosCertificadoRegistro() As System.Data.DataSet
        Try
            Dim dsDatosCertEnVisado As New DataSet
            Dim dbcmd As IDbCommand
            Dim dbcmdTiposModificaciones As IDbCommand
            Dim dbcmdDirecciones As IDbCommand

            'Dirección del expediente (sólo una)
            dbcmdDirecciones = ComponentesDeServidor.Consultas.dbCmdSelectDomicilios(m_iIdExpediente, m_iIdIdioma)
            ' Every command is enlisted in the member transaction m_dbtrans, so all six reads run
            ' inside the same transaction.
            dbcmdDirecciones.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdDirecciones, dsDatosCertEnVisado, "Direcciones")

            'Datos del expediente al que pertenece el documento.
            dbcmd = Consultas.dbCmdSelectExpedientes(m_iIdExpediente)
            dbcmd.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDatosCertEnVisado, "Expediente")

            'Datos del documento.
            dbcmd = Consultas.dbCmdSelectDocumentoCertVisado(m_iIdExpediente, m_iIdDocumento, m_iIdIdioma)
            dbcmd.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDatosCertEnVisado, "Documento")

            'Datos del tipo de modificaciones si se trata de una modificación
            dbcmdTiposModificaciones = Consultas.dbCmdSelectDocumentoTiposModificaciones(m_iIdExpediente, m_iIdDocumento)
            dbcmdTiposModificaciones.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdTiposModificaciones, dsDatosCertEnVisado, "Documento_Tipos_Modificaciones")

            'Colegiados del documento.
            dbcmd = Consultas.dbCmdSelectColegiadosDeDocumento(m_iIdExpediente, m_iIdDocumento, True)
            dbcmd.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDatosCertEnVisado, "Colegiados")

            'Encargantes del documento.
            dbcmd = Consultas.dbCmdSelectEncargantesDocumentoSqlServer(m_iIdExpediente, m_iIdDocumento, False)
            dbcmd.Transaction = m_dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dsDatosCertEnVisado, "Encargantes")

            Return dsDatosCertEnVisado
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Builds the data table on a 20-column grid. Each label cell spans 6 columns and each value
    ''' cell 14, so every pair fills one row. Section titles span all 20 columns.
    ''' </summary>
    Private Function CrearTablaDatosRegistro() As PdfPTable
        Try
            Dim otabladatos As New PdfPTable(20)
            otabladatos.WidthPercentage = 100
            otabladatos.SpacingBefore = 30

            'Añado el título Datos del trabajo profesional.
            otabladatos.AddCell(Me.GetCelda("Datos do Traballo profesional:", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 20, 0, 0.5, 0.5, 0.5, 0, 2, 2, 0, 1))

            'Expediente
            otabladatos.AddCell(Me.GetCelda("•   Expediente:", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
            ' The expediente code and the document's id_doc are joined with a comma. For example,
            ' code 1234 and id_doc 5 print as 1234,5.
            otabladatos.AddCell(Me.GetCelda(m_dtExpediente.Rows(0).Item("expediente_codigo").ToString & "," & m_dtDocumento.Rows(0).Item("id_doc").ToString, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0, 2, 2, 0, 1))

            'Trabajo
            otabladatos.AddCell(Me.GetCelda("•   Traballo:", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
            otabladatos.AddCell(Me.GetCelda(m_dtExpediente.Rows(0).Item("titulo").ToString, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0, 2, 2, 0, 1))

            'Tipo de Documento con las modificaciones si las hubiese.
            otabladatos.AddCell(Me.GetCelda("•   Documento:", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))

            Dim sTextoDoc As String
            ' Two document rows are treated as two language versions, and the Nombre_Oficial of
            ' the row with Id_Idioma 2 is used. If no such row exists, Select returns an empty
            ' array and indexing it throws. Any other count uses the titulo of the first row.
            If m_dtDocumento.Rows.Count = 2 Then
                sTextoDoc = m_dtDocumento.Select("Id_Idioma = 2")(0).Item("Nombre_Oficial").ToString
            Else
                sTextoDoc = m_dtDocumento.Rows(0).Item("titulo").ToString
            End If
            ' A suffix is added only when Modificaciones is 1. Afectan_Edificacion or
            ' No_Afectan_Edificacion equal to 1 gives the modifications text. Otherwise
            ' Documentacion_Adicional equal to 1 gives the additional-documentation text. Any
            ' other combination also falls back to the modifications text.
            If Me.m_dtTiposModificaciones IsNot Nothing AndAlso m_dtTiposModificaciones.Rows.Count > 0 AndAlso m_dtTiposModificaciones.Rows(0).Item("Modificaciones") = 1 Then
                If m_dtTiposModificaciones.Rows(0).Item("Afectan_Edificacion") = 1 Or m_dtTiposModificaciones.Rows(0).Item("No_Afectan_Edificacion") = 1 Then
                    sTextoDoc = sTextoDoc & " (Modificacións sobre documentación visada)"
                ElseIf m_dtTiposModificaciones.Rows(0).Item("Documentacion_Adicional") = 1 Then
                    sTextoDoc = sTextoDoc & " (Documentación adicional)"
                Else
                    sTextoDoc = sTextoDoc & " (Modificacións sobre documentación visada)"
                End If
            End If

            ' The complementary title is appended after any suffix. For example, a title with the
            ' additional-documentation suffix and complementary title "Fase 2" ends with
            ' "(Documentación adicional) - Fase 2".
            If m_dtDocumento.Rows(0).Item("titulo_complementario").ToString <> "" Then
                sTextoDoc = sTextoDoc & " - " & m_dtDocumento.Rows(0).Item("titulo_complementario").ToString
            End If
            otabladatos.AddCell(Me.GetCelda(sTextoDoc, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0, 2, 2, 0, 1))

            'Direcciones
            Dim sDireccion As String
            ' Each address gets its own row. Only the first row carries the label, and later rows
            ' get an empty label cell so the address stays in the value column. With no addresses,
            ' no location row is written.
            For i As Integer = 0 To m_dtDirecciones.Rows.Count - 1

                If i = 0 Then
                    otabladatos.AddCell(Me.GetCelda("•   Localización:", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
                Else
                    otabladatos.AddCell(Me.GetCelda("", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
                End If

                ' The address is written as street, municipality and postal code, separated by
                ' spaces. The diligence puts the postal code before the municipality.
                sDireccion = m_dtDirecciones.Rows(i).Item("Calle").ToString
                sDireccion = sDireccion & " " & m_dtDirecciones.Rows(i).Item("Municipio").ToString
                sDireccion = sDireccion & " " & m_dtDirecciones.Rows(i).Item("Cp").ToString
                otabladatos.AddCell(Me.GetCelda(sDireccion, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0, 2, 2, 0, 1))
            Next

            'Referencia catastral.
            otabladatos.AddCell(Me.GetCelda("•   Ref. UTM/Catastral:", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
            ' The cadastral reference row is written with an empty value cell.
            otabladatos.AddCell(Me.GetCelda("", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0, 2, 2, 0, 1))

            'Añadir arquitecto/s.
            otabladatos.AddCell(Me.GetCelda("Arquitecto/a(s) participante(s):", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 20, 0, 0.5, 0.5, 0, 0, 2, 2, 1, 1))

            ' Participants with a porcentaje of 0 are skipped. The flag puts the label on the
            ' first printed participant rather than on row 0. For percentages 0, 50 and 50, the
            ' label appears on the second row.
            Dim bEsPrimerColegiado As Boolean = True
            For i As Integer = 0 To m_dtColegiados.Rows.Count - 1
                ' porcentaje is converted to text and then to Double with the current culture. An
                ' empty or null value makes CDbl throw.
                If CDbl(m_dtColegiados.Rows(i).Item("porcentaje").ToString) <> 0 Then
                    If bEsPrimerColegiado Then
                        otabladatos.AddCell(Me.GetCelda("•   Nome, nº e interv:", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
                        bEsPrimerColegiado = False
                    Else
                        otabladatos.AddCell(Me.GetCelda("", getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
                    End If

                    Dim sColegiado As String
                    ' The line reads as name, " - Col: " plus the current member number, " - "
                    ' plus the role, then the percentage with a % sign. For example: NAME - Col:
                    ' 123 - Director 50%.
                    sColegiado = m_dtColegiados.Rows(i).Item("nombre").ToString
                    sColegiado = sColegiado & " - Col: " & m_dtColegiados.Rows(i).Item("Id_Colegiado_Actual").ToString
                    sColegiado = sColegiado & " - " & m_dtColegiados.Rows(i).Item("funcion").ToString
                    sColegiado = sColegiado & " " & m_dtColegiados.Rows(i).Item("porcentaje").ToString & "%"
                    otabladatos.AddCell(Me.GetCelda(sColegiado, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0, 2, 2, 0, 1))
                End If

            Next
            'Añadir Encargantes.
            otabladatos.AddCell(Me.GetCelda("Encargante(s):", getFuente(eFuentes.Helvetica_Bold, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 20, 0, 0.5, 0.5, 0, 0, 2, 2, 1, 1))
            Dim sEncargante As String
            Dim sTexto As String
            ' Each commissioning party gets one row, with the tax id appended only when it is not
            ' empty. The last row passes different border and padding values so it closes the
            ' table. A single party gets both the label and the closing style. With no parties,
            ' the table ends at the Encargante(s) title.
            For i As Integer = 0 To m_dtEncargantes.Rows.Count - 1
                sEncargante = m_dtEncargantes.Rows(i).Item("Nombre").ToString
                If m_dtEncargantes.Rows(i).Item("Nif").ToString <> "" Then
                    sEncargante = sEncargante & " - " & m_dtEncargantes.Rows(i).Item("Nif").ToString
                End If
                If i = 0 Then
                    sTexto = "•   Nome:"
                Else
                    sTexto = ""
                End If

                If i = m_dtEncargantes.Rows.Count - 1 Then
                    otabladatos.AddCell(Me.GetCelda(sTexto, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0.5, 2, 26, 0, 6))
                    otabladatos.AddCell(Me.GetCelda(sEncargante, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0.5, 2, 2, 0, 6))
                Else
                    otabladatos.AddCell(Me.GetCelda(sTexto, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.negro), 6, 0, 0, 0.5, 0, 0, 2, 26, 0, 1))
                    otabladatos.AddCell(Me.GetCelda(sEncargante, getFuente(eFuentes.Helvetica, TAMAÑO_LETRA_REGISTRO, colorFuente.azulOscuro), 14, 0, 0.5, 0, 0, 0, 2, 2, 0, 1))
                End If
            Next
            Return otabladatos

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        End Try
    End Function
#End Region

#Region "Función de generación de la diligencia CFO"

    ''' <summary>
    ''' Función de generación de la diligencia CFO
    ''' </summary>
    Public Function GenerarDiligenciaCFO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Byte()
        ' These are declared before the Try so the Finally block can close the reader and the
        ' output stream on failure.
        Dim sRutaPlantillaPdfEstudios As String = ""
        Dim sDirectorioTemporal As String = ""
        Dim oPdfReader As iTextSharp.text.pdf.PdfReader = Nothing
        Dim fsSalida As IO.FileStream = Nothing
        Dim oPdfStamper As iTextSharp.text.pdf.PdfStamper
        Dim pdfFormFields As iTextSharp.text.pdf.AcroFields
        Dim dsDatos As DataSet

        Try
            Dim bytesPdf As Byte() = Nothing
            ' The template file name comes from the NombrePlantillaDiligencia app setting. Its
            ' folder comes from the RutaPlantillasXsl setting, resolved to an absolute path.
            Dim sNombreArchivoPlantilla As String = ConfigurationSettings.AppSettings("NombrePlantillaDiligencia")
            'Nombre de la plantilla que se usará
            sRutaPlantillaPdfEstudios = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaPlantillasXsl")
            sRutaPlantillaPdfEstudios = IO.Path.Combine(sRutaPlantillaPdfEstudios, sNombreArchivoPlantilla)

            dsDatos = New DataSet
            ' Data are loaded before the template is checked. A missing template then logs a
            ' message and returns Nothing instead of throwing.
            dsDatos = GetDatosDiligencia(iIdExpediente, iIdDocumento)
            If Not File.Exists(sRutaPlantillaPdfEstudios) Then
                Log.Server.LogServer.SaveErrorInLogFile("No existe la plantilla en " & sRutaPlantillaPdfEstudios)
                Return Nothing
            End If


            ' Directorio de salida del artefacto
            sDirectorioTemporal = Generic.ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            ' The output folder comes from the CompressionPath setting and is created on first
            ' use.
            If Not Directory.Exists(sDirectorioTemporal) Then Directory.CreateDirectory(sDirectorioTemporal)
            ' Every call writes, signs and deletes its own uniquely named
            ' file in this folder.
            sDirectorioTemporal = IO.Path.Combine(sDirectorioTemporal, "Diligencia" & Guid.NewGuid().ToString("N") & ".pdf")

            ' The reader opens the template, and the stamper writes a modified copy of it into the
            ' new output file.
            oPdfReader = New iTextSharp.text.pdf.PdfReader(sRutaPlantillaPdfEstudios)
            fsSalida = New IO.FileStream(sDirectorioTemporal, FileMode.Create)
            oPdfStamper = New iTextSharp.text.pdf.PdfStamper(oPdfReader, fsSalida)
            pdfFormFields = oPdfStamper.AcroFields

            ' Field names must match the template's full field paths exactly. iTextSharp's
            ' SetField returns False without throwing when a name is not found, so a mismatch
            ' leaves the field blank.
            pdfFormFields.SetField("topmostSubform[0].Page1[0].expediente_codigo[0]", CType(dsDatos.Tables("Expediente").Rows(0).Item("expediente_codigo"), String))
            pdfFormFields.SetField("topmostSubform[0].Page1[0].trabajo_descripcion[0]", CType(dsDatos.Tables("Expediente").Rows(0).Item("titulo"), String))

            Dim sDireccion As String
            ' Only the first address row is used, written as street, postal code and municipality.
            ' An empty Direcciones table makes Rows(0) throw.
            sDireccion = dsDatos.Tables("Direcciones").Rows(0).Item("Calle").ToString
            sDireccion = sDireccion & " " & dsDatos.Tables("Direcciones").Rows(0).Item("Cp").ToString
            sDireccion = sDireccion & " " & dsDatos.Tables("Direcciones").Rows(0).Item("Municipio").ToString
            pdfFormFields.SetField("topmostSubform[0].Page1[0].trabajo_emplazamiento[0]", sDireccion)


            Dim sOrden As String = ""
            ' Participants are joined as "Id_Colegiado - Nombre" separated by ", ". For example,
            ' two rows give "101 - NAME1, 202 - NAME2".
            For Each oRow As DataRow In dsDatos.Tables("Colegiados").Rows
                If sOrden <> "" Then sOrden &= ", "
                sOrden &= oRow("Id_Colegiado") & " - " & oRow("Nombre")
            Next

            pdfFormFields.SetField("topmostSubform[0].Page1[0].obra_director[0]", sOrden)
            ' The date field is today's date at generation, in the current culture's short format.
            pdfFormFields.SetField("topmostSubform[0].Page1[0].fecha[0]", Now.ToShortDateString)

            ' Flattening turns the filled fields into static page content, so the values can no
            ' longer be edited as a form. It must be set before the stamper closes.
            oPdfStamper.FormFlattening = True
            ' Closing the stamper writes the file; the served iTextSharp leaves its stream open,
            ' so the stream is closed too. This must happen before the signing service opens it.
            oPdfStamper.Close()
            fsSalida.Close()
            ' The reader is set to Nothing after closing, so the Finally block skips it on the
            ' normal path.
            oPdfReader.Close()
            oPdfReader = Nothing


            'Firmar la Diligencia
            Dim objService As New TortafenWSEstampadorSelloNuevo.Service
            ' The diligence is signed in place, with different flag values from the certificate
            ' call. The method reads its result from the same path.
            objService.FirmarArchivo(sDirectorioTemporal, "", "", "", False, True, False, True, -1, True)

            'Tenemos que controlar que se ponga el sello
            bytesPdf = GetBytesFromPdf(sDirectorioTemporal)
            ' The file is deleted only when bytes were read. If no file exists at the path,
            ' GetBytesFromPdf returns Nothing and the method returns Nothing.
            If bytesPdf IsNot Nothing Then File.Delete(sDirectorioTemporal)

            Return bytesPdf
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException()
        Finally
            dsDatos = Nothing
            If fsSalida IsNot Nothing Then fsSalida.Close()
            If oPdfReader IsNot Nothing Then oPdfReader.Close()
        End Try

    End Function

    'Devuelve la cadena de bytes que contiene un archivo pdf (tipo file) contenido en una ruta determinada
    Public Function GetBytesFromPdf(ByVal sRutaArchivo As String) As Byte()
        ' Reads the whole file at the path into an array sized from its length, and returns
        ' Nothing when the file does not exist. The file is not deleted here; callers decide
        ' whether to remove it.
        Try
            If File.Exists(sRutaArchivo) Then
                ' FileMode.Open fails if the file disappears between the existence check and this
                ' call; the generic catch then logs and rethrows the error.
                Dim fs As FileStream = New FileStream(sRutaArchivo, FileMode.Open)
                Dim c(fs.Length - 1) As Byte
                fs.Read(c, 0, fs.Length)
                fs.Close()
                Return c
            End If
            Return Nothing
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function
#End Region

End Class
