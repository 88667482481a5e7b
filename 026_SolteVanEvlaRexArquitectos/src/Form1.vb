' Windows form whose two buttons each pass the text in TextboxCodigo to a new Arquitecto
' component: one asks bEsColegiadoCSAE, the other calls
' InsertaColegiadoPersonaDeRegistroDeArquitectoHabilitado with the connected-user state. Each
' shows "ok" on True or a fixed message on False. A LogSavedException shows its own message with
' the default error; any other exception is logged remotely first.
Imports Generic.Log
Public Class Form1
    Inherits Gui.Forms.WinForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub buttonTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonTest.Click
        Dim ArqtoCorp As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            If ArqtoCorp.bEsColegiadoCSAE(TextboxCodigo.Text) Then
                Gui.Forms.WinMsgForm.ShowMsg("ok")
            Else
                Gui.Forms.WinMsgForm.ShowMsg("No es col IXMEVIO")
            End If

        Catch ex As LogSavedException
            ' LogSavedException is caught first, so it shows its message without being sent to the
            ' remote log here.
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Exit Sub
        Catch ex As Exception
            ' Other exceptions are sent to the remote log with an empty extra-values array, and
            ' the user sees only the default error.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {})
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            Exit Sub
        Finally
            ArqtoCorp = Nothing
        End Try

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim ArqtoCorp As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            ' False shows the same message text as the other button.
            If ArqtoCorp.InsertaColegiadoPersonaDeRegistroDeArquitectoHabilitado(TextboxCodigo.Text, EstadoDeUsuario.UsuarioConectado) Then
                Gui.Forms.WinMsgForm.ShowMsg("ok")
            Else
                Gui.Forms.WinMsgForm.ShowMsg("No es col IXMEVIO")
            End If

        Catch ex As LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
            Exit Sub
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {})
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
            Exit Sub
        Finally
            ArqtoCorp = Nothing
        End Try

    End Sub
End Class
