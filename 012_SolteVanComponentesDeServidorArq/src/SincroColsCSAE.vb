''' <summary>
''' Runs a background loop that, on each pass, asks Arquitecto to generate the CSAE
''' member-synchronisation XML for the period since the last stored generation time, then stores the
''' new end time. It also offers instance calls that query the IXMEVIO.WScscae service by NIF. The
''' pause between passes is kept in a shared field that only the constructor fills, so an instance
''' must be created before ArrancaHiloGenerarXmlSincroColsCSAE starts the thread if each pass is to
''' wait. Errors follow one pattern: LogSavedException passes through untouched, and any other
''' exception is written to the log file and replaced by LogSavedException.
''' </summary>
Public Class SincroColsCSAE
#Region "Constantes Privadas"

    Private Const USER_CSAE As String = "usuario_demo"
    Private Const PASSWORD_CSAE As String = "<PASSWORD>"

    Private Const KEY_TIEMPO_ESPERA_HILO As String = "TiempoEsperaHiloSincroColsCSAE"

    ''' <summary>
    ''' Server configuration key holding the end of the last successful generation window; the
    ''' worker loop both reads and rewrites it.
    ''' </summary>
    Private Const ID_CLAVE_FECHA_ULTIMA_GENERACION_SINCRO_COLEGIADOS_CSAE As Byte = 4

    Private Const USUARIO_SISTEMA As String = "sa"

    Private Const VIEW_CSAE_COLEGIACIONES_ARQUITECTOS As String = "VIEW_CSAE_COLEGIACIONES_ARQUITECTOS"
    Private Const VIEW_CSAE_COLEGIACIONES_SOCIEDADES As String = "VIEW_CSAE_COLEGIACIONES_SOCIEDADES"
    Private Const VIEW_CSAE_ARQ_DATOS_CSAE As String = "VIEW_CSAE_ARQ_DATOS_CSAE "
    Private Const VIEW_CSAE_ARQ_DOMICILIOS_ARQUITECTOS As String = "VIEW_CSAE_ARQ_DOMICILIOS_ARQUITECTOS"
    Private Const VIEW_CSAE_ARQ_DOMICILIOS_SOCIEDADES As String = "VIEW_CSAE_ARQ_DOMICILIOS_SOCIEDADES"
    Private Const VIEW_CSAE_ARQ_HABILITACIONES_ARQUITECTOS As String = "VIEW_CSAE_ARQ_HABILITACIONES_ARQUITECTOS"
    Private Const VIEW_CSAE_ARQ_HABILITACIONES_SOCIEDADES As String = "VIEW_CSAE_ARQ_HABILITACIONES_SOCIEDADES"
    Private Const VIEW_CSAE_ARQ_PERSONAS As String = "VIEW_CSAE_ARQ_PERSONAS"
    Private Const VIEW_CSAE_ARQ_SOCIEDADES As String = "VIEW_CSAE_ARQ_SOCIEDADES"
    Private Const VIEW_CSAE_ARQ_SOCIEDADES_ESCRITURAS As String = "VIEW_CSAE_ARQ_SOCIEDADES_ESCRITURAS"
    Private Const VIEW_CSAE_ARQ_SOCIOS As String = "VIEW_CSAE_ARQ_SOCIOS"


#End Region

#Region "Propiedades Privadas Estáticas"

    ''' <summary>
    ''' The worker loop repeats while this is True; being Shared, it governs every thread this class
    ''' starts.
    ''' </summary>
    Private Shared m_bProcesar As Boolean = True

    ''' <summary>
    ''' Pause between passes in milliseconds; it stays 0 until the constructor has run.
    ''' </summary>
    Private Shared m_iMilliSecondsToSleep As Integer

#End Region


#Region "Public Methods"


#Region "Constructor de clase"


    Public Sub New()

        Try

            ' The setting is in seconds and is multiplied by 1000, so a value of 30 gives 30000
            ' ms; a non-numeric value makes CInt throw, which is logged below.
            m_iMilliSecondsToSleep = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(SincroColsCSAE.KEY_TIEMPO_ESPERA_HILO))

        Catch oLogEx As Generic.Log.LogSavedException

            ' It has already been logged, so it is rethrown as is rather than logged again.
            Throw oLogEx

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

