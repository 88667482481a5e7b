' Subclasses the base confirmation form and passes every constructor argument straight through. It
' then attaches a FormConfirmacionAvisadoCode helper, disables the HTML message control and hides
' WinLabelPuedeEditarElAviso, so the message can be seen but not edited.
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui.Forms
Imports Generic.Resources

Public Class FormConfirmacionAvisado
    Inherits EvlaRex.Avisos.FormConfirmacionAvisado

    Friend m_oMeFormConfirmacionAvisado As FormConfirmacionAvisadoCode

    Public Sub New(ByVal iIdAviso As Integer, ByVal sDestinatario As String, ByVal sTipoSerie As String, ByVal sTipoCanal As String, ByVal iCanal As Integer, ByRef sMensaje As String, ByVal bEnabledAceptar As Boolean, ByVal bEnabledConfirmar As Boolean)
        MyBase.New(iIdAviso, sDestinatario, sTipoSerie, sTipoCanal, iCanal, sMensaje, bEnabledAceptar, bEnabledConfirmar)
        Try
            Me.m_oMeFormConfirmacionAvisado = New FormConfirmacionAvisadoCode(Me)
            Me.UcHtmlMensaje.Enabled = False
            Me.WinLabelPuedeEditarElAviso.Visible = False
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


End Class
