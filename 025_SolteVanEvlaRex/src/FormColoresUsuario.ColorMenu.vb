' Lets the user pick the menu colour through a standard colour dialog. The background of
' labelColorMenu is both the starting colour and the place where the choice is kept.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports Generic
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Constantes


Partial Public Class FormColoresUsuario
    Inherits Gui.Forms.WinForm
    Implements Resources.IResourceKeys

    Public Delegate Sub AceptarEventHandler()

    Private Sub buttonColorMenu_Click(sender As Object, e As EventArgs) Handles buttonColorMenu.Click

        Dim dlgColor As New System.Windows.Forms.ColorDialog
        Try
            dlgColor.FullOpen = True
            ' Starting from the current background keeps the existing colour as the default in the
            ' dialog.
            dlgColor.Color = Me.labelColorMenu.BackColor
            dlgColor.SolidColorOnly = True
            ' Only OK changes the label; Cancel keeps the previous colour.
            If dlgColor.ShowDialog = DialogResult.OK Then
                Me.labelColorMenu.BackColor = dlgColor.Color
            End If

        Catch lex As Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, lex.Message)
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError)
        Finally
            ' Runs whether the dialog closed normally or an error was reported.
            dlgColor.Dispose()
        End Try

    End Sub


End Class
