' Wraps calls to a remote SOAP service and a separate MTOM file service in shared, blocking
' methods for a Windows Forms client. Each WSE call rebuilds the proxy through
' ObtenerConexionConfigurada and starts an asynchronous Begin call. It then pumps the message loop
' with Application.DoEvents while polling IsCompleted, and waits on m_oDummyForSync until the
' matching Resultado callback stores the reply in m_sResultWebService and pulses. A reply that
' does not start with "<" is treated as an error string of the form mark&message and goes to
' TratamientoError, which logs it and throws LogSavedException. The proxy, the result slot and the
' MTOM client are shared fields, so one call has to finish before the next one begins. Files
' travel as DIME attachments on the WSE proxy, or as streams through the MTOM client, and
' RutaDentroDeBase keeps local destinations inside a base folder.
#Region "Imports"

Imports System.Web.Services
Imports System.ServiceModel
Imports SolteVan.TorneRa.MejoraServiciowebTortafen
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports Generic.Security
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.DataManager
Imports Generic.UtilityForms
Imports Microsoft.Web.Services2
Imports Microsoft.Web.Services2.Dime
Imports System.IO
Imports Microsoft.Web.Services2.Attachments
Imports System.Text
Imports Generic.AppUpdater.MetodosArchivos
Imports System.xml
Imports System.Xml.XPath
Imports System.Threading
Imports Gui.Forms.Util

#End Region

