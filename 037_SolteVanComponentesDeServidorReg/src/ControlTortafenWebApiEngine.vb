' Runs a background loop that asks the TortafenWsControlTortafenWebApi service to delete temporary
' download files, then sleeps for a configured number of seconds before the next call. The shared
' constructor fixes the pause once. ArrancaHiloControlTortafenWebApiEngine starts the loop, and
' FinalizaHilo sets the shared flag that the loop checks before each pass. The class is compiled
' only when neither IGNORE_RD_SERVER nor IGNORE_RD_ALL is defined.
#If Not (IGNORE_RD_SERVER Or IGNORE_RD_ALL) Then

Imports SolteVan.ComponentesDeServidor.DatabaseServer
Imports SolteVan.ComponentesDeServidor.Utils
Imports System.Configuration
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server

Public Class ControlTortafenWebApiEngine

   ' Control del fin de los hilos.
   Private Shared bEndTestingThread As Boolean = False

#Region "Variables de Configuración"
#Region "Variables Booleanas"

#End Region

#Region "Variables Enteras"
   ''' <summary>
   ''' Pause between passes in milliseconds, set once by the shared constructor.
   ''' </summary>
   Private Shared m_iTiempoRefrescoHilo As Integer

	Private Shared m_iIntervaloComprobacionTamIn As Integer

#End Region

#Region "Variables Cadena de caracteres"

#End Region



#End Region

   Shared Sub New()
     Try
       ' The setting is in seconds, so 30 gives 30000 ms. A non-numeric value is logged and
       ' replaced by LogSavedException, and the type then fails to initialise.
       m_iTiempoRefrescoHilo = CType(ConfigurationSettings.AppSettings.Get("TiempoEsperaHiloControlTortafenWebApi"), Integer) * 1000

     Catch ex As LogSavedException
       Throw ex
     Catch ex As Exception
       LogServer.SaveErrorInLogFile(ex)
       Throw New LogSavedException()
     End Try
   End Sub

   Public Shared Function ArrancaHiloControlTortafenWebApiEngine()
     Try
       '' Inicializa el Thread de testeo
       Dim oThread As New Threading.Thread(AddressOf TestingThread)
       oThread.IsBackground = True
       oThread.Start()
     Catch ex As Exception
       LogServer.SaveErrorInLogFile(ex)
       Throw New LogSavedException()
     End Try
   End Function

   ''' <summary>
   ''' The loop reads the flag only at the top of each pass, so it stops after the current cleanup
   ''' call and sleep finish.
   ''' </summary>
   Public Shared Sub FinalizaHilo()
     Try
       ' Establecer bandera para que el thread finalice en el lugar adecuado
       bEndTestingThread = True

       ' Si el thread está en modo wait-for-empty-queue, despertarlo
       SyncLock GetType(FirmaEngine)
         Threading.Monitor.PulseAll(GetType(FirmaEngine))
       End SyncLock
     Catch ex As Exception
       LogServer.SaveErrorInLogFile(ex)
       Throw New LogSavedException()
     End Try
   End Sub

   ''' <summary>
   ''' Limpia la cola de documentos
   ''' </summary>
   ''' <remarks></remarks>
   Private Shared Sub TestingThread()

     While Not bEndTestingThread
       

       Dim wsControlTortafenWebApi As New TortafenWsControlTortafenWebApi.WsControlTortafenWebApi

       Try


         ' A failed cleanup call is logged, but the sleep still runs, so repeated failures are
         ' retried once per interval and not back to back.
         Try
           wsControlTortafenWebApi.EliminarArchivosTemporalesParaDescarga()
         Catch ex As Exception
           LogServer.SaveErrorInLogFile(ex)
         End Try


         ' Dormir el thread por el intervalo de refresco configurado
         Threading.Thread.Sleep(m_iTiempoRefrescoHilo)
       Catch ex As Exception
         LogServer.SaveErrorInLogFile(ex)
       Finally

       End Try

     End While
   End Sub

   ''' <summary>
   ''' Sends an HTML mail whose subject and body are both sTextoAsunto. The mail goes from and to
   ''' the CuentaCorreoFromSincro account, through the ServidorCorreointerno server.
   ''' </summary>
   Private Shared Sub NotificaMail(ByVal res As Object, ByVal drow As DataRow, ByVal sTextoAsunto As String)
     Dim sMail As Generic.ServiceComponents.Server.SendMail
     Try
       sMail = New Generic.ServiceComponents.Server.SendMail
       sMail.From = ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
       sMail.Subject = sTextoAsunto
       sMail.ToPerson = ConfigurationSettings.AppSettings.Get("CuentaCorreoFromSincro")
       sMail.MailServer = ConfigurationSettings.AppSettings.Get("ServidorCorreointerno")

       If res IsNot Nothing Then
           sMail.Message = sTextoAsunto
       Else
           sMail.Message = sTextoAsunto
       End If


       sMail.MessageType = Generic.ServiceComponents.Server.SendMail.MessageTypes.Html
       sMail.Send()

     Catch ex As LogSavedException
       ' An error that is already logged is rethrown unchanged; any other error is logged once and
       ' replaced by LogSavedException, so callers do not log it again.
       Throw ex
     Catch ex As Exception
       LogServer.SaveErrorInLogFile(ex)
       Throw New LogSavedException()
     Finally
     End Try
   End Sub

 End Class
#End If
