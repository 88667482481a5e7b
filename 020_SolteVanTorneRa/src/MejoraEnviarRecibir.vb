' Synchronises the local database with a central web service and handles related certificate and
' update tasks. Sincronizar is the main path. It backs up the database, checks the clock and
' connection, and validates the serial number against the server. It then applies the server's
' pre-sync instructions (document removal, entity merging, path rewriting), sends local changes,
' receives new data, stamps modification dates and confirms to the server. On an exception it
' restores the backup and deletes the folders received in that run. Other public methods are
' mostly single web-service calls through MejoraAccesoWebService, wrapped in Util_EnviarRecibir
' progress updates. Non-LogSavedException errors are logged through LogServer and replaced by a
' new LogSavedException.
Imports System.Net
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Configuration
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Imports Generic.Log.Server
Imports Generic.Net.Downloader
Imports Generic.ServiceComponents
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad


Imports SolteVan.ComponentesDeServidor.Arquitectos

''' <summary>
''' Runs the send/receive cycle with the central server, plus certificate table sync, certificate
''' download and renewal, and update checks. The serial number/token pair is kept per instance
''' between calls; the directory lists hold the current sync's only.
''' </summary>
Public Class MejoraEnviarRecibir
    Implements System.IDisposable

#Region "Constantes"
    '---------------------------------------------------------------------------------------------------
    ' Name: Constantes
    '
    ' Description:
    '			Declaración de las principales constantes que se utilizarán en la presente clase.
    ' 
    '--------------------------------------------------------------------------------------------------- 
    Const RESOURCE_SINCRONIZACION_OK As String = "TextSincronizacionOK"
    Const RESOURCE_RECUPERAR_BACK_UP As String = "TextRecuperarBackUp"
    ''' <summary>
    ''' Resource key for the message that ComprobarEstadoUltimaSincronizacion shows before
    ''' rethrowing any error that is not a missing directory or a missing relational-data file.
    ''' </summary>
    Const RESOURCE_ERROR_INTEGRIDAD_DOCUMENTAL As String = "TextErrorComprobacionIntegridadDocumental"


    Const CLAVE_IMAGEN_ENVIAR As String = "imgEnviando"
    Const CLAVE_IMAGEN_RECIBIR As String = "imgRecibiendo"

    ''' <summary>
    ''' appSettings key that CompruebaNuevaVersion reads to get the URL the updater polls.
    ''' </summary>
    Const m_URL_UPDATER As String = "UrlUpdater"
#End Region

    ''' <summary>
    ''' Set by Sincronizar from its arguments before any server call. ConfirmarSincronizacion
    ''' authenticates with this pair instead of taking parameters, so it only has values once a
    ''' Sincronizar call has reached that point.
    ''' </summary>
    Dim m_sNumSerie As String
    Dim m_sFirmaNumSerieToken As String

    ''' <summary>
    ''' Helper instances shared by all calls on this object. oRecibirInformacion is used both by
    ''' Sincronizar and by ComprobarEstadoUltimaSincronizacion within the same sync.
    ''' </summary>
    Dim oPrepararInformacion As New PrepararInformacion
    Dim oEnviarInformacion As New EnviarInformacion
    Dim oRecibirInformacion As New RecibirInformacion
    ''' <summary>
    ''' Folder names relative to the document-structure base path, given to RecibirInformacionNueva.
    ''' Sincronizar's Finally deletes the folders in the old list when no exception escaped, and
    ''' those in the new list when one did.
    ''' </summary>
    Dim oArrayDirectoriosAntiguos As ArrayList
    Dim oArrayDirectoriosNuevos As ArrayList

    'Componente de gestion de actualizaciones del ejecutable
    Dim m_oAppUpdater As AppUpdater


