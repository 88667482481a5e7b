Imports System.Threading
Imports Generic.Log

''' <summary>
''' The logic of the synchronisation window (FormSincroInfo), as FormSplashCode is the splash's:
''' the background image, and the status text with moving dots while the window is shown.
''' </summary>
Public Class FormSincroInfoCode
    Implements IDisposable
    Private m_imgBackground As Image
    Private m_oFrm As FormSincroInfo
    Private m_iNumberOfDots As Integer
    Private m_sStatusText As String

    Private m_threadRefresco As Thread
    Private m_bRefreshing As Boolean

    Private Const MAX_NUMBER_OF_DOTS As Integer = 10
    Private Const MIN_NUMBER_OF_DOTS As Integer = 1

    Public Sub New(ByVal frm As FormSincroInfo)
        Try
            m_oFrm = frm
            m_threadRefresco = New Thread(AddressOf RefreshingThread)
            m_threadRefresco.IsBackground = True
            m_iNumberOfDots = MIN_NUMBER_OF_DOTS
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The image shown in the window; the window takes its size.
    ''' </summary>
    Friend Property BackgroundImage() As Image
        Get
            Return m_imgBackground
        End Get
        Set(ByVal Value As Image)
            Try
                m_imgBackground = Value
                m_oFrm.imgBackground.Image = Value
                m_oFrm.Size = Value.Size
                m_oFrm.Refresh()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The text shown as the current status; a new text starts again with two dots.
    ''' </summary>
    Friend Property StatusText() As String
        Get
            Return m_sStatusText
        End Get
        Set(ByVal Value As String)
            Try
                m_sStatusText = Value
                m_iNumberOfDots = MIN_NUMBER_OF_DOTS
                MoveDots()
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    ''' <summary>
    ''' One more dot after the status text, from 1 to 10 and round again.
    ''' </summary>
    Private Sub MoveDots()
        If m_iNumberOfDots = MAX_NUMBER_OF_DOTS Then
            m_iNumberOfDots = MIN_NUMBER_OF_DOTS
        Else
            m_iNumberOfDots += 1
        End If
        m_oFrm.labelCurrentStatus.Text = " " & m_sStatusText & New String("."c, m_iNumberOfDots)
        m_oFrm.Refresh()
    End Sub

    Private Sub RefreshingThread()
        Try
            While m_bRefreshing
                If Not m_oFrm Is Nothing AndAlso Not m_oFrm.IsDisposed Then
                    m_oFrm.BeginInvoke(New MethodInvoker(AddressOf MoveDots))
                End If
                Thread.Sleep(200)
            End While
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts moving the dots (once: a thread starts only once).
    ''' </summary>
    Friend Sub Show()
        m_bRefreshing = True
        If m_threadRefresco.ThreadState = ThreadState.Unstarted Then
            m_threadRefresco.Start()
        End If
    End Sub

    Friend Sub Hide()
        m_bRefreshing = False
    End Sub

    Friend Sub Dispose() Implements IDisposable.Dispose
        m_bRefreshing = False
    End Sub

End Class
