' Shared helpers for the synchronization client. Most methods pick a service client: EnviarRecibir
' or MejoraEnviarRecibir, as CompruebaNuevaSincro decides from a version XML that is downloaded
' and cached on disk. Other methods cover clock and connection checks, token authentication,
' file-signature checks, application updates through AppUpdater and file-code validation. They all
' drive one progress window, frmVentana. It is opened by IniciarInfoProgreso or by
' ActualizaInfoProgreso with bCargar True, and closed by CierraInfoProgreso. HayNuevaVersion must
' run before BajaNuevaVersionYReinicia, because it creates the m_oAppUpdater that the download
' uses. Errors are mostly logged and rethrown as LogSavedException carrying a resource text.
Imports SolteVan.TorneRa.MejoraServiciowebTortafen
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Generic.Resources
Imports Generic.Security
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports System.Net
Imports System.Windows.Forms
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic
Imports System.Security
Imports System.Text.RegularExpressions
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.UtilityForms
Imports Gui.Forms
Imports System.Configuration


Public Module Util_EnviarRecibir

#Region "Constantes"

    Public Const ZIP_FILE As String = "ZIP"
    Public Const PDF_FILE As String = "PDF"

    Public Const XML_OK As String = "<OK/>"
    Public Const XML_FALSE As String = "<FALSE/>"
    Public Const XML_ERROR As String = "<ERROR/>"

    Public Const KEY_FICH_INFO_RELACIONAL As String = "FicheroDatosRelacionalesSincro"
    Public Const KEY_COMPRESSION_PATH As String = "CompressionPath"

    ''' <summary>
    ''' Keys passed to ResourcesPool.GetString for user-facing texts. RESOURCE_ERROR_OBTENER_FIRMA
    ''' is public and is also used, qualified by the module name, inside bComprobarAutenticacion.
    ''' </summary>
    Public Const RESOURCE_ERROR_OBTENER_FIRMA As String = "TextErrorObtenerFirma"
    Private Const RESOURCE_ERROR_CONEXION As String = "TextErrorHTTPSinc"
    Private Const RESOURCE_ERROR_INSERTAR_TOKEN As String = "TextInsertarToken"
    Private Const RESOURCE_ERROR_FECHAS As String = "TextMessageNoCoincidenFechasYHoras"
    Private Const RESOURCE_DESEA_CONTINUAR As String = "TextDeseaContinuar"

    ''' <summary>
    ''' AppSettings key pair. The Url key gives the address of the version XML, and the Xml key
    ''' gives the relative path that IOUtils resolves to the local cached copy read by
    ''' CompruebaNuevaSincro.
    ''' </summary>
    Private Const m_URL_SINCROVERSION As String = "UrlSincroVersion"
    Private Const m_XML_SINCROVERSION As String = "ConfigXmlVersionSincro"

    ''' <summary>
    ''' Same kind of key pair, used by CompruebaVersionActualizacion for the update-version XML and
    ''' its local copy.
    ''' </summary>
    Private Const m_URL_ACTUALIZACIONVERSION As String = "UrlActualizacionVersion"
    Private Const m_XML_ACTUALIZACIONVERSION As String = "ConfigXmlVersionActualizacion"

    ''' <summary>
    ''' AppSettings key holding the address assigned to AppUpdater.UpdateUrl in HayNuevaVersion.
    ''' </summary>
    Private Const m_URL_UPDATER As String = "UrlUpdater"

#End Region

