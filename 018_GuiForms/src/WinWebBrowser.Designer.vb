Partial Class WinWebBrowser
    Inherits System.Windows.Forms.UserControl

    Private Sub InitializeComponent()
        '
        'WinWebBrowser
        '

        Me.Name = "WinWebBrowser"
        Me.Size = New Drawing.Size(400, 256)

    End Sub

End Class
