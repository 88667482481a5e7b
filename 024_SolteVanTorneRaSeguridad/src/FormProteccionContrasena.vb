' Dialog that shows and changes the server-side password-protection setting through two radio
' buttons. All reading and writing is handed to a FormProteccionContrasenaCode instance built with
' this form. Load reads the stored value and checks the matching radio button, each radio click
' writes its value straight away, and Cancel writes back the value read at load before disposing
' the form. Errors from load and cancel are shown through WinMsgForm, and those not already logged
' are logged remotely first.
Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms

Public Class FormProteccionContrasena
    Inherits WinForm
    Implements IResourceKeys

    ''' <summary>
    ''' Created together with the form so the helper can set its radio buttons; it also keeps the
    ''' value read at load, which Cancel restores.
    ''' </summary>
    Private m_oMeFormProteccionContrasenaCode As FormProteccionContrasenaCode = New FormProteccionContrasenaCode(Me)

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        SetResourceKeys()
    End Sub

    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextFormProteccionContrasena"
        Me.WinLabelTexto.ResourceKeyForText = "TextProteccionContrasenaTexto"
        Me.WinRadioHabilitar.ResourceKeyForText = "TextHabilitar"
        Me.WinRadioDeshabilitar.ResourceKeyForText = "TextDeshabilitar"
        Me.WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            Me.Close()
            ' Restores the value captured in FormLoad, which undoes any radio clicks made while
            ' the dialog was open.
            m_oMeFormProteccionContrasenaCode.EstablerValorInicial()
            Me.Dispose()
        Catch ex As Generic.Log.LogSavedException
            ' A LogSavedException was already logged further down, so only its message is shown
            ' here; any other exception is logged remotely first and a generic error is shown.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub FormProteccionContrasena_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            m_oMeFormProteccionContrasenaCode.FormLoad()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinRadioDeshabilitar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioDeshabilitar.Click
        ' Writes the disabled value to the server at once, not when the dialog is accepted.
        m_oMeFormProteccionContrasenaCode.Deshabilitar()
    End Sub

    Private Sub WinRadioHabilitar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinRadioHabilitar.Click
        ' Writes the enabled value to the server at once, the same way as the disable option.
        m_oMeFormProteccionContrasenaCode.Habilitar()
    End Sub
End Class
