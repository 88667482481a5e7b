' Registers incoming authenticated copies and exposes the web operations on works and commissions.
' For copies, RegistrarNuevasCopiasAutenticadas pairs each PDF in the input folder with a single
' matching XML, inserts and validates one record per metadata element, and moves both files to the
' read folder. RenombrarInsertarAchivoCopiaAutenticada later renames a PDF there and attaches it
' to a document according to its tipo. The WebCe methods build a result DataSet plus a
' MensajesProcesado table and run checks before writing. Each later step runs only while the flag
' they pass around is still False, and the message table is added to the result in Finally.
Imports SolteVan.Constantes
Imports SolteVan.ComponentesDeServidor.Repository
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.Xml
Imports Generic.ServiceComponents
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Constantes
Imports itextsharp.text
Imports ZipForge
Imports System.IO
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Configuration
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Resources
Imports Generic.Reports
Imports SolteVan.ComponentesDeServidor.Legalizaciones
Imports Generic.Databases

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

    ''' <summary>
    ''' Renames the copy's file through RenombrarAchivoCopiaAutenticada, then attaches it to
    ''' document iIdDocumento in one of two ways. For LI and LO it inserts the file into a
    ''' work-structure folder, and for RA and CP it reads the bytes and associates them without a
    ''' category. Exceptions are caught here and not passed on or logged, so the caller gets no
    ''' signal when nothing was attached.
    ''' </summary>
    Public Sub RenombrarInsertarAchivoCopiaAutenticada(ByVal drowExpedienteCopia As DataRow, ByVal iIdDocumento As Integer, ByVal sEntrega As String, ByVal oAuditValues() As Object)
        Dim sNombreArchivoCopiaAutenticada As String
        Dim sNombreArchivoCopiaAutenticadaDestino As String
        Dim sDirectorioCopias As String

        Dim obrDocumento As New Documento()
        Dim objEstructuraDocumental As New EstructuraDocumental
        Dim obrTiposTablasTipos As New TablasTipos


        Try

            ' Files are read from the read-PDFs folder, which is where
            ' RegistrarNuevasCopiasAutenticadas moves each PDF once its record has been inserted.
            sDirectorioCopias = ConfigurationSettings.AppSettings("CopiaAutenticadaPdfsLeidosPath")
            ' The returned name, Tipo_expediente_codigo_id.pdf, is what locates the source file
            ' below and what ends the destination path, so the rename has to run first.
            sNombreArchivoCopiaAutenticada = RenombrarAchivoCopiaAutenticada(drowExpedienteCopia, iIdDocumento)

            ' The tipo column is matched case-insensitively against the enum member names. A tipo
            ' outside LI, LO, RA and CP falls through with no action.
            Select Case drowExpedienteCopia("tipo").ToString.ToLower
                Case Constantes.CopiaAutenticadaTipos.LI.ToString.ToLower
                    ' The destination is built from the expediente code, the document id, the
                    ' delivery and the names stored for Tipos_Documentacion ids 284 and 221. For
                    ' example, code E1, document 5 and delivery 1 give E1\5\1\<name 284>\<name
                    ' 221>\LI_E1_5.pdf.
                    sNombreArchivoCopiaAutenticadaDestino = drowExpedienteCopia("expediente_codigo") & "\" & iIdDocumento.ToString & "\" & sEntrega & "\" & obrTiposTablasTipos.DameNombreEnTablaDeIdioma("Tipos_Documentacion", 284, 2)
                    sNombreArchivoCopiaAutenticadaDestino = sNombreArchivoCopiaAutenticadaDestino & "\" & obrTiposTablasTipos.DameNombreEnTablaDeIdioma("Tipos_Documentacion", 221, 2) & "\" & sNombreArchivoCopiaAutenticada
                    ' The folder id is looked up with the same type 221 used in the path, so the
                    ' stored path and the target folder agree.
                    objEstructuraDocumental.InsertarArchivoDesdeOrigen(drowExpedienteCopia("id_expediente"), iIdDocumento, objEstructuraDocumental.BuscarIdDeTipoCarpetaEnEstructuraDeTrabajo(Nothing, drowExpedienteCopia("id_expediente"), iIdDocumento, 221), sNombreArchivoCopiaAutenticada, sNombreArchivoCopiaAutenticadaDestino, System.IO.Path.Combine(sDirectorioCopias, sNombreArchivoCopiaAutenticada), oAuditValues)

                ' LO differs from LI only in using Tipos_Documentacion id 220 for both the path
                ' segment and the folder lookup.
                Case Constantes.CopiaAutenticadaTipos.LO.ToString.ToLower
                    sNombreArchivoCopiaAutenticadaDestino = drowExpedienteCopia("expediente_codigo") & "\" & iIdDocumento.ToString & "\" & sEntrega & "\" & obrTiposTablasTipos.DameNombreEnTablaDeIdioma("Tipos_Documentacion", 284, 2)
                    sNombreArchivoCopiaAutenticadaDestino = sNombreArchivoCopiaAutenticadaDestino & "\" & obrTiposTablasTipos.DameNombreEnTablaDeIdioma("Tipos_Documentacion", 220, 2) & "\" & sNombreArchivoCopiaAutenticada
                    objEstructuraDocumental.InsertarArchivoDesdeOrigen(drowExpedienteCopia("id_expediente"), iIdDocumento, objEstructuraDocumental.BuscarIdDeTipoCarpetaEnEstructuraDeTrabajo(Nothing, drowExpedienteCopia("id_expediente"), iIdDocumento, 220), sNombreArchivoCopiaAutenticada, sNombreArchivoCopiaAutenticadaDestino, System.IO.Path.Combine(sDirectorioCopias, sNombreArchivoCopiaAutenticada), oAuditValues)

                ' RA and CP take the same path: the PDF bytes are loaded from the read folder and
                ' attached with _Sin_categoria. The first audit value is used as the user, so
                ' oAuditValues needs at least one element.
                Case Constantes.CopiaAutenticadaTipos.RA.ToString.ToLower
                    Dim barrCopiaAutenticya() As Byte
                    barrCopiaAutenticya = objEstructuraDocumental.GetBytesFileAlmacenArchivos(System.IO.Path.Combine(sDirectorioCopias, sNombreArchivoCopiaAutenticada))
                    obrDocumento.AsociarArchivoCategoria(Nothing, drowExpedienteCopia("id_expediente"), iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos._Sin_categoria, 1, barrCopiaAutenticya, sNombreArchivoCopiaAutenticada, oAuditValues(0), 0, 0)

                Case Constantes.CopiaAutenticadaTipos.CP.ToString.ToLower
                    Dim barrCopiaAutenticya() As Byte
                    barrCopiaAutenticya = objEstructuraDocumental.GetBytesFileAlmacenArchivos(System.IO.Path.Combine(sDirectorioCopias, sNombreArchivoCopiaAutenticada))
                    obrDocumento.AsociarArchivoCategoria(Nothing, drowExpedienteCopia("id_expediente"), iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos._Sin_categoria, 1, barrCopiaAutenticya, sNombreArchivoCopiaAutenticada, oAuditValues(0), 0, 0)

            End Select

        Catch ex As Exception
            ' Cleanup happens only on the failure path, and the exception is not rethrown.
            obrDocumento = Nothing
            objEstructuraDocumental = Nothing
            obrTiposTablasTipos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds the new name as Tipo_expediente_codigo_idDocumento.pdf, for example LI_E1_5.pdf. It
    ''' then renames the pre-processing entry identified by the row's id_copia and current nombre,
    ''' using the fixed audit user "sa". Failures are logged and surfaced as LogSavedException.
    ''' </summary>
    Public Function RenombrarAchivoCopiaAutenticada(ByVal drowExpediente As System.Data.DataRow, ByVal iIdDocumento As Integer) As String
        Dim obrDocumento As New Documento()

        Try
            Dim sDirectorioCopias As String
            Dim sNombreArchivoCopiaAutenticada As String

            sDirectorioCopias = ConfigurationSettings.AppSettings("CopiaAutenticadaPdfsLeidosPath")
            sNombreArchivoCopiaAutenticada = drowExpediente("Tipo") & "_" & drowExpediente("expediente_codigo") & "_" & iIdDocumento.ToString() & ".pdf"

            obrDocumento.CambiarNombreArchivoEnPreProcesamiento(Nothing, drowExpediente("id_copia"), drowExpediente("nombre"), sNombreArchivoCopiaAutenticada, New Object() {"sa"})

            Return sNombreArchivoCopiaAutenticada

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Scans the input folder for PDFs and finds each one's XML through a 37-character key taken
    ''' from the PDF name. Every MetadatosComplementarios element in that XML is inserted and, on
    ''' success, validated. Files that are skipped or fail remain in place, so a later run tries
    ''' them again.
    ''' </summary>
    Public Sub RegistrarNuevasCopiasAutenticadas()
        Dim oExpediente As Expediente

        Try
            Dim sDirectorioCopias As String
            Dim sDirectorioCopiasLeidas As String
            Dim sFiles() As String


            sDirectorioCopias = ConfigurationSettings.AppSettings("CopiaAutenticadaPath")
            sDirectorioCopiasLeidas = ConfigurationSettings.AppSettings("CopiaAutenticadaPdfsLeidosPath")

            ' Only .pdf files directly in the folder are taken, not those in subfolders.
            sFiles = Directory.GetFiles(sDirectorioCopias, "*.pdf")

            ' The array to walk is fixed when the loop starts, so reusing sFiles for the XML
            ' lookup inside the loop does not change which PDFs are visited.
            For Each sNombreArchivo As String In sFiles
                Try

                    Dim sFileXmlSinPath As String = ""
                    Dim sFileXmlConPath As String = "" : Dim oCopiaAutenticadaXml As XmlDocument : Dim sDataXml As String
                    Dim oNode As XmlElement
                    Dim userID As String
                    Dim CodigoExpediente As String = "" : Dim EnTaTt As String : Dim TipoCopiaAutenticada As String
                    Dim ColegiadoAut As String = "" : Dim ScanDeviceSerialNumber As String
                    Dim iResult As Integer
                    Dim dFechaCA As DateTime

                    sFileXmlSinPath = IOUtils.GetFileNameFromPath(sNombreArchivo)

                    ' A PDF is skipped unless its name contains an underscore and is longer than
                    ' 37 characters.
                    If Not (Not sFileXmlSinPath.IndexOf("_") = -1 And sFileXmlSinPath.Length > 37) Then Continue For
                    ' The key runs 37 characters starting at the first underscore, underscore
                    ' included. If fewer than 37 characters follow that position, Substring
                    ' throws, and the per-file handler skips the file without logging.
                    sFileXmlSinPath = sFileXmlSinPath.Substring(sFileXmlSinPath.IndexOf("_"), 37)

                    ' The XML is any .xml in the same folder whose name contains the key.
                    sFiles = Directory.GetFiles(sDirectorioCopias, "*" & sFileXmlSinPath & "*.xml")

                    ' Exactly one XML must match. With none or several, the path stays empty,
                    ' File.Exists returns False and the PDF waits for a later run.
                    If sFiles.Length = 1 Then sFileXmlConPath = sFiles(0)

                    If File.Exists(sFileXmlConPath) Then

                        'aqui se lee el xml y se insertan o actualizan los datos

                        oCopiaAutenticadaXml = New XmlDocument()
                        ' Without a resolver, external DTDs and entities in the XML are not
                        ' fetched while loading.
                        oCopiaAutenticadaXml.XmlResolver = Nothing

                        Try
                            sDataXml = IOUtils.sStringFromFile(sFileXmlConPath)
                            oCopiaAutenticadaXml.LoadXml(sDataXml)

                            ' One insert runs per MetadatosComplementarios element. The optional
                            ' fields are declared outside this loop and are only overwritten when
                            ' present, so an element that lacks a tag keeps the value read from a
                            ' previous element.
                            For Each oNode In oCopiaAutenticadaXml.GetElementsByTagName("MetadatosComplementarios")
                                ' userID is required. Without it, Item(0) is Nothing and reading
                                ' InnerText throws, which is logged below and leaves the files in
                                ' place.
                                userID = oNode.GetElementsByTagName("userID").Item(0).InnerText
                                ' GetElementsByTagName returns an empty list rather than Nothing,
                                ' so the Count test is what decides whether the field is read.
                                If oNode.GetElementsByTagName("codigo_expediente") IsNot Nothing AndAlso oNode.GetElementsByTagName("codigo_expediente").Count > 0 Then CodigoExpediente = oNode.GetElementsByTagName("codigo_expediente").Item(0).InnerText
                                If oNode.GetElementsByTagName("tramite.en_ta_tt") IsNot Nothing AndAlso oNode.GetElementsByTagName("tramite.en_ta_tt").Count > 0 Then EnTaTt = oNode.GetElementsByTagName("tramite.en_ta_tt").Item(0).InnerText
                                If oNode.GetElementsByTagName("tipo.lo_li_ra_cp") IsNot Nothing AndAlso oNode.GetElementsByTagName("tipo.lo_li_ra_cp").Count > 0 Then TipoCopiaAutenticada = oNode.GetElementsByTagName("tipo.lo_li_ra_cp").Item(0).InnerText
                                If oNode.GetElementsByTagName("colexiado") IsNot Nothing AndAlso oNode.GetElementsByTagName("colexiado").Count > 0 Then ColegiadoAut = oNode.GetElementsByTagName("colexiado").Item(0).InnerText
                                If oNode.GetElementsByTagName("scanDeviceSerialNumber") IsNot Nothing AndAlso oNode.GetElementsByTagName("scanDeviceSerialNumber").Count > 0 Then ScanDeviceSerialNumber = oNode.GetElementsByTagName("scanDeviceSerialNumber").Item(0).InnerText

                                oExpediente = New Expediente()
                                iResult = 0

                                ' The same processing timestamp is passed to both the insert and
                                ' the validation.
                                dFechaCA = Now
                                ComprobarValores(TipoCopiaAutenticada, EnTaTt)

                                ' The record stores the PDF file name and a hash of the raw XML
                                ' text. A positive result is taken as the new record's id and is
                                ' passed on to validation.
                                iResult = InsertarDocumentacionCopiaAutenticada(Nothing, TipoCopiaAutenticada, EnTaTt, CodigoExpediente, ColegiadoAut, IOUtils.GetFileNameFromPath(sNombreArchivo), userID, Generic.ServiceComponents.Utilities.GeneraHash(sDataXml), False, dFechaCA, Nothing, Nothing, New Number(Nothing), ScanDeviceSerialNumber, Nothing, New Object() {"sa"})

                                If iResult > 0 Then
                                    ' Validation and the file move happen only after a successful
                                    ' insert. Otherwise both files stay in the input folder.
                                    ValidarDocumentacionCopiaAutenticada(Nothing, iResult, TipoCopiaAutenticada, EnTaTt, CodigoExpediente, ColegiadoAut, dFechaCA, New Object() {"sa"})

                                    Try
                                        ' The PDF goes to the read folder, where
                                        ' RenombrarInsertarAchivoCopiaAutenticada looks for it,
                                        ' and the XML goes to its fuentes_xml_leidos subfolder.
                                        File.Move(sNombreArchivo, System.IO.Path.Combine(sDirectorioCopiasLeidas, IOUtils.GetFileNameFromPath(sNombreArchivo)))
                                        File.Move(sFileXmlConPath, System.IO.Path.Combine(sDirectorioCopiasLeidas + "\fuentes_xml_leidos", IOUtils.GetFileNameFromPath(sFileXmlConPath)))
                                    Catch exMove As Exception

                                        Try
                                            ' If the move fails, the files are copied instead. The
                                            ' PDF copy overwrites an existing file, while the XML
                                            ' copy throws if the target already exists.
                                            File.Copy(sNombreArchivo, System.IO.Path.Combine(sDirectorioCopiasLeidas, IOUtils.GetFileNameFromPath(sNombreArchivo)), True)
                                            File.Copy(sFileXmlConPath, System.IO.Path.Combine(sDirectorioCopiasLeidas + "\fuentes_xml_leidos", IOUtils.GetFileNameFromPath(sFileXmlConPath)))
                                        Catch exCopy As Exception

                                            Try
                                                ' As a last resort the source files are deleted so
                                                ' the next scan does not pick them up again. Errors
                                                ' at this stage are ignored.
                                                File.Delete(sNombreArchivo)
                                                File.Delete(sFileXmlConPath)
                                            Catch exDel As Exception
                                            End Try
                                        End Try
                                    End Try

                                End If

                            Next

                        Catch ex As Exception
                            ' Read, parse, insert or validation errors are logged per file, and
                            ' the loop continues with the next PDF.
                            LogServer.SaveErrorInLogFile(ex)
                        End Try

                    End If

                Catch exFile As Exception
                End Try
                oExpediente = Nothing

            Next

        Catch ex As Exception
            ' Only failures outside the per-file handling reach this point, such as a missing
            ' folder setting or directory. They are logged and rethrown as LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            oExpediente = Nothing
        End Try

    End Sub


    ''' Resumen:
    ''' Devuelve los trabajos más recientes de un colegiado junto con sus estados y acciones
    Public Function WebCeGetTrabajosRecientes(ByVal iNumertoTrabajosRecientes As Integer, iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal iPag As Integer, ByVal iTam As Integer) As DataSet
        ' Loads the language resources, fetches page iPag of size iTam from the structure layer,
        ' and maps states in place on the Trabajos table. It then adds a copy of the actions table
        ' built from it.
        Dim dSet As New DataSet
        Dim dtableMensajesProcesado As New DataTable
        Dim objEstructuraDocumental As New EstructuraDocumental
        Dim obrTiposTablasTipos As New TablasTipos
        Dim obrArquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Try

            CargarRecursosEnIdioma(iIdioma)

            dtableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()

            dSet = objEstructuraDocumental.DameDocumentosRecientesParaInicioWebCe(iNumertoTrabajosRecientes, iIdEntidadPropietario, iPag, iTam)

            WebCeMapearEstadosTrabajo(dSet.Tables("Trabajos"), iIdioma)
            dSet.Tables.Add(WebCeMapearAccionesTrabajo(dSet.Tables("Trabajos"), 2).Copy)
            ' These internal columns are removed after both mappers have run, so the returned
            ' Trabajos table does not carry them.
            dSet.Tables("Trabajos").Columns.Remove("id_estado_interno")
            dSet.Tables("Trabajos").Columns.Remove("presentado")
            dSet.Tables("Trabajos").Columns.Remove("en_revision")
        Catch ex As Generic.Log.LogSavedException
            WebCeMensajesProcesadoError(dtableMensajesProcesado, ex.Message)
            ' A LogSavedException is passed on unchanged because it was already logged. Any other
            ' exception is logged first and then wrapped.
            Throw ex
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' The message table is appended even on failure, but because the exception is
            ' rethrown, the caller only receives it on success.
            dSet.Tables.Add(dtableMensajesProcesado.Copy)
            obrTiposTablasTipos = Nothing
            objEstructuraDocumental = Nothing
            obrArquitecto = Nothing
        End Try


        Return dSet

    End Function

    ''' Resumen:
    ''' Inserta simultáneamente una Encomienda y sus trabajos
    Public Function WebCeInsertEncomendaYTrabajos(ByVal iIdExpediente As Integer, ByVal dtFechaEntrada As Date, ByVal IdTipoGrupoObra As Integer, ByVal IdTipoTramiteMunicipal As Integer, ByVal IdTipoFase As Integer, ByVal IdTipoTramite As Byte, ByVal iIdTipoTrabajo As Integer, ByVal sObservaciones As String, ByVal EsNuevo As Byte, ByVal EsCorreccionBasica As Byte, ByVal EsCorreccionSustancial As Byte, ByVal EsRequeridoAdministracion As Byte, ByVal iEnvioAdministracion As Byte, dTableColegiados As DataTable, dTablePromotores As DataTable, dTableProfesionales As DataTable, ByVal dTableTrabajos As DataTable, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, ByVal sUsuario As String) As DataSet
        ' Loads the current commission, checks the commission and then each requested work, and
        ' asks whether the commission may be modified. After that it creates or modifies the
        ' commission and inserts its works. Until the alta call, a True bEncomendaModificada means
        ' a check failed and stops every later step; from that call on it holds the call's result,
        ' and True means the works get inserted.
        Dim dSetResult As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bEncomendaModificada As Boolean
        Dim bTrabajoAdministrativoExistente As Boolean
        Dim obrExepediente As New Expediente
        Dim obrArquitecto As New Arquitecto

        Dim dSet As DataSet
        Dim dRow As DataRow
        Dim iIdColegiadoActual As Integer
        Dim sEstadoEncomenda As String = ""

        Try

            dTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()
            dSet = obrExepediente.WebCeGetInfoEncomenda(iIdExpediente, iIdEntidadPropietario, iIdioma, bIgnorarObservaciones, sUsuario)
            ' The filter is idtipo=<ERROR value>. Any error row already in the loaded info
            ' replaces the message table with those messages and stops processing.
            If dSet.Tables("MensajesProcesado").Select("idtipo=" & CStr(TiposProcesadoMensajes.ERROR)).Length > 0 Then dTableMensajesProcesado = dSet.Tables("MensajesProcesado").Copy : bEncomendaModificada = True
            iIdColegiadoActual = obrArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadPropietario)
            ' The logged-in entity's colegiado must be listed in dTableColegiados. For id 123, the
            ' filter id_colegiado=123 finding no row adds the error "Col. 123 debe figurar en"
            ' followed by the localized TextTrabajo.
            If dTableColegiados.Select("id_colegiado=" & iIdColegiadoActual.ToString()).Length = 0 Then WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ERROR, "Col. " & iIdColegiadoActual.ToString() & " debe figurar en " & ResourcesPool.GetStringServidor("TextTrabajo", iIdioma)) : bEncomendaModificada = True

            If Not bEncomendaModificada Then
                ' The commission itself is checked as a work of type
                ' ID_TIPO_DOCUMENTO_COMUNICACION_ENCOMENDA, with the colegiados, promotores and
                ' profesionales tables. Each requested work is checked afterwards, without those
                ' tables.
                WebCeComprobacionesCompletasInsertTrabajo(dTableMensajesProcesado, bEncomendaModificada, bTrabajoAdministrativoExistente, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, dtFechaEntrada, IdTipoGrupoObra, IdTipoTramiteMunicipal, IdTipoFase, IdTipoTramite, ComponentesDeServidor.Constantes.ID_TIPO_DOCUMENTO_COMUNICACION_ENCOMENDA, dTableColegiados, dTablePromotores, dTableProfesionales)
            End If

            If Not bEncomendaModificada Then
                For Each dRow In dTableTrabajos.Rows
                    WebCeComprobacionesCompletasInsertTrabajo(dTableMensajesProcesado, bEncomendaModificada, bTrabajoAdministrativoExistente, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente, dtFechaEntrada, IdTipoGrupoObra, IdTipoTramiteMunicipal, dRow("id_tipo_fase"), dRow("id_tipo_tramite"), dRow("id_tipo_trabajo"), Nothing, Nothing, Nothing)
                Next
            End If


            '*************************************** ¿se puede modificar la encomenda?
            If Not bEncomendaModificada Then
                ' The returned state string matters again only when a check fails, in the "30"
                ' branch below.
                sEstadoEncomenda = WebCeComprobacionesModificacionEncomenda(dTableMensajesProcesado, bEncomendaModificada, bIgnorarObservaciones, iIdExpediente, dSet, IdTipoGrupoObra, IdTipoTramiteMunicipal, dTableColegiados, dTablePromotores, dTableTrabajos, iIdioma, iIdEntidadPropietario)
            End If


            '*************************************** Cargamos la Encomienda
            If Not bEncomendaModificada Then
                bEncomendaModificada = WebCeOperacionesAltaModificacionEncomenda(dTableMensajesProcesado, iIdExpediente, dtFechaEntrada, IdTipoGrupoObra, IdTipoTramiteMunicipal, IdTipoFase, IdTipoTramite, ComponentesDeServidor.Constantes.ID_TIPO_DOCUMENTO_COMUNICACION_ENCOMENDA, iEnvioAdministracion, dTableColegiados, dTablePromotores, dTableProfesionales, sEstadoEncomenda, dSet, iIdioma, iIdEntidadPropietario, sUsuario)
                '********* Va a haber Enter de Expediente y ni Duplicarse ni Cancelarse
                If bEncomendaModificada Then

                    For Each dRow In dTableTrabajos.Rows
                        ' Rows whose work type is the commission type are skipped, because the
                        ' commission was just created or modified by the alta call.
                        If Not dRow("id_tipo_trabajo") = ComponentesDeServidor.Constantes.ID_TIPO_DOCUMENTO_COMUNICACION_ENCOMENDA Then
                            ' dSet is overwritten by each insert and only its MensajesProcesado
                            ' rows are kept. The commission info is reloaded afterwards.
                            dSet = WebCeInsertTrabajo(iIdExpediente, dtFechaEntrada, IdTipoGrupoObra, IdTipoTramiteMunicipal, dRow("id_tipo_fase"), dRow("id_tipo_tramite"), dRow("id_tipo_trabajo"), Nothing, dRow("Es_Trabajo_Nuevo"), dRow("Es_Trabajo_Modificado_Correcion_Basica"), dRow("Es_Trabajo_Modificado_Sustancial"), dRow("Es_Trabajo_Modificado_Requerido_Administracion"), dRow("Envio_Administracion"), dTableColegiados, dTablePromotores, dTableProfesionales, iIdEntidadPropietario, iIdioma, bIgnorarObservaciones, sUsuario)
                            'En este punto la tabla "trabajos" sobra por implementación
                            If Not dSet.Tables("trabajos") Is Nothing Then
                            End If
                            'No hay manera de que nos llegue
                            Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dTableMensajesProcesado, dSet.Tables("MensajesProcesado"))
                        End If
                    Next
                End If

                ' The reload happens after the inserts, so the four returned tables reflect the
                ' new works.
                dSet = obrExepediente.WebCeGetInfoEncomenda(iIdExpediente, iIdEntidadPropietario, iIdioma, bIgnorarObservaciones, sUsuario)
                dSetResult.Tables.Add(dSet.Tables("EncomendaActual").Copy)
                dSetResult.Tables.Add(dSet.Tables("colegiados").Copy)
                dSetResult.Tables.Add(dSet.Tables("promotores").Copy)
                dSetResult.Tables.Add(dSet.Tables("TrabajosenEncomendaActual").Copy)

            Else
                ' This branch runs only when a check stopped processing. Because sEstadoEncomenda
                ' is set only by the modification check, the "30" case applies only when that
                ' check itself stopped it. The info DataSet loaded at the start is passed in.
                If sEstadoEncomenda = "30" Then
                    WebCeOperacionesAltaModificacionEncomenda(dTableMensajesProcesado, iIdExpediente, dtFechaEntrada, IdTipoGrupoObra, IdTipoTramiteMunicipal, IdTipoFase, IdTipoTramite, ComponentesDeServidor.Constantes.ID_TIPO_DOCUMENTO_COMUNICACION_ENCOMENDA, iEnvioAdministracion, dTableColegiados, dTablePromotores, dTableProfesionales, sEstadoEncomenda, dSet, iIdioma, iIdEntidadPropietario, sUsuario)
                End If

            End If


        Catch ex As Generic.Log.LogSavedException
            ' Exceptions are never rethrown. An already-logged one adds its message to the table,
            ' while any other one is only logged. Either way the caller gets a DataSet with the
            ' message table added in Finally.
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
        Finally
            obrArquitecto = Nothing
            obrExepediente = Nothing
            dSetResult.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return dSetResult
    End Function



    '''*******************************************************************************
    ''' Resumen:
    ''' Añade trabajos a una encomienda ya existente
    ''' 
    ''' Retorna:
    ''' DataSet con los trabajos insertados y los mensajes del procesado
    ''' Parametros: 
    ''' - iIdExpediente: Identificador del expediente
    ''' - dTableTrabajos: trabajos a insertar
    ''' - bIgnorarObservaciones 
    ''' - sUsuario
    Public Function WebCeInsertTrabajos(ByVal iIdExpediente As Integer, ByVal dTableTrabajos As DataTable, ByVal bIgnorarObservaciones As Boolean, ByVal IdIdioma As Byte, ByVal iIdEntidadPropietario As Integer, ByVal sUsuario As String) As DataSet
        ' Adds works to an existing commission in two passes. First every row is checked using the
        ' current time and no obra or municipal types. Then every row except type 219 is inserted,
        ' with the new works gathered into one trabajos table.
        Dim dSetResult As New DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bEncomendaModificada As Boolean
        Dim dSet As DataSet
        Dim dRow As DataRow
        Dim iCount As Byte

        Try
            dTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()

            '***************************************¿se puede insertar el trabajo?
            If Not bEncomendaModificada Then
                For Each dRow In dTableTrabajos.Rows
                    ' The existing-administrative-work flag is reset for each row, so one row's
                    ' result does not carry over to the next check.
                    Dim bTrabajoAdministrativoExistente As Boolean = False
                    WebCeComprobacionesCompletasInsertTrabajo(dTableMensajesProcesado, bEncomendaModificada, bTrabajoAdministrativoExistente, bIgnorarObservaciones, IdIdioma, iIdEntidadPropietario, iIdExpediente, Now, Nothing, Nothing, dRow("id_tipo_fase"), dRow("id_tipo_tramite"), dRow("id_tipo_trabajo"), Nothing, Nothing, Nothing)
                Next
            End If

            If Not bEncomendaModificada Then
                For Each dRow In dTableTrabajos.Rows
                    ' Rows with id_tipo_trabajo 219 go through the checks above but are never
                    ' inserted.
                    If Not dRow("id_tipo_trabajo") = 219 Then
                        dSet = WebCeInsertTrabajo(iIdExpediente, Nothing, Nothing, Nothing, dRow("id_tipo_fase"), dRow("id_tipo_tramite"), dRow("id_tipo_trabajo"), Nothing, dRow("Es_Trabajo_Nuevo"), dRow("Es_Trabajo_Modificado_Correcion_Basica"), dRow("Es_Trabajo_Modificado_Sustancial"), dRow("Es_Trabajo_Modificado_Requerido_Administracion"), dRow("Envio_Administracion"), Nothing, Nothing, Nothing, iIdEntidadPropietario, IdIdioma, bIgnorarObservaciones, sUsuario)
                        ' iCount is a Byte, so a 256th insert overflows. The overflow is logged by
                        ' the generic handler and the works inserted so far are not returned.
                        iCount += 1
                        'Recuperamos el trabajo recién insertado y lo insertamos en el DataGridTrabajos
                        If Not dSet.Tables("trabajos") Is Nothing Then
                            ' The first insert's trabajos table becomes the result table, and
                            ' later inserts append their rows to it.
                            If iCount = 1 Then
                                dSetResult.Tables.Add(dSet.Tables("trabajos").Copy)
                            Else
                                Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dSetResult.Tables("trabajos"), dSet.Tables("trabajos"))
                            End If
                        End If
                        'No hay manera de que nos llegue
                        Generic.ServiceComponents.Utilities.AppendRowsToDataTable(dTableMensajesProcesado, dSet.Tables("MensajesProcesado"))
                    End If
                Next
            End If
        Catch ex As Generic.Log.LogSavedException
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
        Finally
            dSetResult.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return dSetResult
    End Function


    ''' <summary>
    ''' Runs two checks in order, selection and then whether the work has already been processed,
    ''' each only if the previous one passed. It then saves the observations and
    ''' administration-dispatch value with sUsuario as audit, and loads the work's data into the
    ''' result. Exceptions are not rethrown, and the message table is always added last.
    ''' </summary>
    Public Function WebCeUpdateTrabajoDatosEstudio(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal sObservaciones As String, ByVal iEnvioAdministracion As Byte, ByVal iIdEntidadPropietario As Integer, IdIdioma As Byte, bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        Dim dTableMensajesProcesado As New DataTable
        Dim bTrabajoModificado As Boolean
        Dim dSetResult As New DataSet
        Try
            CargarRecursosEnIdioma(IdIdioma)
            dTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()
            WebCeComprobacionesSelectTrabajo(dTableMensajesProcesado, bTrabajoModificado, True, IdIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)

            If Not bTrabajoModificado Then
                WebCeComprobacionesTrabajoTramitado(dTableMensajesProcesado, bTrabajoModificado, True, IdIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            End If

            If Not bTrabajoModificado Then
                WebCeActualizarTrabajoDatosEstudio(iIdExpediente, iIdTrabajo, sObservaciones, iEnvioAdministracion, IdIdioma, iIdEntidadPropietario, New Object() {sUsuario})
                WebCeDatosTrabajo(iIdExpediente, iIdTrabajo, IdIdioma, iIdEntidadPropietario, dSetResult, False, False, False)
            End If

        Catch ex As Generic.Log.LogSavedException
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
        Finally
            dSetResult.Tables.Add(dTableMensajesProcesado.Copy)
        End Try

        Return dSetResult
    End Function


End Class