#End Region

#Region "Metodos Publicos"

    Public Shared Sub ArrancaHiloGenerarXmlSincroColsCSAE()

        Try

            Dim oThread As New System.Threading.Thread(New System.Threading.ThreadStart(AddressOf GenerarXmlSincroColsCsae))
            oThread.Name = "Hilo de envio de otros avisos"
            ' A background thread does not keep the process alive once the foreground threads end.
            oThread.IsBackground = True
            oThread.Start()

        Catch oLogEx As Generic.Log.LogSavedException

        Catch ex As Exception

            ' Only failures while creating or starting the thread land here, and nothing is
            ' rethrown; errors inside the loop are handled by GenerarXmlSincroColsCsae.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

        End Try

    End Sub

    Public Function bEsColegiadoCSAE(ByVal sNif As String) As Boolean

        Try

            Dim oCsae As New IXMEVIO.WScscae

            ' The return value defaults to False, so any answer other than True from the service
            ' yields False.
            If oCsae.EsArquitectoHabilitado(sNif) Then bEsColegiadoCSAE = True


        Catch oLogEx As Generic.Log.LogSavedException

            Throw oLogEx

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    Public Function sDameFechaDeActualizacionRegistroDeArquitectoHabilitado(ByVal sNif As String) As String

        Try

            Dim oCsae As New IXMEVIO.WScscae

            Return oCsae.DameFechaDeActualizacionRegistroDeArquitectoHabilitado(sNif)


        Catch oLogEx As Generic.Log.LogSavedException

            Throw oLogEx

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    Public Function sDameDatosDeRegistroDeArquitectoHabilitado(ByVal sNif As String) As System.Data.DataSet

        Try

            Dim oCsae As New IXMEVIO.WScscae

            Return oCsae.DameDatosDeRegistroDeArquitectoHabilitado(sNif)


        Catch oLogEx As Generic.Log.LogSavedException

            Throw oLogEx

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    Private Shared Sub GenerarXmlSincroColsCsae()

        Dim drArq As DataRow

        Dim dsArquitectos As New DataSet

        Dim oArq As Arquitecto
        Dim oArqAux As Arquitecto
        Dim sFechaFin As String

        Do While m_bProcesar

            oArq = New Arquitecto

            ' Re-read on every pass, so each window starts where the last successful one ended.
            Dim sFechaIni As String = Utilidades.DameValorConfiguracionServidor(SincroColsCSAE.ID_CLAVE_FECHA_ULTIMA_GENERACION_SINCRO_COLEGIADOS_CSAE)

            ' Built from the current culture's short date plus HH:mm:ss, so CDate, which parses
            ' with the same culture, can read it back now and on the next pass.
            sFechaFin = Now.ToShortDateString & " " & Now.Hour.ToString("00") & ":" & Now.Minute.ToString("00") & ":" & Now.Second.ToString("00")

            Try

                ' Both conversions sit inside the Try, so an unreadable stored date is logged and
                ' retried after the pause.
                oArq.GeneraXmlSincrolColsCsae(CDate(sFechaIni), CDate(sFechaFin))

                ' Saved only after generation succeeds; on failure the old start is kept and the
                ' next pass covers the failed window as well.
                Utilidades.ActualizaValorConfiguracionServidor(sFechaFin, ID_CLAVE_FECHA_ULTIMA_GENERACION_SINCRO_COLEGIADOS_CSAE, USUARIO_SISTEMA)

            Catch oLogEx As Generic.Log.LogSavedException

            Catch ex As Exception

                ' The loop carries on after logging; LogSavedException is caught above without
                ' logging because it was already recorded.
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, "Error en Hilo")

            Finally

                oArq = Nothing

                ' The pause follows successes and failures alike, so a lasting error is retried
                ' once per interval.
                System.Threading.Thread.Sleep(m_iMilliSecondsToSleep)

            End Try

        Loop

    End Sub

#End Region

#End Region

End Class
