' Animates a splash form's status line: the status text is followed by one to ten dots, advanced
' every 200 ms by a background thread. That thread marshals MoveDots onto the form's UI thread
' with Invoke. Show sets the shared flag m_bRefreshing and starts the thread, while Hide and
' Dispose clear it so the loop ends. Setting StatusText resets the dots and redraws at once. Other
' errors are logged remotely and replaced by LogSavedException, which is passed on without being
' logged again.
Imports System.Threading
Imports System.Windows.Forms
Imports Generic.Log

''' <summary>
''' Contains the logic to the splash screen form
''' </summary>
Public Class FormSplashCode
    Implements IDisposable
    Private m_imgBackground As Image
    Private m_oFrm As FormSplash
    ''' <summary>
    ''' Stays between MIN_NUMBER_OF_DOTS and MAX_NUMBER_OF_DOTS, so 1 to 10; m_sDots always holds
    ''' that many dots.
    ''' </summary>
    Private m_iNumberOfDots As Integer
    Private m_sDots As String
    Private m_sStatusText As String

    ''' <summary>
    ''' Created once here, so it can run at most once for the life of this object.
    ''' </summary>
    Private m_threadRefresco As Thread
    ''' <summary>
    ''' Written by the caller's thread and read by the refreshing thread at the top of each loop
    ''' pass.
    ''' </summary>
    Private m_bRefreshing As Boolean

    Private Const MAX_NUMBER_OF_DOTS As Integer = 10
    Private Const MIN_NUMBER_OF_DOTS As Integer = 1

    Public Sub New(ByVal frm As FormSplash)

        Try

            m_oFrm = frm
            m_threadRefresco = New Thread(AddressOf RefreshingThread)
            ' A background thread does not keep the process alive if the loop is still running at
            ' exit.
            m_threadRefresco.IsBackground = True
            InitializeDots()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Set the image to display in the form
    ''' </summary>
    Friend Property BackgroundImage() As Image
        Get
            Try
                Return m_imgBackground
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As Image)
            Try
                m_imgBackground = Value
                m_oFrm.imgBackground.Image = Value
                ' The form takes the image's size; a Nothing image fails here and surfaces as
                ' LogSavedException.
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
    ''' The text to show as current status in the form
    ''' </summary>
    Friend Property StatusText() As String
        Get
            Try
                Return m_sStatusText
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                m_sStatusText = Value
                ' Resetting to one dot and then moving once shows the new status with two dots,
                ' e.g. "Loading" becomes " Loading..".
                InitializeDots()
                MoveDots()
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
    ''' Initialize dots
    ''' </summary>
    Private Sub InitializeDots()
        Try

            m_iNumberOfDots = MIN_NUMBER_OF_DOTS
            m_sDots = New String("."c, MIN_NUMBER_OF_DOTS)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Move the dots to simulate action
    ''' </summary>
    Private Sub MoveDots()
        Try

            ' At 10 dots the next tick wraps to 1, so a full cycle takes ten ticks, about two
            ' seconds.
            If m_iNumberOfDots = MAX_NUMBER_OF_DOTS Then
                m_iNumberOfDots = 1
            Else
                m_iNumberOfDots += 1
            End If

            m_sDots = New String("."c, m_iNumberOfDots)
            m_oFrm.labelCurrentStatus.Text = " " & m_sStatusText & m_sDots
            m_oFrm.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Refreshing thread procedure
    ''' </summary>
    Private Sub RefreshingThread()
        Try

            While m_bRefreshing

                If Not m_oFrm Is Nothing AndAlso Not m_oFrm.IsDisposed Then
                    ' MoveDots refreshes the form itself.
                    m_oFrm.Invoke(New MethodInvoker(AddressOf MoveDots))
                End If

                ' Sets the animation speed; a cleared flag is noticed only after this sleep ends.
                Thread.Sleep(200)

            End While

        Catch ex As LogSavedException
            ' Already logged; on this background thread nothing is passed on, the loop just ends.
            m_bRefreshing = False
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            m_bRefreshing = False
        End Try

    End Sub

    ''' <summary>
    ''' Start the refreshing thread
    ''' </summary>
    Friend Sub Show()
        Try
            m_bRefreshing = True

            ' A Thread cannot be restarted, so Start runs only while the thread is still
            ' unstarted; a later Show just sets the flag.
            If m_threadRefresco.ThreadState = ThreadState.Unstarted Then
                m_threadRefresco.Start()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Stop the refreshing thread
    ''' </summary>
    Friend Sub Hide()
        Try

            ' Only stops the dot animation; the form itself stays as it is.
            m_bRefreshing = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Stop the refreshing thread
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        Try

            ' Does the same as Hide; the form and image are not disposed here.
            m_bRefreshing = False

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
