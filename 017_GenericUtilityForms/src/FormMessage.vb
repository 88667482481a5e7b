' Shows a notice whose text is passed to the constructor, in a form whose caption, button texts
' and header image are given by resource keys. Each of the two buttons only sets the form's
' DialogResult, which closes the form when it is shown modally and tells the caller which button
' was pressed.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports Gui.Forms
Imports Gui

Public Class FormMessage
    Implements Resources.IResourceKeys


#Region "Constructor"

    Public Sub New(ByVal sTextoAviso As String)
        MyBase.New()

        InitializeComponent()

        ' Set the resource keys.
        SetResourceKeys()

        ' The text box exists only after InitializeComponent, so this assignment must come after
        ' that call.
        Me.WinTextBoxAviso.Text = sTextoAviso

    End Sub

#End Region

#Region "IResourceKeys"

    Sub SetResourceKeys() Implements Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextTorneRaActualizacion"
        Me.winButtonAceptar.ResourceKeyForText = "TextAceptar"
        Me.winButtonCancelar.ResourceKeyForText = "TextRecordarmeMasTarde"
        Me.WinPictureBoxEncabezado.ResourceKeyForImage = "imgEncabezado"
    End Sub

#End Region


#Region "Eventos formulario"

    Private Sub winButtonAceptar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles winButtonAceptar.Click
        Try

            Me.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Log.LogSavedException
            ' A LogSavedException is shown with its own message, without a second remote log
            ' write.
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' Any other exception is written to the remote log first, then a generic error is
            ' shown.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub winButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles winButtonCancelar.Click
        Try
            ' Cancel lets the caller tell this button apart from OK.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Log.LogSavedException
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
