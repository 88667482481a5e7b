Namespace SolteVan.TorneRa.RegistroDocumental
Partial Class FormEstructuraDocumental

    Private Sub InitializeComponent()
        Me.WinPanelWorking.SuspendLayout()
        Me.SuspendLayout()
        '
        'textBoxExpediente
        '
        Me.textBoxExpediente.Name = "textBoxExpediente"
        '
        'chkExpandir
        '
        Me.chkExpandir.Name = "chkExpandir"
        '
        'treeEstructura
        '
        Me.treeEstructura.Name = "treeEstructura"
        '
        'listViewDetalles
        '
        Me.listViewDetalles.Name = "listViewDetalles"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.Name = "buttonGuardar"
        '
        'chkHistorico
        '
        Me.chkHistorico.Name = "chkHistorico"
        '
        'WinPanelWorking
        '
        Me.WinPanelWorking.Name = "WinPanelWorking"
        '
        'ProgressBarWorking
        '
        Me.ProgressBarWorking.Name = "ProgressBarWorking"
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Name = "buttonCancelar"
        '
        'WinLabelProgressBar
        '
        Me.WinLabelProgressBar.Name = "WinLabelProgressBar"
        Me.WinLabelProgressBar.Text = ""
        '
        'FormEstructuraDocumental
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(824, 378)
        Me.Name = "FormEstructuraDocumental"
        Me.Controls.SetChildIndex(Me.WinPanelWorking, 0)
        Me.Controls.SetChildIndex(Me.textBoxExpediente, 0)
        Me.Controls.SetChildIndex(Me.chkExpandir, 0)
        Me.Controls.SetChildIndex(Me.chkHistorico, 0)
        Me.WinPanelWorking.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
