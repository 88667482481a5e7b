Partial Class wizardArquitectoDeDocumento4
    Inherits Gui.Forms.WinUserControl

    Friend WithEvents labelFuncion As Gui.Forms.WinLabel
    Friend WithEvents labelPorcentaje As Gui.Forms.WinLabel
    Friend WithEvents comboFuncion As Gui.Forms.WinComboBox
    Friend WithEvents textBoxPorcentaje As Gui.Forms.WinTextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents labelDescripcionPaso As Gui.Forms.WinLabel
    Friend WithEvents comboGestionCobro As Gui.Forms.WinComboBox
    Friend WithEvents WinCheckBoxPorcentajeEquitativo As Gui.Forms.WinCheckBox
    Friend WithEvents labelGestionCobro As Gui.Forms.WinLabel
    Private Sub InitializeComponent()
        Me.labelFuncion = New Gui.Forms.WinLabel
        Me.labelPorcentaje = New Gui.Forms.WinLabel
        Me.comboFuncion = New Gui.Forms.WinComboBox
        Me.textBoxPorcentaje = New Gui.Forms.WinTextBox
        Me.labelDescripcionPaso = New Gui.Forms.WinLabel
        Me.labelGestionCobro = New Gui.Forms.WinLabel
        Me.comboGestionCobro = New Gui.Forms.WinComboBox
        Me.WinCheckBoxPorcentajeEquitativo = New Gui.Forms.WinCheckBox
        Me.SuspendLayout()
        '
        'labelFuncion
        '
        Me.labelFuncion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFuncion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFuncion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFuncion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFuncion.Location = New System.Drawing.Point(8, 40)
        Me.labelFuncion.Multiline = True
        Me.labelFuncion.Name = "labelFuncion"
        Me.labelFuncion.ReadOnly = True
        Me.labelFuncion.ResourceKeyForTooltip = Nothing
        Me.labelFuncion.Size = New System.Drawing.Size(147, 23)
        Me.labelFuncion.TabIndex = 0
        Me.labelFuncion.TabStop = False
        Me.labelFuncion.Text = "Función:"
        '
        'labelPorcentaje
        '
        Me.labelPorcentaje.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPorcentaje.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPorcentaje.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPorcentaje.Location = New System.Drawing.Point(8, 72)
        Me.labelPorcentaje.Multiline = True
        Me.labelPorcentaje.Name = "labelPorcentaje"
        Me.labelPorcentaje.ReadOnly = True
        Me.labelPorcentaje.ResourceKeyForTooltip = Nothing
        Me.labelPorcentaje.Size = New System.Drawing.Size(147, 23)
        Me.labelPorcentaje.TabIndex = 1
        Me.labelPorcentaje.TabStop = False
        Me.labelPorcentaje.Text = "Porcentaje:"
        '
        'comboFuncion
        '
        Me.comboFuncion.AutoComplete = False
        Me.comboFuncion.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.comboFuncion.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.comboFuncion.DisplayMember = Nothing
        Me.comboFuncion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFuncion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboFuncion.Location = New System.Drawing.Point(160, 40)
        Me.comboFuncion.Name = "comboFuncion"
        Me.comboFuncion.ResourceKeyForTooltip = Nothing
        Me.comboFuncion.Size = New System.Drawing.Size(542, 24)
        Me.comboFuncion.TabIndex = 2
        Me.comboFuncion.ValueMember = Nothing
        '
        'textBoxPorcentaje
        '
        Me.textBoxPorcentaje.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.textBoxPorcentaje.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textBoxPorcentaje.DecimalNumber = 0
        Me.textBoxPorcentaje.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxPorcentaje.Location = New System.Drawing.Point(160, 70)
        Me.textBoxPorcentaje.Name = "textBoxPorcentaje"
        Me.textBoxPorcentaje.NumberOfDecimalDigits = 2
        Me.textBoxPorcentaje.ResourceKeyForTooltip = Nothing
        Me.textBoxPorcentaje.Size = New System.Drawing.Size(72, 24)
        Me.textBoxPorcentaje.StoreDecimalNumber = False
        Me.textBoxPorcentaje.TabIndex = 3
        Me.textBoxPorcentaje.Text = ""
        '
        'labelDescripcionPaso
        '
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
        'labelGestionCobro
        '
        Me.labelGestionCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelGestionCobro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelGestionCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelGestionCobro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelGestionCobro.Location = New System.Drawing.Point(10, 105)
        Me.labelGestionCobro.Multiline = True
        Me.labelGestionCobro.Name = "labelGestionCobro"
        Me.labelGestionCobro.ReadOnly = True
        Me.labelGestionCobro.ResourceKeyForTooltip = Nothing
        Me.labelGestionCobro.Size = New System.Drawing.Size(145, 20)
        Me.labelGestionCobro.TabIndex = 5
        Me.labelGestionCobro.TabStop = False
        Me.labelGestionCobro.Text = "Gestión de Cobro:"
        '
        'comboGestionCobro
        '
        Me.comboGestionCobro.AutoComplete = False
        Me.comboGestionCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.comboGestionCobro.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.comboGestionCobro.DisplayMember = Nothing
        Me.comboGestionCobro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboGestionCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboGestionCobro.Location = New System.Drawing.Point(160, 100)
        Me.comboGestionCobro.Name = "comboGestionCobro"
        Me.comboGestionCobro.ResourceKeyForTooltip = Nothing
        Me.comboGestionCobro.Size = New System.Drawing.Size(540, 24)
        Me.comboGestionCobro.TabIndex = 6
        Me.comboGestionCobro.ValueMember = Nothing
        '
        'WinCheckBoxPorcentajeEquitativo
        '
        Me.WinCheckBoxPorcentajeEquitativo.Checked = True
        Me.WinCheckBoxPorcentajeEquitativo.CheckState = System.Windows.Forms.CheckState.Checked
        Me.WinCheckBoxPorcentajeEquitativo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxPorcentajeEquitativo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxPorcentajeEquitativo.Location = New System.Drawing.Point(255, 70)
        Me.WinCheckBoxPorcentajeEquitativo.Name = "WinCheckBoxPorcentajeEquitativo"
        Me.WinCheckBoxPorcentajeEquitativo.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxPorcentajeEquitativo.Size = New System.Drawing.Size(440, 24)
        Me.WinCheckBoxPorcentajeEquitativo.TabIndex = 7
        Me.WinCheckBoxPorcentajeEquitativo.Text = "Porcentaje equitativo con el resto de colegiados."
        '
        'wizardArquitectoDeDocumento4
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.WinCheckBoxPorcentajeEquitativo)
        Me.Controls.Add(Me.comboGestionCobro)
        Me.Controls.Add(Me.labelGestionCobro)
        Me.Controls.Add(Me.labelDescripcionPaso)
        Me.Controls.Add(Me.textBoxPorcentaje)
        Me.Controls.Add(Me.comboFuncion)
        Me.Controls.Add(Me.labelPorcentaje)
        Me.Controls.Add(Me.labelFuncion)
        Me.Name = "wizardArquitectoDeDocumento4"
        Me.Size = New System.Drawing.Size(710, 140)
        Me.ResumeLayout(False)

    End Sub

End Class
