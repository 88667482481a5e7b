' A background loop repeatedly calls Facturacion.TestingImpresion and then waits a configurable
' period, using the class's type object as the monitor. The shared constructor reads that period
' once from app settings, in seconds, and falls back to ten minutes. ArrancaHiloImpresionFacturas
' starts the loop. FinalizaHilo sets the shared stop flag and pulses the monitor, so a waiting
' loop wakes and exits. Errors inside the loop are logged and the loop carries on.
Imports SolteVan.ComponentesDeServicio.GestionEconomica
Imports Generic.Log.Server
Imports System.Threading

Public Class ColaImpresionFacturas

    ''' <summary>
    ''' Set only by FinalizaHilo, and nothing in this class sets it back to false, so the loop ends
    ''' after its current pass.
    ''' </summary>
    Private Shared bEndTestingThread As Boolean = False
    Private Shared m_iPeriodoRefrescoHiloComprobacionImpresionFactura As Integer

    Shared Sub New()
        Try
            If IsNumeric(System.Configuration.ConfigurationSettings.AppSettings.Get("PeriodoRefrescoHiloComprobacionImpresionFactura")) Then
                ' The setting is in seconds and is converted to milliseconds for Monitor.Wait;
                ' "30" gives 30000.
                m_iPeriodoRefrescoHiloComprobacionImpresionFactura = 1000 * System.Configuration.ConfigurationSettings.AppSettings.Get("PeriodoRefrescoHiloComprobacionImpresionFactura")
            Else
                'Pondremos por defecto 10 minutos
                m_iPeriodoRefrescoHiloComprobacionImpresionFactura = "600000"
            End If
        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException passes through unchanged, while any other error is logged first
            ' and then replaced by one.
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Shared Function ArrancaHiloImpresionFacturas()
        Try
            Dim thr2 As Thread
            thr2 = New Thread(AddressOf TestingThread)
            ' As a background thread, it does not keep the process alive at shutdown.
            thr2.IsBackground = True
            thr2.Start()
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    'Función que finaliza el hilo TestingThread
    Public Shared Sub FinalizaHilo()
        Try
            ' The flag is set before the pulse, so a later EsperaPeriodo skips the wait, and
            ' PulseAll wakes one already waiting.
            bEndTestingThread = True
            SyncLock GetType(ColaImpresionFacturas)
                Monitor.PulseAll(GetType(ColaImpresionFacturas))
            End SyncLock
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Shared Sub TestingThread()
        Dim dtsWorkflows As DataSet
        While (bEndTestingThread = False)
            Dim oFacturacion As Facturacion
            Try
                oFacturacion = New Facturacion
                oFacturacion.TestingImpresion()

                EsperaPeriodo()

            Catch ex As Exception
                ' Waiting before the next pass keeps a repeating failure from being retried and
                ' logged in a tight loop.
                EsperaPeriodo()
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Finally
                oFacturacion = Nothing
            End Try

        End While
    End Sub

    'Espera un periodo. FinalizaHilo despierta la espera, así que parar no tiene que esperar un periodo entero.
    Private Shared Sub EsperaPeriodo()
        SyncLock GetType(ColaImpresionFacturas)
            ' The check runs under the lock FinalizaHilo takes, so a stop cannot fall between the
            ' check and the Wait.
            If Not bEndTestingThread Then
                Monitor.Wait(GetType(ColaImpresionFacturas), m_iPeriodoRefrescoHiloComprobacionImpresionFactura)
            End If
        End SyncLock
    End Sub
End Class
