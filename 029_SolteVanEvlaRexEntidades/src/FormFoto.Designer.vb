Partial Class FormFoto
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents WPBFotoColegiado As Gui.Forms.WinPictureBox
    Friend WithEvents WBCerrar As Gui.Forms.WinButton

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WPBFotoColegiado = New Gui.Forms.WinPictureBox()
        Me.WBCerrar = New Gui.Forms.WinButton()
        Me.SuspendLayout()
        '
        'WPBFotoColegiado
        '
        Me.WPBFotoColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WPBFotoColegiado.Location = New System.Drawing.Point(32, 16)
        Me.WPBFotoColegiado.Name = "WPBFotoColegiado"
        Me.WPBFotoColegiado.ResourceKeyForTooltip = Nothing
        Me.WPBFotoColegiado.Size = New System.Drawing.Size(224, 296)
        Me.WPBFotoColegiado.TabIndex = 0
        Me.WPBFotoColegiado.TabStop = False
        '
        'WBCerrar
        '
        Me.WBCerrar.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.WBCerrar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WBCerrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WBCerrar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WBCerrar.Location = New System.Drawing.Point(96, 328)
        Me.WBCerrar.Name = "WBCerrar"
        Me.WBCerrar.ResourceKeyForBgImage = Nothing
        Me.WBCerrar.ResourceKeyForTooltip = Nothing
        Me.WBCerrar.Size = New System.Drawing.Size(90, 22)
        Me.WBCerrar.TabIndex = 0
        Me.WBCerrar.Text = "OK"
        '
        'FormFoto
        '
        Me.AcceptButton = Me.WBCerrar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.WBCerrar
        Me.ClientSize = New System.Drawing.Size(292, 357)
        Me.Controls.Add(Me.WBCerrar)
        Me.Controls.Add(Me.WPBFotoColegiado)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(300, 391)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 391)
        Me.Name = "FormFoto"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Fotografía"
        Me.Controls.SetChildIndex(Me.WPBFotoColegiado, 0)
        Me.Controls.SetChildIndex(Me.WBCerrar, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
