' Validates requests to delete a visa communication and to add, remove or download files in the
' document structure. Each check appends rows to a messages DataTable passed ByRef and sets a
' ByRef flag when the operation must be blocked; later checks in a chain usually run only while
' that flag is still False. Every routine handles errors the same way: a LogSavedException is
' rethrown as it is, and any other exception adds an error row, is written to the log and is
' replaced by a new LogSavedException. Callers therefore see only that one exception type, and the
' error text is already in the messages table. The public WebCeDeleteComunicacionVisado drives job
' checks, structure checks and the deletion, while the private routines are combined into the
' file-upload chains.
Option Strict Off
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports System.IO
Imports System.Data.OleDb
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Web.HttpContext
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports itextsharp.text.pdf
Imports Generic.WorkFlow
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Reports
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject
    ''' <summary>
    ''' Returns a DataSet that holds only a copy of the messages table, not the queried
    ''' communications. bAccion starts False and acts as the blocking flag for every step. The
    ''' observation is deleted only if no check has set it.
    ''' </summary>
    Public Function WebCeDeleteComunicacionVisado(iIdExpediente As Integer, iIdTrabajo As Integer, iIdEstructuraEntrega As Integer, bModoUrgente As Boolean, iIdEntidadPropietario As Integer, iIdioma As Byte, sUsuario As String) As System.Data.DataSet
        Dim dsResultado As New DataSet
        Dim dtTableMensajesProcesado As New DataTable
        Dim bAccion As Boolean
        Dim oDoc As New Documento
        Dim oDs As New DataSet
        Try
            CargarRecursosEnIdioma(iIdioma)
            ' The messages table must exist before any check runs, because each check and each
            ' Catch block writes rows into it.
            dtTableMensajesProcesado = WebCeMensajesProcesadoGenerarTabla()
            oDoc.WebCeComprobacionesSelectTrabajo(dtTableMensajesProcesado, bAccion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            ' The update check runs whether or not the select check already set bAccion, so both
            ' checks can add messages to the same table.
            oDoc.WebCeComprobacionesActualizarTrabajo(dtTableMensajesProcesado, bAccion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo)
            If Not bAccion Then
                If iIdEstructuraEntrega > 0 Then
                    ' A delivery id above zero is validated as a structure. Any other value skips
                    ' that validation and is replaced by the latest delivery of the job, so the
                    ' query below always receives a concrete delivery id.
                    WebCeComprobacionesSelectEstructura(dtTableMensajesProcesado, bAccion, True, iIdioma, iIdEntidadPropietario, iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, False)
                Else
                    iIdEstructuraEntrega = CInt(BuscarUltimaEntrega(Nothing, iIdExpediente, iIdTrabajo).Value)
                End If
            End If
            If Not bAccion Then
                ' This step runs only if every earlier check left bAccion False.
                dsResultado = m_oEstructuraDocBBDD.WebCeGetComunicacionesVisado(iIdExpediente, iIdTrabajo, iIdEstructuraEntrega, bModoUrgente)
                If dsResultado.Tables(0).Rows.Count > 0 Then
                    ' Only the first returned row is used, so at most one observation is deleted
                    ' per call. An empty result deletes nothing.
                    Dim iidObservacion As Integer = CInt(dsResultado.Tables(0).Rows(0)("id_observacion"))
                    m_oEstructuraDocBBDD.WebCeEliminarDocumentoObservacion(iidObservacion, New Object() {sUsuario})
                End If
            End If
        Catch exLogSaved As LogSavedException
            ' The exception was already logged, so the message is recorded without logging a
            ' second time.
            WebCeMensajesProcesadoError(dtTableMensajesProcesado, exLogSaved.Message)
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs even when an exception is thrown, so the messages table is always copied into
            ' oDs. On the success path this copy is the only content of the returned DataSet.
            oDs.Tables.Add(dtTableMensajesProcesado.Copy())
        End Try
        Return oDs
    End Function
    ''' <summary>
    ''' Checks the file name first and the target folder second. The folder checks are skipped once
    ''' the name checks have blocked the operation. True is passed to both helpers whatever value
    ''' bIgnorarObservaciones has.
    ''' </summary>
    Private Sub WebCeComprobacionesPostArchivo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEstructura As Integer, sTituloArchivo As String,
                                  iidExpediente As Integer, Optional iidTrabajo As Integer = -1, Optional oBytesArchivo As Byte() = Nothing)
        Try
            WebCeComprobacionesGeneralesArchivo(dTableMensajesProcesado, bHayMensajesQueImpidenOperacion, True, iIdioma, sTituloArchivo)
            If Not bHayMensajesQueImpidenOperacion Then
                WebCeComprobacionesAsociarArchivoACarpeta(dTableMensajesProcesado, bHayMensajesQueImpidenOperacion, True, iIdioma, iIdEstructura, sTituloArchivo,
                                               iidExpediente, iidTrabajo, oBytesArchivo)
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Allows a deletion only when the structure is of type Fichero and its folder is not flagged
    ''' envio_completo = 1. The second check runs only if the first one passed. Both read row 0 of
    ''' the structure query.
    ''' </summary>
    Friend Sub WebCeComprobacionesDeleteArchivo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdEstructura As Integer)
        Dim dtEstructura As New DataTable
        Try
            dtEstructura = m_oEstructuraDocBBDD.WebCeObtenerEstructuraConInfoCarpetaDe(iIdEstructura)
            If dtEstructura.Rows(0)("id_tipo_estructura") <> TiposEstructuras.Fichero Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, dtEstructura.Rows(0)("Titulo") & ResourcesPool.GetStringServidor("TextEstructuraDebeSerArchivo", CType(iIdioma, LanguagesClass.Languages)))
                bHayMensajesQueImpidenOperacion = True
            End If
            If Not bHayMensajesQueImpidenOperacion AndAlso dtEstructura.Rows(0)("envio_completo") = 1 Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, ResourcesPool.GetStringServidor("TextTrabajoNoSePermiteAnexarArchivos", CType(iIdioma, LanguagesClass.Languages)))
                bHayMensajesQueImpidenOperacion = True
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Runs the name checks and then, for an expediente id above zero, rejects a name that already
    ''' exists in that expediente's temporary folder. For example, id 123 looks in &lt;temporary
    ''' base&gt;\123. The existence check runs even if the name checks already failed, so both kinds
    ''' of message can appear.
    ''' </summary>
    Private Sub WebCeComprobacionesPostArchivoDirectorioTemporal(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, sTituloArchivo As String, iIdExpediente As Integer)
        Dim oExpe As New Expediente
        Try
            WebCeComprobacionesGeneralesArchivo(dTableMensajesProcesado, bHayMensajesQueImpidenOperacion, True, iIdioma, sTituloArchivo)
            If iIdExpediente > 0 Then
                If ExisteArchivoEnCarpeta(Path.Combine(DameRutaBaseWebCeDirectorioArchivosTemporal(), iIdExpediente.ToString()), sTituloArchivo) Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, "Existe " & sTituloArchivo & " en almacen de archivos de expediente " & oExpe.WebCeGeneraEncabezadoMensajeExpediente(iIdExpediente, "Expediente"))
                    bHayMensajesQueImpidenOperacion = True
                End If

            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpe = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Checks in order that the target is a folder, that it does not belong to a complete delivery,
    ''' that it accepts attachments and has room, that the name is unique, that the size is allowed
    ''' and that any signatures are intact. Each later group checks the flag first, so the first
    ''' blocking failure stops the remaining groups.
    ''' </summary>
    Private Sub WebCeComprobacionesAsociarArchivoACarpeta(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEstructura As Integer, sTituloArchivo As String,
                                                          iIdExpediente As Integer, Optional iIdTrabajo As Integer = -1, Optional oBytesArchivo As Byte() = Nothing)
        Dim dtEstructura As New DataTable
        Dim oCertAcrobat As CertificadoTORTAFENServidor
        Dim oPdfManager As PdfManager
        Dim iIdDocumentacion As Integer
        Try
            dtEstructura = m_oEstructuraDocBBDD.WebCeObtenerEstructuraConInfoCarpetaDe(iIdEstructura)
            'tipo de estructura
            If dtEstructura.Rows(0)("id_tipo_estructura") <> TiposEstructuras.DirectorioBasico Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, "Tipo de Estructura debe ser carpeta")
                bHayMensajesQueImpidenOperacion = True
            Else
                ' id_documentacion is read only for folders. For other types it stays 0, and 0
                ' also disables the signature check further down.
                iIdDocumentacion = dtEstructura.Rows(0)("id_documentacion")
            End If
            'Comprobación de si el trabajo pertenece a un envio completo
            If dtEstructura.Rows(0)("envio_completo") = 1 Then
                ' This check does not look at the flag, so a non-folder inside a complete delivery
                ' collects both error messages.
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, "Estructura envio_completo=1")
                bHayMensajesQueImpidenOperacion = True
            End If
            'comprobación de carpeta inválida
            If Not bHayMensajesQueImpidenOperacion AndAlso IsDBNull(dtEstructura.Rows(0)("Permite_Anexar_Archivos")) Then
                ' A null Permite_Anexar_Archivos marks the folder as invalid. The next block
                ' handles a stored 0, which means attachments are not allowed.
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, dtEstructura.Rows(0)("Titulo") & " carpeta inválida")
                bHayMensajesQueImpidenOperacion = True
            End If
            If Not bHayMensajesQueImpidenOperacion AndAlso Not IsDBNull(dtEstructura.Rows(0)("Permite_Anexar_Archivos")) Then
                If dtEstructura.Rows(0)("Permite_Anexar_Archivos") = 0 Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, dtEstructura.Rows(0)("Titulo") & " " & ResourcesPool.GetStringServidor("TextCarpetaNoPermiteArchivos", CType(iIdioma, LanguagesClass.Languages)))
                    bHayMensajesQueImpidenOperacion = True
                End If
            End If
            If Not bHayMensajesQueImpidenOperacion AndAlso Not IsDBNull(dtEstructura.Rows(0)("Numero_Maximo_Archivos_Permitidos")) AndAlso dtEstructura.Rows(0)("Numero_Maximo_Archivos_Permitidos") = 1 Then
                ' For folders limited to one file, any child structure whose fecha_final is null
                ' counts as the existing file and blocks the upload.
                If m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, "id_estructura_padre=" & iIdEstructura & " And fecha_final Is null", "id_estructura") > 0 Then
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, dtEstructura.Rows(0)("Titulo") & " " & ResourcesPool.GetStringServidor("TextCarpetaDeUnSoloArchivo", CType(iIdioma, LanguagesClass.Languages)))
                    bHayMensajesQueImpidenOperacion = True
                End If
            End If
            If Not bHayMensajesQueImpidenOperacion Then
                ' iIdTrabajo = -1 (the default) means no job is given, so uniqueness is checked
                ' against the folder's live children by title. Otherwise it is checked against the
                ' job's files. Single quotes are doubled so that a name like O'Brien.pdf stays
                ' inside the SQL literal.
                If iIdTrabajo <> -1 Then
                    If m_oEstructuraDocBBDD.WebCeCompruebaHayArchivos(iIdExpediente, iIdTrabajo, "Archivo in ('" & Replace(sTituloArchivo, "'", "''") & "') ") Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, sTituloArchivo & " existente en " & ResourcesPool.GetStringServidor("TextTrabajo", CType(iIdioma, LanguagesClass.Languages)))
                        bHayMensajesQueImpidenOperacion = True
                    End If
                Else
                    If m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(Nothing, "id_estructura_padre=" & iIdEstructura & " And titulo='" & Replace(sTituloArchivo, "'", "''") & "' and fecha_final is null", "id_estructura") > 0 Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, sTituloArchivo & " existente en carpeta ")
                        bHayMensajesQueImpidenOperacion = True
                    End If
                End If

                'comprobación tamaño
                Dim sTituloEstructura As String = dtEstructura.Rows(0)("titulo")
                ' The limit in KB is 10240 times the folder's proportion, and it is compared with
                ' bytes by multiplying by 1000. With a proportion of 2 the limit is 20480 KB, or
                ' 20,480,000 bytes, so a 21,000,000-byte file is rejected. The size check runs
                ' even if a duplicate name was found just above.
                Dim iTamanoEstructuraKB As Integer = 10240 * (dtEstructura.Rows(0)("Proporcion_Tamanho_Maximo_Archivos"))
                If Not oBytesArchivo Is Nothing Then
                    If (iTamanoEstructuraKB * 1000) < oBytesArchivo.Length Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, "Tamaño máximo de " & iTamanoEstructuraKB.ToString() & " Kb. excedido para " & sTituloEstructura.ToString())
                        bHayMensajesQueImpidenOperacion = True
                    End If
                Else
                    ' With no bytes there is nothing to measure or verify, so the operation is
                    ' blocked.
                    WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, "Imposible leer bytes de " & sTituloArchivo)
                    bHayMensajesQueImpidenOperacion = True
                End If
            End If

            If Not bHayMensajesQueImpidenOperacion Then
                oPdfManager = New PdfManager
                If dtEstructura.Rows(0)("permitir_archivos_protegidos") Is DBNull.Value OrElse dtEstructura.Rows(0)("permitir_archivos_protegidos") = 0 Then
                End If

            End If
            If Not bHayMensajesQueImpidenOperacion Then
                oCertAcrobat = New CertificadoTORTAFENServidor
                ' Signature integrity is verified only when id_documentacion is neither 0 nor -1.
                ' Non-folders never reach this point, because they already set the flag.
                If iIdDocumentacion <> 0 And iIdDocumentacion <> -1 Then
                    If Not oCertAcrobat.VerificarIntegridadFirmas(oBytesArchivo) Then
                        WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, sTituloArchivo & ": " & ResourcesPool.GetStringServidor("TextNoCumpleIntegridad", CType(iIdioma, LanguagesClass.Languages)))
                        bHayMensajesQueImpidenOperacion = True
                    End If
                End If
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oPdfManager = Nothing
            oCertAcrobat = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Applies two independent name rules, so both messages can appear together. The extension must
    ''' be .pdf, compared after ToLower, so Plano.PDF passes. The name may have at most 50
    ''' characters, so a 51-character name is rejected.
    ''' </summary>
    Private Sub WebCeComprobacionesGeneralesArchivo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, sTituloArchivo As String)
        Dim dtEstructura As New DataTable
        Dim oCertAcrobat As CertificadoTORTAFENServidor
        Dim oPdfManager As PdfManager
        Try
            If IOUtils.GetFileExtension(sTituloArchivo).ToLower() <> ".pdf" Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, "Extensión debe ser .pdf")
                bHayMensajesQueImpidenOperacion = True
            End If
            'comprobación que nombre no excede lontitud maxima
            If sTituloArchivo.Length > 50 Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, sTituloArchivo & " " & ResourcesPool.GetStringServidor("TextNombreFicheroLongitudExcedida", CType(iIdioma, LanguagesClass.Languages)) & " " & 50.ToString())
                bHayMensajesQueImpidenOperacion = True
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oPdfManager = Nothing
            oCertAcrobat = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Reports a missing or empty name in the expediente's temporary folder. When
    ''' bObservacionesPosterioresSiNoExiste is True, the message is only an observation and the flag
    ''' is left untouched. Or does not short-circuit, so the disk lookup runs even for an empty
    ''' name.
    ''' </summary>
    Private Sub WebCeComprobacionesDirectorioTemporalExisteArchivo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, sNombreArchivo As String,
                                                                   iIdExpediente As Integer, Optional bObservacionesPosterioresSiNoExiste As Boolean = False)
        Dim oExpe As New Expediente
        Try
            If Not ExisteArchivoEnCarpeta(Path.Combine(DameRutaBaseWebCeDirectorioArchivosTemporal(), iIdExpediente.ToString()), sNombreArchivo) Or sNombreArchivo = "" Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, IIf(bObservacionesPosterioresSiNoExiste, TiposProcesadoMensajes.Observacion, TiposProcesadoMensajes.Error), sNombreArchivo & " inexistente en almacén temporal de expediente " & oExpe.WebCeGeneraEncabezadoMensajeExpediente(iIdExpediente, "Expediente"))
                If Not bObservacionesPosterioresSiNoExiste Then bHayMensajesQueImpidenOperacion = True
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpe = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only if the file exists and its resolved path stays inside sCarpeta. The base
    ''' gets exactly one trailing separator, so C:\tmp\42 does not match C:\tmp\420\a.pdf. A name
    ''' such as ..\43\a.pdf resolves to C:\tmp\43\a.pdf and returns False. Any exception while
    ''' resolving either path also returns False.
    ''' </summary>
    Private Shared Function ExisteArchivoEnCarpeta(sCarpeta As String, sNombreArchivo As String) As Boolean
        Dim sRuta As String = sCarpeta & "\" & sNombreArchivo
        Try
            Dim sBase As String = Path.GetFullPath(sCarpeta).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
            If Not Path.GetFullPath(sRuta).StartsWith(sBase, StringComparison.OrdinalIgnoreCase) Then Return False
        Catch ex As Exception
            Return False
        End Try
        Return File.Exists(sRuta)
    End Function
    ''' <summary>
    ''' sFiltroNombresArchivos is inserted into an IN clause as given, so it must already be a
    ''' comma-separated list of quoted SQL literals. The last-delivery table is passed to the
    ''' existence check, and each of its rows is then listed HTML-encoded inside the error message.
    ''' </summary>
    Private Sub WebCeComprobacionesTrabajoExistenArchivos(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, sNombreArchivo As String,
                                                                   iIdExpediente As Integer, iIdTrabajo As Integer, sFiltroNombresArchivos As String)
        Dim oExpe As New Expediente
        Dim oDtArchivosUltimaEntrega As DataTable
        Dim sListadoArchivos As String = ""
        Dim oRowArchivo As DataRow
        Try
            oDtArchivosUltimaEntrega = m_oEstructuraDocBBDD.WebCeGetArchivosUltimaEntrega(iIdExpediente, iIdTrabajo)
            If m_oEstructuraDocBBDD.WebCeCompruebaHayArchivos(iIdExpediente, iIdTrabajo, "Archivo in (" & sFiltroNombresArchivos & ")", oDtArchivosUltimaEntrega) = True Then
                For Each oRowArchivo In oDtArchivosUltimaEntrega.Rows()
                    sListadoArchivos &= "<p>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(oRowArchivo(NOMBRE_NODO_ARCHIVO))) & " </p> "
                Next
                ' Removes the final character, which is the trailing space after the last </p>.
                ' For example, "<p>a.pdf </p> " becomes "<p>a.pdf </p>".
                sListadoArchivos = sListadoArchivos.Substring(0, sListadoArchivos.Length - 1)
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, " Existen en " & ResourcesPool.GetStringServidor("TextTrabajo", CType(iIdioma, LanguagesClass.Languages)) & ": " & "<br><br> " & sListadoArchivos)
                bHayMensajesQueImpidenOperacion = True
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oExpe = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Only adds an observation when the structure is not a file, and never sets the blocking flag.
    ''' An empty query result adds nothing.
    ''' </summary>
    Private Sub WebCeComprobacionesEstructuradocumentalEsArchivo(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte,
                                                                   iIdEstructura As Integer, iIdExpediente As Integer)
        Dim dtEstructura As New DataTable
        Try
            dtEstructura = m_oEstructuraDocBBDD.WebCeObtenerEstructuraConInfoCarpetaDe(iIdEstructura)
            If dtEstructura.Rows.Count > 0 AndAlso dtEstructura.Rows(0)("id_tipo_estructura") <> TiposEstructuras.Fichero Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Observacion, dtEstructura.Rows(0)("Titulo") & ResourcesPool.GetStringServidor("TextEstructuraDebeSerArchivo", CType(iIdioma, LanguagesClass.Languages)))
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Blocks the download when the document is Tramitado but not also PreparadoParaRetirar. The
    ''' message is of type MensajeValidacion rather than Error.
    ''' </summary>
    Private Sub WebCeComprobacionesSePuedeDescargar(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte,
                                                                   iIdExpediente As Integer, iIdTrabajo As Integer)
        Dim dtDatosDescarga As New DataTable
        Dim oDocumento As New Documento
        Try
            If oDocumento.ComprobarEstados(iIdExpediente, iIdTrabajo, Constantes.EstadosDocumento.Tramitado) AndAlso Not oDocumento.ComprobarEstados(iIdExpediente, iIdTrabajo, Constantes.EstadosDocumento.PreparadoParaRetirar) Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.MensajeValidacion, ResourcesPool.GetStringServidor("TextMessageDocumentoNoSatisfechoEconomicamente", CType(iIdioma, LanguagesClass.Languages)))
                bHayMensajesQueImpidenOperacion = True
            End If


        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Reads only the type column of the structure and requires DirectorioBasico, so the message is
    ''' added for any other type.
    ''' </summary>
    Friend Sub WebCeComprobacionesSelectEstructuraCarpeta(ByRef dTableMensajesProcesado As DataTable, ByRef bHayMensajesQueImpidenOperacion As Boolean, bIgnorarObservaciones As Boolean, iIdioma As Byte, iIdEntidadPropietario As Integer, iIdEstructura As Integer)
        Dim dtTrabajos As New DataTable
        Try
            Dim iIdTipoEstructura As TiposEstructuras = DameValorCampoEnTabla("Estructura_Documental", "Id_Tipo_Estructura", "Id_Estructura", iIdEstructura)
            If iIdTipoEstructura <> TiposEstructuras.DirectorioBasico Then
                WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.Error, "Debe indicarse Estructura de Tipo carpeta")
                bHayMensajesQueImpidenOperacion = True
            End If
        Catch exLogSaved As LogSavedException
            Throw exLogSaved
        Catch ex As Exception
            WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Sub
End Class