#Region "Variables locales"

    ''' <summary>
    ''' The single progress window shared by every progress routine below. It is Nothing while no
    ''' window is open. IniciarInfoProgreso creates it only when it is Nothing, and
    ''' CierraInfoProgreso disposes it and resets it to Nothing, so any caller that closes it also
    ''' closes the window another caller opened.
    ''' </summary>
    Private frmVentana As FormSincroInfo
    ''' <summary>
    ''' Created and configured afresh by each HayNuevaVersion call. BajaNuevaVersionYReinicia reads
    ''' its Downloader, so without a prior HayNuevaVersion that access fails and ends as a
    ''' LogSavedException carrying TextErrorActualizarVersion.
    ''' </summary>
    Private m_oAppUpdater As AppUpdater
    ''' <summary>
    ''' Filled by CompruebaVersionActualizacion, either from the urlservicioweb column of the update
    ''' XML or from an AppSettings fallback. It keeps its previous value when that method fails
    ''' before the assignment.
    ''' </summary>
    Public UrlMejoraServicioWebTortafen As String

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Returns what EnviarRecibir.ComparaFechaYHora returns, and calls
    ''' MejoraAccesoWebService.SincroFechaHora only when that result is True. A WebException becomes
    ''' a message chosen by ErrorPersonalization from its status. A LogSavedException thrown inside
    ''' one Catch is not caught by the sibling Catch blocks, so each failure is mapped exactly once.
    ''' </summary>
    Public Function SincroFechaHora() As Boolean
        Dim oEnviarRecibir As New EnviarRecibir
        Dim sFechaServidor As String

        Try
            SincroFechaHora = oEnviarRecibir.ComparaFechaYHora
            'si se ha conectado correctamente, la hora coincide...
            If SincroFechaHora Then sFechaServidor = SolteVan.TorneRa.MejoraAccesoWebService.SincroFechaHora()

        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "", "Error en SincroFechaHora. status: " & webEx.Status.ToString)
            Throw New LogSavedException(ErrorPersonalization.sWebErrorPersonalization(webEx.Status))
        Catch loEx As LogSavedException
            SincroFechaHora = False
            If Not loEx.Message Is Nothing Then
                ' When the inner message contains "WSE", the connection text is thrown with a
                ' suffix naming that layer. That Throw leaves the block, so the plain connection
                ' error after it is reached only in the other case.
                If loEx.Message.IndexOf("WSE") <> -1 Then
                    Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION) & " Microsoft WSE ")
                End If
            End If
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        Catch ex As Exception
            SincroFechaHora = False
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        End Try
    End Function

    ''' <summary>
    ''' Calls CompruebaNuevaSincro() in connected mode, which refreshes the cached version XML, and
    ''' then runs SincronizarTablaCertificados on only the chosen client. The improved client
    ''' receives False, and the old client's call takes no argument.
    ''' </summary>
    Public Function PrimeraSincronizacionTablaCertificados() As Boolean
        Dim bConSinc As Boolean
        Dim bConSincMejoraWS As Boolean
        Dim oMejoraEnviarRecibir As New MejoraEnviarRecibir
        Dim OldEnviarRecibir As New EnviarRecibir
        Try
            ' se comprueba si hay que utilizar la Mejora ws
            bConSinc = CompruebaNuevaSincro()
            If (bConSinc) Then
                bConSincMejoraWS = True
            End If

            If bConSincMejoraWS = True Then
                oMejoraEnviarRecibir = New MejoraEnviarRecibir
            Else
                OldEnviarRecibir = New EnviarRecibir
            End If

            If bConSincMejoraWS = True Then
                PrimeraSincronizacionTablaCertificados = oMejoraEnviarRecibir.SincronizarTablaCertificados(False)
            Else
                PrimeraSincronizacionTablaCertificados = OldEnviarRecibir.SincronizarTablaCertificados()
            End If

        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "", "Error en SincroFechaHora. status: " & webEx.Status.ToString)
            Throw New LogSavedException(ErrorPersonalization.sWebErrorPersonalization(webEx.Status))
        Catch loEx As LogSavedException
            ' Any LogSavedException from the choice or from the synchronization is replaced by the
            ' generic connection text, so its original message does not reach the caller.
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        End Try
    End Function

    ''' <summary>
    ''' Only the error mapping happens here. The Boolean is whatever EnviarRecibir.ComparaFechaYHora
    ''' returns, so callers use that call as the connection probe.
    ''' </summary>
    Public Function CompruebaConexion() As Boolean
        Dim oEnviarRecibir As New EnviarRecibir
        Dim sFechaServidor As String
        Try
            Return oEnviarRecibir.ComparaFechaYHora

        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "", "Error en SincroFechaHora. status: " & webEx.Status.ToString)
            Throw New LogSavedException(ErrorPersonalization.sWebErrorPersonalization(webEx.Status))
        Catch loEx As LogSavedException
            CompruebaConexion = False
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        Catch ex As Exception
            CompruebaConexion = False
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        End Try
    End Function

    ''' <summary>
    ''' Always goes to MejoraEnviarRecibir, without consulting CompruebaNuevaSincro. The returned
    ''' DataSet comes straight from CompruebaEsColegiadodeTORTAFEN, and failures are mapped as in
    ''' CompruebaConexion.
    ''' </summary>
    Public Function CompruebaIdColegiado(ByVal iIdColegiado As Integer) As DataSet
        Dim oEnviarRecibir As New EnviarRecibir
        Dim oMejoraEnviarRecibir As MejoraEnviarRecibir
        Dim sFechaServidor As String
        Dim dsEsColegiado As DataSet
        Dim bConecta As Boolean
        Try
            oMejoraEnviarRecibir = New MejoraEnviarRecibir
            dsEsColegiado = oMejoraEnviarRecibir.CompruebaEsColegiadodeTORTAFEN(iIdColegiado)
            Return dsEsColegiado

        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "", "Error en SincroFechaHora. status: " & webEx.Status.ToString)
            Throw New LogSavedException(ErrorPersonalization.sWebErrorPersonalization(webEx.Status))
        Catch loEx As LogSavedException
            bConecta = False
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        Catch ex As Exception
            bConecta = False
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
        End Try
    End Function

    ''' <summary>
    ''' Fills sNumSerie and sFirmaNumSerieToken through ByRef from the token. On success it marks
    ''' the token as validated and caches the current IdEntidadUsuario as the entity whose PIN is
    ''' cached. On failure it clears both, then sorts the error by message text. "Error interno"
    ''' gets its own suffix. Library or registration messages trigger ComprobarCapicom and one
    ''' retry. Any other message gets the bare signature-error text.
    ''' </summary>
    Public Function bComprobarAutenticacion(ByRef sNumSerie As String, ByRef sFirmaNumSerieToken As String) As Boolean
        Dim oAutenticacion As New Autenticacion
        bComprobarAutenticacion = False
        Dim oPrepararInformacion As PrepararInformacion

        Try            'se mira si el usuario está cargado en la bbdd
            Try
                oAutenticacion.ObtenerNumSerieTokenYFirmaDelMismo(sNumSerie, sFirmaNumSerieToken)
                bComprobarAutenticacion = True
                EstadoDeUsuario.TokenValidado = True
                EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = EstadoDeUsuario.IdEntidadUsuario
            Catch biz As BusinessException
                ' Caught first so that a BusinessException reaches the caller unchanged, instead
                ' of falling into the general Catch below and having its message replaced.
                Throw biz
            Catch loEx As LogSavedException
                EstadoDeUsuario.TokenValidado = False
                EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = 0
                ' IndexOf here is a case-sensitive substring test. Only messages that literally
                ' contain these Spanish or English fragments take the special branches.
                If Not loEx.Message.IndexOf("Error interno") = -1 Then
                    Throw New LogSavedException(ResourcesPool.GetString(Util_EnviarRecibir.RESOURCE_ERROR_OBTENER_FIRMA) & " Error interno")
                ElseIf (Not loEx.Message.IndexOf("Biblioteca") = -1) Or (Not loEx.Message.IndexOf("Library") = -1) Or (Not loEx.Message.IndexOf("not valid or not registered") = -1) Then
                    EstadoDeUsuario.TokenValidado = False
                    EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = 0
                    ' The retry's own exception is discarded. The outcome is decided afterwards
                    ' only by TokenValidado, which is set to True only once the second read has
                    ' succeeded.
                    Try
                        Autenticacion.ComprobarCapicom()
                        oAutenticacion.ObtenerNumSerieTokenYFirmaDelMismo(sNumSerie, sFirmaNumSerieToken)
                        bComprobarAutenticacion = True
                        EstadoDeUsuario.TokenValidado = True
                        EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = EstadoDeUsuario.IdEntidadUsuario
                    Catch ex2 As Exception
                    End Try
                    If EstadoDeUsuario.TokenValidado = False Then
                        Throw New LogSavedException(ResourcesPool.GetString(Util_EnviarRecibir.RESOURCE_ERROR_OBTENER_FIRMA) & " Capicom.dll no registrada")
                    End If
                Else
                    Throw New LogSavedException(ResourcesPool.GetString(Util_EnviarRecibir.RESOURCE_ERROR_OBTENER_FIRMA))
                End If
            Catch ex As Exception
                ' Same classification for exceptions that have not yet been logged, so this branch
                ' writes them to the log first. The exception is the library branch, which retries
                ' without logging.
                EstadoDeUsuario.TokenValidado = False
                EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = 0
                If Not ex.Message.IndexOf("Error interno") = -1 Then
                    Server.LogServer.SaveErrorInLogFile(ex)
                    Throw New LogSavedException(ResourcesPool.GetString(Util_EnviarRecibir.RESOURCE_ERROR_OBTENER_FIRMA) & " Error interno")
                ElseIf (Not ex.Message.IndexOf("Biblioteca") = -1) Or (Not ex.Message.IndexOf("Library") = -1) Or (Not ex.Message.IndexOf("not valid or not registered") = -1) Then
                    EstadoDeUsuario.TokenValidado = False
                    EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = 0
                    Try
                        Autenticacion.ComprobarCapicom()
                        oAutenticacion.ObtenerNumSerieTokenYFirmaDelMismo(sNumSerie, sFirmaNumSerieToken)
                        bComprobarAutenticacion = True
                        EstadoDeUsuario.TokenValidado = True
                        EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = EstadoDeUsuario.IdEntidadUsuario
                    Catch ex2 As Exception
                    End Try
                    If EstadoDeUsuario.TokenValidado = False Then
                        Throw New LogSavedException(ResourcesPool.GetString(Util_EnviarRecibir.RESOURCE_ERROR_OBTENER_FIRMA) & " Capicom.dll no registrada")
                    End If
                Else
                    Server.LogServer.SaveErrorInLogFile(ex)
                    Throw New LogSavedException(ResourcesPool.GetString(Util_EnviarRecibir.RESOURCE_ERROR_OBTENER_FIRMA))
                End If
            End Try

        Finally
            oPrepararInformacion = Nothing
            oAutenticacion = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Prompts only while EstadoDeUsuario.TokenIntroducido is False. Cancel gives False and any
    ''' other dialog result gives True. The method does not update TokenIntroducido itself, so the
    ''' caller must check the token afterwards.
    ''' </summary>
    Public Function bTokenIntroducido() As Boolean
        bTokenIntroducido = False
        If EstadoDeUsuario.TokenIntroducido = False Then
            If Gui.Forms.WinMsgForm.ShowTokenWindow(ResourcesPool.GetString(RESOURCE_ERROR_INSERTAR_TOKEN)) = DialogResult.Cancel Then
                bTokenIntroducido = False
            Else
                bTokenIntroducido = True
            End If
        Else
            bTokenIntroducido = True
        End If
    End Function
    ''' <summary>
    ''' Checks a file by re-signing its content and comparing. It reads all bytes, decodes them as
    ''' UTF-16, signs that text with the private key that FirmaDigital returns for
    ''' iIdEntidadCliente, and returns True only when the result equals sFirmaFuente exactly. A
    ''' Nothing sFirmaFuente therefore gives False. Any failure is logged and raised as an empty
    ''' LogSavedException.
    ''' </summary>
    Public Function bComprobarFirmaArchivo(ByVal sFirmaFuente As String, ByVal iIdEntidadCliente As Integer, ByVal sFullPath As String) As Boolean
        Dim oFirmaDigital As New FirmaDigital
        Dim oFirma As New Generic.Security.Signature
        Dim sw As StreamReader
        Dim br As BinaryReader
        Dim bbyte() As Byte
        bComprobarFirmaArchivo = False
        Try
            ' HALLAR LA FIRMA
            sw = New IO.StreamReader(sFullPath)
            br = New BinaryReader(sw.BaseStream)
            ' Stream length is a Long narrowed to Integer. A file longer than Integer.MaxValue
            ' bytes throws here and ends as a LogSavedException. A 10-byte file gives an array
            ' with indices 0 to 9.
            Dim iLenght As Integer = sw.BaseStream.Length
            bbyte = New Byte(iLenght - 1) {}
            br.Read(bbyte, 0, iLenght)
            Dim dRSAKey As Integer
            'obtener la clave privada desde DB
            Dim sKeyPrivada As String

            oFirmaDigital.DameCertificadoDeFirma(iIdEntidadCliente, dRSAKey, sKeyPrivada)

            Dim sContenidoFichero As String
            ' Unicode here is UTF-16 little-endian, two bytes per character. A 6-byte file gives 3
            ' characters, and an odd trailing byte does not form a full character.
            sContenidoFichero = System.Text.Encoding.Unicode.GetString(bbyte)
            Dim nifF As String = oFirma.Sign(sKeyPrivada, sContenidoFichero)

            'comparar
            If nifF.Equals(sFirmaFuente) Then
                bComprobarFirmaArchivo = True
            End If

        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not sw Is Nothing Then sw.Close()
            If Not br Is Nothing Then br.Close()
            oFirmaDigital = Nothing
            oFirma = Nothing
            bbyte = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds one "expediente , documento" string per row of the Nuevos_Documentos table. For
    ''' example, ID_EXPEDIENTE 15 and ID_DOCUMENTO 3 give "15 , 3". If the table is absent, Tables
    ''' returns Nothing and the loop throws, which is logged and raised as LogSavedException.
    ''' </summary>
    Public Function ObtenerCodigosExpedientes(ByVal dsDatos As DataSet) As ArrayList
        Dim alRetorno As New ArrayList
        Try
            Dim drFila As DataRow
            For Each drFila In dsDatos.Tables("Nuevos_Documentos").Rows
                alRetorno.Add(drFila.Item("ID_EXPEDIENTE") & " , " & drFila.Item("ID_DOCUMENTO"))
            Next
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return alRetorno
    End Function
    ''' <summary>
    ''' Same mapping as ObtenerCodigosExpedientes, applied to the Modif_Documentos table.
    ''' </summary>
    Public Function ObtenerCodigosExpedientesModificados(ByVal dsDatos As DataSet) As ArrayList
        Dim alRetorno As New ArrayList
        Try
            Dim drFila As DataRow
            For Each drFila In dsDatos.Tables("Modif_Documentos").Rows
                alRetorno.Add(drFila.Item("ID_EXPEDIENTE") & " , " & drFila.Item("ID_DOCUMENTO"))
            Next
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return alRetorno
    End Function
    ''' <summary>
    ''' Delegates to PrepararInformacion. Exceptions other than LogSavedException are logged with
    ''' their message as an extra line before being wrapped.
    ''' </summary>
    Public Function GetFechaUltimaSincro() As String
        Dim oPrepararInformacion As New PrepararInformacion
        Try
            Return oPrepararInformacion.GetFechaUltimaSincro

        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Dim sErrorLines() As String = {ex.Message}
            Server.LogServer.SaveErrorInLogFile(ex, sErrorLines)
            Throw New LogSavedException
        Finally
            oPrepararInformacion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reports an event to the server through the client that CompruebaNuevaSincro(True) picks from
    ''' the cached XML, without downloading. It attaches platform details, the first non-null
    ''' exception in the order LogSavedExc, Excep, biz, and the client log when there is an
    ''' exception. It never throws: LogSavedException is dropped, anything else is logged, and the
    ''' progress window is closed in every case.
    ''' </summary>
    Public Sub NotificaSincronizacion(ByVal iIdEntidad As Integer, ByVal sTextoSplash As String, ByVal sTextoNotificacion As String, ByVal LogSavedExc As LogSavedException, ByVal Excep As System.Exception, ByVal biz As BusinessException)
        Dim oEnviarRecibir As EnviarRecibir
        Dim oMejoraEnviarRecibir As MejoraEnviarRecibir
        Dim oArquitecto As Arquitecto
        Dim bMejora As Boolean
        Dim sTraceException As String
        Dim sPlatformInfo As String
        Dim sFileClientLog As String
        Try
            'Inicio de la sincronización
            bMejora = CompruebaNuevaSincro(True)
            If bMejora = True Then
                oMejoraEnviarRecibir = New MejoraEnviarRecibir
            Else
                oEnviarRecibir = New EnviarRecibir
            End If

            ActualizaInfoProgreso(sTextoSplash, True, True)

            ' Tab-separated fields: current time, Windows account, machine name, OS version and
            ' runtime version, with a trailing tab. The colegiado number is appended later when it
            ' can be found.
            sPlatformInfo = DateTime.Now & vbTab & System.Security.Principal.WindowsIdentity.GetCurrent.Name & vbTab & Environment.MachineName & vbTab & Environment.OSVersion.ToString & vbTab & Environment.Version.ToString & vbTab

            'Controlar si la excepción y el objeto biz son reales o clonados

            If Not LogSavedExc Is Nothing Then
                sTraceException = LogSavedExc.ToString & " StackTrace:" & LogSavedExc.StackTrace & " Message:" & LogSavedExc.Message
            ElseIf Not Excep Is Nothing Then
                sTraceException = Excep.ToString & " StackTrace:" & Excep.StackTrace & " Message:" & Excep.Message
            ElseIf Not biz Is Nothing Then
                sTraceException = biz.ToString & " StackTrace:" & biz.StackTrace & " Message:" & biz.Message
            End If

            ' With no exception passed, sTraceException stays Nothing, and Nothing = "" is True
            ' for strings in Visual Basic. In that case the client log is not read and is sent as
            ' Nothing.
            If Not sTraceException = "" Then
                sFileClientLog = Server.LogServer.ReadClientLogOnError
            End If

            ' A failed colegiado lookup is ignored, so the notification is still sent without that
            ' suffix.
            Try
                oArquitecto = New Arquitecto
                sPlatformInfo = sPlatformInfo & " Colegiado " & oArquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidad).ToString
            Catch loEx As Exception
            End Try


            If bMejora = True Then
                oMejoraEnviarRecibir.NotificarSincronizacion(iIdEntidad, sTextoNotificacion, sPlatformInfo, sTraceException, sFileClientLog)
            Else
                oEnviarRecibir.NotificarSincronizacion(iIdEntidad, sTextoNotificacion, sPlatformInfo, sTraceException, sFileClientLog)
            End If
        Catch loEx As LogSavedException
            ' no se relanza
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            ' no se relanza
        Finally
            ' frmVentana is shared, so this closes any progress window already open, including one
            ' opened by the caller.
            CierraInfoProgreso()
            oEnviarRecibir = Nothing
            oMejoraEnviarRecibir = Nothing
            oArquitecto = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' The check goes through the improved service whichever CompruebaNuevaSincro selects, as the
    ''' old one has no such call. Any exception other than LogSavedException is logged and not raised,
    ''' so the caller then receives 0. The progress window is always closed.
    ''' </summary>
    Public Function TrazabilidadComprobarProcedeSincronizacion(ByVal iIdTrabajoProfesional As Integer, ByVal iIdVersion As Integer, ByVal iIdExpediente As Integer, ByVal iIdUltimoDocumento As Integer, ByVal iNumEstructurasEnVersion As Integer) As Integer
        Dim oEnviarRecibir As EnviarRecibir
        Dim oMejoraEnviarRecibir As MejoraEnviarRecibir
        Dim bMejora As Boolean
        Try
            ActualizaInfoProgreso(Generic.Resources.ResourcesPool.GetString("TextComprobandoDatos"), True, True)
            bMejora = CompruebaNuevaSincro(True)
            If bMejora Then
                oMejoraEnviarRecibir = New MejoraEnviarRecibir
            Else
                oEnviarRecibir = New EnviarRecibir
                oMejoraEnviarRecibir = New MejoraEnviarRecibir
            End If
            ' Lets the progress window paint before the blocking service call.
            Application.DoEvents()
            Dim iRetorno As Integer
            iRetorno = oMejoraEnviarRecibir.TrazabilidadComprobarProcedeSincronizacion(iIdTrabajoProfesional, iIdVersion, iIdExpediente, iIdUltimoDocumento, iNumEstructurasEnVersion)
            Return iRetorno
        Catch loEx As LogSavedException
            Throw loEx
        Catch exc As Exception
            ' Logged only. Control then leaves through Finally with no Return executed, which
            ' yields the Integer default.
            Server.LogServer.SaveErrorInLogFile(exc)
        Finally
            CierraInfoProgreso()
            oMejoraEnviarRecibir = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Decides whether to use the improved service. When connected, it refreshes the local XML with
    ''' WebFileLoader.UpdateFile, falling back to a full WebClient download if that throws. It then
    ''' reads the first row of the first table. Sincro 1 means improved for everyone except the
    ''' entities listed in Cols. Sincro 0 means old for everyone except those listed. Any other
    ''' value means improved. Every failure in the download or the reading returns True.
    ''' </summary>
    Public Function CompruebaNuevaSincro(ByVal bDesconectado As Boolean) As Boolean
        Dim bMejora As Boolean
        Dim dsSincro As DataSet
        Dim oWebClient As New WebClient
        Dim oWebFileLoader As WebFileLoader
        Try
            oWebFileLoader = New WebFileLoader
            Dim sPath As String
            sPath = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(m_XML_SINCROVERSION)
            Try
                If bDesconectado = False Then
                    Try
                        WebFileLoader.UpdateFile(ConfigurationSettings.AppSettings.Get(m_URL_SINCROVERSION), sPath)
                    Catch ex2 As Exception
                        bMejora = True 'Si no exista el fichero creado, se crea y por tanto hay que ir con Mejora Hay dentro de la carpeta Device
                    End Try
                    If bMejora Then
                        oWebClient.DownloadFile(ConfigurationSettings.AppSettings.Get(m_URL_SINCROVERSION), sPath)
                    End If
                End If
                dsSincro = New DataSet
                dsSincro.ReadXml(sPath)
                ' The column values are compared as Objects with late binding. A missing row, a
                ' missing column or an unconvertible value throws and lands in the inner Catch,
                ' which chooses the improved service.
                If dsSincro.Tables.Item(0).Rows(0).Item("Sincro") = 1 Then
                    bMejora = True
                    ' Cols is prefixed with a comma and searched for ",id,". For example, Cols
                    ' "12,345," with id 345 gives ",12,345,", which matches, and id 45 does not
                    ' match. Without a trailing comma, as in "12,345", the last id is not matched.
                    If Not ("," & dsSincro.Tables.Item(0).Rows(0).Item("Cols").ToString).IndexOf("," & EstadoDeUsuario.IdEntidadUsuario & ",") = -1 Then bMejora = False
                ElseIf dsSincro.Tables.Item(0).Rows(0).Item("Sincro") = 0 Then
                    bMejora = False
                    If Not ("," & dsSincro.Tables.Item(0).Rows(0).Item("Cols").ToString).IndexOf("," & EstadoDeUsuario.IdEntidadUsuario & ",") = -1 Then bMejora = True
                Else
                    bMejora = True
                End If
            Catch ex As Exception
                bMejora = True
            End Try
            Return bMejora
        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "Fallo en conexión que devuelve el estado: " & webEx.Status.ToString)
            Throw New LogSavedException(webEx.Status)
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ex.Message)
        Finally
            oWebFileLoader = Nothing
            oWebClient.Dispose()
            oWebClient = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Connected-mode overload. The inner method already maps its own errors, so these handlers
    ''' mostly pass a LogSavedException through unchanged.
    ''' </summary>
    Public Function CompruebaNuevaSincro() As Boolean
        Try
            Return CompruebaNuevaSincro(False)
        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "Fallo en conexión que devuelve el estado: " & webEx.Status.ToString)
            Throw New LogSavedException(webEx.Status)
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ex.Message)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Replaces m_oAppUpdater with a newly configured AppUpdater. It uses explicit change
    ''' detection, an unstarted poller, one download and update attempt, no built-in UI, and a start
    ''' config path relative to the working directory. It then performs a single CheckForUpdate. It
    ''' returns True only when an update is found; otherwise it reaches End Function and returns
    ''' False.
    ''' </summary>
    Public Function HayNuevaVersion() As Boolean
        Try
            m_oAppUpdater = New AppUpdater
            m_oAppUpdater.AppStartConfigPath = "..\TorneRa.config"
            m_oAppUpdater.AutoFileLoad = False
            m_oAppUpdater.ChangeDetectionMode = ChangeDetectionModes.Explicit
            m_oAppUpdater.Downloader.DownloadRetryAttempts = 1
            m_oAppUpdater.Downloader.SecondsBetweenDownloadRetry = 0
            m_oAppUpdater.Downloader.UpdateRetryAttempts = 1
            m_oAppUpdater.Poller.AutoStart = False
            m_oAppUpdater.Poller.DownloadOnDetection = False
            ' The poll intervals only take effect if the poller is started. AutoStart is False
            ' here, and the check below is one explicit call.
            m_oAppUpdater.Poller.InitialPollInterval = 15
            m_oAppUpdater.Poller.PollInterval = 30
            m_oAppUpdater.ShowDefaultUI = False
            m_oAppUpdater.UpdateUrl = ConfigurationSettings.AppSettings.Get(m_URL_UPDATER)
            m_oAppUpdater.Initialize()
            Application.DoEvents()
            If m_oAppUpdater.Poller.CheckForUpdate Then
                Return True
            End If
        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "Fallo en conexión que devuelve el estado: " & webEx.Status.ToString)
            Throw New LogSavedException(webEx.Status)
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Restarting overload. The Boolean overload already wraps its failures as LogSavedException,
    ''' so that is what normally reaches these handlers. Anything else is logged and not raised.
    ''' </summary>
    Public Sub BajaNuevaVersionYReinicia()
        Try

            BajaNuevaVersionYReinicia(True)

        Catch webEx As WebException
            Throw New LogSavedException(webEx.Status)
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Requires m_oAppUpdater from HayNuevaVersion. If startDownload returns True, it closes the
    ''' progress window, tells the user, restarts through the updater when asked, and then always
    ''' calls Application.Exit. If startDownload returns False, it returns with the progress window
    ''' still open for the caller to close.
    ''' </summary>
    Public Sub BajaNuevaVersionYReinicia(ByVal bReiniciarAplicacion As Boolean)
        Dim bNormal As Boolean
        'se para el poller y se hace la actualización
        Try
            Application.DoEvents()
            ActualizaInfoProgreso(Generic.Resources.ResourcesPool.GetString("TextDescargandoActualizacion"), False, True)
            bNormal = m_oAppUpdater.Downloader.startDownload()
            If bNormal = True Then
                Application.DoEvents()
                Util_EnviarRecibir.CierraInfoProgreso()
                Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextVersionNuevaTorneRa"))
                Application.DoEvents()
                ' Application.Exit runs even when bReiniciarAplicacion is False, so the download
                ' always ends the current run.
                If bReiniciarAplicacion Then m_oAppUpdater.RestartApp()
                Application.Exit()
            End If
        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "Fallo en conexión que devuelve el estado: " & webEx.Status.ToString)
            Throw New LogSavedException(webEx.Status)
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ResourcesPool.GetString("TextErrorActualizarVersion"))
        End Try
    End Sub

    ''' <summary>
    ''' Order matters. The update check runs first, then the notification, then the download.
    ''' NotificaSincronizacion swallows its own errors, so a failed notification does not stop the
    ''' update. Its Finally also closes the shared window, and ActualizaInfoProgreso with bCargar
    ''' False needs an open one. The window shown during the download is therefore the one
    ''' BajaNuevaVersionYReinicia opens with bCargar True.
    ''' </summary>
    Public Function ComprobarNuevaVersion() As Boolean
        Try
            ComprobarNuevaVersion = HayNuevaVersion()

            If ComprobarNuevaVersion = True Then
                NotificaSincronizacion(EstadoDeUsuario.IdEntidadUsuario, "Comenzando actualización", "Comenzando actualización TorneRa", Nothing, Nothing, Nothing)
                ActualizaInfoProgreso(Generic.Resources.ResourcesPool.GetString("TextDescargandoActualizacion"), False, False)
                Application.DoEvents()
                BajaNuevaVersionYReinicia()
                Application.DoEvents()
            End If

        Catch webEx As WebException
            ' Each handler closes the progress window before rethrowing. Unlike the other methods,
            ' this one rethrows WebException and general exceptions as they are, not wrapped.
            CierraInfoProgreso()
            Server.LogServer.SaveErrorInLogFile(webEx)
            Throw (webEx)
        Catch loEx As Generic.Log.LogSavedException
            CierraInfoProgreso()
            Throw loEx
        Catch except As Exception
            CierraInfoProgreso()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(except)
            Throw (except)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Refreshes and reads the update-version XML the same way CompruebaNuevaSincro reads its file.
    ''' Returns its first table, or Nothing if anything fails while fetching or reading it. As a
    ''' side effect it sets UrlMejoraServicioWebTortafen.
    ''' </summary>
    Public Function CompruebaVersionActualizacion(ByVal bDesconectado As Boolean) As DataTable
        Dim bMejora As Boolean
        Dim dsVersionMasReciente As DataSet
        Dim oWebClient As New WebClient
        Dim oWebFileLoader As WebFileLoader
        Dim sPath As String
        Try
            oWebFileLoader = New WebFileLoader
            sPath = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(m_XML_ACTUALIZACIONVERSION)
            Try
                If bDesconectado = False Then
                    Try
                        WebFileLoader.UpdateFile(ConfigurationSettings.AppSettings.Get(m_URL_ACTUALIZACIONVERSION), sPath)
                    Catch ex2 As Exception
                        ' Same fallback as in CompruebaNuevaSincro: a failed UpdateFile triggers a
                        ' full download to the same path.
                        bMejora = True 'Si no exista el fichero creado, se crea y por tanto hay que ir con Mejora Hay dentro de la carpeta Device
                    End Try
                    If bMejora Then
                        oWebClient.DownloadFile(ConfigurationSettings.AppSettings.Get(m_URL_ACTUALIZACIONVERSION), sPath)
                    End If
                End If
                dsVersionMasReciente = New DataSet
                dsVersionMasReciente.ReadXml(sPath)
                Try
                    ' Read before returning, so a successful read always refreshes the module-wide
                    ' URL. A missing column throws and switches to the AppSettings fallback.
                    UrlMejoraServicioWebTortafen = (dsVersionMasReciente.Tables(0).Rows(0).Item("urlservicioweb"))
                Catch exUrl As Exception
                    UrlMejoraServicioWebTortafen = ConfigurationSettings.AppSettings.Get("SolteVan.TorneRa.SolteVan.Web.Des.MejoraServicioWebTortafen")
                End Try

                Return dsVersionMasReciente.Tables(0)
            Catch ex As Exception
                ' Any failure in the download or the reading, including a WebException, ends here.
                ' The outer handlers therefore only see failures from resolving the path or
                ' creating the loader.
                Return Nothing
            End Try
        Catch webEx As WebException
            Server.LogServer.SaveErrorInLogFile(webEx, "Fallo en conexión que devuelve el estado: " & webEx.Status.ToString)
            Throw New LogSavedException(webEx.Status)
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ex.Message)
        Finally
            oWebFileLoader = Nothing
            oWebClient.Dispose()
            oWebClient = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Calls the web service proxy directly and passes sError through ByRef, so the service's error
    ''' text reaches the caller without an exception. Exceptions other than LogSavedException are
    ''' logged and wrapped with their message.
    ''' </summary>
    Public Function GetDatosCatastro(ByVal sRefCatastral As String, ByVal iIdIdioma As Integer, ByRef sError As String) As DataSet
        Dim oMejoraServicioWebTortafen As MejoraServiciowebTortafen.MejoraServicioWebTortafen
        Try
            oMejoraServicioWebTortafen = New MejoraServiciowebTortafen.MejoraServicioWebTortafen
            Return oMejoraServicioWebTortafen.GetDatosCatastro(sRefCatastral, iIdIdioma, sError, True)
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ex.Message)
        Finally
            oMejoraServicioWebTortafen = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Uppercases the code and requires a delegation code followed by exactly six digits at the end
    ''' of the string. The start of the string is not anchored. sCodsDelegacionesComprobar is
    ''' inserted into the pattern verbatim, so "AB|CD" acts as an alternation and must be uppercase
    ''' to match. For example, "xcd123456" becomes "XCD123456" and matches through "CD123456".
    ''' </summary>
    Public Function CompruebaCodigoArchivoExpedienteTORTAFEN(ByVal sCodigo As String, ByVal sCodsDelegacionesComprobar As String) As Boolean
        Try
            sCodigo = sCodigo.ToUpper()
            Dim sPattern As String = "(" & sCodsDelegacionesComprobar & ")[0-9]{6}$"
            Return Regex.IsMatch(sCodigo, sPattern)
        Catch loEx As Generic.Log.LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accepts either the delegation format checked above or the newer format. The newer format
    ''' needs a code of 8 or more characters whose first two characters are digits forming a year,
    ''' read as 20xx, between the AnoEntradaNuevoCodigoExpediente setting and the current year. It
    ''' also needs a numeric document id of at most three characters, so "12" passes and "1234" does
    ''' not.
    ''' </summary>
    Public Function CompruebaCodigoExpedienteDocumentoTORTAFEN(ByVal sCodigo As String, ByVal sIdDocumento As String, ByVal sCodsDelegacionesComprobar As String) As Boolean
        Try
            Dim bResultado As Boolean = CompruebaCodigoArchivoExpedienteTORTAFEN(sCodigo, sCodsDelegacionesComprobar)
            ' Para las delegaciones con código nuevo
            If bResultado = False Then
                Dim sCodigoAnoActual As String
                Dim sAnoCorteCodigoExpediente As String = System.Configuration.ConfigurationSettings.AppSettings("AnoEntradaNuevoCodigoExpediente")
                ' Runs before the length test, so a code shorter than two characters throws here
                ' and surfaces as a LogSavedException, not as False.
                sCodigoAnoActual = sCodigo.Substring(0, 2)
                ' The substring always has two characters, so "20" is always prepended, giving a
                ' four-digit year.
                If sCodigoAnoActual.Length < 4 Then
                    sCodigoAnoActual = "20" & sCodigoAnoActual
                End If
                ' AndAlso short-circuits, so the numeric test on the first two characters runs
                ' before they are converted to Integer. A Nothing document id also stops at
                ' IsNumeric without throwing.
                If sCodigo.Length > 7 AndAlso IsNumeric(sCodigo.Substring(0, 2)) _
                        AndAlso CType(sCodigoAnoActual, Integer) >= CType(sAnoCorteCodigoExpediente, Integer) _
                        AndAlso CType(sCodigoAnoActual, Integer) <= Now.Year _
                        AndAlso IsNumeric(sIdDocumento) AndAlso sIdDocumento.Length <= 3 Then
                    Return True
                Else : Return False
                End If
            End If
            Return bResultado

        Catch loEx As Generic.Log.LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException(ex.Message)
        End Try
    End Function
#End Region

#Region "Utilidades para la presentación de la información del progreso"

    ''' <summary>
    ''' Creates, styles and shows the window only when none is open, so repeated calls reuse one
    ''' window. Every error is swallowed, so the progress display never interrupts the work.
    ''' </summary>
    Public Sub IniciarInfoProgreso()
        Try
            Dim bmp As System.Drawing.Bitmap = Generic.Resources.ResourcesPool.GetBitmap("imgRecibiendo")
            If frmVentana Is Nothing Then
                frmVentana = New FormSincroInfo(bmp)
                Util_EnviarRecibir.PresentacionLabelFormSplashSincro(frmVentana)
                frmVentana.Show()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' With bCargar True it creates the window if needed. With bCargar False it only raises an
    ''' existing one, and with no window the resulting error is swallowed, so nothing is updated. It
    ''' picks the sending or receiving image, mirrors the status into the title bar, and pumps
    ''' messages before and after so the window repaints during blocking work.
    ''' </summary>
    Public Sub ActualizaInfoProgreso(ByVal sEstado As String, ByVal bEnviandoInfo As Boolean, ByVal bCargar As Boolean)
        Try
            If bCargar Then
                IniciarInfoProgreso()
            Else
                frmVentana.BringToFront()
            End If
            Application.DoEvents()
            If bEnviandoInfo = True Then
                frmVentana.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap("imgEnviando")
            Else
                frmVentana.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap("imgRecibiendo")
            End If
            frmVentana.StatusText = sEstado
            frmVentana.Text = frmVentana.StatusText
            frmVentana.Refresh()
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same as the Boolean overload, but any resource bitmap key can be chosen as the background.
    ''' </summary>
    Public Sub ActualizaInfoProgreso(ByVal sEstado As String, ByVal sResourceKeyForImage As String, ByVal bCargar As Boolean)
        Try
            If bCargar Then
                IniciarInfoProgreso()
            Else
                frmVentana.BringToFront()
            End If
            Application.DoEvents()
            frmVentana.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap(sResourceKeyForImage)
            frmVentana.StatusText = sEstado
            frmVentana.Text = frmVentana.StatusText
            frmVentana.Refresh()
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Counts arrive as strings and are converted with CDbl, then rounded up to whole kilobytes
    ''' with a culture group separator. For example, 1500 of 10240 bytes shows "2" and " de 10 Kb.".
    ''' When the total is zero or less, the counters are cleared and only the state text differs by
    ''' direction. A non-numeric string or a missing window is swallowed.
    ''' </summary>
    Public Sub ActualizaInfoProgresoArchivoKb(ByVal ibytesEnviadosRecibidos As String, ByVal iBytesTotales As String, ByVal bSubir As Boolean)
        Try
            If CDbl(iBytesTotales) > 0 Then
                If bSubir = True Then
                    frmVentana.StatusTextEstadoKb = "..."
                    frmVentana.StatusTextKb = Format(Math.Ceiling(CDbl(ibytesEnviadosRecibidos) / 1024), "#,0")
                    frmVentana.StatusTextKbTotales = " de " & Format(Math.Ceiling(CDbl(iBytesTotales) / 1024), "#,0") & " Kb."
                Else
                    frmVentana.StatusTextEstadoKb = "..."
                    frmVentana.StatusTextKb = Format(Math.Ceiling(CDbl(ibytesEnviadosRecibidos) / 1024), "#,0")
                    frmVentana.StatusTextKbTotales = " de " & Format(Math.Ceiling(CDbl(iBytesTotales) / 1024), "#,0") & " Kb."
                End If
            Else
                frmVentana.StatusTextKb = ""
                frmVentana.StatusTextKbTotales = ""
                If bSubir = True Then
                    frmVentana.StatusTextEstadoKb = "..."
                Else
                    frmVentana.StatusTextEstadoKb = "Cargando..."
                End If
                frmVentana.labelCurrentStatus.Refresh()
            End If
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the current file name. Errors, such as no window being open, are ignored.
    ''' </summary>
    Public Sub ActualizaInfoProgresoArchivo(ByVal sArchivo As String)
        Try
            frmVentana.StatusTextArchivo = sArchivo
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites the state text that ActualizaInfoProgresoArchivoKb also writes. Whichever runs
    ''' last wins.
    ''' </summary>
    Public Sub ActualizaInfoEstadoArchivo(ByVal sEstado As String)
        Try
            frmVentana.StatusTextEstadoKb = sEstado
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' -1 hides the bar and shrinks the form back to its background image size. Any other value
    ''' shows the bar and makes the form 70 pixels taller than the image. With no window open it
    ''' does nothing.
    ''' </summary>
    Public Sub ActualizaBarraProgreso(ByVal value As Integer)
        Try
            If Not frmVentana Is Nothing Then
                Application.DoEvents()
                If value <> -1 Then
                    frmVentana.Height = frmVentana.BackgroundImage.Size.Height + 70
                    If frmVentana.BackgroundImageProgressVisible = False Then frmVentana.BackgroundImageProgressVisible = True
                    frmVentana.BarProgressFileValue = value
                Else
                    frmVentana.Size = frmVentana.BackgroundImage.Size
                    frmVentana.BackgroundImageProgressVisible = False
                    frmVentana.BarProgressFileValue = 0
                End If
                Application.DoEvents()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resetting to Nothing lets the next IniciarInfoProgreso build a fresh window. With no window
    ''' open, the call does nothing.
    ''' </summary>
    Public Sub CierraInfoProgreso()
        Try
            If Not frmVentana Is Nothing Then
                frmVentana.Close()
                frmVentana.Dispose()
                frmVentana = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Fixed layout for the status label: position 2,118 and size 357 by 32, with a background
    ''' matching the form colour. The kilobyte and file texts are cleared. Failures are logged and
    ''' rethrown, and IniciarInfoProgreso swallows them, which skips its Show call.
    ''' </summary>
    Public Sub PresentacionLabelFormSplashSincro(ByRef frmSplash As FormSincroInfo)
        Try
            ' Fondo del cuadro de texto
            frmSplash.LabelLocation = New Drawing.Point(2, 118)
            frmSplash.LabelCurrenStatusBackColor = Color.FromArgb(239, 244, 246)
            ' Color de la letra
            frmSplash.labelCurrentStatus.ForeColor = Color.Black
            ' Anchura y altura del text box
            frmSplash.labelCurrentStatus.Width = 357
            frmSplash.labelCurrentStatus.Height = 32
            ' Fondo del formulario
            frmSplash.BackColor = Color.FromArgb(239, 244, 246)
            ' Vacía el mensaje de kilobytes a enviar o recibir, y el de ruta de archivo
            frmSplash.StatusTextKb = ""
            frmSplash.StatusTextArchivo = ""

        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Métodos privados"

    ''' <summary>
    ''' Splits the server text on "=" and drops empty pieces. The first piece, without its first
    ''' character, is a .NET tick count for the server time. Pieces 1 to 4 are the tolerance in
    ''' days, hours, minutes and seconds, and the seconds piece is cut at "/". The client clock must
    ''' lie strictly inside the server time plus or minus that tolerance, or the user is asked
    ''' whether to continue. An empty string returns False.
    ''' </summary>
    Private Function ComparaFechaYHora(ByVal sFechaServidor As String) As Boolean

        Dim sSeps() As String = {"="}
        Dim fechaHoraServidor As Date
        Dim fechaCliente As Date
        Dim fechaMaximo As Date
        Dim fechaMinimo As Date
        Dim diferencia As TimeSpan
        Dim resSeparados() As String
        Dim res As DialogResult

        Try
            If Not sFechaServidor.Equals(String.Empty) Then
                fechaCliente = Now()

                resSeparados = sFechaServidor.Split(sSeps, StringSplitOptions.RemoveEmptyEntries)
                fechaHoraServidor = New Date(CLng(resSeparados(0).Substring(1)))

                ' The fifth piece must contain "/". Without it, IndexOf returns -1, Substring
                ' throws, and the error surfaces as a LogSavedException.
                diferencia = New TimeSpan(CInt(resSeparados(1)), CInt(resSeparados(2)), CInt(resSeparados(3)), CInt(resSeparados(4).Substring(0, resSeparados(4).IndexOf("/"))))

                fechaMinimo = fechaHoraServidor.Subtract(diferencia)
                fechaMaximo = fechaHoraServidor.Add(diferencia)

                ' The comparisons are strict, so a client time exactly equal to either bound
                ' counts as outside. For example, with server 12:00 and tolerance 0,0,5,0, 11:55
                ' asks the user and 11:56 passes. Both comparisons are always evaluated because
                ' And does not short-circuit.
                If Not (Date.Compare(fechaCliente, fechaMinimo) > 0 And Date.Compare(fechaCliente, fechaMaximo) < 0) Then
                    res = Nothing
                    res = WinMsgForm.ShowQuestion(ResourcesPool.GetString(RESOURCE_ERROR_FECHAS) & ": " & fechaHoraServidor.ToString & ControlChars.CrLf & ResourcesPool.GetString(RESOURCE_DESEA_CONTINUAR), MessageBoxButtons.YesNo)
                    ' Only an explicit Yes accepts the mismatched clock. No or closing the dialog
                    ' returns False.
                    If res = DialogResult.Yes Then
                        ComparaFechaYHora = True
                    Else
                        ComparaFechaYHora = False
                    End If
                    res = DialogResult.None
                Else
                    ComparaFechaYHora = True
                End If
            Else
                ComparaFechaYHora = False
            End If
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Extrapolates the remaining time from the rate of the last file. The result is pending bytes
    ''' times the last file's seconds, divided by its bytes, rounded up, plus the offset. For
    ''' example, 4 seconds for 200000 bytes with 1000000 pending and offset 2 gives 22, shown as "22
    ''' sec.". A result of 150 shows as "2:30 min.".
    ''' </summary>
    Public Function sEstimacionTemporal(ByVal dSecondsUploadLastFile As Double, ByVal iBytesLastFile As Integer, ByVal iBytesPendingFiles As Long, ByVal iSecondsOffset As Integer) As String
        Dim iSecondsPendingFiles As Integer
        Dim iMinutes As Integer
        Dim iSeconds As Integer
        Try
            ' With a zero or negative last-file size, nothing is computed and even the offset is
            ' not added, so the text is "0 sec.".
            If iBytesLastFile > 0 Then
                iSecondsPendingFiles = Math.Ceiling((iBytesPendingFiles * dSecondsUploadLastFile) / iBytesLastFile) + iSecondsOffset
            End If
            ' The test is strictly greater than 60, so exactly 60 seconds shows as "60 sec.".
            ' Seconds are not zero-padded, so 125 shows as "2:5 min.".
            If iSecondsPendingFiles > 60 Then
                iMinutes = iSecondsPendingFiles \ 60
                iSeconds = iSecondsPendingFiles Mod 60
                sEstimacionTemporal = iMinutes.ToString & ":" & iSeconds.ToString & " min."
            Else
                sEstimacionTemporal = iSecondsPendingFiles.ToString & " sec."
            End If
        Catch loEx As LogSavedException
            Throw loEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Module
