' Periodically generates a synchronization XML covering the interval from the last stored run time
' to now, on a background thread. ArrancaHiloGenerarXmlSincroColsEngine starts the thread running
' GenerarXmlSincroCols, which loops while m_bProcesar is true: read the start time from server
' configuration key 3, generate, store the current time, then sleep.
Imports System.Threading
Imports Generic.Log

Public Class SincroColsNavisionEngine

    Private Shared m_iMilliSecondsToSleep As Integer 'milisegundos que duerme el hilo

    'Constante del web.conf donde esta el tiempo que duerme el hilo [en segundos]
    Private Const KEY_TIEMPO_ESPERA_HILO As String = "TiempoEsperaHiloSincroCols"

    Private Const ID_CLAVE_FECHA_ULTIMA_GENERACION_SINCRO_COLEGIADOS_NAVISION As Byte = 3
    Private Const USUARIO_SISTEMA As String = "sa"

    Private Shared m_bProcesar As Boolean = True

    Shared Sub New()
        Try
            ' The setting is in seconds, so "30" gives 30000 ms; a bad value is logged and
            ' rethrown as LogSavedException.
            m_iMilliSecondsToSleep = 1000 * CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_TIEMPO_ESPERA_HILO))
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Shared Sub ArrancaHiloGenerarXmlSincroColsEngine()

        Try
            Dim oThreadA As Thread = New Thread(AddressOf GenerarXmlSincroCols)

            oThreadA.Name = "Hilo de envio de otros avisos"
            oThreadA.IsBackground = True

            oThreadA.Start()

        Catch oEx As LogSavedException
            'No hacer nada
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
        End Try
    End Sub

    Private Shared Sub GenerarXmlSincroCols()
        Dim dsPrmUsr As New DataSet

        While m_bProcesar

            Dim oArquitecto As New Arquitecto
            ' The same second-precision string ends this interval and is stored as the next start,
            ' so intervals meet exactly.
            Dim dAhora As String = Now.ToShortDateString & " " & Now.Hour.ToString("00") & ":" & Now.Minute.ToString("00") & ":" & Now.Second.ToString("00")
            Try
                Dim dUltimaVez As String = Utilidades.DameValorConfiguracionServidor(ID_CLAVE_FECHA_ULTIMA_GENERACION_SINCRO_COLEGIADOS_NAVISION)
                oArquitecto.GeneraXmlSincrolCols(CDate(dUltimaVez), CDate(dAhora))
                ' Runs only after generation succeeds, so a failed pass keeps the old start and
                ' the next pass covers its interval.
                Utilidades.ActualizaValorConfiguracionServidor(dAhora, ID_CLAVE_FECHA_ULTIMA_GENERACION_SINCRO_COLEGIADOS_NAVISION, USUARIO_SISTEMA)
            Catch oEx As LogSavedException

            Catch ex As Exception
                Server.LogServer.SaveErrorInLogFile(ex, "Error en Hilo")
            Finally
                oArquitecto = Nothing
                ' In Finally so every pass, failed or not, waits before repeating.
                Thread.Sleep(m_iMilliSecondsToSleep)
            End Try
        End While
    End Sub

End Class
