Imports SolteVan.ComponentesDeServidor.Utilidades
Imports System.Configuration
Imports Generic


''' <summary>
''' Every call starts the request asynchronously but blocks the calling thread, pumping
''' messages, until the callback has stored a result. All state is shared.
''' </summary>
Public Class AccesoWebService

#Region "Constantes"

    'Parametro de llamada de los servicios web que fija
    'el tamanho de la paginacion que utilizan para evitar
    'problemas de memoria en IIS/ASP.NET
    Protected Const TAMANO_PAGINA As Integer = 10000

    'En caso de servicios web no paginados, utilizamos esta
    'constante como parametro de tamano
    Protected Const NO_PAGINADO As Integer = -1

    'TimeOut de las llamadas al servicio web en produccion (200 segundos),
    'muy por encima de lo habitual, para evitar malos funcionamientos de las
    'aplicaciones cliente mientras se actualiza el servidor.
    Private Const TIMEOUT_PRODUCCION As Integer = 200000

#End Region

#Region "Variables privadas del objeto"

    ''' <summary>
    ''' Milliseconds between polls while waiting for a call, read from appSettings under this
    ''' key.
    ''' </summary>
    Private Const KEY_SLEEP_WAITING_TIME As String = "WebServiceWaitingTime"
    Private Const DEFAULT_SLEEP_WAITING_TIME As Integer = 250
    Private Shared m_iSleepWaitingTime As Integer

    Private Shared m_oEnviarRecibirServidor As SolteVan.TorneRa.ServiciowebTortafen.ServicioWebTortafen
    Private Const CONST_MARCA_ERROR As String = "&Error&"
    ''' <summary>
    ''' This holds the outcome of the last call. It is "" or Nothing while waiting, then XML
    ''' text, a status name, an error text or whatever object EndEjecutar returned. All methods
    ''' share it.
    ''' </summary>
    Private Shared m_sResultWebService As Object
    ''' <summary>
    ''' This is the lock object for the wait and pulse handshake between caller and callback.
    ''' ObtenerConexionConfigurada replaces it on each call.
    ''' </summary>
    Private Shared m_oDummyForSync As Object

#End Region

#Region "Constructor"

    Shared Sub New()

        Try
            Dim sTimeOut As String

            sTimeOut = ConfigurationSettings.AppSettings.Get(KEY_SLEEP_WAITING_TIME)
            ' VB treats Nothing as equal to "", so a missing key also gives the default of 250
            ' ms. A value that does not parse gives the default too.
            If sTimeOut = "" Then
                m_iSleepWaitingTime = DEFAULT_SLEEP_WAITING_TIME
            Else
                Try
                    m_iSleepWaitingTime = Integer.Parse(sTimeOut)
                Catch ex As Exception
                    m_iSleepWaitingTime = DEFAULT_SLEEP_WAITING_TIME
                End Try
            End If

            'Se necesita el dummy para bifurcarlo entre hilo de lanzamiento y pulso.
            m_oDummyForSync = New Object

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)

            ' An exception leaving a Shared Sub New reaches callers wrapped in
            ' TypeInitializationException, and the class stays unusable for the rest of the
            ' process.
            Throw New Log.LogSavedException()
        End Try
    End Sub

#End Region

#Region "Métodos privados"

    Protected Shared Sub ObtenerConexionConfigurada()

        Try
            'Si el objeto de conexion al servicio web publico esta ya creado,
            'lo liberamos antes de instanciar uno nuevo
            If Not m_oEnviarRecibirServidor Is Nothing Then
                ' Each call builds its own proxy. The previous one is disposed here, and the
                ' callbacks also dispose it when they finish.
                m_oEnviarRecibirServidor.Dispose()
            End If

            'Se necesita el dummy para bifurcarlo entre hilo de lanzamiento y pulso.
            m_oDummyForSync = New Object

            'Conectamos con el Servicio Web Publico
            m_oEnviarRecibirServidor = New SolteVan.TorneRa.ServiciowebTortafen.ServicioWebTortafen

            'Evitamos timeout si en modo debug
            If Diagnostics.Debugger.IsAttached Then
                ' A timeout of -1 means no limit. It applies only while a debugger is attached;
                ' otherwise the limit is 200 s.
                m_oEnviarRecibirServidor.Timeout = -1
            Else
                m_oEnviarRecibirServidor.Timeout = TIMEOUT_PRODUCCION
            End If

        Catch wex As Net.WebException
            Dim exLog As Exception = wex

            Log.Server.LogServer.SaveErrorInLogFile(exLog, "", " status: " & wex.Status.ToString & " response: " & wex.Response.ToString)

            wex = exLog

            Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(wex.Status))
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Log.LogSavedException()
        End Try
    End Sub

    'Resultado del Ping
    Public Shared Function pingHTTP() As Boolean

        Dim oRes As IAsyncResult

        Dim oDummy As Object

        Try
            Call ObtenerConexionConfigurada()

            pingHTTP = False

            'Llamada Asincrona al servicio web
            m_sResultWebService = ""
            ' ResultadoPing runs when the call ends and writes the outcome into
            ' m_sResultWebService. The empty string set above marks that nothing has arrived
            ' yet.
            oRes = m_oEnviarRecibirServidor.Beginping(AddressOf ResultadoPing, Nothing)

            'Esperamos el resultado con pulso
            Application.DoEvents()
            ' DoEvents keeps the form repainting and handling input while the call runs. Each
            ' pass sleeps m_iSleepWaitingTime ms (250 by default), so the screen answers in
            ' steps of that size. Event handlers run inside this loop, and every method shares
            ' the same proxy, result field and lock object, so only one call may be in flight
            ' at a time.
            While Not oRes.IsCompleted
                Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)

            End While

            oDummy = m_oDummyForSync
            SyncLock oDummy
                'Puede que el pulso haya sucedido por un resultado correcto anterior
                If m_sResultWebService = "" Then
                    ' Monitor.Wait releases the lock until the callback's PulseAll. A pulse is
                    ' not remembered, so the wait is skipped when the callback has already
                    ' stored a result. IsCompleted may turn true before the callback has
                    ' finished writing, so the polling loop above alone does not guarantee a
                    ' result.
                    System.Threading.Monitor.Wait(m_oDummyForSync)
                End If
            End SyncLock

            ' The callback stores "True", "False" or a WebExceptionStatus name. Only the first
            ' two convert to Boolean. Any other text fails the conversion and reaches the
            ' general handler, which logs it and throws LogSavedException.
            pingHTTP = m_sResultWebService
        Catch wex As Net.WebException
            Dim exLog As Exception = wex
            Log.Server.LogServer.SaveErrorInLogFile(exLog, "", " status: " & wex.Status.ToString & " response: " & wex.Response.ToString)

            wex = exLog

            pingHTTP = False
            Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(wex.Status))
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Log.LogSavedException()
        End Try
    End Function

    Public Shared Sub ResultadoPing(ByVal oRes As IAsyncResult)

        Dim bResult As Boolean
        Dim iNumFreeWorkerThreads As Integer
        Dim iNumFreeCompletionPortThreads As Integer

        Try

            bResult = False
            bResult = m_oEnviarRecibirServidor.Endping(oRes)

            SyncLock m_oDummyForSync
                m_sResultWebService = bResult.ToString()
            End SyncLock


        Catch wex As Net.WebException

            SyncLock m_oDummyForSync
                m_sResultWebService = wex.Status.ToString()
            End SyncLock

            Log.Server.LogServer.SaveErrorInLogFile(wex, "Capturó la webexception " & wex.Status.ToString)

            ' No es necesario seguir bubblando, ya que gestionamos el evento, empezando por un mensaje de usuario:
            Gui.Forms.WinMsgForm.ShowError(ErrorPersonalization.sWebErrorPersonalization(wex.Status()))

        Catch ex As Log.LogSavedException

            SyncLock m_oDummyForSync
                m_sResultWebService = "False"
            End SyncLock

        Catch ex As Exception
            ' Free pool threads are logged so the entry shows whether the pool had room left
            ' to run the callbacks.
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)

            Log.Server.LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool Resultado Ping: Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)

            SyncLock m_oDummyForSync
                m_sResultWebService = "False"
            End SyncLock
        Finally
            ' Terminado el método, liberamos el servicio web
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If

            ' PulseAll runs whatever happened above, so the caller blocked in Monitor.Wait is
            ' always woken. PulseAll must be called while holding the lock, hence the
            ' SyncLock.
            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock

        End Try
    End Sub

    'Llamada a metodo publico del server ejecutado en IIS (servidor)
    'con autentificacion y utilizando paginacion. Esta ejecucion utiliza paginación.
    'Los métodos paginados deben devolver un array donde la primera coordenada es un entero
    'que indica el número de objeto en su colección desde el cual deben empezar a devolverse.
    'La posición [0] de cada array siempre es el número de página.
    Public Shared Function EjecutarConAutentificacionPaginado(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal ParamArray Parametros() As Object) As Object

        Dim iNumFreeWorkerThreads As Integer
        Dim iNumFreeCompletionPortThreads As Integer

        ' The page number sent to the server is always 1 here, so only the first TAMANO_PAGINA
        ' (10000) records are requested.
        Dim iNumeroPagina As Integer
        Dim oRes As IAsyncResult

        Try
            'AL EJECUTAR DESDE IIS, APARECIA UN RESULTADO ANTIGUO AL USAR
            'LOS SERVICIOS DE RECUPERAR ACTIVIDADES SOLICITUD ETC. ESTO SE LIMPIA EN ResultadoEjecutarConAutentificacionPaginado
            'PERO NO SI EL SERVIDO WEB DA ERROR ANTESDE CAER EN ESA SINCRONIZACION. TAMBIEN CUANDO LA EJECUCION LA HACEMOS
            'DESDE UN FORMULARIO.
            m_sResultWebService = ""

            Call ObtenerConexionConfigurada()

            'Los objetos que necesitan paginacion devuelven un array donde
            'la propiedad [0] es el primer registro a partir del cual 
            'deseamos disponer del array resultado. Por defecto empezamos
            'desde el primero.
            iNumeroPagina = 1
            'Llamada Asincrona al servicio web
            oRes = m_oEnviarRecibirServidor.BeginEjecutarConAutentificación(NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, iNumeroPagina, TAMANO_PAGINA, Parametros, AddressOf ResultadoEjecutarConAutentificacionPaginado, Nothing)


            'Esperamos el resultado
            Application.DoEvents()
            While Not oRes.IsCompleted
                Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            SyncLock m_oDummyForSync
                'Puede que el pulso haya sucedido por un resultado correcto anterior
                If m_sResultWebService = "" Then
                    System.Threading.Monitor.Wait(m_oDummyForSync)
                End If
            End SyncLock

            'Devolvemos el DataSet como resultado de la llamada al servicio web
            If Not m_sResultWebService.StartsWith("<") Then
                ' Any text that is not XML ends here as a LogSavedException without a user
                ' message. That covers a server error text, an exception message or a
                ' WebExceptionStatus name stored by the callback.
                Throw New Log.LogSavedException()
            End If

            If ErrorPersonalization.bCombruebasiWebException(m_sResultWebService) Then
                Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(m_sResultWebService))
            Else
                EjecutarConAutentificacionPaginado = m_sResultWebService
            End If

        Catch wex As Net.WebException
            Dim exLog As Exception = wex

            Log.Server.LogServer.SaveErrorInLogFile(exLog, "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", " status: " & wex.Status.ToString & " response: " & wex.Response.ToString)

            wex = exLog

            Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(wex.Status))
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)

            ' The signature is written as omitted so it never reaches the log file. The serial
            ' number and the call with its parameters are logged.
            Log.Server.LogServer.SaveErrorInLogFile(ex, "NumSerieToken=" & NumSerieToken, "FirmaDeNumSerieToken=(omitida)", "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", "Threads in ThreadPool AutenticacionPaginado: Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)

            Throw New Log.LogSavedException()
        End Try
    End Function


    'Llamada a metodo publico del server ejecutado en IIS (servidor)
    'con autentificacion pero sin paginacion
    Public Shared Function EjecutarConAutentificacion(ByVal NumSerieToken As String, ByVal FirmaDeNumSerieToken As String, ByVal Clase As String, ByVal Metodo As String, ByVal ParamArray Parametros() As Object) As Object

        ' This works like the paginated call, but sends NO_PAGINADO (-1) as page and size. It
        ' uses the same callback, so the result must also be XML.
        Dim oRes As IAsyncResult
        Try
            m_sResultWebService = ""

            Call ObtenerConexionConfigurada()

            'Llamada Asincrona al servicio web
            oRes = m_oEnviarRecibirServidor.BeginEjecutarConAutentificación(NumSerieToken, FirmaDeNumSerieToken, Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutarConAutentificacionPaginado, Nothing)

            Application.DoEvents()
            While Not oRes.IsCompleted
                Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            'Esperamos el resultado
            SyncLock m_oDummyForSync
                'Puede que el pulso haya sucedido por un resultado correcto anterior
                If m_sResultWebService = "" Then
                    System.Threading.Monitor.Wait(m_oDummyForSync)
                End If
            End SyncLock

            'Devolvemos el DataSet como resultado de la llamada al servicio web
            If Not m_sResultWebService.StartsWith("<") Then
                Throw New Log.LogSavedException()
            End If

            If ErrorPersonalization.bCombruebasiWebException(m_sResultWebService) Then
                Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(m_sResultWebService))
            Else
                EjecutarConAutentificacion = m_sResultWebService
            End If

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Log.LogSavedException()
        End Try
    End Function

    'Llamada a metodo publico del server ejecutado en IIS (servidor)
    'sin paginacion
    Public Shared Function Ejecutar(ByVal Clase As String, ByVal Metodo As String, ByVal ParamArray Parametros() As Object) As Object

        Dim iNumFreeWorkerThreads As Integer
        Dim iNumFreeCompletionPortThreads As Integer
        Dim oRes As IAsyncResult

        ' Nothing marks that no result has arrived yet. ResultadoEjecutar may store any
        ' object, so an empty string could be a real result.
        Try
            ' Para el pulso con condition
            m_sResultWebService = Nothing

            Call ObtenerConexionConfigurada()

            'Llamada Asincrona al servicio web
            oRes = m_oEnviarRecibirServidor.BeginEjecutar(Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutar, Nothing)

            Application.DoEvents()
            While Not oRes.IsCompleted
                Application.DoEvents()
                System.Threading.Thread.Sleep(m_iSleepWaitingTime)
            End While

            'Esperamos el resultado
            SyncLock m_oDummyForSync
                'Puede que el pulso haya sucedido por un resultado correcto anterior
                If m_sResultWebService Is Nothing Then
                    System.Threading.Monitor.Wait(m_oDummyForSync)
                End If
            End SyncLock

            'Devolvemos el DataSet como resultado de la llamada al servicio web
            If TypeOf (m_sResultWebService) Is String Then
                'Si el resultado comienza por la marca de error, es un error
                If m_sResultWebService.StartsWith(CONST_MARCA_ERROR) Then
                    ' Server failures arrive as "&Error&" followed by the message.
                    Throw New Log.LogSavedException()
                Else
                    If ErrorPersonalization.bCombruebasiWebException(m_sResultWebService) Then
                        Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(m_sResultWebService))
                    End If
                End If
            End If

            ' A result that is not a string is returned without any check.
            Ejecutar = m_sResultWebService

        Catch ex As Log.LogSavedException
            ' Every LogSavedException raised in this method is replaced by one whose message
            ' sWebErrorPersonalization builds from the stored result.
            Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(m_sResultWebService))
        Catch ex As Exception
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)
            Log.Server.LogServer.SaveErrorInLogFile(ex, "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", "Threads in ThreadPool Ejecutar : Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)
            Throw New Log.LogSavedException()
        Finally
            ' This is also reached when the call could not be begun, so the proxy is released
            ' on every path.
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
        End Try
    End Function

    'Llamada a metodo publico del server ejecutado en IIS (servidor)
    'sin paginacion
    Public Shared Function EjecutarVariosIntentos(ByVal Clase As String, ByVal Metodo As String, ByVal Parametros() As Object, ByVal iIntentos As Integer) As Object

        Dim bpulso As Boolean
        Dim iIndex As Integer = 0
        Dim iTiempoEspera As Integer
        Dim iNumFreeWorkerThreads As Integer
        Dim iNumFreeCompletionPortThreads As Integer
        Dim oRes As IAsyncResult

        Try
            ' This goes through an implicit conversion. A missing key gives 0, so retries
            ' follow without a pause. A non-numeric value throws and ends in the general
            ' handler.
            iTiempoEspera = ConfigurationSettings.AppSettings.Get("TiempodeEspera")

            m_sResultWebService = Nothing

            'Como las aplicaciones utilizan el sincronismo para validar los certificados de firma
            '(y en general mas cosas), solamente utilizamos la condicion de while para reintentar tantas veces
            Do
                ' bpulso becomes True for a result that is not a string, or for a string result
                ' that has no error marker and that bCombruebasiWebException does not flag.
                ' Every other outcome repeats the call with a new proxy.
                iIndex = iIndex + 1    'Ya van n-1 intentos
                m_sResultWebService = Nothing
                Call ObtenerConexionConfigurada()

                'Llamada Asincrona al servicio web
                oRes = m_oEnviarRecibirServidor.BeginEjecutar(Clase, Metodo, NO_PAGINADO, NO_PAGINADO, Parametros, AddressOf ResultadoEjecutar, Nothing)

                'Esperamos el resultado
                Application.DoEvents()
                While Not oRes.IsCompleted
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(m_iSleepWaitingTime)
                End While

                SyncLock m_oDummyForSync
                    'Puede que el pulso haya sucedido por un resultado correcto anterior
                    If m_sResultWebService Is Nothing Then
                        System.Threading.Monitor.Wait(m_oDummyForSync)
                    End If
                End SyncLock

                'Devolvemos el DataSet como resultado de la llamada al servicio web
                If TypeOf (m_sResultWebService) Is String Then
                    'Si el resultado comienza por la marca de error, es un error
                    If m_sResultWebService.StartsWith(CONST_MARCA_ERROR) Then
                        bpulso = False
                        Log.Server.LogServer.SaveErrorInLogFile(" Excepcion Falló el intento " & iIndex & " " & Clase & " " & Metodo)
                        System.Windows.Forms.Application.DoEvents()
                        ' The count is checked after the failed attempt, so iIntentos = 2
                        ' allows three attempts in all before this throws.
                        If iIndex > iIntentos Then
                            ' Parametros needs at least two elements here. Otherwise the index
                            ' fails, and the general handler throws LogSavedException without
                            ' a message.
                            Throw New Log.LogSavedException(ErrorPersonalization.sLogErrorNumeroIntentosEnvioArchivoSuperado() & " " & Parametros(1).ToString())
                        End If
                        'Cada fallo del webservice espera una vez mas
                        Call System.Threading.Thread.Sleep(iTiempoEspera * iIndex)
                    Else
                        If ErrorPersonalization.bCombruebasiWebException(m_sResultWebService) Then
                            bpulso = False
                            Log.Server.LogServer.SaveErrorInLogFile(" Web Excepcion Falló el intento " & iIndex & " " & Clase & " " & Metodo)
                            System.Windows.Forms.Application.DoEvents()
                            If iIndex > iIntentos Then
                                Throw New Log.LogSavedException(ErrorPersonalization.sWebErrorPersonalization(m_sResultWebService))
                            End If
                            ' The wait grows linearly with the attempt number. With
                            ' TiempodeEspera = 1000, the first failure waits 1000 ms and the
                            ' second 2000 ms.
                            Call System.Threading.Thread.Sleep(iTiempoEspera * iIndex)
                        Else
                            bpulso = True
                        End If
                    End If

                Else
                    bpulso = True
                End If

            Loop While Not bpulso
            Return m_sResultWebService
        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)
            Log.Server.LogServer.SaveErrorInLogFile(ex, "Llamada=" & Clase & "." & Metodo & "(" & String.Join(",", Parametros) & ")", "Threads in ThreadPool Ejecutar : Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)

            Throw New Log.LogSavedException()
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If
        End Try
    End Function


    'Resultado de la ejecucion de la llamada a metodo del server
    Public Shared Sub ResultadoEjecutarConAutentificacionPaginado(ByVal oRes As IAsyncResult)

        Dim bResult() As Byte

        Dim iNumFreeWorkerThreads As Integer
        Dim iNumFreeCompletionPortThreads As Integer

        Dim sResults As String

        Try
            bResult = m_oEnviarRecibirServidor.EndEjecutarConAutentificación(oRes)

            ' The response arrives as compressed bytes. The unzipped text is XML on success;
            ' any other text is logged as a server error and then stored as it is.
            sResults = SolteVan.ComponentesDeServidor.Utilidades.UnzipResponse(bResult)
            If Not sResults.StartsWith("<") Then
                Log.Server.LogServer.SaveErrorInLogFile(sResults)
            End If
            SyncLock m_oDummyForSync
                'El resultado es el DataSet de SQL SERVER serializado como XML
                m_sResultWebService = sResults
            End SyncLock

        Catch wex As Net.WebException
            'Y estamos ante un webException
            'Nos van a llegar aqui todas las excepciones que se produzcan en el servidor de servicios externo, 
            'tanto provocadas (que ya traen mensaje controlado y seguro para usuario) como las asi denominadas
            'controladas (DivisionByZero por programación) no traen datos limpios para el usuario, pero sí 
            'necesitan ser comunicados o bubblados, distinguiendo si es un web o un log.
            'Como capturador absoluto, los bubblamos todos al ejecutada.
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)
            Log.Server.LogServer.SaveErrorInLogFile(wex, "Resultado Autenticacion Paginado WebException. Threads in ThreadPool : Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)

            SyncLock m_oDummyForSync
                'El resultado es el errorcode de Net.WebEnum serializado
                m_sResultWebService = wex.Status.ToString()
                Gui.Forms.WinMsgForm.ShowError(ErrorPersonalization.sWebErrorPersonalization(wex.Status()))
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock


        Catch ex As Log.LogSavedException
            SyncLock m_oDummyForSync
                'El resultado es el Message de LogSavedException
                m_sResultWebService = ex.Message
            End SyncLock

        Catch ex As Exception
            'Si saltó una excepcion del servidor de servicios externo, estamos ante un error controlado o no, 
            'con un mensaje de error mandado, o no. En cualquier caso, seamos o no seamos capaces de distinguir 
            'antes de llegar aqui, distinguir dentro del servidor, por aqui se va a llegar en 
            'cuanto un log en el servidor de servicios externo no venga manejado (que es habitual) por lo que es 
            'un log genérico inabordable para formularios. En cualquier caso grabará o no el mensaje que llega ya limpio.
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)
            Log.Server.LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool Resultado Autenticacion Paginado: Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)

            SyncLock m_oDummyForSync
                'El resultado es el Message de Exception
                m_sResultWebService = ex.Message

                'No grabamos ningún archivo porque esto no debe suceder en funcionamiento normal del sistema.
                'Si sucede, que sepamos del error a posteriori, desde la máquina del usuario no
                'podemos hacer nada y genera confusión.

            End SyncLock
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If

            ' This is pulsed on every outcome, so the waiting caller is not left blocked once
            ' the callback has run.
            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock

        End Try
    End Sub

    'Resultado de la ejecucion de la llamada a metodo del server sin paginacion
    Public Shared Sub ResultadoEjecutar(ByVal oRes As IAsyncResult)

        Dim bResult As Object

        Dim iNumFreeWorkerThreads As Integer
        Dim iNumFreeCompletionPortThreads As Integer

        Try
            'Inicializamos el resultado con la marca de error
            'para que ErrorPersonalization pueda reconocerlo
            bResult = CONST_MARCA_ERROR

            ' If EndEjecutar throws, the handlers below store the message prefixed with
            ' "&Error&" instead. The WebException handler is the exception: it stores the bare
            ' status name, which bCombruebasiWebException checks in the caller.
            bResult = m_oEnviarRecibirServidor.EndEjecutar(oRes)

            If TypeOf (bResult) Is String Then
                If bResult.StartsWith(CONST_MARCA_ERROR) Then
                    Log.Server.LogServer.SaveErrorInLogFile(bResult)
                End If
            End If

            SyncLock m_oDummyForSync
                'El resultado es el DataSet de SQL SERVER serializado como XML
                m_sResultWebService = bResult
            End SyncLock

        Catch ex As Log.LogSavedException

            SyncLock m_oDummyForSync
                'En el caso de una excepcion en el servidor, nos llega el 
                'mensaje de usuario ya tratado.
                m_sResultWebService = CONST_MARCA_ERROR & " " & ex.Message
            End SyncLock

        Catch wex As Net.WebException
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)
            Log.Server.LogServer.SaveErrorInLogFile(wex, "Resultado Autenticacion Paginado WebException. Threads in ThreadPool : Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)

            SyncLock m_oDummyForSync
                'El resultado es el errorcode de Net.WebEnum serializado
                m_sResultWebService = wex.Status.ToString()
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock

        Catch ex As Exception
            'Si saltó una excepcion del servidor de servicios externo, estamos ante un error controlado o no, 
            'con un mensaje de error mandado, o no. En cualquier caso, seamos o no seamos capaces de distinguir 
            'antes de llegar aqui, distinguir dentro del servidor, por aqui se va a llegar en 
            'cuanto un log en el servidor de servicios externo no venga manejado (que es habitual) por lo que es 
            'un log genérico inabordable para formularios. En cualquier caso grabará o no el mensaje que llega ya limpio.
            Threading.ThreadPool.GetAvailableThreads(iNumFreeWorkerThreads, iNumFreeCompletionPortThreads)
            Log.Server.LogServer.SaveErrorInLogFile(ex, "Threads in ThreadPool Resultado Autenticacion Paginado: Free Worker Threads=" & iNumFreeWorkerThreads & ". Completion Port Threads=" & iNumFreeCompletionPortThreads)

            SyncLock m_oDummyForSync
                'El resultado es el Message de Exception
                m_sResultWebService = CONST_MARCA_ERROR & " " & ex.Message
            End SyncLock
        Finally
            If Not m_oEnviarRecibirServidor Is Nothing Then
                m_oEnviarRecibirServidor.Dispose()
            End If

            SyncLock m_oDummyForSync
                System.Threading.Monitor.PulseAll(m_oDummyForSync)
            End SyncLock

        End Try
    End Sub


#End Region

End Class
