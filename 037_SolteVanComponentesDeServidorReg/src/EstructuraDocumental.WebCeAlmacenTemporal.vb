' Moves files between a case's temporary store on disk and the folders of its document structure,
' and between those folders. Each public method builds a messages table, runs validation checks
' that share a bError flag so later steps are skipped once a check fails, and only then reads,
' inserts, copies or deletes files. On success it rebuilds a DataSet of folders and files for
' display, and the messages table is always appended in Finally. DameRutaArchivoAlmacenTemporal
' keeps every temporary-store path inside the case's folder. Any non-logged exception is logged
' and rethrown as LogSavedException, so callers see only that type.
#Region "Imports"

Imports System
Imports System.Collections.Generic
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Log.Server
Imports System.Net.Mail
Imports System.IO
Imports Generic.Log
Imports Generic.Resources
Imports Generic
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Databases

#End Region

''' <summary>
''' Componente para la Gestión de Estructura Documental
''' </summary>
Partial Public Class EstructuraDocumental
    Inherits System.MarshalByRefObject

    ''' <summary>
    ''' Asocia un archivo del almacén temporal del expediente a una carpeta de la estructura documental.
    ''' </summary>
    Public Function WebCeAsociarArchivoAlmacenTemporalACarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, ByVal sNombreArchivo As String, ByVal iIdEstructuraPadreMostrarArchivos As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim bytesArchivo As Byte() = Nothing
        Dim iIdArchivo As Integer
        Dim dsCarpetas As DataSet
        Try
            ' Resources are loaded in the requested language first, so the messages written by the
            ' checks below come out in that language.
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dtMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            ' The job lookup and the processed-state check always run, while the in-process check
            ' runs only if neither set bError; bError is passed to each check and read afterwards
            ' to gate the next step.
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            oDocumento.WebCeComprobacionesTrabajoTramitado(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then oDocumento.WebCeComprobacionesTrabajoEnTramitacion(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then
                WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False)
                ' The folder check and the temporary-file check both run, and each leaves its own
                ' message if it fails, before bError is tested once.
                WebCeComprobacionesDirectorioTemporalExisteArchivo(dtMensajes, bError, True, iIdioma, sNombreArchivo, iIdExpediente, False)
                If Not bError Then
                    ' The bytes are read once and reused, first by the association check and then
                    ' by the insert, so the disk is read a single time per file.
                    bytesArchivo = GetBytesFromFile(DameRutaArchivoAlmacenTemporal(iIdExpediente, sNombreArchivo))
                    WebCeComprobacionesAsociarArchivoACarpeta(dtMensajes, bError, True, iIdioma, iIdEstructuraPadre, sNombreArchivo, iIdExpediente, iIdTrabajo, bytesArchivo)
                End If
            End If
            If Not bError Then
                ' The insert only happens when every check has passed, and the temporary copy is
                ' removed only when a positive id comes back. A zero or negative id leaves the
                ' file in the store so it can be tried again.
                iIdArchivo = InsertarArchivoDesdeOrigen(Nothing, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, "", sNombreArchivo, bytesArchivo, iIdioma, New Object() {sUsuario})
                If iIdArchivo > 0 Then File.Delete(DameRutaArchivoAlmacenTemporal(iIdExpediente, sNombreArchivo))
                dsResultado = WebCePreparadSetEstructurasArchivos(iIdExpediente, iIdTrabajo, iIdEstructuraPadreMostrarArchivos, Nothing)
                ' The folder table returned for the display folder is swapped for the children of
                ' iIdEstructuraPadre, read straight from the database and renamed to "Carpetas".
                ' AcceptChanges commits the removal before the new table is added.
                dsResultado.Tables.Remove("Carpetas")
                dsResultado.AcceptChanges()
                dsCarpetas = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False, False, False, False, 2, True)
                dsCarpetas.Tables("EstructurasDocumentales").TableName = "Carpetas"
                ' Copy() is needed because an ADO.NET DataTable can belong to only one DataSet,
                ' and this one still belongs to dsCarpetas.
                dsResultado.Tables.Add(dsCarpetas.Tables("Carpetas").Copy())
                ' An empty filter is passed, and the listing of the case's temporary store is
                ' added as "ArchivosTemporal" so the caller can refresh the store after the file
                ' has left it.
                Dim dtArchivosTemporal As DataTable = ObtieneDatosDirectorioArchivosTemporal(iIdExpediente, "")
                dtArchivosTemporal.TableName = "ArchivosTemporal"
                dsResultado.Tables.Add(dtArchivosTemporal.Copy())
            End If
        Catch ex As LogSavedException
            ' The message is recorded before rethrowing. Because the exception escapes, the caller
            ' never gets the DataSet, even though Finally still adds the messages table to it.
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            ' Unexpected errors are logged here and replaced by LogSavedException, so layers above
            ' recognise them as already logged and don't log them twice.
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Finally always appends the messages table, so a successful result carries the check
            ' messages next to the data tables.
            dsResultado.Tables.Add(dtMensajes.Copy())
            dsCarpetas = Nothing
            oDocumento = Nothing
        End Try
        Return dsResultado
    End Function

    ''' <summary>
    ''' Asocia varios archivos del almacén temporal del expediente a una carpeta de la estructura documental.
    ''' </summary>
    Public Function WebCeAsociarArchivosDesdeAlmacenTemporalACarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, ByVal dtableArchivos As DataTable, ByVal iIdEstructuraPadreMostrarArchivos As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim bytesArchivo As Byte() = Nothing
        Dim iIdArchivo As Integer
        Dim dsCarpetas As DataSet
        Dim drArchivo As DataRow
        Dim sNombreArchivo As String
        Dim sListaArchivos As String = Nothing
        Dim dtArchivosTemporal As DataTable
        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dtMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            oDocumento.WebCeComprobacionesTrabajoTramitado(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then oDocumento.WebCeComprobacionesTrabajoEnTramitacion(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then
                WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False)
                For Each drArchivo In dtableArchivos.Rows
                    ' The names are built into a quoted, comma-separated list for the existence
                    ' check. For example, rows "a.pdf" and "b.doc" give "'a.pdf','b.doc'," here,
                    ' and the trailing comma is cut off on the next line.
                    sListaArchivos &= "'" & drArchivo("Nombre") & "',"
                Next
                sListaArchivos = sListaArchivos.Substring(0, sListaArchivos.Length - 1)
                ' The owner id is passed as a string here, unlike the integer form the other
                ' checks take.
                WebCeComprobacionesTrabajoExistenArchivos(dtMensajes, bError, True, iIdioma, CStr(iIdEntidadPropietario), iIdExpediente, iIdTrabajo, sListaArchivos)
                ' A byte-array column is added to the caller's table so the bytes read during
                ' checking travel with each row into the insert loop.
                dtableArchivos.Columns.Add(New DataColumn("obytesarchivo", System.Type.GetType("System.Byte[]")))
                For Each drArchivo In dtableArchivos.Rows
                    sNombreArchivo = CStr(drArchivo("Nombre"))
                    ' bError is shared across the loop, so once one file fails, the later files
                    ' skip the byte read and the association check, although their temporary-file
                    ' check still runs.
                    WebCeComprobacionesDirectorioTemporalExisteArchivo(dtMensajes, bError, True, iIdioma, sNombreArchivo, iIdExpediente, False)
                    If Not bError Then
                        bytesArchivo = GetBytesFromFile(DameRutaArchivoAlmacenTemporal(iIdExpediente, sNombreArchivo))
                        drArchivo("obytesarchivo") = bytesArchivo
                        ' In this multi-file path the association check receives -1 as the job id
                        ' instead of iIdTrabajo.
                        WebCeComprobacionesAsociarArchivoACarpeta(dtMensajes, bError, True, iIdioma, iIdEstructuraPadre, sNombreArchivo, iIdExpediente, -1, bytesArchivo)
                    End If
                Next
            End If
            If Not bError Then
                ' Every file is checked before any is inserted, so one invalid file blocks the
                ' whole batch. The inserts themselves are not grouped, so an exception midway
                ' leaves the earlier files already inserted and deleted from the store.
                For Each drArchivo In dtableArchivos.Rows
                    sNombreArchivo = CStr(drArchivo("Nombre"))
                    iIdArchivo = InsertarArchivoDesdeOrigen(Nothing, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, "", CStr(drArchivo("Nombre")), CType(drArchivo("obytesarchivo"), Byte()), iIdioma, New Object() {sUsuario})
                    If iIdArchivo > 0 Then File.Delete(DameRutaArchivoAlmacenTemporal(iIdExpediente, sNombreArchivo))
                Next
                ' The result is built in the same way as the single-file version: the display
                ' folder's files, the children of the target folder as "Carpetas", and the listing
                ' of the temporary store.
                dsResultado = WebCePreparadSetEstructurasArchivos(iIdExpediente, iIdTrabajo, iIdEstructuraPadreMostrarArchivos, Nothing)
                dsResultado.Tables.Remove("Carpetas")
                dsResultado.AcceptChanges()
                dsCarpetas = m_oEstructuraDocBBDD.WebCeGetEstructurasDocumentales(iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False, False, False, False, 2, True)
                dsCarpetas.Tables("EstructurasDocumentales").TableName = "Carpetas"
                dsResultado.Tables.Add(dsCarpetas.Tables("Carpetas").Copy())
                dtArchivosTemporal = ObtieneDatosDirectorioArchivosTemporal(iIdExpediente, "")
                dtArchivosTemporal.TableName = "ArchivosTemporal"
                dsResultado.Tables.Add(dtArchivosTemporal.Copy())
            End If
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsResultado.Tables.Add(dtMensajes.Copy())
            dsCarpetas = Nothing
            oDocumento = Nothing
        End Try
        Return dsResultado
    End Function

    ''' <summary>
    ''' Realiza las comprobaciones previas a la asociación de archivos del almacén temporal a una carpeta.
    ''' </summary>
    Public Function WebCeComprobacionesAsociarArchivosAlmacenTemporalACarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, ByVal dtArchivos As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim drArchivo As DataRow
        Dim bytesArchivo As Byte()
        Dim dsCarpetas As DataSet
        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dtMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            oDocumento.WebCeComprobacionesTrabajoTramitado(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then oDocumento.WebCeComprobacionesTrabajoEnTramitacion(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then
                WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraPadre, False)
                For Each drArchivo In dtArchivos.Rows
                    WebCeComprobacionesDirectorioTemporalExisteArchivo(dtMensajes, bError, True, iIdioma, CStr(drArchivo("Nombre")), iIdExpediente, False)
                    If Not bError Then
                        bytesArchivo = GetBytesFromFile(DameRutaArchivoAlmacenTemporal(iIdExpediente, CStr(drArchivo("Nombre"))))
                        ' Unlike the multi-file association, this check passes the real iIdTrabajo
                        ' rather than -1.
                        WebCeComprobacionesAsociarArchivoACarpeta(dtMensajes, bError, True, iIdioma, iIdEstructuraPadre, CStr(drArchivo("Nombre")), iIdExpediente, iIdTrabajo, bytesArchivo)
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsResultado.Tables.Add(dtMensajes.Copy())
            dsCarpetas = Nothing
            oDocumento = Nothing
        End Try
        Return dsResultado
    End Function

    ''' <summary>
    ''' Devuelve al almacén temporal del expediente los archivos indicados de una carpeta.
    ''' </summary>
    Public Function WebCeAsociarArchivosDeCarpetaAAlmacenTemporal(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dtArchivos As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim drArchivo As DataRow
        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dtMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' Here each job-state check is skipped once an earlier one has failed, so at most one
            ' job message is produced.
            If Not bError Then oDocumento.WebCeComprobacionesTrabajoTramitado(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then oDocumento.WebCeComprobacionesTrabajoEnTramitacion(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then
                For Each drArchivo In dtArchivos.Rows
                    ' Each row must name a structure that exists and is a file, not a folder. The
                    ' copy runs only if every row passed.
                    WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, CInt(drArchivo("Id_Estructura")), True)
                    WebCeComprobacionesEstructuradocumentalEsArchivo(dtMensajes, bError, True, iIdioma, CInt(drArchivo("Id_Estructura")), iIdExpediente)
                Next
                If Not bError Then WebCeCopiarArchivosDeCarpetaAAlmacenTemporal(iIdExpediente, iIdTrabajo, dtArchivos, sUsuario, False)
            End If
            ' On failure the DataSet holding only the messages is returned. On success the store
            ' listing from WebCeGetArchivosAlmacenExpediente is returned instead, so the messages
            ' table added in Finally goes only with the error result.
            If bError Then Return dsResultado
            Return WebCeGetArchivosAlmacenExpediente(iIdExpediente, "", iIdEntidadPropietario, iIdioma, sUsuario)
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsResultado.Tables.Add(dtMensajes.Copy())
        End Try
    End Function

    ''' <summary>
    ''' Copia los archivos indicados al almacén temporal del expediente.
    ''' </summary>
    Friend Sub WebCeCopiarArchivosDeCarpetaAAlmacenTemporal(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal dtArchivos As DataTable, ByVal sUsuario As String, Optional ByVal bEliminadoTrabajo As Boolean = False)
        Dim drArchivo As DataRow
        Dim sRutaTemporal, sRutaArchivo, sNombreArchivo As String
        Try
            ' The base of the temporary store is read once. Each case has its own subfolder under
            ' it, named by its id.
            sRutaTemporal = DameRutaBaseWebCeDirectorioArchivosTemporal()
            For Each drArchivo In dtArchivos.Rows
                ' For a live job, the source path comes from the structure record, and the
                ' "presentado" field picks which path variant to use. For a removed job
                ' (bEliminadoTrabajo), the row's "ruta" is taken as relative to the temporary
                ' base.
                If Not bEliminadoTrabajo Then
                    Dim bytePresentado As Byte
                    Dim oDocumento As New Documento
                    bytePresentado = CByte(oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "presentado"))
                    ' The flag passed is the inverse of presented: presentado = 1 gives False, and
                    ' any other value gives True.
                    sRutaArchivo = m_oEstructuraDocBBDD.DameRutaArchivo(Nothing, CInt(drArchivo("id_estructura")), CBool(IIf(bytePresentado = 1, False, True)))
                Else
                    sRutaArchivo = Path.Combine(sRutaTemporal, CStr(drArchivo("ruta")))
                End If
                ' Rows whose file is missing on disk are skipped without an error, and their
                ' structure record is kept.
                If File.Exists(sRutaArchivo) Then
                    sNombreArchivo = Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sRutaArchivo)
                    ' The copy overwrites a file of the same name already in the case's store, and
                    ' the structure record is deleted only after the copy has succeeded. When
                    ' bEliminadoTrabajo is set, records are left untouched.
                    File.Copy(sRutaArchivo, sRutaTemporal & "\" & iIdExpediente.ToString() & "\" & sNombreArchivo, True)
                    If Not bEliminadoTrabajo Then m_oEstructuraDocBBDD.BorrarEstructura(CInt(drArchivo("id_estructura")), New Object() {sUsuario})
                End If
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Mueve los archivos indicados a otra carpeta de la estructura documental.
    ''' </summary>
    Public Function WebCeMoverArchivosAOtraCarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadreDestino As Integer, ByVal dtArchivos As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Try
            ' Forwards to the overload, using the destination folder as the folder whose files are
            ' shown afterwards.
            Return WebCeMoverArchivosAOtraCarpeta(iIdExpediente, iIdTrabajo, iIdEstructuraPadreDestino, dtArchivos, iIdEstructuraPadreDestino, iIdEntidadPropietario, iIdioma, sUsuario)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Mueve los archivos indicados a otra carpeta de la estructura documental y devuelve las estructuras a mostrar.
    ''' </summary>
    Public Function WebCeMoverArchivosAOtraCarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadreDestino As Integer, ByVal dtArchivos As DataTable, ByVal iIdEstructuraPadreMostrarArchivos As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dsResultado As New DataSet
        Dim dtMensajes As New DataTable
        Dim bError As Boolean
        Dim oDocumento As New Documento
        Dim drArchivo As DataRow
        Dim sRutaArchivo, sRutaNueva As String
        Dim iIdDocumentacion, iIdEstructuraPadreOrigen, iIdEstructuraAbueloOrigen As Integer
        Dim sTituloOrigen, sTituloDestino, sCarpetaOrigen, sCarpetaDestino As String
        Dim bytesArchivo As Byte()
        Dim dsAuxiliar As DataSet
        Dim sTituloPadre As String
        Dim iIdEstructuraAbueloDestino As Integer
        Dim bytePresentado As Byte
        Try
            Utilidades.CargarRecursosEnIdioma(iIdioma)
            dtMensajes = Utilidades.WebCeMensajesProcesadoGenerarTabla()
            oDocumento.WebCeComprobacionesSelectTrabajo(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' Here the destination folder is checked before the job-state checks, and each check
            ' runs only if the previous one passed.
            If Not bError Then WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraPadreDestino, False)
            If Not bError Then oDocumento.WebCeComprobacionesTrabajoTramitado(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then oDocumento.WebCeComprobacionesTrabajoEnTramitacion(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bError Then
                ' The destination's documentation id and its folder label are resolved once for
                ' all files. The label is the folder title, prefixed with its parent's title
                ' unless that parent's structure type is Entrega. For example, "Planos" under a
                ' non-Entrega "Fase1" gives "Fase1\Planos".
                bytePresentado = CByte(oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajo, "presentado"))
                iIdDocumentacion = CInt(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraPadreDestino, "id_documentacion"))
                sTituloDestino = CStr(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraPadreDestino, "titulo"))
                sCarpetaDestino = sTituloDestino
                iIdEstructuraAbueloDestino = CInt(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraPadreDestino, "Id_Estructura_Padre"))
                If Not m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraAbueloDestino, "Id_tipo_estructura") = TiposEstructuras.Entrega Then
                    sTituloPadre = CStr(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraAbueloDestino, "titulo"))
                    sCarpetaDestino = Path.Combine(sTituloPadre, sTituloDestino)
                End If
                For Each drArchivo In dtArchivos.Rows
                    WebCeComprobacionesSelectEstructura(dtMensajes, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, CInt(drArchivo("Id_Estructura")), True)
                    WebCeComprobacionesEstructuradocumentalEsArchivo(dtMensajes, bError, True, iIdioma, CInt(drArchivo("Id_Estructura")), iIdExpediente)
                    ' The current path is resolved with the same presented-flag inversion used in
                    ' WebCeCopiarArchivosDeCarpetaAAlmacenTemporal. A file missing on disk is
                    ' skipped with no message.
                    sRutaArchivo = m_oEstructuraDocBBDD.DameRutaArchivo(Nothing, CInt(drArchivo("id_estructura")), CBool(IIf(bytePresentado = 1, False, True)))
                    If File.Exists(sRutaArchivo) Then
                        bytesArchivo = GetBytesFromFile(sRutaArchivo)
                        ' The association check uses the file name taken from its current path and
                        ' -1 as the job id, so it judges whether that name can go into the
                        ' destination folder.
                        WebCeComprobacionesAsociarArchivoACarpeta(dtMensajes, bError, True, iIdioma, iIdEstructuraPadreDestino, Generic.ServiceComponents.IOUtils.GetFileNameFromPath(sRutaArchivo), iIdExpediente, -1, bytesArchivo)
                        iIdEstructuraPadreOrigen = CInt(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, drArchivo("id_estructura"), "id_estructura_padre"))
                        sTituloOrigen = CStr(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraPadreOrigen, "titulo"))
                        If Not bError Then
                            ' The origin label follows the same rule as the destination label, so
                            ' both have matching shapes for the text replacement below.
                            sCarpetaOrigen = sTituloOrigen
                            iIdEstructuraAbueloOrigen = CInt(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraPadreOrigen, "Id_Estructura_Padre"))
                            If Not m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraAbueloOrigen, "Id_tipo_estructura") = TiposEstructuras.Entrega Then
                                sTituloPadre = CStr(m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, iIdEstructuraAbueloOrigen, "titulo"))
                                sCarpetaOrigen = Path.Combine(sTituloPadre, sTituloOrigen)
                            End If
                            ' The new path is found by text replacement, which swaps every
                            ' occurrence of the origin label. If the label isn't found, the path
                            ' stays the same and the file is not moved.
                            sRutaNueva = sRutaArchivo.Replace(sCarpetaOrigen, sCarpetaDestino)
                            If sRutaArchivo <> sRutaNueva And sRutaNueva <> "" Then
                                ' The record is moved and its path rewritten through
                                ' ReemplazaCarpetaEnEstructuraArchivo. The old file is then
                                ' deleted, and a delete failure is ignored so the remaining files
                                ' are still processed.
                                ReemplazaCarpetaEnEstructuraArchivo(Nothing, CInt(drArchivo("id_estructura")), iIdEstructuraPadreDestino, iIdDocumentacion, sCarpetaOrigen, sCarpetaDestino, sUsuario, CBool(IIf(bytePresentado = 1, False, True)))
                                Try
                                    File.Delete(sRutaArchivo)
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    End If
                Next
            End If
            If Not bError Then
                ' Both parent folders are sent so their listings can be refreshed. The origin id
                ' is the parent of the last file handled, or 0 if none reached that point. The
                ' column is typed String, so the integer ids are stored as text.
                Dim dtCarpetas As New DataTable
                dtCarpetas.Columns.Add("id_estructura_padre", System.Type.GetType("System.String"))
                dtCarpetas.Rows.Add(iIdEstructuraPadreOrigen)
                dtCarpetas.Rows.Add(iIdEstructuraPadreDestino)
                dsResultado = WebCePreparadSetEstructurasArchivos(iIdExpediente, iIdTrabajo, iIdEstructuraPadreMostrarArchivos, dtCarpetas)
            End If
        Catch ex As LogSavedException
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            Throw ex
        Catch ex As Exception
            Utilidades.WebCeMensajesProcesadoError(dtMensajes, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsAuxiliar = Nothing
            dsResultado.Tables.Add(dtMensajes.Copy())
        End Try
        Return dsResultado
    End Function

    ''' <summary>
    ''' Devuelve la ruta de un archivo dentro del almacén temporal del expediente.
    ''' </summary>
    Private Function DameRutaArchivoAlmacenTemporal(ByVal iIdExpediente As Integer, ByVal sNombreArchivo As String) As String
        ' The path is made from the temporary base, the case id and the given name, joined with
        ' backslashes.
        Dim sCarpeta As String = Path.Combine(DameRutaBaseWebCeDirectorioArchivosTemporal(), iIdExpediente.ToString())
        Dim sRuta As String = sCarpeta & "\" & sNombreArchivo
        ' Both paths are normalised with GetFullPath, and the resolved file must lie under the
        ' case folder, compared ignoring case. For example, with base C:\T and case 12, "a.pdf"
        ' resolves to C:\T\12\a.pdf and passes, while "..\13\b.pdf" resolves to C:\T\13\b.pdf and
        ' throws ArgumentException.
        Dim sCarpetaCompleta As String = Path.GetFullPath(sCarpeta).TrimEnd("\"c) & "\"
        If Not Path.GetFullPath(sRuta).StartsWith(sCarpetaCompleta, StringComparison.OrdinalIgnoreCase) Then
            Throw New ArgumentException("Nombre de archivo no válido: " & sNombreArchivo)
        End If
        Return sRuta
    End Function

    ''' <summary>
    ''' Asocia los archivos indicados a otra carpeta de la estructura documental.
    ''' </summary>
    Public Function WebCeAsociarArchivosAOtraCarpeta(ByVal iIdExpediente As Integer, ByVal iIdTrabajo As Integer, ByVal iIdEstructuraPadre As Integer, ByVal dtArchivos As DataTable, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByVal sUsuario As String) As DataSet
        Try
            ' Forwards to an overload taking a separate folder to display, passing the target
            ' folder for both arguments.
            Return WebCeAsociarArchivosAOtraCarpeta(iIdExpediente, iIdTrabajo, iIdEstructuraPadre, dtArchivos, iIdEstructuraPadre, iIdEntidadPropietario, iIdioma, sUsuario)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

End Class