#Region " Métodos Públicos "
    '---------------------------------------------------------------------------------------------------
    Public Function SincronizarTablaCertificados(ByVal sMostrarMensajeFinalizacion As Boolean) As Boolean

        ' The date/time sync serves as the connection test. Without a connection the table is left
        ' untouched, an error is shown and the function returns the Boolean default False.
        Try
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandoConexion"), False, True)

            If Util_EnviarRecibir.SincroFechaHora Then
                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecibiendoDatosCertificados"), False, True)
                ' Assigning to the function name sets the return value. The flag only suppresses
                ' the success message; a failed sync always shows the default sync-error message.
                SincronizarTablaCertificados = SincronizaTablaCertificados()
                Util_EnviarRecibir.CierraInfoProgreso()
                If SincronizarTablaCertificados = True Then
                    If sMostrarMensajeFinalizacion Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(RESOURCE_SINCRONIZACION_OK))
                    End If
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDefaultErrorSincro"))
                End If
            Else
                Util_EnviarRecibir.CierraInfoProgreso()
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextSinConexion"))
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Closing the progress window again in Finally covers the exception paths; the extra
            ' close after the branches above is repeated here on every path.
            Util_EnviarRecibir.CierraInfoProgreso()
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
    Public Sub SincronizarTablaCertificados()

        Try
            ' The parameterless overload passes True, so the success message is always shown, and
            ' the Boolean result is discarded.
            SincronizarTablaCertificados(True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    'sincronización de la tabla con los datos de los certificados
    Public Function SincronizaTablaCertificados() As Boolean
        Dim sincronizador As PrepararInformacion

        Try
            ' A new PrepararInformacion is created rather than using the oPrepararInformacion
            ' field. Its result is returned unchanged, and only non-LogSavedException errors are
            ' logged here.
            sincronizador = New PrepararInformacion
            Return sincronizador.SincronizaTablaCertificados

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sincronizador = Nothing
        End Try

    End Function
    '---------------------------------------------------------------------------------------------------
    Public Function Sincronizar(ByVal sPathRelativoMDB As String, ByVal sNumSerie As String, ByVal sFirmaNumSerieToken As String) As Boolean
        Dim oDS_PrepararInfo As New DataSet
        Dim oDS_RecibirInfo As New DataSet
        Dim oDS_InfoPreSincro As New DataSet
        Dim dsInfoServidor As DataSet
        Dim dsRetiradosReSincronizados As DataSet
        Dim iEntidadActual As Integer
        Dim Respuesta As System.Windows.Forms.DialogResult
        Dim oBackupPreSinc As BackUp
        Dim oCacheBDCliente As CacheBDCliente
        Dim oEstructuraDocumental As New EstructuraDocumental
        Dim sRutaBaseEstructuraDocumental As String
        Dim sError As String
        Dim sResultadosDescargas As String
        Dim oException As Exception
        Dim oBusinessException As BusinessException
        Dim bEquivalecia As Boolean
        Dim sResult As String

        ' The backup call sits inside the Try, so if it throws, the Catch blocks still call
        ' recuperaBackupSincronizacion and notify the server.
        oBackupPreSinc = New BackUp
        ' The Finally block deletes folders from these lists, so they start empty for each sync.
        oArrayDirectoriosAntiguos = Nothing
        oArrayDirectoriosNuevos = Nothing
        Try
            oBackupPreSinc.hacerBackupSincronizacion(sPathRelativoMDB)
            ' Kept so both Catch blocks can put back the entity id the user had before the sync
            ' started.
            iEntidadActual = EstadoDeUsuario.IdEntidadUsuario
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobarConexion"), True, False)
            ' The ConBakcup = 1 preference is removed by BorraAtributoPreferencias on every branch
            ' that ends without an exception: after receiving, on a failed serial check and on no
            ' connection. When an exception escapes, it stays set.
            ComponentesDeServidor.Utilidades.InsertarAtributoPreferencias("ConBakcup", "1")
            m_sNumSerie = sNumSerie
            m_sFirmaNumSerieToken = sFirmaNumSerieToken
            ' Only the Catch blocks set this to False. The Finally uses it to choose which
            ' directory list to delete.
            bEquivalecia = True

            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobarConexion"), True, False)
            'Se comprueba antes la fecha, pues el métodoq que sigue da un mensaje erroneo si no hay conexión
            If Util_EnviarRecibir.SincroFechaHora Then

                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobarConexionCheckColegiados"), True, False)
                ' The reply decides the branch. Exactly <OK/> continues (CheckNumerosColegiado
                ' trims replies that start with it). A reply starting with <FALSE/> shows the
                ' serial-mismatch message, and any other text is shown verbatim as the error.
                sResult = CheckNumerosColegiado(m_sNumSerie, m_sFirmaNumSerieToken)
                If sResult = "<OK/>" Then

                    ' When the user already has an entity id above zero, pending data from the
                    ' previous sync is received, dated and confirmed first. That step fills the
                    ' same directory lists the Finally later deletes.
                    If EstadoDeUsuario.IdEntidadUsuario > 0 Then
                        ComprobarEstadoUltimaSincronizacion(sPathRelativoMDB)
                    End If
                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextPreparandoSincronizacion"), True, False)
                    ' PreSincro changes local data (removes documents, merges entities, rewrites
                    ' paths) before the outgoing dataset is built at the next step. It also
                    ' updates the state column of DocumentosResincronizar inside
                    ' oDS_InfoPreSincro, which is read again after the receive.
                    oDS_InfoPreSincro = oRecibirInformacion.RecibirDatosPreSincro()
                    PreSincro(oDS_InfoPreSincro)

                    oDS_PrepararInfo = oPrepararInformacion.obtenerDataSetPrimeraSincronizacion(m_sNumSerie, m_sFirmaNumSerieToken)
                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextEnviandoDatos"), True, False)
                    oEnviarInformacion.Enviar(m_sNumSerie, m_sFirmaNumSerieToken, oDS_PrepararInfo)
                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecbiendoDatos"), False, False)
                    ' The third argument is False here and True in
                    ' ComprobarEstadoUltimaSincronizacion. Both calls pass the instance directory
                    ' lists.
                    oDS_RecibirInfo = oRecibirInformacion.RecibirInformacionNueva(oArrayDirectoriosAntiguos, oArrayDirectoriosNuevos, False)

                    ' Dates must be stamped before ConfirmarSincronizacion reports success to the
                    ' server. A failure here still goes to the Catch blocks and the backup is
                    ' restored.
                    ActualizarFechas(oDS_RecibirInfo)
                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextFinalizandoSincronizacion"), True, False)
                    ' From here on, each step has its own Try with an empty or defaulting Catch. A
                    ' failure in them neither restores the backup nor stops the success message or
                    ' the True result.
                    ComponentesDeServidor.Utilidades.BorraAtributoPreferencias("ConBakcup")
                    Try
                        dsRetiradosReSincronizados = CompruebaEstadosDocumentosTrasSincronizacion(oDS_InfoPreSincro)
                    Catch ex As Exception
                        ' With Nothing, ConfirmarSincronizacion still confirms but sends no XML
                        ' with the re-sync states.
                        dsRetiradosReSincronizados = Nothing
                    End Try

                    Try
                        ActualizaElementosFirmadosConEnvioForzado()
                    Catch ex As Exception
                    End Try

                    Try
                        ConfirmarSincronizacion(dsRetiradosReSincronizados)
                    Catch ex As Exception
                    End Try

                    Try
                        Util_EnviarRecibir.CierraInfoProgreso()
                    Catch ex As Exception
                    End Try

                    'Mostramos los archivos descargados erroneamente
                    Try
                        ' sResultadosDescargas stays Nothing when the table has no rows or the
                        ' value is DBNull. VB treats Nothing as equal to "", so the extra message
                        ' below is skipped in that case.
                        If oDS_RecibirInfo.Tables("ResultadosArchivos").Rows.Count > 0 AndAlso oDS_RecibirInfo.Tables("ResultadosArchivos").Rows(0).Item("Resultados") IsNot DBNull.Value Then
                            sResultadosDescargas = CType(oDS_RecibirInfo.Tables("ResultadosArchivos").Rows(0).Item("Resultados"), String)
                        End If
                    Catch ex As Exception
                    End Try

                    Try
                        WinMsgForm.ShowMsg(ResourcesPool.GetString(RESOURCE_SINCRONIZACION_OK))

                        If sResultadosDescargas <> "" Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageIntentosRecepcionArchivoSuperados") + vbCrLf + sResultadosDescargas)
                        End If

                    Catch ex As Exception
                    End Try

                    ' Only this branch returns True. The failed-check and no-connection branches
                    ' show an error and return the Boolean default False.
                    Sincronizar = True
                Else
                    ComponentesDeServidor.Utilidades.BorraAtributoPreferencias("ConBakcup")
                    ' StartsWith is used because the mismatch reply may carry text after the
                    ' <FALSE/> marker.
                    If sResult.StartsWith("<FALSE/>") Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextNumSerieNoCoincideConCodigoColegiado"))
                    Else
                        WinMsgForm.ShowError(sResult)
                    End If
                End If
            Else
                ComponentesDeServidor.Utilidades.BorraAtributoPreferencias("ConBakcup")
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorHTTPSinc"))
            End If


        Catch oBusinessException
            'Recuperamos backup
            oBackupPreSinc.recuperaBackupSincronizacion(sPathRelativoMDB)
            ' The restore and the entity id reset happen before the notification, so
            ' NotificaSincronizacion reports with the pre-sync entity id. The BusinessException is
            ' then rethrown to the caller unchanged in type.
            EstadoDeUsuario.IdEntidadUsuario = iEntidadActual
            bEquivalecia = False
            Util_EnviarRecibir.NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoErrorSincronizacion"), "", Nothing, Nothing, oBusinessException)
            Throw oBusinessException
        Catch oException
            'Recuperamos backup
            oBackupPreSinc.recuperaBackupSincronizacion(sPathRelativoMDB)
            ' Same recovery as for BusinessException, but the exception is also written to the log
            ' file, and it is passed in the exception slot of the notification instead of the
            ' business slot.
            EstadoDeUsuario.IdEntidadUsuario = iEntidadActual
            bEquivalecia = False
            LogServer.SaveErrorInLogFile(oException, New String() {oException.Message})
            Util_EnviarRecibir.NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, ResourcesPool.GetString("TextNotificandoErrorSincronizacion"), "", Nothing, oException, Nothing)
            Throw oException
        Finally
            ' The Finally runs on every exit, including the no-connection and failed-check
            ' branches, so the MTOM channel is always closed and the progress window always
            ' hidden.
            MejoraAccesoWebService.CerrarMtom()
            sRutaBaseEstructuraDocumental = oEstructuraDocumental.DameRutaBaseEstructuraDocumental()

            ' Example: an exception after RecibirInformacionNueva listed two new folders deletes
            ' those two folders under the base path. A run without an exception deletes the
            ' folders in the old list instead.
            If bEquivalecia = True Then
                ' The directory lists are instance fields passed to RecibirInformacion both in
                ' Sincronizar and in ComprobarEstadoUltimaSincronizacion; Sincronizar clears them
                ' when it starts. Directory.Delete with True removes each folder recursively and
                ' throws if the folder no longer exists.
                If Not oArrayDirectoriosAntiguos Is Nothing Then
                    For i As Integer = 0 To oArrayDirectoriosAntiguos.Count - 1
                        Directory.Delete(sRutaBaseEstructuraDocumental & "\" & oArrayDirectoriosAntiguos(i), True)
                    Next
                End If
            Else
                If Not oArrayDirectoriosNuevos Is Nothing Then
                    For i As Integer = 0 To oArrayDirectoriosNuevos.Count - 1
                        Directory.Delete(sRutaBaseEstructuraDocumental & "\" & oArrayDirectoriosNuevos(i), True)
                    Next
                End If
            End If

            Util_EnviarRecibir.CierraInfoProgreso()
            oDS_PrepararInfo = Nothing
            oDS_RecibirInfo = Nothing
            oDS_InfoPreSincro = Nothing
            dsInfoServidor = Nothing
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' The class holds nothing to release. The Try body is empty, so Dispose does no work.
        Try


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------
    Public Sub NotificarSincronizacion(ByVal iIdEntidad As Integer, ByVal sLog1 As String, ByVal sLog2 As String, ByVal sLog3 As String, ByVal sLog4 As String)
        Dim oEnviarRecibir As MejoraAccesoWebService
        Dim retornado As String
        Dim sMensaje As String
        Try
            ' DoEvents before and after the blocking web call lets the UI repaint. Every exception
            ' is swallowed: LogSavedException silently, others logged together with whatever reply
            ' was received, so the caller gets no failure signal.
            Application.DoEvents()
            retornado = MejoraAccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "NotificaSincronizacion", iIdEntidad, sLog1, sLog2, sLog3, sLog4)
            Application.DoEvents()
        Catch ex As LogSavedException
        Catch ex As Exception
            sMensaje = "Excepcion de envio" + ex.ToString()
            LogServer.SaveErrorInLogFile(sMensaje, New String() {retornado})
        Finally
            oEnviarRecibir = Nothing
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------
    Public Function MarcarDocumentosComoPendienteModificacionTecnica(ByVal sNumSerie As String, ByVal sFirmaNumSerieToken As String, ByVal dTableDocumentos As DataTable) As Boolean
        Dim dsEnvio As New DataSet
        Dim xmlContentICCP, xmlResponseIccp As String

        Try
            ' Returns True once the call comes back without an exception; the reply text is not
            ' examined. A Nothing table skips the call and returns False.
            If Not dTableDocumentos Is Nothing Then
                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandoConexion"), False, True)

                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobando"), False, True)
                ' A DataTable can belong to only one DataSet, and adding the caller's table
                ' directly would throw if it already has a parent, so a copy is added.
                dsEnvio.Tables.Add(dTableDocumentos.Copy)
                xmlContentICCP = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(dsEnvio)

                Application.DoEvents()
                ' The XML carries both data and schema. The call is authenticated with the serial
                ' number and token given by the caller, not the ones stored by Sincronizar.
                xmlResponseIccp = MejoraAccesoWebService.EjecutarConAutentificacion(sNumSerie, sFirmaNumSerieToken, GetType(Documento).Name, "MarcadoAutomaticoDeDocumentosComoPendienteModificacionTecnica", EstadoDeUsuario.IdEntidadUsuario, xmlContentICCP)
                Application.DoEvents()
                Util_EnviarRecibir.CierraInfoProgreso()

                Return True
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsEnvio = Nothing
            Util_EnviarRecibir.CierraInfoProgreso()
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function TrazabilidadComprobarProcedeSincronizacion(ByVal iIdTrabajoProfesional As Integer, _
                                                               ByVal iIdVersion As Integer, _
                                                               ByVal iIdExpediente As Integer, _
                                                               ByVal iIdUltimoDocumento As Integer, _
                                                               ByVal iNumEstructurasEnVersion As Integer) _
                                                               As Integer
        Dim oEnviarRecibir As MejoraAccesoWebService
        Dim retornado As String
        Dim sMensaje As String
        Dim iRet As Integer
        Try
            Application.DoEvents()
            retornado = MejoraAccesoWebService.Ejecutar(GetType(Documento).Name, "TrazabilidadComprobarProcedeSincronizacion",
                                 EstadoDeUsuario.IdEntidadUsuario,
                                 EstadoDeUsuario.UsuarioConectado,
                                 iIdTrabajoProfesional,
                                 iIdVersion,
                                 iIdExpediente,
                                 iIdUltimoDocumento,
                                 iNumEstructurasEnVersion)
            Application.DoEvents()
            ' Maps the reply to a code. Example: <OK/> gives 1, <FALSE/> gives 0, and any other
            ' text such as an error message gives -1.
            If retornado = "<OK/>" Then
                iRet = 1
            ElseIf retornado = "<FALSE/>" Then
                iRet = 0
            Else
                iRet = -1
            End If
            Return iRet
        Catch ex As LogSavedException
            ' A LogSavedException is rethrown. Other exceptions are logged with the raw reply and
            ' not rethrown, so the function then ends returning the Integer default 0.
            iRet = -1
            Throw ex

        Catch ex As Exception
            sMensaje = "Excepcion de envio" + ex.ToString()
            LogServer.SaveErrorInLogFile(sMensaje, New String() {retornado})
        Finally
            oEnviarRecibir = Nothing
        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    Public Function CompruebaEsColegiadodeTORTAFEN(ByVal iIdColegiado As Integer) As DataSet

        Dim oEnviarRecibir As MejoraAccesoWebService
        Dim retornado As String
        Dim dsRetorno As New DataSet
        Dim sMensaje As String
        Dim iRet As Integer

        Try
            Application.DoEvents()

            retornado = MejoraAccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "CompruebaEsColegiadodeTORTAFEN", iIdColegiado)
            Application.DoEvents()

            ' A reply not starting with < is taken as not authorised, and the empty DataSet
            ' created above is returned. An XML reply is parsed into a new DataSet. A non-LogSaved
            ' exception is logged and the function returns Nothing.
            If Not retornado.StartsWith("<") Then
                'No está autorizado para actuar en el programa
            Else
                dsRetorno = New DataSet
                dsRetorno = Generic.ServiceComponents.XmlUtils.GetDataSetFromXmlString(retornado)
            End If
            Return dsRetorno

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            sMensaje = "Excepcion de envio" + ex.ToString()
            LogServer.SaveErrorInLogFile(sMensaje, New String() {retornado})
        Finally
            oEnviarRecibir = Nothing
        End Try

    End Function

    '---------------------------------------------------------------------------------------------------
