<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardColegiadoESS4
    Inherits Gui.Forms.WinUserControl

    Friend WithEvents labelPorcentaje As Gui.Forms.WinLabel
    Friend WithEvents textBoxPorcentaje As Gui.Forms.WinTextBox
    Friend WithEvents labelDescripcionPaso As Gui.Forms.WinLabel

    Private Sub InitializeComponent()
        Me.labelPorcentaje = New Gui.Forms.WinLabel
        Me.textBoxPorcentaje = New Gui.Forms.WinTextBox
        Me.labelDescripcionPaso = New Gui.Forms.WinLabel
        Me.SuspendLayout()
        '
        'labelPorcentaje
        '
        Me.labelPorcentaje.AllowChangeColor = False
        Me.labelPorcentaje.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPorcentaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPorcentaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPorcentaje.Location = New System.Drawing.Point(8, 72)
        Me.labelPorcentaje.Multiline = True
        Me.labelPorcentaje.Name = "labelPorcentaje"
        Me.labelPorcentaje.ReadOnly = True
        Me.labelPorcentaje.ResourceKeyForTooltip = Nothing
        Me.labelPorcentaje.Size = New System.Drawing.Size(88, 23)
        Me.labelPorcentaje.TabIndex = 1
        Me.labelPorcentaje.TabStop = False
        Me.labelPorcentaje.Text = "Porcentaje:"
        '
        'textBoxPorcentaje
        '
        Me.textBoxPorcentaje.AllowChangeColor = False
        Me.textBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.None
        Me.textBoxPorcentaje.DecimalNumber = 0
        Me.textBoxPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxPorcentaje.Location = New System.Drawing.Point(96, 70)
        Me.textBoxPorcentaje.Name = "textBoxPorcentaje"
        Me.textBoxPorcentaje.NumberOfDecimalDigits = 2
        Me.textBoxPorcentaje.ResourceKeyForTooltip = Nothing
        Me.textBoxPorcentaje.Size = New System.Drawing.Size(72, 24)
        Me.textBoxPorcentaje.StoreDecimalNumber = False
        Me.textBoxPorcentaje.TabIndex = 0
        Me.textBoxPorcentaje.Text = ""
        '
        'labelDescripcionPaso
        '
        Me.labelDescripcionPaso.AllowChangeColor = False
        Me.labelDescripcionPaso.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelDescripcionPaso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDescripcionPaso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDescripcionPaso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDescripcionPaso.Location = New System.Drawing.Point(8, 8)
        Me.labelDescripcionPaso.Multiline = True
        Me.labelDescripcionPaso.Name = "labelDescripcionPaso"
        Me.labelDescripcionPaso.ReadOnly = True
        Me.labelDescripcionPaso.ResourceKeyForTooltip = Nothing
        Me.labelDescripcionPaso.Size = New System.Drawing.Size(312, 23)
        Me.labelDescripcionPaso.TabIndex = 4
        Me.labelDescripcionPaso.TabStop = False
        Me.labelDescripcionPaso.Text = "Datos de Fulano:"
        '
        'WizardColegiadoESS4
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.labelDescripcionPaso)
        Me.Controls.Add(Me.textBoxPorcentaje)
        Me.Controls.Add(Me.labelPorcentaje)
        Me.Name = "WizardColegiadoESS4"
        Me.Size = New System.Drawing.Size(710, 140)
        Me.ResumeLayout(False)

    End Sub

End Class
