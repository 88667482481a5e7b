' Holds the FormAsientos that owns it and switches that form between edit and view display modes,
' suspending layout around each switch. ChangeLanguage is called by the form but does nothing.
' Every member rethrows a LogSavedException unchanged. Any other exception is logged remotely and
' replaced by a new LogSavedException, so the form's handlers show the error without logging it a
' second time.
Imports Generic.Log
Imports Generic.Log.Client
Imports Gui
Imports Generic.Resources

Public Class FormAsientosCode

    'Ventana que contine
    Private m_oForm As FormAsientos
    Private m_dSetResumenes As DataSet

    Public Sub New(ByRef frmForm As FormAsientos)
        'Ventana que hara esta clase
        Try
            ' The owning form is passed in from its own constructor before InitializeComponent, so
            ' its controls do not exist yet and must not be used here.
            Me.m_oForm = frmForm

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ModoEdicion()
        Try
            ' Layout is suspended so that the controls changed by the display mode are laid out
            ' only once, at ResumeLayout.
            Me.m_oForm.SuspendLayout()
            Me.m_oForm.ChangeDisplayMode(DisplayModes.Edit)
            Me.m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub ModoConsulta()
        Try
            Me.m_oForm.SuspendLayout()
            ' View mode is the read-only counterpart of the Edit switch in ModoEdicion.
            Me.m_oForm.ChangeDisplayMode(DisplayModes.View)
            Me.m_oForm.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

End Class
