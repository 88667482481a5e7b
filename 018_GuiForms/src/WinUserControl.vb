' Base user control that hands language and display-mode changes to a helper created in the
' constructor, and the helper also keeps the mode that DisplayMode reads. Each public call
' forwards to the helper, and unexpected errors are logged remotely and replaced by
' LogSavedException.
Imports Generic.Log
Imports Generic.Log.Client

Public Class WinUserControl
    Inherits System.Windows.Forms.UserControl
    Implements Generic.Resources.IMultiLanguage
    Implements Gui.IMultiModeDisplayable

    ''' <summary>
    ''' When not Nothing, ChangeLanguage sets Text to the pool string for this key; otherwise Text
    ''' is left as it is.
    ''' </summary>
    Public ResourceKeyForText As String

    Private oWinUserControlCode As WinUserControlCode

    Public Sub New()
        MyBase.New()

        oWinUserControlCode = New WinUserControlCode(Me)

        'Cet appel est requis par le Concepteur Windows Form.
        InitializeComponent()

        ' Set after InitializeComponent, so it overrides any background colour chosen in the
        ' designer.
        Me.BackColor = Drawing.Color.FromArgb(244, 245, 240)

    End Sub

    ReadOnly Property DisplayMode() As DisplayModes
        Get
            Return oWinUserControlCode.DisplayMode
        End Get
    End Property

    ''' <summary>
    ''' Change langage
    ''' </summary>
    ''' <param name="oMultiLanguage">The pool of strings</param>
    ''' <remarks></remarks>
    Public Overridable Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool) Implements Generic.Resources.IMultiLanguage.ChangeLanguage

        Try
            Call oWinUserControlCode.ChangeLanguage(oMultiLanguage)

        Catch ex As LogSavedException
            ' The error was already logged further down, so it is passed on without being logged
            ' again.
            Throw ex

        Catch ex As Exception
            ' The current language, converted to a string, is logged with the error as context.
            Call LogClient.SaveErrorInRemoteLogFile(ex, CType(Generic.Resources.ResourcesPool.ActualLanguage, String))
            Throw New LogSavedException

        End Try

    End Sub

    Public Sub ChangeDisplayMode(ByVal iMode As DisplayModes) Implements IMultiModeDisplayable.ChangeDisplayMode
        Try
            Call oWinUserControlCode.ChangeDisplayMode(iMode)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Call LogClient.SaveErrorInRemoteLogFile(ex, CType(iMode, String))
            Throw New LogSavedException

        End Try
    End Sub
End Class
