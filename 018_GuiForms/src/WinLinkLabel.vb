''' <summary>
''' Link label of the forms: its text and tooltip come from resource keys, its back colour
''' follows the parent unless AllowChangeColor is set, and IsBlinking makes the link flash.
''' </summary>
Public Class WinLinkLabel
    Inherits LinkLabel
    Implements IMultiLanguage
    Implements IToolTipable
    Implements IColorChanged

    Private m_sKeyForText As String
    Private m_sKeyForTooltip As String
    Private m_AllowChangeColor As Boolean
    Private WithEvents m_oBlinkTimer As Timer
    Private m_colorLink As Color

    Public Sub New()
        MyBase.New()
        Try
            Font = New System.Drawing.Font("Tahoma", 10)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>Resource key of the text shown.</summary>
    Public Property ResourceKeyForText() As String
        Get
            Return m_sKeyForText
        End Get
        Set(ByVal sKey As String)
            m_sKeyForText = sKey
        End Set
    End Property

    Public Property ResourceKeyForTooltip() As String Implements IToolTipable.ResourceKeyForTooltip
        Get
            Return m_sKeyForTooltip
        End Get
        Set(ByVal sKey As String)
            m_sKeyForTooltip = sKey
        End Set
    End Property

    Public Property AllowChangeColor() As Boolean
        Get
            Return m_AllowChangeColor
        End Get
        Set(ByVal value As Boolean)
            m_AllowChangeColor = value
        End Set
    End Property

    ''' <summary>
    ''' While True the link colour alternates with the active link colour every half second.
    ''' </summary>
    Public Property IsBlinking() As Boolean
        Get
            Return m_oBlinkTimer IsNot Nothing AndAlso m_oBlinkTimer.Enabled
        End Get
        Set(ByVal value As Boolean)
            Try
                If value = IsBlinking Then Return
                If value Then
                    m_colorLink = LinkColor
                    m_oBlinkTimer = New Timer
                    m_oBlinkTimer.Interval = 500
                    m_oBlinkTimer.Start()
                Else
                    m_oBlinkTimer.Stop()
                    m_oBlinkTimer.Dispose()
                    m_oBlinkTimer = Nothing
                    LinkColor = m_colorLink
                End If
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex, value)
                Throw New LogSavedException
            End Try
        End Set
    End Property

    Private Sub m_oBlinkTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_oBlinkTimer.Tick
        LinkColor = If(LinkColor = m_colorLink, ActiveLinkColor, m_colorLink)
    End Sub

    Public Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool) Implements IMultiLanguage.ChangeLanguage
        Try
            ' Without a key the label keeps the text it has.
            If m_sKeyForText IsNot Nothing AndAlso m_sKeyForText <> "" Then
                Text = ResourcesPool.GetString(m_sKeyForText)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub ChangeColor() Implements IColorChanged.ChangeColor
        Try
            If Not m_AllowChangeColor AndAlso Parent IsNot Nothing Then
                BackColor = Parent.BackColor
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Mono's LinkLabel keeps the index of its focused link when LinkArea rebuilds the links (a side menu item that its own
    ''' click disables sets LinkArea(0, 0) while it holds the focus) and reads it past the end of the emptied list when the
    ''' focus leaves or comes back; out of the message loop, the exception closed the main window. The control's own focus
    ''' events have run by then: with no link left to mark, the focus moves on.
    ''' </summary>
    Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
        Try
            MyBase.OnLostFocus(e)
        Catch ex As IndexOutOfRangeException
        End Try
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        Try
            MyBase.OnGotFocus(e)
        Catch ex As IndexOutOfRangeException
        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso m_oBlinkTimer IsNot Nothing Then m_oBlinkTimer.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class