#End Region

#Region " Métodos Privados "

#Region " Métodos de Actualización "
    '---------------------------------------------------------------------------------------------------
    Private Function CompruebaNuevaVersion() As Boolean
        Try
            ' A new updater is built on every check. Automatic polling and download on detection
            ' are off, so the only check is the explicit CheckForUpdate call below. One attempt
            ' with no delay keeps the check short.
            m_oAppUpdater = New AppUpdater

            m_oAppUpdater.AppStartConfigPath = "..\TorneRa.config"
            m_oAppUpdater.AutoFileLoad = False
            m_oAppUpdater.ChangeDetectionMode = ChangeDetectionModes.Both
            m_oAppUpdater.Downloader.DownloadRetryAttempts = 1
            m_oAppUpdater.Downloader.SecondsBetweenDownloadRetry = 0
            m_oAppUpdater.Downloader.UpdateRetryAttempts = 1
            m_oAppUpdater.Poller.AutoStart = False
            m_oAppUpdater.Poller.DownloadOnDetection = False
            m_oAppUpdater.Poller.InitialPollInterval = 15
            m_oAppUpdater.Poller.PollInterval = 30
            m_oAppUpdater.ShowDefaultUI = False
            ' The URL comes from the UrlUpdater appSettings key. Initialize must run after all the
            ' settings above are assigned.
            m_oAppUpdater.UpdateUrl = ConfigurationSettings.AppSettings.Get(m_URL_UPDATER)
            m_oAppUpdater.Initialize()

            Application.DoEvents()

            ' Returns True only when an update is found; otherwise the function ends with the
            ' Boolean default False.
            If m_oAppUpdater.Poller.CheckForUpdate() Then
                Return True
            End If
        Catch oWebEx As WebException
            ' The WebException status is logged as text and also passed to LogSavedException as
            ' its integer value, so callers can read the failure kind.
            LogServer.SaveErrorInLogFile(oWebEx, New String() {"Fallo en conexión que devuelve el estado: " & oWebEx.Status.ToString})
            Throw New LogSavedException(CInt(oWebEx.Status))
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException(oEx.Message)
        End Try
    End Function

    ''' <summary>
    ''' Needs m_oAppUpdater from a prior CompruebaNuevaVersion call. It deletes logs older than
    ''' seven days, downloads the update and, only if startDownload returns True, tells the user and
    ''' restarts the application.
    ''' </summary>
    Private Sub BajaNuevaVersionYReinicia()
        Try
            'Borramos los logs mas antiguos de 7 dias
            LogServer.DeleteOldFilesLog(Now.AddDays(-7))

            Application.DoEvents()

            If m_oAppUpdater.Downloader.startDownload Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextVersionNuevaTorneRa"))
                Application.DoEvents()
                m_oAppUpdater.RestartApp()
            End If
        Catch oWebEx As WebException
            LogServer.SaveErrorInLogFile(oWebEx, New String() {"Fallo en conexión que devuelve el estado: " & oWebEx.Status.ToString})
            Throw New LogSavedException(CInt(oWebEx.Status))
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorActualizarVersion"))
        End Try
    End Sub


#End Region

#Region " Métodos de Sincronización "
    '---------------------------------------------------------------------------------------------------
    Private Function CheckNumerosColegiado(ByVal sNumeroSerie As String, ByVal sFirmaNumeroSerie As String) As String

        ' Builds one DataSet with two DBCentral tables, CheckNumerosColegiado and ArqAutorizados.
        ' It serialises the DataSet with its schema and sends it with the colegiado id derived
        ' from the current entity, over an authenticated call.
        Dim dsDatosColegiados As DataSet
        Dim oArq As New ComponentesDeServidor.Arquitectos.Arquitecto
        Dim dbCmd As IDbCommand
        Dim iIdColegiado As Integer
        Dim xmlContentCheck As String
        Try
            dsDatosColegiados = New DataSet
            dbCmd = Consultas.dbCmdCheckNumerosColegiado()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosColegiados, "CheckNumerosColegiado")

            dbCmd = MejoraConsultas.m_dbCmdSelectArqAutorizadosDatos()
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDatosColegiados, "ArqAutorizados")
            iIdColegiado = oArq.GetIdColegiadoFromIdEntidad(EstadoDeUsuario.IdEntidadUsuario)

            xmlContentCheck = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(dsDatosColegiados)
            CheckNumerosColegiado = MejoraAccesoWebService.EjecutarConAutentificacion(sNumeroSerie, _
                                                               sFirmaNumeroSerie, _
                                                               GetType(EnviarRecibirServidor).Name, _
                                                               "CheckNumerosColegiado", iIdColegiado, xmlContentCheck)


        Catch oEx As LogSavedException
            CheckNumerosColegiado = False
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, New String() {sNumeroSerie, sFirmaNumeroSerie})
            Throw New LogSavedException()
        Finally
            oArq = Nothing
        End Try

        ' Runs only when no exception escaped the Try. Example: a reply of <OK/> followed by more
        ' markup becomes exactly <OK/>, which is what Sincronizar compares against; other replies
        ' are returned untouched.
        If CheckNumerosColegiado.StartsWith("<OK/>") Then
            CheckNumerosColegiado = "<OK/>"
        End If

    End Function
    '---------------------------------------------------------------------------------------------------
    Private Sub ActualizarFechas(ByVal dsInfoRecibida As DataSet)

        Dim oException As Exception
        Dim dbCmd As IDbCommand
        Dim UltimaSincronizacionServidor As Date
        Dim dsEstructuraDocumento As DataSet
        Dim dsRecorredor As DataRow
        Dim irecorredor As Integer
        Dim FechaModificacion As Date

        Dim dvVistaDocumento As DataView
        Dim iIndex As Integer
        Dim oDocumento As Documento
        Dim oExpediente As Expediente
        oExpediente = New Expediente
        oDocumento = New Documento
        dsEstructuraDocumento = New DataSet
        Dim sExpedientes As String
        Dim sDocumentos As String

        Try
            ' One timestamp is taken up front so every expediente, document and authorised row
            ' updated in this call gets the same modification time.
            FechaModificacion = Now
            ' Taken from the first Autorizados row only. If that table is missing or empty, the
            ' value stays at the Date default (year 1) and is still passed to the expediente
            ' updates.
            If Not dsInfoRecibida.Tables("Autorizados") Is Nothing AndAlso dsInfoRecibida.Tables("Autorizados").Rows.Count > 0 Then
                UltimaSincronizacionServidor = CType(dsInfoRecibida.Tables("Autorizados").Rows(0).Item("Fecha_Ultima_Sincronizacion_Servidor"), DateTime)
            End If

            sExpedientes = ""
            sDocumentos = ""

            If Not dsInfoRecibida.Tables("Modif_Documentos") Is Nothing AndAlso dsInfoRecibida.Tables("Modif_Documentos").Rows.Count > 0 Then
                ' The counter starts at 1 and is reset to 0 just before the increment, so each
                ' flush holds 50 rows. Example: 120 rows flush at rows 50 and 100, and the last 20
                ' are sent after the loop.
                irecorredor = 1
                For Each dsRecorredor In dsInfoRecibida.Tables("Modif_Documentos").Rows
                    If sExpedientes <> "" Then
                        sExpedientes = sExpedientes & " OR "
                    End If
                    If sDocumentos <> "" Then
                        sDocumentos = sDocumentos & " OR "
                    End If

                    ' Expediente ids are joined with OR without removing duplicates, so several
                    ' documents of one expediente add the same id more than once.
                    sExpedientes = sExpedientes & CInt(dsRecorredor("id_expediente"))
                    sDocumentos = sDocumentos & " ( id_expediente = " & CInt(dsRecorredor("id_expediente")) & " AND id_documento=" & CInt(dsRecorredor("id_documento")) & " ) "

                    'Por cada 50 registros que trato hago un update sino la select es rallentizada demasiado por el numero de ORs
                    If irecorredor >= 50 Then
                        dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionExpedientes(FechaModificacion, UltimaSincronizacionServidor, sExpedientes)
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                        dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionDocumentos(FechaModificacion, sDocumentos)
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                        sDocumentos = ""
                        sExpedientes = ""
                        irecorredor = 0
                    End If
                    irecorredor = irecorredor + 1
                Next

                If sExpedientes <> "" Then
                    dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionExpedientes(FechaModificacion, UltimaSincronizacionServidor, sExpedientes)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

                If sDocumentos <> "" Then
                    dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionDocumentos(FechaModificacion, sDocumentos)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

            End If

            ' Each authorised row gets its own server sync date. Unlike the earlier blocks, this
            ' loop has no check that the Autorizados table exists.
            For Each dsRecorredor In dsInfoRecibida.Tables("Autorizados").Rows
                dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionAutorizado(FechaModificacion, CType(dsRecorredor("Fecha_Ultima_Sincronizacion_Servidor"), DateTime))
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Next

            '14-02-2006 REcuerdo que en ultima_modificacion_fecha. Guardo ultima_modificacion_fecha. Cuando envio a un expediente para que me ponga la fecha
            'en ultima_modificacion_fecha lo que hago es poner fecha_ultima_sincronizacion_cliente.
            dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionExpedientes(FechaModificacion, UltimaSincronizacionServidor, Nothing)
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

            iIndex = 0
            sDocumentos = ""
            ' This counter starts at 0 and is reset to 0 before the increment. The first batch
            ' therefore holds 51 documents and the later ones 50. Example: 130 documents flush at
            ' 51 and 101, and the remaining 29 are sent after the loop.
            dsEstructuraDocumento = oDocumento.DameTodosDocumentosConEnvioCompleto("1")

            For Each dsRecorredor In dsEstructuraDocumento.Tables("Documentos").Rows
                If sDocumentos <> "" Then
                    ' OR has no spaces here, but each fragment starts and ends with a space, so
                    ' the joined text still reads as separate terms.
                    sDocumentos = sDocumentos & "OR"
                End If

                sDocumentos = sDocumentos & " ( id_expediente = " & CInt(dsRecorredor("id_expediente")) & " AND id_documento=" & CInt(dsRecorredor("id_documento")) & " ) "
                'Por cada 50 documentos que trato toca hacer update
                If iIndex >= 50 Then
                    dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionDocumentos(FechaModificacion, sDocumentos)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    iIndex = 0
                    sDocumentos = ""
                End If
                iIndex = iIndex + 1
            Next

            If sDocumentos <> "" Then
                dbCmd = MejoraConsultas.m_dbCmdUpdateFechaUltimaModificacionDocumentos(FechaModificacion, sDocumentos)
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If

            'ESTE GRAN BUCLE es para cuando hay diferentes usurios en un MDB y dos de ellos envian a un mismo
            'expediente.
            dvVistaDocumento = New DataView(dsInfoRecibida.Tables("SERVIDOR_Documentos"))
            For Each dsRecorredor In dsInfoRecibida.Tables("SERVIDOR_EXPEDIENTES").Rows
                'Marcamos los expediente sy documentos que son de otro usuario como sincronizados
                oExpediente.InsertarActualizacionExpediente(dsRecorredor("id_expediente"), _
                                                                FechaModificacion, _
                                                                False, _
                                                                UltimaSincronizacionServidor)

                'Solo marcamos el ultima sincronizacion de los documentos que le corresponden para no machacar fechas
                'que necesita.
                dvVistaDocumento.RowFilter = "id_Expediente = " & dsRecorredor("id_expediente")
                For iIndex = 0 To dvVistaDocumento.Count - 1
                    oDocumento.InsertarActualizacionDocumento(Nothing, _
                                                                dsRecorredor("id_expediente"), _
                                                                dvVistaDocumento.Item(iIndex)("id_documento"), _
                                                                FechaModificacion, _
                                                                False)
                Next
            Next

            'Actualizamos la fecha de la última sincronización
            EstadoDeUsuario.FechaUltimaSincro = FechaModificacion

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Sends the server the configured relational-data file setting and, when given, the re-sync
    ''' states as XML with schema. It authenticates with the serial number and token stored by
    ''' Sincronizar, so it must only run after that method has set them.
    ''' </summary>
    Private Sub ConfirmarSincronizacion(ByVal dSetDocsRetiradosyResincronizados As DataSet)
        Dim xmlContentInfo As String
        Dim sPath As String

        Try
            sPath = ConfigurationSettings.AppSettings.Get("FicheroDatosRelacionalesSincro")

            If Not dSetDocsRetiradosyResincronizados Is Nothing Then
                ' Without a dataset, xmlContentInfo stays Nothing and is sent that way.
                xmlContentInfo = Generic.ServiceComponents.XmlUtils.GetXmlDataAndSchemaFromDataset(dSetDocsRetiradosyResincronizados)
            End If

            MejoraAccesoWebService.EjecutarConAutentificacion(m_sNumSerie, _
                                       m_sFirmaNumSerieToken, _
                                       GetType(EnviarRecibirServidor).Name, _
                                       "ConfirmarSincronizacion", EstadoDeUsuario.IdEntidadUsuario, sPath, xmlContentInfo)


        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, New String() {oEx.Message})
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Confirmation without re-sync data, used when completing a previous sync.
    ''' </summary>
    Private Sub ConfirmarSincronizacion()

        Try
            ConfirmarSincronizacion(Nothing)

        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, New String() {oEx.Message})
            Throw New LogSavedException
        End Try
    End Sub


    '---------------------------------------------------------------------------------------------
    Private Function ComprobarEstadoUltimaSincronizacion(ByVal sPathRelativoMDB As String) As Boolean
        Dim ds As New DataSet
        Dim oBackupUltSinc As BackUp
        Dim sPathConBjFile As String

        oBackupUltSinc = New BackUp

        Try
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandoUltimaSincronizacion"), False, False)
            ' Receives data left over from the previous sync into the same instance directory
            ' lists that Sincronizar's Finally later deletes. It then dates the data, confirms it
            ' and takes another sync backup.
            ds = oRecibirInformacion.RecibirInformacionNueva(oArrayDirectoriosAntiguos, oArrayDirectoriosNuevos, True)

            ActualizarFechas(ds)
            ConfirmarSincronizacion()
            oBackupUltSinc.hacerBackupSincronizacion(sPathRelativoMDB)
        Catch ex As Exception
            ' The null-conditional operator makes each test False when an inner exception is
            ' missing. Only two cases are tolerated so that Sincronizar continues: a missing
            ' directory, or a missing file whose name starts with the configured relational-data
            ' file setting. Anything else shows the integrity message and is rethrown into
            ' Sincronizar's backup-restore path.
            If TypeOf ex.InnerException?.InnerException Is DirectoryNotFoundException Then
            ElseIf ((TypeOf ex.InnerException?.InnerException Is FileNotFoundException) _
                    AndAlso (DirectCast(ex.InnerException.InnerException, FileNotFoundException).FileName.StartsWith(ConfigurationSettings.AppSettings("FicheroDatosRelacionalesSincro")))) Then
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString(RESOURCE_ERROR_INTEGRIDAD_DOCUMENTAL))
                Throw ex
            End If
        Finally
            oBackupUltSinc = Nothing
        End Try
    End Function

#End Region


#Region " Descargas Server cfg "

    ''' <summary>
    ''' Clears the forced-send flag on signature instances that have it set to 1. This runs after
    ''' the data was sent, so the flag does not trigger another forced send.
    ''' </summary>
    Private Sub ActualizaElementosFirmadosConEnvioForzado()

        Dim row_dsnuevaTabla As DataRow
        Dim dsnuevaTabla As New DataSet
        Dim dbCmd As IDbCommand
        Dim sSql As String

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectinstanciasfirmasEnvioForzado
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsnuevaTabla, "Nuevas_InstanciasFirmas_EnvioForzado")

            For Each row_dsnuevaTabla In dsnuevaTabla.Tables("Nuevas_InstanciasFirmas_EnvioForzado").Rows
                If row_dsnuevaTabla("Id_Elemento_Firmado_Forzar_Envio") = 1 Then   ' = true
                    sSql = "update instancias_firmas set id_elemento_firmado_forzar_envio=0" & _
                            " where id_elemento_Firmado=" & CInt(row_dsnuevaTabla("id_elemento_firmado")).ToString() & _
                            " And Id_Certificado=" & CInt(row_dsnuevaTabla("id_certificado")).ToString()
                    ' The command from the select is reused: only its text is replaced for each
                    ' update, and the id values are converted with CInt before being concatenated.
                    dbCmd.CommandText = sSql
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If
            Next

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, New String() {oEx.Message})
            Throw New LogSavedException
        Finally
            dsnuevaTabla = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as for signature instances, but on archive rows. The DBNull check lets rows
    ''' without a flag value be skipped instead of compared.
    ''' </summary>
    Private Sub ActualizaArchivosConEnvioForzado()

        Dim row_dsnuevaTabla As DataRow
        Dim dsnuevaTabla As New DataSet
        Dim dbCmd As IDbCommand
        Dim sSql As String

        Try

            dbCmd = MejoraConsultas.m_dbCmdSelectArchivosEnvioForzado
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsnuevaTabla, "Archivos_EnvioForzado")

            For Each row_dsnuevaTabla In dsnuevaTabla.Tables("Archivos_EnvioForzado").Rows
                If row_dsnuevaTabla("Envio_Forzado") IsNot DBNull.Value AndAlso row_dsnuevaTabla("Envio_Forzado") = 1 Then   ' = true
                    sSql = "update archivos set Envio_Forzado=0" & _
                            " where id_archivo=" & CInt(row_dsnuevaTabla("id_archivo")).ToString()
                    dbCmd.CommandText = sSql
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If
            Next

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, New String() {oEx.Message})
            Throw New LogSavedException
        Finally
            dsnuevaTabla = Nothing
        End Try
    End Sub

#End Region

#Region " PreSincro "
    '---------------------------------------------------------------------------------------------------
    Private Sub PreSincro(ByRef dSetReSincro As DataSet)

        Try
            ' A Nothing dataset skips all pre-sync work. The order is document removal, then
            ' entity merging, then path rewriting. A path-rewrite failure is ignored, while
            ' failures in the first two propagate.
            If Not dSetReSincro Is Nothing Then
                ReSincronizacion(dSetReSincro.Tables.Item("DocumentosResincronizar"))
                Application.DoEvents()

                FusionarEntidades(dSetReSincro.Tables.Item("EntidadesFusionadas"))

                Try
                    ActualizarRutasAbsolutas()
                Catch ex As Exception
                End Try
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub ReSincronizacion(ByRef dTableResincronizacion As DataTable)

        Try
            ' An empty table does nothing. Rows are handed on without copying, so state changes
            ' land in the caller's dataset.
            If dTableResincronizacion.Rows.Count > 0 Then
                EliminaDocumentosySincronizaEstado(dTableResincronizacion)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New LogSavedException
        End Try

    End Sub

    '---------------------------------------------------------------------------------------------------
    Private Sub EliminaDocumentosySincronizaEstado(ByRef dTableDocs As DataTable)

        Dim dateSincRec As Date
        Dim dsRowDocsRetirar As DataRow
        Dim iResult As Integer
        Dim oDocumento As New Documento
        Dim oExpediente As New Expediente

        Try
            If dTableDocs.Rows.Count > 0 Then
                For Each dsRowDocsRetirar In dTableDocs.Rows
                    ' Only rows in Pendiente state are processed. Each row's state is rewritten in
                    ' place: EliminadoEnCliente when BorrarDocumento returns 1,
                    ' EliminacionNoPermitidaEnTraza for any other result. These states are read
                    ' back after the sync by CompruebaEstadosDocumentosTrasSincronizacion.
                    If dsRowDocsRetirar("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Pendiente Then

                        ' The expediente's server update is recorded before the document is
                        ' deleted.
                        oExpediente.UpdateActualizacionExpedienteServidor(dsRowDocsRetirar("Id_Expediente"), dateSincRec, False)
                        iResult = oDocumento.BorrarDocumento(dsRowDocsRetirar("Id_Expediente"), dsRowDocsRetirar("Id_Documento"), True)

                        If iResult = 1 Then
                            dsRowDocsRetirar("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.EliminadoEnCliente
                        Else
                            dsRowDocsRetirar("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.EliminacionNoPermitidaEnTraza
                        End If
                    End If
                Next
            End If

        Catch oEx As LogSavedException
            Throw oEx

        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx, New String() {oEx.Message})
            Throw New LogSavedException
        Finally
            If Not oExpediente Is Nothing Then
                oExpediente = Nothing
            End If
            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If
        End Try
    End Sub

    '---------------------------------------------------------------------------------------------------
    Private Function CompruebaEstadosDocumentosTrasSincronizacion(ByVal dSetPreSincro As DataSet) As DataSet
        Dim oDocumento As New Documento
        Dim dSetReSincroAnalizado As DataSet
        Dim dTableReArmadoReSincro As DataTable
        Dim dsRowDocsTratados As DataRow
        Dim aEstadosDocumentos(0) As Integer
        'Los estados 19 y 20 en esta versión serán estados 22 (efectuado a nivel MDB origen).
        aEstadosDocumentos(0) = 22

        Try
            'Aqui solo traigo los documentos marcados como 0:Para Retirar.  "DocumentosResincronizar"
            dSetReSincroAnalizado = oDocumento.DameDocumentosCuyoEstado(20, Nothing, aEstadosDocumentos, "", "")
            dTableReArmadoReSincro = New DataTable
            ' Working on a copy leaves the pre-sync table unchanged. The first New DataTable is
            ' simply replaced by the copy.
            dTableReArmadoReSincro = dSetPreSincro.Tables("DocumentosResincronizar").Copy
            'Resincronizo los documentos resincronizados de los estados.
            If dTableReArmadoReSincro.Rows.Count > 0 Then
                ' Example: a row marked EliminadoEnCliente whose document exists again after
                ' receiving becomes Resincronizado. A row in any state whose document no longer
                ' exists becomes EliminadoEnCliente. A row whose document exists and has another
                ' state is left as is.
                For Each dsRowDocsTratados In dTableReArmadoReSincro.Rows
                    If oDocumento.bExisteDocumento(CInt(dsRowDocsTratados("Id_Expediente")), CInt(dsRowDocsTratados("Id_Documento"))) Then
                        If dsRowDocsTratados("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.EliminadoEnCliente Then
                            dsRowDocsTratados("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.Resincronizado
                        End If
                    Else
                        dsRowDocsTratados("Id_Estado_Resincronizacion") = ComponentesDeServidor.Constantes.iTiposEstadosResincronizacion.EliminadoEnCliente
                    End If
                Next
            End If
            ' The copy is added because the table may only have one parent. Clearing the local
            ' variables in Finally does not affect the DataSet already returned.
            dSetReSincroAnalizado.Tables.Add(dTableReArmadoReSincro.Copy)
            Return dSetReSincroAnalizado


        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New LogSavedException
        Finally
            If Not oDocumento Is Nothing Then
                oDocumento = Nothing
            End If
            dTableReArmadoReSincro = Nothing
            dSetReSincroAnalizado = Nothing
            oDocumento = Nothing
        End Try
    End Function
#End Region

#Region "Fusionar Entidades"

    Private Sub FusionarEntidades(ByVal dtableEntidadesFusionadas As DataTable)
        Dim drow As DataRow
        Dim dtableEntidadesOrdenadas As DataTable
        Dim oEncargante As Encargante
        Dim dvEntidades As DataView
        Dim iIndex As Integer
        Dim iIndex2 As Integer

        Try
            oEncargante = New Encargante
            dtableEntidadesOrdenadas = New DataTable

            ' Clone copies only the schema, so the ordered rows are added into an empty table with
            ' the same columns.
            dtableEntidadesOrdenadas = dtableEntidadesFusionadas.Clone

            dvEntidades = New DataView(dtableEntidadesFusionadas)
            ' Rows are copied in ascending Ultima_Modificacion_Fecha order, so merges are applied
            ' oldest first. Example: rows dated T2 then T1 are processed as T1 then T2.
            dvEntidades.Sort = "Ultima_Modificacion_Fecha"

            For iIndex = 0 To dvEntidades.Table.Rows.Count - 1
                drow = dtableEntidadesOrdenadas.NewRow
                For iIndex2 = 0 To dvEntidades.Table.Columns.Count - 1
                    drow(iIndex2) = dvEntidades.Item(iIndex)(iIndex2)
                Next
                dtableEntidadesOrdenadas.Rows.Add(drow)
            Next

            ' Must run before FusionarEntidadesTorneRa, which merges into the destination ids.
            InsertarEntidadesFusionadasDestino(dtableEntidadesOrdenadas)
            oEncargante.FusionarEntidadesTorneRa(dtableEntidadesOrdenadas, EstadoDeUsuario.UsuarioConectado)

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEncargante = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Makes sure every merge destination exists locally before merging. A missing destination
    ''' entity is created from the origin's data under the destination id, and the origin's
    ''' encargante profile is copied too. A destination that exists but lacks an encargante profile
    ''' gets only that profile.
    ''' </summary>
    Private Sub InsertarEntidadesFusionadasDestino(ByVal dtableEntidadesFusionadas As DataTable)
        Dim oEntidadAut As Entidad
        Dim oEncargante As Encargante
        Dim dsDataSet As DataSet
        Dim dsDataSet2 As DataSet
        Dim iIndex As Integer
        Dim iIdOrigen As Integer
        Dim iIdDestino As Integer

        Try
            oEntidadAut = New Entidad
            oEncargante = New Encargante
            dsDataSet = New DataSet
            dsDataSet2 = New DataSet

            If Not dtableEntidadesFusionadas Is Nothing Then
                For iIndex = 0 To dtableEntidadesFusionadas.Rows.Count - 1
                    iIdOrigen = dtableEntidadesFusionadas.Rows(iIndex).Item("id_entidad_origen")
                    iIdDestino = dtableEntidadesFusionadas.Rows(iIndex).Item("id_entidad_destino")

                    'Si no existe en el MDB actual la entidad a la que tengo que fusionar.
                    If Not oEntidadAut.ExisteEntidad(iIdDestino) Then
                        dsDataSet = oEntidadAut.GetEntidad(iIdOrigen)
                        If dsDataSet.Tables(0).Rows.Count > 0 Then
                            Dim strObservaciones As String = ""
                            ' A DBNull observaciones value becomes an empty string before
                            ' insertion. The other copied columns are passed as read.
                            If (Not dsDataSet.Tables(0).Rows(0).Item("observaciones") Is DBNull.Value) Then
                                strObservaciones = CType(dsDataSet.Tables(0).Rows(0).Item("observaciones"), String)
                            End If
                            oEntidadAut.InsertEntidad(iIdDestino, _
                                                      dsDataSet.Tables(0).Rows(0).Item("id_tipo_entidad"), _
                                                      dsDataSet.Tables(0).Rows(0).Item("nif"), _
                                                      dsDataSet.Tables(0).Rows(0).Item("ultima_modificacion_usuario"), _
                                                      strObservaciones)
                        End If

                        'Compruebo si el encargante tambien tenia perfil de encargante y lo reproduzco.
                        dsDataSet2 = oEncargante.GetEntidadEncargante(iIdOrigen)
                        If dsDataSet2.Tables(0).Rows.Count > 0 Then
                            oEncargante.InsertEncargante(iIdDestino, _
                                                         dsDataSet2.Tables(0).Rows(0).Item("id_tipo"), _
                                                         dsDataSet2.Tables(0).Rows(0).Item("ultima_modificacion_usuario"))
                        End If
                    Else
                        If Not oEncargante.ExisteEncargante(iIdDestino) Then
                            'Compruebo si el encargante tambien tenia perfil de encargante y lo reproduzco.
                            dsDataSet2 = oEncargante.GetEntidadEncargante(iIdOrigen)
                            If dsDataSet2.Tables(0).Rows.Count > 0 Then
                                oEncargante.InsertEncargante(iIdDestino, _
                                                             dsDataSet2.Tables(0).Rows(0).Item("id_tipo"), _
                                                             dsDataSet2.Tables(0).Rows(0).Item("ultima_modificacion_usuario"))
                            End If
                        End If
                    End If
                Next
            End If

        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oEntidadAut = Nothing
            oEncargante = Nothing
            dsDataSet = Nothing
        End Try
    End Sub

#End Region

#Region " Actualizar Rutas Absolutas "
    ''' <summary>
    ''' Rewrites absolute file routes read from DBCache into routes relative to the application
    ''' folder, writing the updates to DBCentral. Example: with the startup folder X\App, a route
    ''' X\App\docs\a.pdf becomes docs\a.pdf.
    ''' </summary>
    Friend Sub ActualizarRutasAbsolutas()
        Dim sSql As String
        Dim iIdArchivo As Integer
        Dim i As Integer
        Dim oEst As EstructuraDocumental
        Dim dbCmd As IDbCommand
        Dim dsDatosMdbServidor As DataSet
        Dim sRutaActualizada As String

        Try
            oEst = New EstructuraDocumental
            dsDatosMdbServidor = New DataSet
            dbCmd = dbCmdSelectArchivosDeExpedienteConRuta(Application.StartupPath & "\")
            Database.Item("DBCache").GetDataSetFromQuery(dbCmd, dsDatosMdbServidor, "Archivos")

            For i = 0 To dsDatosMdbServidor.Tables(0).Rows.Count - 1
                ' The query also returns the rows without a route, which have nothing to rewrite.
                If IsDBNull(dsDatosMdbServidor.Tables(0).Rows(i).Item("ruta")) Then Continue For
                iIdArchivo = dsDatosMdbServidor.Tables(0).Rows(i).Item("id_archivo")

                ' The first pass strips the startup path including its trailing backslash, so the
                ' stored route does not start with a separator.
                sRutaActualizada = dsDatosMdbServidor.Tables(0).Rows(i).Item("ruta").Replace(Application.StartupPath & "\", "")
                ' Single quotes in the route are doubled so the value stays a valid SQL string
                ' literal.
                sSql = "UPDATE ARCHIVOS SET RUTA='" & sRutaActualizada.Replace("'", "''") & "' where id_archivo =" & iIdArchivo.ToString
                dbCmd = Database.Item("DBCentral").NewCommand()
                dbCmd.CommandText = sSql
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Next

            ' The second pass matches the startup path without a backslash and strips only that
            ' prefix, covering routes the first pattern did not match.
            dbCmd = dbCmdSelectArchivosDeExpedienteConRuta(Application.StartupPath)
            Database.Item("DBCache").GetDataSetFromQuery(dbCmd, dsDatosMdbServidor, "Archivos")

            For i = 0 To dsDatosMdbServidor.Tables(0).Rows.Count - 1
                iIdArchivo = dsDatosMdbServidor.Tables(0).Rows(i).Item("id_archivo")
                'Si la ruta es nula lo paso también.
                If IsDBNull(dsDatosMdbServidor.Tables(0).Rows(i).Item("ruta")) Then Continue For
                sRutaActualizada = dsDatosMdbServidor.Tables(0).Rows(i).Item("ruta").Replace(Application.StartupPath, "")
                sSql = "UPDATE ARCHIVOS SET RUTA='" & sRutaActualizada.Replace("'", "''") & "' where id_archivo =" & iIdArchivo.ToString
                dbCmd = Database.Item("DBCentral").NewCommand()
                dbCmd.CommandText = sSql
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Next
        Catch oLogSaved As LogSavedException
            Throw oLogSaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsDatosMdbServidor = Nothing
            oEst = Nothing
        End Try
    End Sub

    '----------------------------------------------------------------------------------
    Public Function dbCmdSelectArchivosDeExpedienteConRuta(ByVal sRuta As String) As IDbCommand
        Dim sbSqlSelectAntiguos As StringBuilder

        Try
            sbSqlSelectAntiguos = New StringBuilder(532)
            sbSqlSelectAntiguos.Append("SELECT archivos.ruta , archivos.id_estado_informatico , estructura_documental_archivos.fecha_final,estructura_documental_archivos.id_estructura, archivos.id_archivo ")
            sbSqlSelectAntiguos.Append("FROM (estructura_documental ")
            sbSqlSelectAntiguos.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            sbSqlSelectAntiguos.Append("= estructura_documental_archivos.id_estructura) ")
            sbSqlSelectAntiguos.Append("INNER JOIN archivos ON estructura_documental_archivos.id_archivo = archivos.id_archivo ")
            sbSqlSelectAntiguos.Append("WHERE   ")
            ' The literal is built by the database library's wildcard helper from sRuta. Rows with
            ' a null route are selected too, which is why both loops skip DBNull routes.
            sbSqlSelectAntiguos.Append(" ( ARCHIVOS.Ruta like " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(Generic.Databases.QueryLiteral.WildCard.After, sRuta, Generic.Databases.QueryLiteral.WildCard.After) & " or archivos.ruta is null) ")

            Return Database.Item("DBCentral").NewCommand(sbSqlSelectAntiguos.ToString)
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not sbSqlSelectAntiguos Is Nothing Then
                ' Clearing the builder in Finally happens after the command was created, so the
                ' returned command keeps its text.
                sbSqlSelectAntiguos.Length = 0
            End If
        End Try

    End Function

#End Region

    '---------------------------------------------------------------------------------------------------
#End Region

    '---------------------------------------------------------------------------------------------------
    Public Function DescargarpfxColegiado(ByRef sRutaServerPfx As String, ByRef sContenedor As String, ByRef sPassWordCer As String) As Boolean
        Try
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobandoConexion"), False, True)
            ' Without a connection the download is skipped and the function returns False without
            ' showing a message.
            If Util_EnviarRecibir.SincroFechaHora Then
                Util_EnviarRecibir.CierraInfoProgreso()
                DescargarpfxColegiado = DescargaPfxColegiado(sRutaServerPfx, sContenedor, sPassWordCer)
                Util_EnviarRecibir.CierraInfoProgreso()
            Else
                Util_EnviarRecibir.CierraInfoProgreso()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            Util_EnviarRecibir.CierraInfoProgreso()
        End Try

    End Function


    ''' <summary>
    ''' Asks the server for pfx import data tied to the token certificate's serial number. On a
    ''' positive reply it fills the three ByRef arguments and downloads the pfx file into the local
    ''' pfx folder. A reply not starting with &lt; is shown as an error and the function returns
    ''' False.
    ''' </summary>
    Private Function DescargaPfxColegiado(ByRef sRutaServerPfx As String, ByRef sContenedor As String, ByRef sPassWordCer As String) As Boolean
        Dim ds As DataSet
        Dim auth As Generic.Security.Authentication
        Dim wsClientFile As WebServiceFileClient

        Dim sResult As String
        Dim sRutaLocalPfx As String
        Dim aResulPfx() As String
        Dim aSeparadores() As String
        Dim sNumeroSerieCertVersionTokenServidor As String
        Dim be As BusinessException
        Dim oLog As LogSavedException
        Dim e As Exception
        Dim aParametros As Object()

        Try

            ReDim aSeparadores(0)
            aSeparadores(0) = "="
            wsClientFile = New WebServiceFileClient

            sRutaLocalPfx = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RutaCertificados") & "\pfx\"

            ' The local pfx folder under the configured certificate path is created on first use.
            If Not Directory.Exists(sRutaLocalPfx) Then
                Directory.CreateDirectory(sRutaLocalPfx)
            End If

            auth = New Generic.Security.Authentication
            sNumeroSerieCertVersionTokenServidor = auth.GetTokenCertificateSerialNumber(0)
            Application.DoEvents()

            sResult = MejoraAccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "DameInfoImportacionPfx", EstadoDeUsuario.IdEntidadUsuario, sNumeroSerieCertVersionTokenServidor)
            Application.DoEvents()

            If Not sResult.StartsWith("<") Then
                WinMsgForm.ShowError(sResult)
            Else
                ' The reply is split on equals signs. Example: <True=\srv\a.pfx=c1=p1/> gives the
                ' parts <True, \srv\a.pfx, c1 and p1/>. The first part minus its < converts to
                ' True.
                aResulPfx = sResult.Split(aSeparadores, System.StringSplitOptions.RemoveEmptyEntries)
                DescargaPfxColegiado = CType(aResulPfx(0).Substring(1), Boolean)

                If DescargaPfxColegiado = True Then
                    sRutaServerPfx = aResulPfx(1)
                    sContenedor = aResulPfx(2)
                    ' The last part is cut at its first slash, so p1/> yields p1.
                    sPassWordCer = aResulPfx(3).Substring(0, aResulPfx(3).IndexOf("/"))
                    sRutaLocalPfx = sRutaLocalPfx & IOUtils.GetFileNameFromPath(sRutaServerPfx)

                    ' New Object(4) creates five slots: entity, user, the FILE mode, the local
                    ' target path and the server path for the remote file server's Read call.
                    aParametros = New Object(4) {}
                    aParametros(0) = EstadoDeUsuario.IdEntidadUsuario
                    aParametros(1) = EstadoDeUsuario.UsuarioConectado
                    aParametros(2) = "FILE"
                    aParametros(3) = sRutaLocalPfx
                    aParametros(4) = sRutaServerPfx
                    MejoraAccesoWebService.RecibirConWSE(GetType(Generic.ServiceComponents.Server.RemoteFileServer).Name, "Read", aParametros)
                End If
            End If

            Return DescargaPfxColegiado

        Catch be
            Throw be
        Catch oLog
            Throw oLog
        Catch e
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    '---------------------------------------------------------------------------------------------------
    Public Sub RenovarCertificado()
        Dim sResult As String
        Dim be As BusinessException
        Dim oLog As LogSavedException
        Dim e As Exception

        Try
            Application.DoEvents()
            ' The description sent is built by concatenation without a space. Example: entity 12
            ' and user u1 give Entidad 12User=u1.
            sResult = MejoraAccesoWebService.Ejecutar(GetType(EnviarRecibirServidor).Name, "RenovarCertificado", EstadoDeUsuario.IdEntidadUsuario, "Entidad " & EstadoDeUsuario.IdEntidadUsuario.ToString & "User=" & EstadoDeUsuario.UsuarioConectado)
            Application.DoEvents()

            ' Any reply starting with < counts as success and triggers removal of signatures on
            ' files that were never uploaded; other text is shown as the error.
            If Not sResult.StartsWith("<") Then
                WinMsgForm.ShowError(sResult)
            Else
                BorrarFirmasFicherosSinSubirDespuesRevocacionCertificado()
            End If

        Catch be
            Throw be
        Catch oLog
            Throw oLog
        Catch e
            LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' For each signed element on files not yet sent in open documents, the element reference on
    ''' the archive row is nulled first, then the signature instances for that element are deleted.
    ''' </summary>
    Private Sub BorrarFirmasFicherosSinSubirDespuesRevocacionCertificado()
        Dim dbCmd As IDbCommand
        Dim dsElementosFirmados As DataSet
        Dim i As Integer
        Dim [oF] As FirmaDigital

        Try
            dsElementosFirmados = New DataSet
            dbCmd = Consultas.dbCmdSelectFirmasDeArchivosSinEnviarEnDocumentosEnvioAbierto
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsElementosFirmados, "ElementosFirmados")
            [oF] = New FirmaDigital

            For i = 0 To dsElementosFirmados.Tables(0).Rows.Count - 1
                dbCmd = Consultas.dbCmdUpdateNullElementoFirmadoEnArchivo(dsElementosFirmados.Tables(0).Rows(i).Item("id_elemento_firmado"))
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
                [oF].BorrarElementoFirmadoInstanciasFirmasArchivo(dsElementosFirmados.Tables(0).Rows(i).Item("id_elemento_firmado"))
            Next

        Catch oLogEx As LogSavedException
            Throw oLogEx
        Catch oEx As Exception
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
            [oF] = Nothing
        End Try

    End Sub

End Class
