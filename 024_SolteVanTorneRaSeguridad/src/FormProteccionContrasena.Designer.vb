Partial Class FormProteccionContrasena

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents WinLabelTexto As Gui.Forms.WinLabel
    Friend WithEvents WinRadioHabilitar As Gui.Forms.WinRadioButton
    Friend WithEvents WinRadioDeshabilitar As Gui.Forms.WinRadioButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.WinLabelTexto = New Gui.Forms.WinLabel()
        Me.WinRadioHabilitar = New Gui.Forms.WinRadioButton()
        Me.WinRadioDeshabilitar = New Gui.Forms.WinRadioButton()
        Me.WinButtonCancelar = New Gui.Forms.WinButton()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.SuspendLayout()
        '
        'WinLabelTexto
        '
        Me.WinLabelTexto.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.WinLabelTexto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTexto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTexto.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelTexto.Location = New System.Drawing.Point(10, 10)
        Me.WinLabelTexto.Multiline = True
        Me.WinLabelTexto.Name = "WinLabelTexto"
        Me.WinLabelTexto.ReadOnly = True
        Me.WinLabelTexto.ResourceKeyForTooltip = Nothing
        Me.WinLabelTexto.Size = New System.Drawing.Size(340, 45)
        Me.WinLabelTexto.TabIndex = 1
        Me.WinLabelTexto.TabStop = False
        Me.WinLabelTexto.Text = ""
        '
        'WinRadioHabilitar
        '
        Me.WinRadioHabilitar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioHabilitar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioHabilitar.Location = New System.Drawing.Point(25, 65)
        Me.WinRadioHabilitar.Name = "WinRadioHabilitar"
        Me.WinRadioHabilitar.ResourceKeyForTooltip = Nothing
        Me.WinRadioHabilitar.Size = New System.Drawing.Size(115, 30)
        Me.WinRadioHabilitar.TabIndex = 2
        Me.WinRadioHabilitar.Text = "Habilitar"
        '
        'WinRadioDeshabilitar
        '
        Me.WinRadioDeshabilitar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioDeshabilitar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRadioDeshabilitar.Location = New System.Drawing.Point(25, 100)
        Me.WinRadioDeshabilitar.Name = "WinRadioDeshabilitar"
        Me.WinRadioDeshabilitar.ResourceKeyForTooltip = Nothing
        Me.WinRadioDeshabilitar.Size = New System.Drawing.Size(115, 30)
        Me.WinRadioDeshabilitar.TabIndex = 3
        Me.WinRadioDeshabilitar.Text = "Deshabilitar"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(175, 165)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(100, 25)
        Me.WinButtonCancelar.TabIndex = 13
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(70, 165)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(100, 25)
        Me.WinButtonAceptar.TabIndex = 12
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'FormProteccionContrasena
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.WinButtonCancelar
        Me.ClientSize = New System.Drawing.Size(387, 206)
        Me.ControlBox = False
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonAceptar)
        Me.Controls.Add(Me.WinRadioDeshabilitar)
        Me.Controls.Add(Me.WinRadioHabilitar)
        Me.Controls.Add(Me.WinLabelTexto)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FormProteccionContrasena"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormProteccionContrasena"
        Me.Controls.SetChildIndex(Me.WinLabelTexto, 0)
        Me.Controls.SetChildIndex(Me.WinRadioHabilitar, 0)
        Me.Controls.SetChildIndex(Me.WinRadioDeshabilitar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonAceptar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.ResumeLayout(False)

    End Sub

End Class
