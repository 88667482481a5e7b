' Polls on a low-priority background thread for the number of advisory queries of the connected
' user, and raises AvisarAsesoramiento whenever that number changes. Callers construct it, call
' IniciarComprobacionAsesoramiento to start the loop and TerminarComprobacion to clear the flag
' that keeps it running. The count is shared between the polling thread and readers of
' NumeroConsultas. The event is raised on the polling thread, so handlers run there. Setup errors
' are logged and rethrown as LogSavedException, while errors inside the loop are logged and
' polling goes on.
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log
Imports System.Threading

Public Class GestorAsesoriaWeb

    Public Delegate Sub ActualizaNumeroConsultas()
    Public Event AvisarAsesoramiento()

    ''' <summary>
    ''' Starts at 0, so a first result of 0 raises no event, while a first result of 3 does.
    ''' </summary>
    Private m_iNumConsultasAnterior As Integer
    ''' <summary>
    ''' Stays -1 until a check with a connected user completes.
    ''' </summary>
    Private m_iNumConsultas As Integer = -1
    Private m_bSeguirComprobando As Boolean

    Private m_oHiloAsesoramiento As Threading.Thread
    ''' <summary>
    ''' Milliseconds slept between checks; a non-numeric setting throws and is rethrown as
    ''' LogSavedException.
    ''' </summary>
    Private m_iTiempoEsperaConsulta As Integer

    Sub New()
        Try
            m_iTiempoEsperaConsulta = CInt(Configuration.ConfigurationSettings.AppSettings.Get("TiempoEsperaHiloConsultaAsesoria"))
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub

    Public ReadOnly Property NumeroConsultas() As Integer
        Get
            ' Locks the type object, which is shared by every instance.
            SyncLock GetType(GestorAsesoriaWeb)
                Return m_iNumConsultas
            End SyncLock
        End Get
    End Property

    Public Sub IniciarComprobacionAsesoramiento()
        Try
            m_bSeguirComprobando = True
            m_oHiloAsesoramiento = New Thread(New ThreadStart(AddressOf EstadoAsesoramiento))
            ' A background thread does not keep the process alive on exit.
            m_oHiloAsesoramiento.IsBackground = True
            m_oHiloAsesoramiento.Priority = ThreadPriority.Lowest
            m_oHiloAsesoramiento.Start()
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Public, so it can also be called directly on the caller's thread.
    ''' </summary>
    Public Sub ComprobacionAsesoramiento()
        Dim oDS As New System.Data.DataSet

        Dim oExpediente As New Expediente
        Try

            ' With no connected user, the query is skipped and both counts keep their values.
            If EstadoDeUsuario.UsuarioConectado IsNot Nothing Then

                    m_iNumConsultas = oExpediente.DameNumeroConsultasAsesoriaExpediente(EstadoDeUsuario.UsuarioConectado, EstadoDeUsuario.UsuarioConectadoClave)

                    ' E.g. previous 2, new 5: the previous count becomes 5 and the event fires
                    ' once; a repeated 5 fires nothing.
                    If m_iNumConsultas <> m_iNumConsultasAnterior Then
                        m_iNumConsultasAnterior = m_iNumConsultas
                        RaiseEvent AvisarAsesoramiento()
                    End If
            End If
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            oExpediente = Nothing
        End Try
    End Sub

    Private Sub EstadoAsesoramiento()
        Try

            ' The flag is read once per cycle, so after TerminarComprobacion the thread ends at
            ' most one sleep later.
            Do While m_bSeguirComprobando
                Try
                    Me.ComprobacionAsesoramiento()

                    System.Windows.Forms.Application.DoEvents()
                Catch ex As Exception
                    ' Only a fixed message is logged and the loop continues.
                    Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile("Error en Hilo asesoria")
                End Try

                System.Windows.Forms.Application.DoEvents()

                Thread.Sleep(m_iTiempoEsperaConsulta)
            Loop

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        Finally
        End Try
    End Sub

    Public Sub TerminarComprobacion()
        Try
            m_bSeguirComprobando = False
        Catch oEx As Generic.Log.LogSavedException
            Throw oEx
        Catch oEx As System.Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        End Try
    End Sub


End Class