Public Class MejoraAccesoWebService

    ''' <summary>
    ''' Resource key for the no-connection text. It is used when SincroFechaHora gets a non-XML
    ''' reply or when building the proxy raises a SOAP fault.
    ''' </summary>
    Const RESOURCE_ERROR_CONEXION As String = "TextSinConexion"

    Const TIMEOUT_PRODUCCION As Integer = 200000 'ms.
    ''' <summary>
    ''' App setting read once in the shared constructor. Its value is the number of milliseconds
    ''' slept between IsCompleted polls in every blocking call.
    ''' </summary>
    Private Const KEY_SLEEP_WAITING_TIME As String = "WebServiceWaitingTime"
    Private Const DEFAULT_SLEEP_WAITING_TIME As Integer = 250
    Private Const KEY_COMPRESSION_PATH As String = "CompressionPath"

    ''' <summary>
    ''' Marks compared by TratamientoError against the text before the first "&amp;" of an error
    ''' reply.
    ''' </summary>
    Private Const CONST_MARCA_ERROR As String = "Error"
    Private Const CONST_MARCA_FILE_ERROR As String = "FileError"
    Private Const CONST_MARCA_LOGSAVE_ERROR As String = "LogSaveError"
    Private Const CONST_MARCA_DIRECTORY_ERROR As String = "DirectoryError"

    ''' <summary>
    ''' Single WSE proxy shared by every call. It is recreated at the start of each request and
    ''' disposed by the callbacks and by several Finally blocks.
    ''' </summary>
    Private Shared m_oEnviarRecibirServidor As MejoraServicioWebTortafenWse

    ''' <summary>
    ''' Passed as the second paging argument by EjecutarConAutentificacionPaginado.
    ''' </summary>
    Protected Const TAMANO_PAGINA As Integer = 10000
    ''' <summary>
    ''' Passed for both paging arguments by every call that asks for an unpaged result.
    ''' </summary>
    Protected Const NO_PAGINADO As Integer = -1


    ''' <summary>
    ''' Slot where the callbacks put the reply. Callers reset it to "" or Nothing before starting,
    ''' so the wait check can tell whether the callback has already stored something.
    ''' </summary>
    Private Shared m_sResultWebService As Object
    ''' <summary>
    ''' Lock and monitor object for m_sResultWebService. Waiting callers block on it and the
    ''' callbacks call PulseAll on it.
    ''' </summary>
    Private Shared m_oDummyForSync As Object

    Shared m_iSleepWaitingTime As Integer

    ''' <summary>
    ''' Filled by ResultadoDownloadFile with the download response and then streamed to disk by
    ''' RecibirConMtom. EnviarConMtom declares a local with the same name that hides this field.
    ''' </summary>
    Private Shared oRemoteFileInfo As MtomServiceTortafen.RemoteFileInfo
    ''' <summary>
    ''' MTOM client created on first use and reused across calls. CerrarMtom and ResultadoUploadFile
    ''' close it and set it to Nothing, so the next call builds a new one.
    ''' </summary>
    Private Shared m_Mtom As MtomServiceTortafen.ServiceClient

    ''' <summary>
    ''' Runs once, before the first use of the class, so the poll interval and the lock object exist
    ''' before any call.
    ''' </summary>
    Shared Sub New()
        Try
            Dim sKeySleepWaitingTime As String
            sKeySleepWaitingTime = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_SLEEP_WAITING_TIME)
            ' AppSettings.Get returns Nothing for a missing key, and Nothing compares equal to ""
            ' in Visual Basic. A missing key and an empty value both select the default of 250 ms.
            If sKeySleepWaitingTime = "" Then
                m_iSleepWaitingTime = DEFAULT_SLEEP_WAITING_TIME
            Else
                ' A value that is not an integer, such as "abc", also falls back to the default
                ' instead of failing the constructor.
                Try
                    m_iSleepWaitingTime = Integer.Parse(sKeySleepWaitingTime)
                Catch ex As Exception
                    m_iSleepWaitingTime = DEFAULT_SLEEP_WAITING_TIME
                End Try
            End If

            ' Every SyncLock and Monitor call in the class relies on this object, so it must be
            ' created here before any request runs.
            m_oDummyForSync = New Object
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Disposes any previous proxy and creates a new one, so each request starts with a fresh
    ''' RequestSoapContext. Attachments added for an earlier request do not travel with the next
    ''' one.
    ''' </summary>
    Protected Shared Sub ObtenerConexionConfigurada()
        Try
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
            m_oEnviarRecibirServidor = New MejoraServicioWebTortafenWse
            Dim VSCodeDebugging As Boolean
            ' An attached debugger sets Timeout to -1, which means no limit. Otherwise the limit
            ' is 200000 ms, which is 200 s.
            VSCodeDebugging = System.Diagnostics.Debugger.IsAttached
            If VSCodeDebugging Then
                m_oEnviarRecibirServidor.Timeout = -1
            Else
                m_oEnviarRecibirServidor.Timeout = TIMEOUT_PRODUCCION
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As System.Web.Services.Protocols.SoapException
            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION), ex)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for its date and time and returns the XML reply. It uses the same begin,
    ''' poll and wait pattern as the other WSE calls.
    ''' </summary>
    Public Shared Function SincroFechaHora() As String
        Dim oAsyncRes As IAsyncResult
        Try
            ObtenerConexionConfigurada()
            SincroFechaHora = ""

            ' Resetting to "" lets the wait below block only while the callback has not stored its
            ' reply yet.
            m_sResultWebService = ""
            oAsyncRes = m_oEnviarRecibirServidor.BeginSincroFechaHora(AddressOf ResultadoSincroFechaHora, Nothing)

            ' DoEvents keeps the UI responsive while the request runs. With the default of 250 ms,
            ' completion is noticed up to about a quarter of a second late.
            Application.DoEvents()
            While Not oAsyncRes.IsCompleted
                Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While
            ' IsCompleted can become true before the callback has stored its result. The callback
            ' stores the result under this lock and only then pulses, so a result still equal to
            ' "" means the pulse is still to come. Monitor.Wait releases the lock until that
            ' pulse.
            SyncLock m_oDummyForSync
                If m_sResultWebService = "" Then System.Threading.Monitor.Wait(m_oDummyForSync)
            End SyncLock

            ' On failure the callback writes "False", which does not start with "<". Any failed
            ' call therefore ends in the no-connection exception.
            If Not m_sResultWebService.StartsWith("<") Then
                Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_CONEXION))
            Else
                SincroFechaHora = m_sResultWebService
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Completion callback for SincroFechaHora, running on a pool thread. It stores the reply or
    ''' "False" and always wakes the waiting caller in Finally.
    ''' </summary>
    Private Shared Sub ResultadoSincroFechaHora(ByVal oRes As IAsyncResult)
        Dim sResultado As String
        Try
            sResultado = m_oEnviarRecibirServidor.EndSincroFechaHora(oRes)
            SyncLock m_oDummyForSync
                m_sResultWebService = sResultado
            End SyncLock
        Catch ex As LogSavedException
            SyncLock m_oDummyForSync
                m_sResultWebService = "False"
            End SyncLock
        Catch ex As Exception
            Dim iworkerThreads, iCompletionPortThreads As Integer
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            ' Free pool thread counts are logged with the error, because every blocking call here
            ' depends on a pool thread to run its callback.
            LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            SyncLock m_oDummyForSync
                m_sResultWebService = "False"
            End SyncLock
        Finally
            ' Disposes the proxy once the reply has been read. The next call recreates it through
            ' ObtenerConexionConfigurada.
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If

            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Turns an error reply into a logged LogSavedException. The text before the first "&amp;"
    ''' picks the case and the second part is the message. Without an "&amp;", reading the second
    ''' part fails silently and sMensaje stays Nothing. A mark matching none of the cases returns
    ''' without throwing, and the caller then returns the reply as if it were a result.
    ''' </summary>
    Private Shared Sub TratamientoError(ByVal sError As String)
        Dim sMarca As String = sError.Split("&")(0)
        Dim sMensaje As String
        Dim sParametro As String
        Try
            sMensaje = sError.Split("&")(1)
        Catch ex As Exception
        End Try
        Select Case sMarca
            Case CONST_MARCA_ERROR
                LogServer.SaveErrorInLogFile(sMensaje)
                Throw New LogSavedException(sMensaje)
            Case CONST_MARCA_FILE_ERROR
                ' The file case expects the message to hold at least three ";" fields, and it
                ' takes the third as the file path. For "FileError&x;y;C:\d\a.zip" the message is
                ' "x;y;C:\d\a.zip", and the FileNotFoundException gets the file name taken from
                ' "C:\d\a.zip".
                sParametro = sMensaje.Split(";")(2)
                LogServer.SaveErrorInLogFile(sMensaje)
                Throw New LogSavedException(sMensaje, New FileNotFoundException(sMensaje, IOUtils.GetFileNameFromPath(sParametro)))
            Case CONST_MARCA_LOGSAVE_ERROR
                LogServer.SaveErrorInLogFile(sMensaje)
                Throw New LogSavedException(sMensaje)
            Case CONST_MARCA_DIRECTORY_ERROR
                LogServer.SaveErrorInLogFile(sMensaje)
                Throw New LogSavedException(sMensaje, New DirectoryNotFoundException(sMensaje))
        End Select
    End Sub

    ''' <summary>
    ''' Runs an authenticated remote call and returns only the first page of its result. The reply
    ''' comes back compressed and is unzipped by ResultadoEjecutarConAutentificacionPaginado.
    ''' </summary>
    Public Shared Function EjecutarConAutentificacionPaginado(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal ParamArray Parametros() As Object) As Object
        Dim oAsyncRes As IAsyncResult
        Dim iTamanoPagina As Integer
        Try
            m_sResultWebService = ""
            ObtenerConexionConfigurada()
            ' Passes 1 and TAMANO_PAGINA (10000) as the two paging arguments. Only this one
            ' request is made, so nothing beyond that page is fetched here.
            iTamanoPagina = 1
            oAsyncRes = m_oEnviarRecibirServidor.BeginEjecutarConAutentificacion(NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iTamanoPagina, TAMANO_PAGINA, Parametros, AddressOf ResultadoEjecutarConAutentificacionPaginado, Nothing)

            Application.DoEvents()
            While Not oAsyncRes.IsCompleted
                Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            SyncLock m_oDummyForSync
                If m_sResultWebService = "" Then System.Threading.Monitor.Wait(m_oDummyForSync)
            End SyncLock

            ' Non-XML replies, including exception messages stored by the callback, go to
            ' TratamientoError. A reply whose mark is not recognised is returned unchanged.
            If Not m_sResultWebService.StartsWith("<") Then
                TratamientoError(m_sResultWebService)
            End If
            Return m_sResultWebService
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unexpected errors are logged with the token, the call written as
            ' Clase.Metodo(parameters joined by commas) and the pool thread counts, then replaced
            ' by LogSavedException.
            Dim iworkerThreads, iCompletionPortThreads As Integer
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, _
                "NumSerieToken=" & NumSerieToken, _
                "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", _
                "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same as the paged variant, but it sends NO_PAGINADO for both paging arguments. It shares the
    ''' unzip callback, so this reply is also a compressed byte array.
    ''' </summary>
    Public Shared Function EjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal ParamArray Parametros() As Object) As Object

        Dim oAsyncRes As IAsyncResult
        Try
            m_sResultWebService = ""
            ObtenerConexionConfigurada()

            oAsyncRes = m_oEnviarRecibirServidor.BeginEjecutarConAutentificacion(NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutarConAutentificacionPaginado, Nothing)

            System.Windows.Forms.Application.DoEvents()
            While Not oAsyncRes.IsCompleted
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            SyncLock m_oDummyForSync
                If m_sResultWebService = "" Then System.Threading.Monitor.Wait(m_oDummyForSync)
            End SyncLock

            If Not m_sResultWebService.StartsWith("<") Then
                TratamientoError(m_sResultWebService)
            End If
            Return m_sResultWebService
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim iworkerThreads, iCompletionPortThreads As Integer
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, _
                "NumSerieToken=" & NumSerieToken, _
                "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", _
                "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs an unauthenticated remote call whose result can be any object, not only a string.
    ''' </summary>
    Public Shared Function Ejecutar(ByVal Clase As String, ByVal Metodo As String, ByVal ParamArray Parametros() As Object) As Object
        Dim oAsyncRes As IAsyncResult
        Try
            ' Reset to Nothing rather than "" because a valid result need not be a string. The
            ' wait below therefore tests Is Nothing.
            m_sResultWebService = Nothing
            ObtenerConexionConfigurada()

            oAsyncRes = m_oEnviarRecibirServidor.BeginEjecutar(Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutar, Nothing)

            System.Windows.Forms.Application.DoEvents()
            While Not oAsyncRes.IsCompleted
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            SyncLock m_oDummyForSync
                If m_sResultWebService Is Nothing Then System.Threading.Monitor.Wait(m_oDummyForSync)
            End SyncLock

            ' Only string results are checked for the error format. Other objects, such as a
            ' DataSet, are returned as received.
            If TypeOf (m_sResultWebService) Is String Then
                If Not m_sResultWebService.StartsWith("<") Then TratamientoError(m_sResultWebService)
            End If

            Return m_sResultWebService
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim iworkerThreads, iCompletionPortThreads As Integer
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, _
                "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", _
                "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            Throw New LogSavedException
        Finally
            ' The callback has already disposed the proxy. This second Dispose also covers the
            ' paths where the callback never ran.
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uploads one local file as a DIME attachment, retrying until a reply counts as successful. It
    ''' relies on this layout of Parametros: (1) names the item in the final error, (2) is "ZIP" or
    ''' "PDF", and (3) is the local file path.
    ''' </summary>
    Public Shared Function EnviarConWSEVariosIntentos(ByVal Clase As String, ByVal Metodo As String, ByVal Parametros() As Object, ByVal iIntentos As Integer) As Object
        Dim oAsyncRes As IAsyncResult
        Dim oAdjunto As DimeAttachment
        Dim iworkerThreads, iCompletionPortThreads As Integer
        Dim TiempodeEspera As Integer
        Dim Consegido As Boolean
        Dim Intentos As Integer
        Try
            ' Base delay in milliseconds between attempts, read from the TiempodeEspera app
            ' setting.
            TiempodeEspera = System.Configuration.ConfigurationSettings.AppSettings.Get("TiempodeEspera")

            m_sResultWebService = Nothing
            Do
                ' The delay grows with the attempt number. With TiempodeEspera = 1000, attempts 1,
                ' 2 and 3 are followed by waits of 1000, 2000 and 3000 ms.
                Intentos = Intentos + 1
                ' A new proxy is built for each attempt, so the attachment is added to a fresh
                ' request context every time.
                ObtenerConexionConfigurada()
                If (Parametros(2).ToString.Equals("ZIP")) Then
                    ' The attachment id is "ZIP" or "PDF", matching Parametros(2), and its content
                    ' is read from the file at Parametros(3).
                    oAdjunto = New DimeAttachment("ZIP", TypeFormat.MediaType, New System.IO.FileStream(Parametros(3), FileMode.Open))
                ElseIf (Parametros(2).ToString.Equals("PDF")) Then
                    oAdjunto = New DimeAttachment("PDF", TypeFormat.MediaType, New System.IO.FileStream(Parametros(3), FileMode.Open))
                End If
                m_oEnviarRecibirServidor.RequestSoapContext.Attachments.Add(oAdjunto)
                oAsyncRes = m_oEnviarRecibirServidor.BeginEjecutar(Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutar, Nothing)

                System.Windows.Forms.Application.DoEvents()
                While Not oAsyncRes.IsCompleted
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(m_iSleepWaitingTime)
                End While

                SyncLock m_oDummyForSync
                    If m_sResultWebService Is Nothing Then System.Threading.Monitor.Wait(m_oDummyForSync)
                End SyncLock
                If TypeOf (m_sResultWebService) Is String Then
                    If Not m_sResultWebService.StartsWith("<") Then
                        Consegido = False
                        LogServer.SaveErrorInLogFile(" Excepcion Falló el intento " & Intentos & " " & Clase & " " & Metodo)
                        Application.DoEvents()
                        ' The limit is tested with ">", so iIntentos = 2 allows attempts 1, 2 and
                        ' 3 and throws after the third failure.
                        If Intentos > iIntentos Then
                            Throw New LogSavedException(ErrorPersonalization.sLogErrorNumeroIntentosEnvioArchivoSuperado() & " " & Parametros(1).ToString)
                        Else
                            Thread.Sleep(TiempodeEspera * Intentos)
                        End If
                    ElseIf ErrorPersonalization.bCombruebasiWebException(m_sResultWebService) Then
                        Consegido = False
                        LogServer.SaveErrorInLogFile(" Web Excepcion Falló el intento " & Intentos & " " & Clase & " " & Metodo)
                        Application.DoEvents()
                        If Intentos > iIntentos Then
                            Throw New LogSavedException(ErrorPersonalization.sWebErrorPersonalization(m_sResultWebService))
                        Else
                            Thread.Sleep(TiempodeEspera * Intentos)
                        End If
                    Else
                        ' Only this branch ends the loop. A reply that is neither an error string
                        ' nor a recognised web exception counts as success.
                        Consegido = True
                    End If
                End If
            Loop While Not Consegido
            Return m_sResultWebService
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            Throw New LogSavedException
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Uploads one local file as a DIME attachment in a single attempt. Parametros(2) selects "ZIP"
    ''' or "PDF" and Parametros(3) is the local file path.
    ''' </summary>
    Public Shared Function EnviarConWSE(ByVal Clase As String, ByVal Metodo As String, ByVal Parametros() As Object) As Object
        Dim oAsyncRes As IAsyncResult
        Dim oAdjunto As DimeAttachment
        Try
            m_sResultWebService = Nothing
            ObtenerConexionConfigurada()
            If (Parametros(2).ToString.Equals("ZIP")) Then
                oAdjunto = New DimeAttachment("ZIP", TypeFormat.MediaType, New System.IO.FileStream(Parametros(3), FileMode.Open))
            ElseIf (Parametros(2).ToString.Equals("PDF")) Then
                oAdjunto = New DimeAttachment("PDF", TypeFormat.MediaType, New System.IO.FileStream(Parametros(3), FileMode.Open))
            End If
            m_oEnviarRecibirServidor.RequestSoapContext.Attachments.Add(oAdjunto)
            oAsyncRes = m_oEnviarRecibirServidor.BeginEjecutar(Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutar, Nothing)

            System.Windows.Forms.Application.DoEvents()
            While Not oAsyncRes.IsCompleted
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            SyncLock m_oDummyForSync
                If m_sResultWebService Is Nothing Then System.Threading.Monitor.Wait(m_oDummyForSync)
            End SyncLock
            If TypeOf (m_sResultWebService) Is String Then
                ' An error reply is turned into a LogSavedException by TratamientoError. Other
                ' unexpected exceptions are replaced by a plain LogSavedException without a log
                ' entry here.
                If Not m_sResultWebService.StartsWith("<") Then TratamientoError(m_sResultWebService)
            End If

            Return m_sResultWebService
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim iworkerThreads, iCompletionPortThreads As Integer
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            Throw New LogSavedException
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs a remote call and, when the XML reply carries exactly one DIME attachment, writes that
    ''' attachment to disk. Parametros(2) selects how the destination is built from Parametros(3)
    ''' and Parametros(4).
    ''' </summary>
    Public Shared Function RecibirConWSE(ByVal Clase As String, ByVal Metodo As String, ByVal Parametros() As Object) As Object

        Dim oAsyncRes As IAsyncResult
        Dim iworkerThreads, iCompletionPortThreads As Integer
        Try
            m_sResultWebService = Nothing
            ObtenerConexionConfigurada()

            oAsyncRes = m_oEnviarRecibirServidor.BeginEjecutar(Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutar, Nothing)

            System.Windows.Forms.Application.DoEvents()
            While Not oAsyncRes.IsCompleted
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            SyncLock m_oDummyForSync
                If m_sResultWebService Is Nothing Then System.Threading.Monitor.Wait(m_oDummyForSync)
            End SyncLock

            If TypeOf (m_sResultWebService) Is String Then
                If Not m_sResultWebService.StartsWith("<") Then
                    TratamientoError(m_sResultWebService)
                ElseIf m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Count = 1 Then
                    If (Parametros(2).ToString.Equals("ZIP")) Then
                        Dim sRutaFicheroLocalARecibir As String
                        Dim sNombreFicheroLocalARecibir As String
                        Dim strAuxCarpeta As String

                        ' For ZIP, Parametros(3) is the base folder, which is created if missing,
                        ' and Parametros(4) is the name inside it. RutaDentroDeBase rejects a name
                        ' that resolves outside the base.
                        sRutaFicheroLocalARecibir = Parametros(3)
                        sNombreFicheroLocalARecibir = Parametros(4)

                        System.IO.Directory.CreateDirectory(sRutaFicheroLocalARecibir)
                        Dim fs As New System.IO.FileStream(RutaDentroDeBase(sRutaFicheroLocalARecibir, sNombreFicheroLocalARecibir), System.IO.FileMode.Create)
                        ' The whole attachment is read into one array. CInt means a length above
                        ' Integer.MaxValue raises OverflowException.
                        Dim lLongFichero As Long = m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Length
                        Dim byData((CInt(lLongFichero))) As Byte

                        m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Read(byData, 0, lLongFichero)
                        fs.Write(byData, 0, lLongFichero)
                        fs.Close()
                    ElseIf (Parametros(2).ToString.Equals("PDF")) Then
                        Dim sRutaFicheroLocalARecibir As String
                        Dim sNombreFicheroLocalARecibir As String
                        Dim strAuxCarpeta As String
                        sRutaFicheroLocalARecibir = Parametros(3)
                        sNombreFicheroLocalARecibir = Parametros(4)
                        ' The path is checked before any folder is created. For base "C:\d" and
                        ' name "docs\a.pdf", this creates "C:\d\docs" and writes
                        ' "C:\d\docs\a.pdf". The name must contain a "\", because otherwise
                        ' LastIndexOf returns -1 and Substring throws.
                        Dim sRutaFicheroDestino As String = RutaDentroDeBase(sRutaFicheroLocalARecibir, sNombreFicheroLocalARecibir)
                        strAuxCarpeta = Parametros(3) + "\" + Parametros(4).Substring(0, Parametros(4).LastIndexOf("\"))
                        System.IO.Directory.CreateDirectory(strAuxCarpeta)
                        Dim fs As New System.IO.FileStream(sRutaFicheroDestino, System.IO.FileMode.Create)
                        Dim lLongFichero As Long = m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Length
                        Dim byData((CInt(lLongFichero))) As Byte

                        m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Read(byData, 0, lLongFichero)
                        fs.Write(byData, 0, lLongFichero)
                        fs.Close()
                    Else
                        ' For any other type, Parametros(3) is used directly as the full
                        ' destination path.
                        Dim fs As New System.IO.FileStream(Parametros(3), System.IO.FileMode.Create)
                        Dim lLongFichero As Long = m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Length
                        Dim byData((CInt(lLongFichero))) As Byte

                        m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Read(byData, 0, lLongFichero)
                        fs.Write(byData, 0, lLongFichero)
                        fs.Close()
                    End If
                End If
            End If
            Return m_sResultWebService
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            ' Unlike the send methods, unexpected errors are rethrown as they are, without being
            ' wrapped in LogSavedException.
            Throw ex
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Download with retries. It repeats the remote call until the single attachment has been
    ''' written to disk, using the same Parametros layout and the same delay and limit rules as
    ''' EnviarConWSEVariosIntentos.
    ''' </summary>
    Public Shared Function RecibirConWSEVariosIntentos(ByVal Clase As String, ByVal Metodo As String, ByVal Parametros() As Object, ByVal iIntentos As Integer) As Object
        Dim oAsyncRes As IAsyncResult
        Dim iworkerThreads, iCompletionPortThreads As Integer
        Dim TiempodeEspera As Integer
        Dim Consegido As Boolean
        Dim Intentos As Integer
        Dim sRutaFicheroLocalARecibir As String
        Dim sNombreFicheroLocalARecibir As String
        Dim strAuxCarpeta As String
        Try
            m_sResultWebService = Nothing
            TiempodeEspera = System.Configuration.ConfigurationSettings.AppSettings.Get("TiempodeEspera")
            ' The proxy is built once, before the loop, so all attempts go through the same
            ' instance, unlike the send variant that rebuilds it for each attempt.
            ObtenerConexionConfigurada()

            Do
                Intentos = Intentos + 1
                oAsyncRes = m_oEnviarRecibirServidor.BeginEjecutar(Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutar, Nothing)

                System.Windows.Forms.Application.DoEvents()
                While Not oAsyncRes.IsCompleted
                    System.Windows.Forms.Application.DoEvents()
                    System.Threading.Thread.Sleep(m_iSleepWaitingTime)
                End While

                SyncLock m_oDummyForSync
                    If m_sResultWebService Is Nothing Then System.Threading.Monitor.Wait(m_oDummyForSync)
                End SyncLock
                If TypeOf (m_sResultWebService) Is String Then
                    If Not m_sResultWebService.StartsWith("<") Then
                        Consegido = False

                        LogServer.SaveErrorInLogFile(" Excepcion Falló el intento " & Intentos & " " & Clase & " " & Metodo)
                        Application.DoEvents()
                        If Intentos > iIntentos Then
                            Throw New LogSavedException(ErrorPersonalization.sLogErrorNumeroIntentosRecepcionArchivoSuperado() & " " & Parametros(1).ToString)
                        Else
                            Thread.Sleep(TiempodeEspera * Intentos)
                        End If
                    ElseIf ErrorPersonalization.bCombruebasiWebException(m_sResultWebService) Then
                        Consegido = False
                        LogServer.SaveErrorInLogFile(" Web Excepcion Falló el intento " & Intentos & " " & Clase & " " & Metodo)
                        Application.DoEvents()
                        If Intentos > iIntentos Then
                            Throw New LogSavedException(ErrorPersonalization.sWebErrorPersonalization(m_sResultWebService))
                        Else
                            Thread.Sleep(TiempodeEspera * Intentos)
                        End If
                    Else
                        Try
                            ' Success needs exactly one attachment. An XML reply without one
                            ' leaves Consegido False, and the loop sends the request again without
                            ' checking the attempt limit on this path.
                            If m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Count = 1 Then
                                If (Parametros(2).ToString.Equals("ZIP")) Then
                                    sRutaFicheroLocalARecibir = Parametros(3)
                                    sNombreFicheroLocalARecibir = Parametros(4)

                                    System.IO.Directory.CreateDirectory(sRutaFicheroLocalARecibir)
                                    Dim fs As New System.IO.FileStream(RutaDentroDeBase(sRutaFicheroLocalARecibir, sNombreFicheroLocalARecibir), System.IO.FileMode.Create)
                                    Dim lLongFichero As Long = m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Length
                                    Dim byData((CInt(lLongFichero))) As Byte

                                    m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Read(byData, 0, lLongFichero)
                                    fs.Write(byData, 0, lLongFichero)
                                    fs.Close()
                                ElseIf (Parametros(2).ToString.Equals("PDF")) Then
                                    sRutaFicheroLocalARecibir = Parametros(3)
                                    sNombreFicheroLocalARecibir = Parametros(4)
                                    Dim sRutaFicheroDestino As String = RutaDentroDeBase(sRutaFicheroLocalARecibir, sNombreFicheroLocalARecibir)
                                    strAuxCarpeta = Parametros(3) + "\" + Parametros(4).Substring(0, Parametros(4).LastIndexOf("\"))
                                    System.IO.Directory.CreateDirectory(strAuxCarpeta)
                                    Dim fs As New System.IO.FileStream(sRutaFicheroDestino, System.IO.FileMode.Create)
                                    Dim lLongFichero As Long = m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Length
                                    Dim byData((CInt(lLongFichero))) As Byte

                                    m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Read(byData, 0, lLongFichero)
                                    fs.Write(byData, 0, lLongFichero)
                                    fs.Close()
                                Else
                                    Dim fs As New System.IO.FileStream(Parametros(3), System.IO.FileMode.Create)
                                    Dim lLongFichero As Long = m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Length
                                    Dim byData((CInt(lLongFichero))) As Byte

                                    m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Read(byData, 0, lLongFichero)
                                    fs.Write(byData, 0, lLongFichero)
                                    fs.Close()
                                End If
                                Consegido = True
                            End If
                        Catch exRcv As Exception
                            Try
                                If Parametros(2).ToString.Equals("PDF") Then
                                    Dim Mensaje As String
                                    Mensaje = sNombreFicheroLocalARecibir + " " + ResourcesPool.GetString("TextErrorFicheroBajadoTorneRaPeroNoSePuedeEscribirEnEquipoLocal") + _
                                             vbCrLf + " " + _
                                             ResourcesPool.GetString("TextMessageIntentarDeNuevoOCancelarSincronizacion")

                                    If MessageBox.Show(Mensaje, "TorneRa", MessageBoxButtons.YesNo, MessageBoxIcon.Error) = Windows.Forms.DialogResult.Yes Then
                                        Dim sRutaFicheroDestino As String = RutaDentroDeBase(sRutaFicheroLocalARecibir, sNombreFicheroLocalARecibir)
                                        ' strAuxCarpeta was set in the PDF branch before the
                                        ' failure, so the retry recreates the same folder before
                                        ' writing again.
                                        System.IO.Directory.CreateDirectory(strAuxCarpeta)
                                        Dim fs As New System.IO.FileStream(sRutaFicheroDestino, System.IO.FileMode.Create)
                                        Dim lLongFichero As Long = m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Length
                                        Dim byData((CInt(lLongFichero))) As Byte

                                        m_oEnviarRecibirServidor.ResponseSoapContext.Attachments.Item(0).Stream.Read(byData, 0, lLongFichero)
                                        fs.Write(byData, 0, lLongFichero)
                                        fs.Close()
                                        Consegido = True
                                    Else
                                        Throw exRcv
                                    End If
                                End If

                            Catch exscvrcvjm As Exception
                                Consegido = False
                                Throw exscvrcvjm
                            End Try
                        End Try
                    End If
                End If
            Loop While Not Consegido
            Return m_sResultWebService
        Catch ex As LogSavedException
            ' A LogSavedException, from the retry limit or from an error mark, ends the function
            ' and returns Nothing instead of rethrowing. Callers have to check for Nothing.
            Exit Function
        Catch ex As Exception
            ' Other errors are logged with the call and the pool thread counts, then rethrown
            ' unchanged.
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, _
             "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", _
             "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            Throw ex
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
        End Try
    End Function
    'Envio con MTOM
    Public Shared Function EnviarConMtom(ByVal iIdEntidadUsuario As Integer, ByVal sRutaFicheroLocal As String, ByVal sRutaFicheroRelativa As String, ByVal iIntentos As Integer, ByVal sUsuario As String) As String
        ' Uploads a local file through the MTOM client, streaming it while ProgressChanged drives
        ' the progress bar. The file is stored on the server under sRutaFicheroRelativa for user
        ' iIdEntidadUsuario, and on success the method returns "<OK/>".
        Dim oFic As System.IO.FileStream = Nothing
        Dim oRemoteFileInfo As New MtomServiceTortafen.RemoteFileInfo

        Try
            m_sResultWebService = Nothing

            If m_Mtom Is Nothing Then
                m_Mtom = New MtomServiceTortafen.ServiceClient()
            End If

            ' This stream is opened only to read the file length for the request. The upload
            ' itself reads from a second stream opened below.
            oFic = New System.IO.FileStream(sRutaFicheroLocal, System.IO.FileMode.Open, System.IO.FileAccess.Read)
            oRemoteFileInfo.IdentityUser = iIdEntidadUsuario
            oRemoteFileInfo.FileName = sRutaFicheroRelativa
            oRemoteFileInfo.Length = oFic.Length

            ' The connected user is taken from SolteVan.EvlaRex.EstadoDeUsuario rather than from
            ' the sUsuario argument.
            oRemoteFileInfo.UserConected = SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectado

            Using fstreamLocal As System.IO.FileStream = New System.IO.FileStream(sRutaFicheroLocal, _
                System.IO.FileMode.Open, _
                System.IO.FileAccess.Read)
                ' StreamWithProgress wraps the file stream and raises ProgressChanged as the
                ' client reads it, which updates the progress bar through
                ' uploadStreamWithProgress_ProgressChanged.
                Using uploadStreamWithProgress As New StreamWithProgress(fstreamLocal)
                    Application.DoEvents()
                    AddHandler uploadStreamWithProgress.ProgressChanged, AddressOf uploadStreamWithProgress_ProgressChanged
                    Application.DoEvents()
                    oRemoteFileInfo.FileByteStream = uploadStreamWithProgress
                    ' UploadFile is synchronous, so both streams stay open until the whole file
                    ' has been sent.
                    m_sResultWebService = m_Mtom.UploadFile(oRemoteFileInfo)
                    Application.DoEvents()
                    oFic.Close()
                End Using
            End Using
            ' Whatever UploadFile returned is replaced by "<OK/>", the XML success marker that
            ' callers of the WSE methods test for with StartsWith("<").
            m_sResultWebService = "<OK/>"  'compatibilidad WSE
            Return m_sResultWebService
        Catch ex As BusinessException
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New LogSavedException
        Finally
            oRemoteFileInfo = Nothing
            If Not oFic Is Nothing Then
                oFic.Close()
                oFic = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Closes the shared MTOM client and clears it, so the next MTOM call creates a new one. Errors
    ''' from Close are ignored.
    ''' </summary>
    Public Shared Sub CerrarMtom()
        Try
            If Not m_Mtom Is Nothing Then
                m_Mtom.Close()
                m_Mtom = Nothing
            End If
        Catch ex As Exception
            'nada
        End Try
    End Sub

    ''' <summary>
    ''' Downloads sRutaFicheroRelativa from the MTOM service into sRutaBaseLocal, trying up to
    ''' iIntentos times. It returns "&lt;OK/&gt;" when the file has been written.
    ''' </summary>
    Public Shared Function RecibirConMtom(ByVal iIdEntidadUsuario As Integer, ByVal sRutaBaseLocal As String, ByVal sRutaFicheroRelativa As String, ByVal iIntentos As Integer, ByVal sUsuario As String) As String
        Dim iNumeroIntento As Integer = 1
        Dim oAsyncRes As IAsyncResult
        Dim DownloadRequest As MtomServiceTortafen.DownloadRequest
        Dim sRutaLocalSinEstadoTemp As String
        Dim sRutaFicheroLocal As String

        Try
            m_sResultWebService = Nothing
            ' The loop stops after the first attempt that stores "<OK/>" or after iIntentos
            ' attempts. Nothing compares as "" here, so the first test passes. An iIntentos of
            ' zero or less skips the loop entirely.
            While (m_sResultWebService <> "<OK/>") And (iNumeroIntento <= iIntentos)
                Try
                    If m_Mtom Is Nothing Then
                        m_Mtom = New MtomServiceTortafen.ServiceClient()
                    End If
                    DownloadRequest = New MtomServiceTortafen.DownloadRequest()
                    ' Reset before each attempt. ResultadoDownloadFile replaces it with the
                    ' response that is streamed to disk below.
                    oRemoteFileInfo = New MtomServiceTortafen.RemoteFileInfo
                    DownloadRequest.FileName = sRutaFicheroRelativa
                    DownloadRequest.IdentityUser = iIdEntidadUsuario
                    DownloadRequest.UserConected = sUsuario

                    ' The destination is checked against the base before any folder is created or
                    ' any file is deleted. The relative path must contain a "\", or Substring on
                    ' the next line throws.
                    sRutaFicheroLocal = RutaDentroDeBase(sRutaBaseLocal, sRutaFicheroRelativa)
                    sRutaLocalSinEstadoTemp = sRutaBaseLocal & "\" & sRutaFicheroRelativa.Substring(0, sRutaFicheroRelativa.LastIndexOf("\"))
                    System.IO.Directory.CreateDirectory(sRutaLocalSinEstadoTemp)

                    Util_EnviarRecibir.ActualizaInfoProgresoArchivoKb(0, 0, False)
                    ' Any earlier copy is deleted because the file is opened below with CreateNew,
                    ' which fails when the file already exists.
                    If System.IO.File.Exists(sRutaFicheroLocal) Then
                        System.IO.File.Delete(sRutaFicheroLocal)
                    End If
                    Application.DoEvents()
                    ' The callback writes the response into the shared oRemoteFileInfo. This
                    ' thread reads it only after IsCompleted turns true.
                    oAsyncRes = m_Mtom.BeginDownloadFile(DownloadRequest, AddressOf ResultadoDownloadFile, Nothing)

                    Application.DoEvents()
                    While Not oAsyncRes.IsCompleted
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(m_iSleepWaitingTime)
                    End While
                    Application.DoEvents()
                    If Not oRemoteFileInfo Is Nothing Then
                        Using fstreamLocal As System.IO.FileStream = New FileStream(sRutaFicheroLocal, _
                            System.IO.FileMode.CreateNew, _
                            System.IO.FileAccess.Write)

                            ' recibimos el fichero 
                            Dim length As Integer = 2048
                            Dim buffer As Byte() = New Byte(length - 1) {}
                            Dim bytesRead As Integer
                            Do
                                ' The file is copied in 2048-byte chunks until Read returns 0.
                                ' Progress is Position * 100 / Length, so 4096 bytes written out
                                ' of 8192 shows 50.
                                bytesRead = oRemoteFileInfo.FileByteStream.Read(buffer, 0, length)
                                If (bytesRead = 0) Then
                                    Exit Do
                                End If
                                Application.DoEvents()
                                fstreamLocal.Write(buffer, 0, bytesRead)
                                Util_EnviarRecibir.ActualizaBarraProgreso((fstreamLocal.Position * 100) / oRemoteFileInfo.Length)
                                Util_EnviarRecibir.ActualizaInfoProgresoArchivoKb(fstreamLocal.Position, oRemoteFileInfo.Length, False)
                            Loop
                            oRemoteFileInfo.FileByteStream.Close()
                            oRemoteFileInfo.FileByteStream.Dispose()
                            fstreamLocal.Close()
                        End Using

                        ' The success marker ends the retry loop and is what the method returns.
                        m_sResultWebService = "<OK/>" 'compatibilidad WSE
                    End If

                Catch ex As Exception
                    ' Any error counts as a failed attempt. With iIntentos = 3, attempts 1 and 2
                    ' are retried, and a failure on attempt 3 is rethrown to the outer handlers.
                    If iNumeroIntento = iIntentos Then
                        Throw ex
                    Else
                        iNumeroIntento = iNumeroIntento + 1
                    End If
                End Try
            End While
            Return CStr(m_sResultWebService)

        Catch ex As BusinessException
            Throw ex
        Catch ex As LogSavedException
            ' After a final failure, the file status is set to the "Error" mark. The function then
            ' ends without a Return and so gives back Nothing.
            Util_EnviarRecibir.ActualizaInfoEstadoArchivo(CONST_MARCA_ERROR)
        Catch ex As Exception
            Util_EnviarRecibir.ActualizaInfoEstadoArchivo(CONST_MARCA_ERROR)
        Finally
            DownloadRequest = Nothing
            oRemoteFileInfo = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Completion callback for both EjecutarConAutentificacion variants. The server returns a
    ''' compressed byte array, and UnzipResponse turns it into the reply string.
    ''' </summary>
    Private Shared Sub ResultadoEjecutarConAutentificacionPaginado(ByVal oRes As IAsyncResult)
        Dim iworkerThreads, iCompletionPortThreads As Integer
        Try
            Dim sResultado As String
            Dim btResultadoComprimido As Byte()
            btResultadoComprimido = CType(m_oEnviarRecibirServidor.EndEjecutarConAutentificacion(oRes), Byte())
            sResultado = SolteVan.ComponentesDeServidor.Utilidades.UnzipResponse(btResultadoComprimido)

            If Not sResultado.StartsWith("<") Then
                LogServer.SaveErrorInLogFile(sResultado)
            End If

            SyncLock m_oDummyForSync
                m_sResultWebService = sResultado
            End SyncLock
        Catch ex As LogSavedException
            SyncLock m_oDummyForSync
                ' On failure the exception message becomes the result, so the waiting caller
                ' passes it to TratamientoError like a server error string.
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Catch ex As Exception
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            SyncLock m_oDummyForSync
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If

            ' This runs in Finally, even after the Return statements in the Catch blocks, so a
            ' waiting caller is always woken.
            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock
        End Try

    End Sub

    ''' <summary>
    ''' Completion callback for every BeginEjecutar call. It stores whatever EndEjecutar returns,
    ''' and a string reply that does not start with "&lt;" is logged first.
    ''' </summary>
    Private Shared Sub ResultadoEjecutar(ByVal oRes As IAsyncResult)
        Dim iworkerThreads, iCompletionPortThreads As Integer
        Try
            Dim resultado As Object = m_oEnviarRecibirServidor.EndEjecutar(oRes)

            If TypeOf (resultado) Is String Then
                If Not resultado.StartsWith("<") Then LogServer.SaveErrorInLogFile(resultado)
            End If
            SyncLock m_oDummyForSync
                m_sResultWebService = resultado
            End SyncLock
        Catch ex As LogSavedException
            SyncLock m_oDummyForSync
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Catch ex As Exception
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            SyncLock m_oDummyForSync
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If

            ' Always pulses after the result or the error message has been stored, so the caller's
            ' Monitor.Wait cannot stay blocked by a failed call.
            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock
        End Try
    End Sub

    ''' <summary>
    ''' Completion callback for an asynchronous MTOM upload. It stores the result, then closes and
    ''' clears m_Mtom in Finally, so a later MTOM call builds a new client.
    ''' </summary>
    Private Shared Sub ResultadoUploadFile(ByVal oRes As IAsyncResult)
        Dim iworkerThreads, iCompletionPortThreads As Integer
        Try
            Dim resultado As Object = m_Mtom.EndUploadFile(oRes)
            If TypeOf (resultado) Is String Then
                If Not resultado.StartsWith("<") Then LogServer.SaveErrorInLogFile(resultado)
            End If
            SyncLock m_oDummyForSync
                m_sResultWebService = resultado
            End SyncLock
        Catch ex As LogSavedException
            SyncLock m_oDummyForSync
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Catch ex As Exception
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            SyncLock m_oDummyForSync
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Finally
            If Not m_Mtom Is Nothing Then
                m_Mtom.Close()
                m_Mtom = Nothing
            End If

            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock

        End Try
    End Sub

    ''' <summary>
    ''' Completion callback for BeginDownloadFile. It puts the response into the shared
    ''' oRemoteFileInfo for RecibirConMtom to stream to disk. Unlike ResultadoUploadFile, it leaves
    ''' m_Mtom open.
    ''' </summary>
    Private Shared Sub ResultadoDownloadFile(ByVal oRes As IAsyncResult)
        Dim iworkerThreads, iCompletionPortThreads As Integer
        Dim resultado As Object

        Try

            oRemoteFileInfo = m_Mtom.EndDownloadFile(oRes)
            If TypeOf (resultado) Is String Then
                If Not resultado.StartsWith("<") Then LogServer.SaveErrorInLogFile(resultado)
            End If
            SyncLock m_oDummyForSync
                m_sResultWebService = resultado
            End SyncLock
        Catch ex As LogSavedException
            SyncLock m_oDummyForSync
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Catch ex As Exception
            ThreadPool.GetAvailableThreads(iworkerThreads, iCompletionPortThreads)
            LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool: Free Worker Threads=" & iworkerThreads & ". Completion Port Threads=" & iCompletionPortThreads)
            SyncLock m_oDummyForSync
                m_sResultWebService = ex.Message
            End SyncLock
            Return
        Finally

            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock

        End Try
    End Sub

    ''' <summary>
    ''' Upload progress handler. It turns bytes read into a percentage, so 512 of 2048 gives 25, and
    ''' it skips a zero length.
    ''' </summary>
    Private Shared Sub uploadStreamWithProgress_ProgressChanged(ByVal sender As Object, ByVal e As StreamWithProgress.ProgressChangedEventArgs)
        If e.Length = 0 Then
            Exit Sub
        End If

        Util_EnviarRecibir.ActualizaBarraProgreso((e.BytesRead * 100) / e.Length)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Joins a base folder and a relative path, and throws UnauthorizedAccessException when the
    ''' combined path resolves outside the base. For base "C:\datos", "sub\a.pdf" returns
    ''' "C:\datos\sub\a.pdf", while "..\otro\a.pdf" resolves to "C:\otro\a.pdf" and is rejected. The
    ''' joined string is returned as built, not in its normalized form.
    ''' </summary>
    Private Shared Function RutaDentroDeBase(ByVal sRutaBase As String, ByVal sRutaRelativa As String) As String
        Dim sRuta As String = sRutaBase & "\" & sRutaRelativa
        Dim sBaseCompleta As String = Path.GetFullPath(sRutaBase & "\")
        ' The trailing separator makes the prefix test match whole folder names, so
        ' "C:\datos2\a.pdf" is not accepted for the base "C:\datos".
        If Not sBaseCompleta.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            sBaseCompleta = sBaseCompleta & Path.DirectorySeparatorChar.ToString()
        End If
        If Not Path.GetFullPath(sRuta).StartsWith(sBaseCompleta, StringComparison.OrdinalIgnoreCase) Then
            Throw New UnauthorizedAccessException(sRutaRelativa)
        End If
        Return sRuta
    End Function


End Class
