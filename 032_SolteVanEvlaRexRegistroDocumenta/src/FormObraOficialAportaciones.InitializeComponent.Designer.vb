Partial Class FormObraOficialAportaciones
    Inherits Gui.Forms.WinForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.radioB = New Gui.Forms.WinRadioButton
        Me.radioA = New Gui.Forms.WinRadioButton
        Me.LabelPc = New Gui.Forms.WinLabel
        Me.textboxPc = New Gui.Forms.WinTextBox
        Me.radio4 = New Gui.Forms.WinRadioButton
        Me.radio7 = New Gui.Forms.WinRadioButton
        Me.checkboxVivSocial = New Gui.Forms.WinCheckBox
        Me.checkBoxAdmin = New Gui.Forms.WinCheckBox
        Me.groupPc = New Gui.Forms.WinGroupBox
        Me.labelPorcenAplicadoPc = New Gui.Forms.WinLabel
        Me.textboxhr = New Gui.Forms.WinTextBox
        Me.textboxHb = New Gui.Forms.WinTextBox
        Me.labelHb = New Gui.Forms.WinLabel
        Me.textboxPmb = New Gui.Forms.WinTextBox
        Me.labelPorcenAplicadoHr = New Gui.Forms.WinLabel
        Me.labelPem = New Gui.Forms.WinLabel
        Me.TextBoxPem = New Gui.Forms.WinTextBox
        Me.textboxNumeroViviendas = New Gui.Forms.WinTextBox
        Me.textboxNumeroViviendasAfectadas = New Gui.Forms.WinTextBox
        Me.LabelNumeroViviendas = New Gui.Forms.WinLabel
        Me.labelNumeroViviendasAfectadas = New Gui.Forms.WinLabel
        Me.buttonCalcHr = New Gui.Forms.WinButton
        Me.buttonCalcPMb = New Gui.Forms.WinButton
        Me.labelPmb = New Gui.Forms.WinLabel
        Me.labelHr = New Gui.Forms.WinLabel
        Me.pictureConfirmacion = New Gui.Forms.WinPictureBox
        Me.groupfases = New Gui.Forms.WinGroupBox
        Me.GridFases = New Gui.Forms.WinDataGrid
        Me.groupPresupuestos = New Gui.Forms.WinGroupBox
        Me.textBoxPmbAplicacion = New Gui.Forms.WinTextBox
        Me.textBoxPmbEntrada = New Gui.Forms.WinTextBox
        Me.textboxPmbActual = New Gui.Forms.WinTextBox
        Me.labelPmbActual = New Gui.Forms.WinLabel
        Me.labelPmbAplicacion = New Gui.Forms.WinLabel
        Me.labelPmbEntrada = New Gui.Forms.WinLabel
        Me.groupHonorarios = New Gui.Forms.WinGroupBox
        Me.labelMotivo = New Gui.Forms.WinLabel
        Me.comboMotivo = New Gui.Forms.WinComboBox
        Me.textboxHonorariosRec = New Gui.Forms.WinTextBox
        Me.LabelHonorariosRec = New Gui.Forms.WinLabel
        Me.labelHonorariosReales = New Gui.Forms.WinLabel
        Me.labelHonorariosFinales = New Gui.Forms.WinLabel
        Me.textboxHonorariosReales = New Gui.Forms.WinTextBox
        Me.textboxHonorariosFinales = New Gui.Forms.WinTextBox
        Me.labelConfirmacion = New Gui.Forms.WinLabel
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonFinalizar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.radioC = New Gui.Forms.WinRadioButton
        Me.groupCoeficientes = New Gui.Forms.WinGroupBox
        Me.LabelCaAnual = New Gui.Forms.WinLabel
        Me.labelCa = New Gui.Forms.WinLabel
        Me.textboxCaAnual = New Gui.Forms.WinTextBox
        Me.textboxCa = New Gui.Forms.WinTextBox
        Me.dtPickerFechaEntrada = New Gui.Forms.WinDateTimePicker
        Me.labelFecha = New Gui.Forms.WinLabel
        Me.WinbuttonOO = New Gui.Forms.WinButton
        Me.CheckBoxCobrado = New Gui.Forms.WinCheckBox
        Me.checkboxAnulado = New Gui.Forms.WinCheckBox
        Me.checkBoxConfirmar = New Gui.Forms.WinCheckBox
        Me.checkBoxError = New Gui.Forms.WinCheckBox
        Me.checkboxRecalculo = New Gui.Forms.WinCheckBox
        Me.textboxRazones = New Gui.Forms.WinTextBox
        Me.groupBoxEstado = New Gui.Forms.WinGroupBox
        Me.LabelRazon = New Gui.Forms.WinLabel
        Me.WinToolTipDocumento = New Gui.Forms.WinToolTip
        Me.groupPc.SuspendLayout()
        Me.groupfases.SuspendLayout()
        CType(Me.GridFases, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupPresupuestos.SuspendLayout()
        Me.groupHonorarios.SuspendLayout()
        Me.panelBotones.SuspendLayout()
        Me.groupCoeficientes.SuspendLayout()
        Me.groupBoxEstado.SuspendLayout()
        Me.SuspendLayout()
        '
        'radioB
        '
        Me.radioB.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioB.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioB.Location = New System.Drawing.Point(24, 40)
        Me.radioB.Name = "radioB"
        Me.radioB.ResourceKeyForTooltip = Nothing
        Me.radioB.Size = New System.Drawing.Size(488, 16)
        Me.radioB.TabIndex = 2
        Me.radioB.Text = "b) Adjudicaciones de obra. sobre proyecto ya realizado con encargo directo"
        '
        'radioA
        '
        Me.radioA.Checked = True
        Me.radioA.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioA.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioA.Location = New System.Drawing.Point(24, 16)
        Me.radioA.Name = "radioA"
        Me.radioA.ResourceKeyForTooltip = Nothing
        Me.radioA.Size = New System.Drawing.Size(304, 16)
        Me.radioA.TabIndex = 1
        Me.radioA.TabStop = True
        Me.radioA.Text = "a) Adjudicaciones de proyecto/expediente oficial"
        '
        'LabelPc
        '
        Me.LabelPc.AllowChangeColor = False
        Me.LabelPc.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelPc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPc.Location = New System.Drawing.Point(8, 16)
        Me.LabelPc.Multiline = True
        Me.LabelPc.Name = "LabelPc"
        Me.LabelPc.ReadOnly = True
        Me.LabelPc.ResourceKeyForTooltip = Nothing
        Me.LabelPc.Size = New System.Drawing.Size(48, 24)
        Me.LabelPc.TabIndex = 260
        Me.LabelPc.TabStop = False
        Me.LabelPc.Text = "Pc + Hr"
        Me.LabelPc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxPc
        '
        Me.textboxPc.AllowChangeColor = False
        Me.textboxPc.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxPc.DecimalNumber = CType(0, Double)
        Me.textboxPc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPc.Location = New System.Drawing.Point(56, 16)
        Me.textboxPc.MaxLength = 12
        Me.textboxPc.Name = "textboxPc"
        Me.textboxPc.NumberOfDecimalDigits = 2
        Me.textboxPc.ResourceKeyForTooltip = Nothing
        Me.textboxPc.Size = New System.Drawing.Size(88, 24)
        Me.textboxPc.StoreDecimalNumber = True
        Me.textboxPc.TabIndex = 7
        Me.textboxPc.Text = ""
        '
        'radio4
        '
        Me.radio4.Checked = True
        Me.radio4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radio4.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.radio4.Location = New System.Drawing.Point(272, 16)
        Me.radio4.Name = "radio4"
        Me.radio4.ResourceKeyForTooltip = Nothing
        Me.radio4.Size = New System.Drawing.Size(48, 16)
        Me.radio4.TabIndex = 10
        Me.radio4.TabStop = True
        Me.radio4.Text = "4% "
        Me.radio4.Visible = False
        '
        'radio7
        '
        Me.radio7.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radio7.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.radio7.Location = New System.Drawing.Point(320, 16)
        Me.radio7.Name = "radio7"
        Me.radio7.ResourceKeyForTooltip = Nothing
        Me.radio7.Size = New System.Drawing.Size(48, 16)
        Me.radio7.TabIndex = 11
        Me.radio7.Text = "7%"
        Me.radio7.Visible = False
        '
        'checkboxVivSocial
        '
        Me.checkboxVivSocial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.checkboxVivSocial.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxVivSocial.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkboxVivSocial.Location = New System.Drawing.Point(152, 16)
        Me.checkboxVivSocial.Name = "checkboxVivSocial"
        Me.checkboxVivSocial.ResourceKeyForTooltip = Nothing
        Me.checkboxVivSocial.Size = New System.Drawing.Size(96, 16)
        Me.checkboxVivSocial.TabIndex = 8
        Me.checkboxVivSocial.Text = "Vivienda social"
        Me.checkboxVivSocial.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'checkBoxAdmin
        '
        Me.checkBoxAdmin.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.checkBoxAdmin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxAdmin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkBoxAdmin.Location = New System.Drawing.Point(152, 32)
        Me.checkBoxAdmin.Name = "checkBoxAdmin"
        Me.checkBoxAdmin.ResourceKeyForTooltip = Nothing
        Me.checkBoxAdmin.Size = New System.Drawing.Size(224, 16)
        Me.checkBoxAdmin.TabIndex = 9
        Me.checkBoxAdmin.Text = "Expediente contratado por la Admon."
        Me.checkBoxAdmin.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'groupPc
        '
        Me.groupPc.AllowChangeColor = False
        Me.groupPc.Controls.Add(Me.radio7)
        Me.groupPc.Controls.Add(Me.radio4)
        Me.groupPc.Controls.Add(Me.labelPorcenAplicadoPc)
        Me.groupPc.Controls.Add(Me.textboxhr)
        Me.groupPc.Controls.Add(Me.textboxHb)
        Me.groupPc.Controls.Add(Me.labelHb)
        Me.groupPc.Controls.Add(Me.textboxPmb)
        Me.groupPc.Controls.Add(Me.textboxPc)
        Me.groupPc.Controls.Add(Me.checkboxVivSocial)
        Me.groupPc.Controls.Add(Me.LabelPc)
        Me.groupPc.Controls.Add(Me.checkBoxAdmin)
        Me.groupPc.Controls.Add(Me.labelPorcenAplicadoHr)
        Me.groupPc.Controls.Add(Me.labelPem)
        Me.groupPc.Controls.Add(Me.TextBoxPem)
        Me.groupPc.Controls.Add(Me.textboxNumeroViviendas)
        Me.groupPc.Controls.Add(Me.textboxNumeroViviendasAfectadas)
        Me.groupPc.Controls.Add(Me.LabelNumeroViviendas)
        Me.groupPc.Controls.Add(Me.labelNumeroViviendasAfectadas)
        Me.groupPc.Controls.Add(Me.buttonCalcHr)
        Me.groupPc.Controls.Add(Me.buttonCalcPMb)
        Me.groupPc.Controls.Add(Me.labelPmb)
        Me.groupPc.Controls.Add(Me.labelHr)
        Me.groupPc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupPc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupPc.Location = New System.Drawing.Point(16, 152)
        Me.groupPc.Name = "groupPc"
        Me.groupPc.Size = New System.Drawing.Size(576, 120)
        Me.groupPc.TabIndex = 271
        Me.groupPc.TabStop = False
        Me.groupPc.text = "Pc"
        '
        'labelPorcenAplicadoPc
        '
        Me.labelPorcenAplicadoPc.AllowChangeColor = False
        Me.labelPorcenAplicadoPc.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPorcenAplicadoPc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPorcenAplicadoPc.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPorcenAplicadoPc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPorcenAplicadoPc.Location = New System.Drawing.Point(144, 56)
        Me.labelPorcenAplicadoPc.Multiline = True
        Me.labelPorcenAplicadoPc.Name = "labelPorcenAplicadoPc"
        Me.labelPorcenAplicadoPc.ReadOnly = True
        Me.labelPorcenAplicadoPc.ResourceKeyForTooltip = Nothing
        Me.labelPorcenAplicadoPc.Size = New System.Drawing.Size(424, 16)
        Me.labelPorcenAplicadoPc.TabIndex = 277
        Me.labelPorcenAplicadoPc.TabStop = False
        Me.labelPorcenAplicadoPc.Text = "Porcentajes aplicados Pc"
        Me.labelPorcenAplicadoPc.Visible = False
        '
        'textboxhr
        '
        Me.textboxhr.AllowChangeColor = False
        Me.textboxhr.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxhr.DecimalNumber = CType(0, Double)
        Me.textboxhr.Enabled = False
        Me.textboxhr.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxhr.Location = New System.Drawing.Point(480, 16)
        Me.textboxhr.MaxLength = 12
        Me.textboxhr.Name = "textboxhr"
        Me.textboxhr.NumberOfDecimalDigits = 2
        Me.textboxhr.ResourceKeyForTooltip = Nothing
        Me.textboxhr.Size = New System.Drawing.Size(88, 24)
        Me.textboxhr.StoreDecimalNumber = True
        Me.textboxhr.TabIndex = 6
        Me.textboxhr.Text = "0,00"
        '
        'textboxHb
        '
        Me.textboxHb.AllowChangeColor = False
        Me.textboxHb.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxHb.DecimalNumber = CType(0, Double)
        Me.textboxHb.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHb.Location = New System.Drawing.Point(56, 16)
        Me.textboxHb.MaxLength = 12
        Me.textboxHb.Name = "textboxHb"
        Me.textboxHb.NumberOfDecimalDigits = 2
        Me.textboxHb.ResourceKeyForTooltip = Nothing
        Me.textboxHb.Size = New System.Drawing.Size(88, 24)
        Me.textboxHb.StoreDecimalNumber = True
        Me.textboxHb.TabIndex = 4
        Me.textboxHb.Text = ""
        '
        'labelHb
        '
        Me.labelHb.AllowChangeColor = False
        Me.labelHb.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelHb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHb.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelHb.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHb.Location = New System.Drawing.Point(22, 16)
        Me.labelHb.Multiline = True
        Me.labelHb.Name = "labelHb"
        Me.labelHb.ReadOnly = True
        Me.labelHb.ResourceKeyForTooltip = Nothing
        Me.labelHb.Size = New System.Drawing.Size(28, 24)
        Me.labelHb.TabIndex = 272
        Me.labelHb.TabStop = False
        Me.labelHb.Text = "Hb:"
        Me.labelHb.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxPmb
        '
        Me.textboxPmb.AllowChangeColor = False
        Me.textboxPmb.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxPmb.DecimalNumber = CType(0, Double)
        Me.textboxPmb.Enabled = False
        Me.textboxPmb.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPmb.Location = New System.Drawing.Point(480, 16)
        Me.textboxPmb.Name = "textboxPmb"
        Me.textboxPmb.NumberOfDecimalDigits = 2
        Me.textboxPmb.ResourceKeyForTooltip = Nothing
        Me.textboxPmb.Size = New System.Drawing.Size(88, 24)
        Me.textboxPmb.StoreDecimalNumber = True
        Me.textboxPmb.TabIndex = 13
        Me.textboxPmb.Text = "0,00"
        '
        'labelPorcenAplicadoHr
        '
        Me.labelPorcenAplicadoHr.AllowChangeColor = False
        Me.labelPorcenAplicadoHr.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPorcenAplicadoHr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPorcenAplicadoHr.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPorcenAplicadoHr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPorcenAplicadoHr.Location = New System.Drawing.Point(152, 16)
        Me.labelPorcenAplicadoHr.Multiline = True
        Me.labelPorcenAplicadoHr.Name = "labelPorcenAplicadoHr"
        Me.labelPorcenAplicadoHr.ReadOnly = True
        Me.labelPorcenAplicadoHr.ResourceKeyForTooltip = Nothing
        Me.labelPorcenAplicadoHr.Size = New System.Drawing.Size(224, 24)
        Me.labelPorcenAplicadoHr.TabIndex = 276
        Me.labelPorcenAplicadoHr.TabStop = False
        Me.labelPorcenAplicadoHr.Text = "Porcentaje aplicado Hr: 16"
        '
        'labelPem
        '
        Me.labelPem.AllowChangeColor = False
        Me.labelPem.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPem.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPem.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPem.Location = New System.Drawing.Point(240, 88)
        Me.labelPem.Multiline = True
        Me.labelPem.Name = "labelPem"
        Me.labelPem.ReadOnly = True
        Me.labelPem.ResourceKeyForTooltip = Nothing
        Me.labelPem.Size = New System.Drawing.Size(40, 24)
        Me.labelPem.TabIndex = 279
        Me.labelPem.TabStop = False
        Me.labelPem.Text = "PEM:"
        '
        'TextBoxPem
        '
        Me.TextBoxPem.AllowChangeColor = False
        Me.TextBoxPem.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.TextBoxPem.DecimalNumber = CType(0, Double)
        Me.TextBoxPem.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxPem.Location = New System.Drawing.Point(280, 88)
        Me.TextBoxPem.Name = "TextBoxPem"
        Me.TextBoxPem.NumberOfDecimalDigits = 2
        Me.TextBoxPem.ResourceKeyForTooltip = Nothing
        Me.TextBoxPem.Size = New System.Drawing.Size(85, 24)
        Me.TextBoxPem.StoreDecimalNumber = True
        Me.TextBoxPem.TabIndex = 275
        Me.TextBoxPem.Text = ""
        '
        'textboxNumeroViviendas
        '
        Me.textboxNumeroViviendas.AllowChangeColor = False
        Me.textboxNumeroViviendas.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.textboxNumeroViviendas.DecimalNumber = CType(0, Double)
        Me.textboxNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroViviendas.Location = New System.Drawing.Point(400, 88)
        Me.textboxNumeroViviendas.Name = "textboxNumeroViviendas"
        Me.textboxNumeroViviendas.NumberOfDecimalDigits = 0
        Me.textboxNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroViviendas.Size = New System.Drawing.Size(40, 24)
        Me.textboxNumeroViviendas.StoreDecimalNumber = True
        Me.textboxNumeroViviendas.TabIndex = 276
        Me.textboxNumeroViviendas.Text = ""
        '
        'textboxNumeroViviendasAfectadas
        '
        Me.textboxNumeroViviendasAfectadas.AllowChangeColor = False
        Me.textboxNumeroViviendasAfectadas.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.textboxNumeroViviendasAfectadas.DecimalNumber = CType(0, Double)
        Me.textboxNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroViviendasAfectadas.Location = New System.Drawing.Point(528, 88)
        Me.textboxNumeroViviendasAfectadas.Name = "textboxNumeroViviendasAfectadas"
        Me.textboxNumeroViviendasAfectadas.NumberOfDecimalDigits = 0
        Me.textboxNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroViviendasAfectadas.Size = New System.Drawing.Size(40, 24)
        Me.textboxNumeroViviendasAfectadas.StoreDecimalNumber = True
        Me.textboxNumeroViviendasAfectadas.TabIndex = 277
        Me.textboxNumeroViviendasAfectadas.Text = ""
        '
        'LabelNumeroViviendas
        '
        Me.LabelNumeroViviendas.AllowChangeColor = False
        Me.LabelNumeroViviendas.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelNumeroViviendas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumeroViviendas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroViviendas.Location = New System.Drawing.Point(368, 88)
        Me.LabelNumeroViviendas.Multiline = True
        Me.LabelNumeroViviendas.Name = "LabelNumeroViviendas"
        Me.LabelNumeroViviendas.ReadOnly = True
        Me.LabelNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroViviendas.Size = New System.Drawing.Size(32, 24)
        Me.LabelNumeroViviendas.TabIndex = 280
        Me.LabelNumeroViviendas.TabStop = False
        Me.LabelNumeroViviendas.Text = "Viv.:"
        '
        'labelNumeroViviendasAfectadas
        '
        Me.labelNumeroViviendasAfectadas.AllowChangeColor = False
        Me.labelNumeroViviendasAfectadas.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelNumeroViviendasAfectadas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelNumeroViviendasAfectadas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumeroViviendasAfectadas.Location = New System.Drawing.Point(448, 88)
        Me.labelNumeroViviendasAfectadas.Multiline = True
        Me.labelNumeroViviendasAfectadas.Name = "labelNumeroViviendasAfectadas"
        Me.labelNumeroViviendasAfectadas.ReadOnly = True
        Me.labelNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.labelNumeroViviendasAfectadas.Size = New System.Drawing.Size(80, 24)
        Me.labelNumeroViviendasAfectadas.TabIndex = 278
        Me.labelNumeroViviendasAfectadas.TabStop = False
        Me.labelNumeroViviendasAfectadas.Text = "Viv. afect.:"
        '
        'buttonCalcHr
        '
        Me.buttonCalcHr.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCalcHr.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCalcHr.Location = New System.Drawing.Point(408, 16)
        Me.buttonCalcHr.Name = "buttonCalcHr"
        Me.buttonCalcHr.ResourceKeyForBgImage = Nothing
        Me.buttonCalcHr.ResourceKeyForTooltip = Nothing
        Me.buttonCalcHr.Size = New System.Drawing.Size(72, 24)
        Me.buttonCalcHr.TabIndex = 5
        Me.buttonCalcHr.TabStop = False
        Me.buttonCalcHr.Text = "Calcular Hr"
        '
        'buttonCalcPMb
        '
        Me.buttonCalcPMb.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCalcPMb.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCalcPMb.Location = New System.Drawing.Point(384, 16)
        Me.buttonCalcPMb.Name = "buttonCalcPMb"
        Me.buttonCalcPMb.ResourceKeyForBgImage = Nothing
        Me.buttonCalcPMb.ResourceKeyForTooltip = Nothing
        Me.buttonCalcPMb.Size = New System.Drawing.Size(96, 24)
        Me.buttonCalcPMb.TabIndex = 12
        Me.buttonCalcPMb.TabStop = False
        Me.buttonCalcPMb.Text = "Calcular Vol. Ref."
        '
        'labelPmb
        '
        Me.labelPmb.AllowChangeColor = False
        Me.labelPmb.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPmb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPmb.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPmb.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPmb.Location = New System.Drawing.Point(416, 16)
        Me.labelPmb.Multiline = True
        Me.labelPmb.Name = "labelPmb"
        Me.labelPmb.ReadOnly = True
        Me.labelPmb.ResourceKeyForTooltip = Nothing
        Me.labelPmb.Size = New System.Drawing.Size(64, 24)
        Me.labelPmb.TabIndex = 270
        Me.labelPmb.TabStop = False
        Me.labelPmb.Text = "Vol. Ref."
        '
        'labelHr
        '
        Me.labelHr.AllowChangeColor = False
        Me.labelHr.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelHr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHr.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelHr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHr.Location = New System.Drawing.Point(430, 16)
        Me.labelHr.Multiline = True
        Me.labelHr.Name = "labelHr"
        Me.labelHr.ReadOnly = True
        Me.labelHr.ResourceKeyForTooltip = Nothing
        Me.labelHr.Size = New System.Drawing.Size(48, 24)
        Me.labelHr.TabIndex = 275
        Me.labelHr.TabStop = False
        Me.labelHr.Text = "Hr"
        '
        'pictureConfirmacion
        '
        Me.pictureConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacion.Location = New System.Drawing.Point(24, 104)
        Me.pictureConfirmacion.Name = "pictureConfirmacion"
        Me.pictureConfirmacion.ResourceKeyForTooltip = Nothing
        Me.pictureConfirmacion.Size = New System.Drawing.Size(24, 24)
        Me.pictureConfirmacion.TabIndex = 244
        Me.pictureConfirmacion.TabStop = False
        '
        'groupfases
        '
        Me.groupfases.AllowChangeColor = False
        Me.groupfases.Controls.Add(Me.GridFases)
        Me.groupfases.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupfases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupfases.Location = New System.Drawing.Point(272, 280)
        Me.groupfases.Name = "groupfases"
        Me.groupfases.Size = New System.Drawing.Size(504, 120)
        Me.groupfases.TabIndex = 241
        Me.groupfases.TabStop = False
        Me.groupfases.Tag = "Invisible por el momento"
        Me.groupfases.text = "Fases"
        '
        'GridFases
        '
        Me.GridFases.AllowDragSelectedCols = True
        Me.GridFases.AllowResizeToFit = False
        Me.GridFases.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridFases.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridFases.EnableAddNew = False
        Me.GridFases.EnableEdit = False
        Me.GridFases.EnableRemove = False
        Me.GridFases.ExtendedTextColumns = Nothing
        Me.GridFases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GridFases.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridFases.Location = New System.Drawing.Point(8, 18)
        Me.GridFases.Name = "GridFases"
        Me.GridFases.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridFases.ResourceKeyForTooltip = Nothing
        Me.GridFases.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridFases.ShowHandCursor = False
        Me.GridFases.ShowPopUpForText = False
        Me.GridFases.Size = New System.Drawing.Size(488, 90)
        Me.GridFases.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridFases.TabIndex = 20
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 10.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridFases.TableStyle = GridStyleInfo1
        Me.GridFases.TabStop = False
        Me.GridFases.ThemesEnabled = True
        '
        'groupPresupuestos
        '
        Me.groupPresupuestos.AllowChangeColor = False
        Me.groupPresupuestos.Controls.Add(Me.textBoxPmbAplicacion)
        Me.groupPresupuestos.Controls.Add(Me.textBoxPmbEntrada)
        Me.groupPresupuestos.Controls.Add(Me.textboxPmbActual)
        Me.groupPresupuestos.Controls.Add(Me.labelPmbActual)
        Me.groupPresupuestos.Controls.Add(Me.labelPmbAplicacion)
        Me.groupPresupuestos.Controls.Add(Me.labelPmbEntrada)
        Me.groupPresupuestos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupPresupuestos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupPresupuestos.Location = New System.Drawing.Point(16, 280)
        Me.groupPresupuestos.Name = "groupPresupuestos"
        Me.groupPresupuestos.Size = New System.Drawing.Size(248, 120)
        Me.groupPresupuestos.TabIndex = 240
        Me.groupPresupuestos.TabStop = False
        Me.groupPresupuestos.Tag = "Invisible por el momento"
        Me.groupPresupuestos.text = "Volumenes de Referencia"
        '
        'textBoxPmbAplicacion
        '
        Me.textBoxPmbAplicacion.AllowChangeColor = False
        Me.textBoxPmbAplicacion.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textBoxPmbAplicacion.DecimalNumber = CType(0, Double)
        Me.textBoxPmbAplicacion.Enabled = False
        Me.textBoxPmbAplicacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxPmbAplicacion.Location = New System.Drawing.Point(144, 88)
        Me.textBoxPmbAplicacion.Name = "textBoxPmbAplicacion"
        Me.textBoxPmbAplicacion.NumberOfDecimalDigits = 2
        Me.textBoxPmbAplicacion.ResourceKeyForTooltip = Nothing
        Me.textBoxPmbAplicacion.Size = New System.Drawing.Size(96, 24)
        Me.textBoxPmbAplicacion.StoreDecimalNumber = True
        Me.textBoxPmbAplicacion.TabIndex = 19
        Me.textBoxPmbAplicacion.Text = "0,00"
        Me.textBoxPmbAplicacion.Visible = False
        '
        'textBoxPmbEntrada
        '
        Me.textBoxPmbEntrada.AllowChangeColor = False
        Me.textBoxPmbEntrada.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textBoxPmbEntrada.DecimalNumber = CType(0, Double)
        Me.textBoxPmbEntrada.Enabled = False
        Me.textBoxPmbEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxPmbEntrada.Location = New System.Drawing.Point(144, 56)
        Me.textBoxPmbEntrada.Name = "textBoxPmbEntrada"
        Me.textBoxPmbEntrada.NumberOfDecimalDigits = 2
        Me.textBoxPmbEntrada.ResourceKeyForTooltip = Nothing
        Me.textBoxPmbEntrada.Size = New System.Drawing.Size(96, 24)
        Me.textBoxPmbEntrada.StoreDecimalNumber = True
        Me.textBoxPmbEntrada.TabIndex = 18
        Me.textBoxPmbEntrada.Text = "0,00"
        '
        'textboxPmbActual
        '
        Me.textboxPmbActual.AllowChangeColor = False
        Me.textboxPmbActual.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxPmbActual.DecimalNumber = CType(0, Double)
        Me.textboxPmbActual.Enabled = False
        Me.textboxPmbActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPmbActual.Location = New System.Drawing.Point(144, 24)
        Me.textboxPmbActual.Name = "textboxPmbActual"
        Me.textboxPmbActual.NumberOfDecimalDigits = 2
        Me.textboxPmbActual.ResourceKeyForTooltip = Nothing
        Me.textboxPmbActual.Size = New System.Drawing.Size(96, 24)
        Me.textboxPmbActual.StoreDecimalNumber = True
        Me.textboxPmbActual.TabIndex = 17
        Me.textboxPmbActual.Text = "0,00"
        '
        'labelPmbActual
        '
        Me.labelPmbActual.AllowChangeColor = False
        Me.labelPmbActual.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPmbActual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPmbActual.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPmbActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPmbActual.Location = New System.Drawing.Point(16, 24)
        Me.labelPmbActual.Multiline = True
        Me.labelPmbActual.Name = "labelPmbActual"
        Me.labelPmbActual.ReadOnly = True
        Me.labelPmbActual.ResourceKeyForTooltip = Nothing
        Me.labelPmbActual.Size = New System.Drawing.Size(128, 24)
        Me.labelPmbActual.TabIndex = 39
        Me.labelPmbActual.TabStop = False
        Me.labelPmbActual.Text = "Vol. Ref. Actual:"
        '
        'labelPmbAplicacion
        '
        Me.labelPmbAplicacion.AllowChangeColor = False
        Me.labelPmbAplicacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPmbAplicacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPmbAplicacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPmbAplicacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPmbAplicacion.Location = New System.Drawing.Point(16, 88)
        Me.labelPmbAplicacion.Multiline = True
        Me.labelPmbAplicacion.Name = "labelPmbAplicacion"
        Me.labelPmbAplicacion.ReadOnly = True
        Me.labelPmbAplicacion.ResourceKeyForTooltip = Nothing
        Me.labelPmbAplicacion.Size = New System.Drawing.Size(128, 24)
        Me.labelPmbAplicacion.TabIndex = 37
        Me.labelPmbAplicacion.TabStop = False
        Me.labelPmbAplicacion.Text = "Vol. Ref. Aplicación:"
        '
        'labelPmbEntrada
        '
        Me.labelPmbEntrada.AllowChangeColor = False
        Me.labelPmbEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPmbEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPmbEntrada.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPmbEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPmbEntrada.Location = New System.Drawing.Point(16, 56)
        Me.labelPmbEntrada.Multiline = True
        Me.labelPmbEntrada.Name = "labelPmbEntrada"
        Me.labelPmbEntrada.ReadOnly = True
        Me.labelPmbEntrada.ResourceKeyForTooltip = Nothing
        Me.labelPmbEntrada.Size = New System.Drawing.Size(128, 24)
        Me.labelPmbEntrada.TabIndex = 36
        Me.labelPmbEntrada.TabStop = False
        Me.labelPmbEntrada.Text = "Vol. Ref. Actual/CA:"
        '
        'groupHonorarios
        '
        Me.groupHonorarios.AllowChangeColor = False
        Me.groupHonorarios.Controls.Add(Me.labelMotivo)
        Me.groupHonorarios.Controls.Add(Me.comboMotivo)
        Me.groupHonorarios.Controls.Add(Me.textboxHonorariosRec)
        Me.groupHonorarios.Controls.Add(Me.LabelHonorariosRec)
        Me.groupHonorarios.Controls.Add(Me.labelHonorariosReales)
        Me.groupHonorarios.Controls.Add(Me.labelHonorariosFinales)
        Me.groupHonorarios.Controls.Add(Me.textboxHonorariosReales)
        Me.groupHonorarios.Controls.Add(Me.textboxHonorariosFinales)
        Me.groupHonorarios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupHonorarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupHonorarios.Location = New System.Drawing.Point(16, 408)
        Me.groupHonorarios.Name = "groupHonorarios"
        Me.groupHonorarios.Size = New System.Drawing.Size(536, 88)
        Me.groupHonorarios.TabIndex = 239
        Me.groupHonorarios.TabStop = False
        Me.groupHonorarios.Tag = "Invisible por el momento"
        Me.groupHonorarios.text = "Bases"
        '
        'labelMotivo
        '
        Me.labelMotivo.AllowChangeColor = False
        Me.labelMotivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelMotivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMotivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMotivo.Location = New System.Drawing.Point(8, 56)
        Me.labelMotivo.Multiline = True
        Me.labelMotivo.Name = "labelMotivo"
        Me.labelMotivo.ReadOnly = True
        Me.labelMotivo.ResourceKeyForTooltip = Nothing
        Me.labelMotivo.Size = New System.Drawing.Size(72, 24)
        Me.labelMotivo.TabIndex = 207
        Me.labelMotivo.TabStop = False
        Me.labelMotivo.Text = "Motivo:"
        '
        'comboMotivo
        '
        Me.comboMotivo.AllowChangeColor = False
        Me.comboMotivo.AutoComplete = True
        Me.comboMotivo.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.comboMotivo.DisplayMember = Nothing
        Me.comboMotivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboMotivo.Location = New System.Drawing.Point(80, 56)
        Me.comboMotivo.Name = "comboMotivo"
        Me.comboMotivo.ResourceKeyForTooltip = Nothing
        Me.comboMotivo.Size = New System.Drawing.Size(448, 24)
        Me.comboMotivo.TabIndex = 24
        Me.comboMotivo.ValueMember = Nothing
        '
        'textboxHonorariosRec
        '
        Me.textboxHonorariosRec.AllowChangeColor = False
        Me.textboxHonorariosRec.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxHonorariosRec.DecimalNumber = CType(0, Double)
        Me.textboxHonorariosRec.Enabled = False
        Me.textboxHonorariosRec.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosRec.Location = New System.Drawing.Point(80, 24)
        Me.textboxHonorariosRec.Name = "textboxHonorariosRec"
        Me.textboxHonorariosRec.NumberOfDecimalDigits = 2
        Me.textboxHonorariosRec.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosRec.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosRec.StoreDecimalNumber = True
        Me.textboxHonorariosRec.TabIndex = 21
        Me.textboxHonorariosRec.Text = "0,00"
        '
        'LabelHonorariosRec
        '
        Me.LabelHonorariosRec.AllowChangeColor = False
        Me.LabelHonorariosRec.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelHonorariosRec.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelHonorariosRec.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelHonorariosRec.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelHonorariosRec.Location = New System.Drawing.Point(8, 24)
        Me.LabelHonorariosRec.Multiline = True
        Me.LabelHonorariosRec.Name = "LabelHonorariosRec"
        Me.LabelHonorariosRec.ReadOnly = True
        Me.LabelHonorariosRec.ResourceKeyForTooltip = Nothing
        Me.LabelHonorariosRec.Size = New System.Drawing.Size(72, 24)
        Me.LabelHonorariosRec.TabIndex = 39
        Me.LabelHonorariosRec.TabStop = False
        Me.LabelHonorariosRec.Text = "Hon. Rec.:"
        '
        'labelHonorariosReales
        '
        Me.labelHonorariosReales.AllowChangeColor = False
        Me.labelHonorariosReales.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelHonorariosReales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosReales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHonorariosReales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosReales.Location = New System.Drawing.Point(360, 24)
        Me.labelHonorariosReales.Multiline = True
        Me.labelHonorariosReales.Name = "labelHonorariosReales"
        Me.labelHonorariosReales.ReadOnly = True
        Me.labelHonorariosReales.ResourceKeyForTooltip = Nothing
        Me.labelHonorariosReales.Size = New System.Drawing.Size(80, 24)
        Me.labelHonorariosReales.TabIndex = 37
        Me.labelHonorariosReales.TabStop = False
        Me.labelHonorariosReales.Text = "Hon. Reales:"
        '
        'labelHonorariosFinales
        '
        Me.labelHonorariosFinales.AllowChangeColor = False
        Me.labelHonorariosFinales.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelHonorariosFinales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHonorariosFinales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosFinales.Location = New System.Drawing.Point(176, 24)
        Me.labelHonorariosFinales.Multiline = True
        Me.labelHonorariosFinales.Name = "labelHonorariosFinales"
        Me.labelHonorariosFinales.ReadOnly = True
        Me.labelHonorariosFinales.ResourceKeyForTooltip = Nothing
        Me.labelHonorariosFinales.Size = New System.Drawing.Size(88, 24)
        Me.labelHonorariosFinales.TabIndex = 36
        Me.labelHonorariosFinales.TabStop = False
        Me.labelHonorariosFinales.Text = "Hon. Finales:"
        '
        'textboxHonorariosReales
        '
        Me.textboxHonorariosReales.AllowChangeColor = False
        Me.textboxHonorariosReales.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.textboxHonorariosReales.DecimalNumber = CType(0, Double)
        Me.textboxHonorariosReales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosReales.Location = New System.Drawing.Point(440, 24)
        Me.textboxHonorariosReales.Name = "textboxHonorariosReales"
        Me.textboxHonorariosReales.NumberOfDecimalDigits = 2
        Me.textboxHonorariosReales.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosReales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosReales.StoreDecimalNumber = True
        Me.textboxHonorariosReales.TabIndex = 23
        Me.textboxHonorariosReales.Text = "0,00"
        '
        'textboxHonorariosFinales
        '
        Me.textboxHonorariosFinales.AllowChangeColor = False
        Me.textboxHonorariosFinales.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxHonorariosFinales.DecimalNumber = CType(0, Double)
        Me.textboxHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosFinales.Location = New System.Drawing.Point(264, 24)
        Me.textboxHonorariosFinales.Name = "textboxHonorariosFinales"
        Me.textboxHonorariosFinales.NumberOfDecimalDigits = 2
        Me.textboxHonorariosFinales.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosFinales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosFinales.StoreDecimalNumber = True
        Me.textboxHonorariosFinales.TabIndex = 22
        Me.textboxHonorariosFinales.Text = "0,00"
        '
        'labelConfirmacion
        '
        Me.labelConfirmacion.AllowChangeColor = False
        Me.labelConfirmacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelConfirmacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfirmacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConfirmacion.Location = New System.Drawing.Point(48, 104)
        Me.labelConfirmacion.Multiline = True
        Me.labelConfirmacion.Name = "labelConfirmacion"
        Me.labelConfirmacion.ReadOnly = True
        Me.labelConfirmacion.ResourceKeyForTooltip = Nothing
        Me.labelConfirmacion.Size = New System.Drawing.Size(216, 16)
        Me.labelConfirmacion.TabIndex = 238
        Me.labelConfirmacion.TabStop = False
        Me.labelConfirmacion.Text = "Baremación confirmada"
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonFinalizar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(592, 416)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 38)
        Me.panelBotones.TabIndex = 228
        '
        'buttonFinalizar
        '
        Me.buttonFinalizar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonFinalizar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonFinalizar.Location = New System.Drawing.Point(56, 0)
        Me.buttonFinalizar.Name = "buttonFinalizar"
        Me.buttonFinalizar.ResourceKeyForBgImage = Nothing
        Me.buttonFinalizar.ResourceKeyForTooltip = Nothing
        Me.buttonFinalizar.Size = New System.Drawing.Size(72, 24)
        Me.buttonFinalizar.TabIndex = 276
        Me.buttonFinalizar.Text = "Finalizar"
        Me.buttonFinalizar.Visible = False
        '
        'buttonGuardar
        '
        Me.buttonGuardar.CausesValidation = False
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(7, 7)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(73, 24)
        Me.buttonGuardar.TabIndex = 25
        Me.buttonGuardar.TabStop = False
        Me.buttonGuardar.Text = "Guardar"
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.buttonCancelar.TabIndex = 26
        Me.buttonCancelar.TabStop = False
        Me.buttonCancelar.Text = "Cancelar"
        '
        'radioC
        '
        Me.radioC.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioC.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioC.Location = New System.Drawing.Point(24, 64)
        Me.radioC.Name = "radioC"
        Me.radioC.ResourceKeyForTooltip = Nothing
        Me.radioC.Size = New System.Drawing.Size(480, 16)
        Me.radioC.TabIndex = 3
        Me.radioC.Text = "c) Adjudicaciones de proyecto y obra"
        '
        'groupCoeficientes
        '
        Me.groupCoeficientes.AllowChangeColor = False
        Me.groupCoeficientes.Controls.Add(Me.LabelCaAnual)
        Me.groupCoeficientes.Controls.Add(Me.labelCa)
        Me.groupCoeficientes.Controls.Add(Me.textboxCaAnual)
        Me.groupCoeficientes.Controls.Add(Me.textboxCa)
        Me.groupCoeficientes.Controls.Add(Me.dtPickerFechaEntrada)
        Me.groupCoeficientes.Controls.Add(Me.labelFecha)
        Me.groupCoeficientes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupCoeficientes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupCoeficientes.Location = New System.Drawing.Point(600, 152)
        Me.groupCoeficientes.Name = "groupCoeficientes"
        Me.groupCoeficientes.Size = New System.Drawing.Size(176, 120)
        Me.groupCoeficientes.TabIndex = 274
        Me.groupCoeficientes.TabStop = False
        Me.groupCoeficientes.Tag = "Invisible por el momento"
        Me.groupCoeficientes.text = "Coeficientes Actualización"
        '
        'LabelCaAnual
        '
        Me.LabelCaAnual.AllowChangeColor = False
        Me.LabelCaAnual.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelCaAnual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCaAnual.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCaAnual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelCaAnual.Location = New System.Drawing.Point(104, 24)
        Me.LabelCaAnual.Multiline = True
        Me.LabelCaAnual.Name = "LabelCaAnual"
        Me.LabelCaAnual.ReadOnly = True
        Me.LabelCaAnual.ResourceKeyForTooltip = Nothing
        Me.LabelCaAnual.Size = New System.Drawing.Size(24, 16)
        Me.LabelCaAnual.TabIndex = 224
        Me.LabelCaAnual.TabStop = False
        Me.LabelCaAnual.Text = "CA:"
        '
        'labelCa
        '
        Me.labelCa.AllowChangeColor = False
        Me.labelCa.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelCa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCa.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelCa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCa.Location = New System.Drawing.Point(104, 48)
        Me.labelCa.Multiline = True
        Me.labelCa.Name = "labelCa"
        Me.labelCa.ReadOnly = True
        Me.labelCa.ResourceKeyForTooltip = Nothing
        Me.labelCa.Size = New System.Drawing.Size(24, 16)
        Me.labelCa.TabIndex = 223
        Me.labelCa.TabStop = False
        Me.labelCa.Text = "Ca:"
        '
        'textboxCaAnual
        '
        Me.textboxCaAnual.AllowChangeColor = False
        Me.textboxCaAnual.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxCaAnual.DecimalNumber = CType(0, Double)
        Me.textboxCaAnual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCaAnual.Location = New System.Drawing.Point(128, 24)
        Me.textboxCaAnual.Name = "textboxCaAnual"
        Me.textboxCaAnual.NumberOfDecimalDigits = 2
        Me.textboxCaAnual.ReadOnly = True
        Me.textboxCaAnual.ResourceKeyForTooltip = Nothing
        Me.textboxCaAnual.Size = New System.Drawing.Size(41, 24)
        Me.textboxCaAnual.StoreDecimalNumber = True
        Me.textboxCaAnual.TabIndex = 15
        Me.textboxCaAnual.Text = ""
        '
        'textboxCa
        '
        Me.textboxCa.AllowChangeColor = False
        Me.textboxCa.CurrentEditionMode = CType(0, Gui.EditionModes)
        Me.textboxCa.DecimalNumber = CType(0, Double)
        Me.textboxCa.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCa.Location = New System.Drawing.Point(128, 48)
        Me.textboxCa.Name = "textboxCa"
        Me.textboxCa.NumberOfDecimalDigits = 2
        Me.textboxCa.ReadOnly = True
        Me.textboxCa.ResourceKeyForTooltip = Nothing
        Me.textboxCa.Size = New System.Drawing.Size(41, 24)
        Me.textboxCa.StoreDecimalNumber = True
        Me.textboxCa.TabIndex = 16
        Me.textboxCa.Text = ""
        '
        'dtPickerFechaEntrada
        '
        Me.dtPickerFechaEntrada.AllowChangeColor = False
        Me.dtPickerFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaEntrada.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.dtPickerFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaEntrada.Location = New System.Drawing.Point(8, 48)
        Me.dtPickerFechaEntrada.Name = "dtPickerFechaEntrada"
        Me.dtPickerFechaEntrada.Size = New System.Drawing.Size(96, 24)
        Me.dtPickerFechaEntrada.TabIndex = 14
        Me.dtPickerFechaEntrada.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelFecha
        '
        Me.labelFecha.AllowChangeColor = False
        Me.labelFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFecha.Location = New System.Drawing.Point(8, 32)
        Me.labelFecha.Multiline = True
        Me.labelFecha.Name = "labelFecha"
        Me.labelFecha.ReadOnly = True
        Me.labelFecha.ResourceKeyForTooltip = Nothing
        Me.labelFecha.Size = New System.Drawing.Size(72, 16)
        Me.labelFecha.TabIndex = 276
        Me.labelFecha.TabStop = False
        Me.labelFecha.Text = "Fecha"
        '
        'WinbuttonOO
        '
        Me.WinbuttonOO.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinbuttonOO.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinbuttonOO.Location = New System.Drawing.Point(16, 496)
        Me.WinbuttonOO.Name = "WinbuttonOO"
        Me.WinbuttonOO.ResourceKeyForBgImage = Nothing
        Me.WinbuttonOO.ResourceKeyForTooltip = Nothing
        Me.WinbuttonOO.Size = New System.Drawing.Size(192, 24)
        Me.WinbuttonOO.TabIndex = 275
        Me.WinbuttonOO.TabStop = False
        Me.WinbuttonOO.Text = "Inserción Revisión O.O "
        Me.WinbuttonOO.Visible = False
        '
        'CheckBoxCobrado
        '
        Me.CheckBoxCobrado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.CheckBoxCobrado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCobrado.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxCobrado.Location = New System.Drawing.Point(8, 16)
        Me.CheckBoxCobrado.Name = "CheckBoxCobrado"
        Me.CheckBoxCobrado.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCobrado.Size = New System.Drawing.Size(64, 16)
        Me.CheckBoxCobrado.TabIndex = 276
        Me.CheckBoxCobrado.Text = "Cobrado"
        Me.CheckBoxCobrado.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'checkboxAnulado
        '
        Me.checkboxAnulado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.checkboxAnulado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxAnulado.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkboxAnulado.Location = New System.Drawing.Point(8, 36)
        Me.checkboxAnulado.Name = "checkboxAnulado"
        Me.checkboxAnulado.ResourceKeyForTooltip = Nothing
        Me.checkboxAnulado.Size = New System.Drawing.Size(64, 16)
        Me.checkboxAnulado.TabIndex = 277
        Me.checkboxAnulado.Text = "Anulado"
        Me.checkboxAnulado.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'checkBoxConfirmar
        '
        Me.checkBoxConfirmar.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.checkBoxConfirmar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxConfirmar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkBoxConfirmar.Location = New System.Drawing.Point(8, 80)
        Me.checkBoxConfirmar.Name = "checkBoxConfirmar"
        Me.checkBoxConfirmar.ResourceKeyForTooltip = Nothing
        Me.checkBoxConfirmar.Size = New System.Drawing.Size(200, 16)
        Me.checkBoxConfirmar.TabIndex = 278
        Me.checkBoxConfirmar.Text = "Confirmar datos y cuantía reclamada"
        Me.checkBoxConfirmar.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'checkBoxError
        '
        Me.checkBoxError.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.checkBoxError.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxError.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkBoxError.Location = New System.Drawing.Point(8, 100)
        Me.checkBoxError.Name = "checkBoxError"
        Me.checkBoxError.ResourceKeyForTooltip = Nothing
        Me.checkBoxError.Size = New System.Drawing.Size(96, 16)
        Me.checkBoxError.TabIndex = 279
        Me.checkBoxError.Text = "Error objetivo"
        Me.checkBoxError.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'checkboxRecalculo
        '
        Me.checkboxRecalculo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.checkboxRecalculo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxRecalculo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkboxRecalculo.Location = New System.Drawing.Point(8, 120)
        Me.checkboxRecalculo.Name = "checkboxRecalculo"
        Me.checkboxRecalculo.ResourceKeyForTooltip = Nothing
        Me.checkboxRecalculo.Size = New System.Drawing.Size(96, 16)
        Me.checkboxRecalculo.TabIndex = 280
        Me.checkboxRecalculo.Text = "Recálculo"
        Me.checkboxRecalculo.TextAlign = System.Drawing.ContentAlignment.TopLeft
        '
        'textboxRazones
        '
        Me.textboxRazones.AllowChangeColor = False
        Me.textboxRazones.CurrentEditionMode = CType(1, Gui.EditionModes)
        Me.textboxRazones.DecimalNumber = CType(0, Double)
        Me.textboxRazones.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.textboxRazones.Location = New System.Drawing.Point(56, 56)
        Me.textboxRazones.Name = "textboxRazones"
        Me.textboxRazones.NumberOfDecimalDigits = 2
        Me.textboxRazones.ResourceKeyForTooltip = Nothing
        Me.textboxRazones.Size = New System.Drawing.Size(208, 21)
        Me.textboxRazones.StoreDecimalNumber = False
        Me.textboxRazones.TabIndex = 281
        Me.textboxRazones.Text = ""
        '
        'groupBoxEstado
        '
        Me.groupBoxEstado.AllowChangeColor = False
        Me.groupBoxEstado.Controls.Add(Me.textboxRazones)
        Me.groupBoxEstado.Controls.Add(Me.LabelRazon)
        Me.groupBoxEstado.Controls.Add(Me.CheckBoxCobrado)
        Me.groupBoxEstado.Controls.Add(Me.checkboxRecalculo)
        Me.groupBoxEstado.Controls.Add(Me.checkBoxError)
        Me.groupBoxEstado.Controls.Add(Me.checkboxAnulado)
        Me.groupBoxEstado.Controls.Add(Me.checkBoxConfirmar)
        Me.groupBoxEstado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBoxEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupBoxEstado.Location = New System.Drawing.Point(504, 4)
        Me.groupBoxEstado.Name = "groupBoxEstado"
        Me.groupBoxEstado.Size = New System.Drawing.Size(272, 140)
        Me.groupBoxEstado.TabIndex = 282
        Me.groupBoxEstado.TabStop = False
        Me.groupBoxEstado.Tag = "Invisible por el momento"
        Me.groupBoxEstado.text = "Estado"
        '
        'LabelRazon
        '
        Me.LabelRazon.AllowChangeColor = False
        Me.LabelRazon.BackColor = System.Drawing.SystemColors.Control
        Me.LabelRazon.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelRazon.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.LabelRazon.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelRazon.Location = New System.Drawing.Point(18, 56)
        Me.LabelRazon.Multiline = True
        Me.LabelRazon.Name = "LabelRazon"
        Me.LabelRazon.ReadOnly = True
        Me.LabelRazon.ResourceKeyForTooltip = Nothing
        Me.LabelRazon.Size = New System.Drawing.Size(40, 16)
        Me.LabelRazon.TabIndex = 282
        Me.LabelRazon.TabStop = False
        Me.LabelRazon.Text = "Razón"
        '
        'WinToolTipDocumento
        '
        Me.WinToolTipDocumento.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinToolTipDocumento.Location = New System.Drawing.Point(640, 480)
        Me.WinToolTipDocumento.Name = "WinToolTipDocumento"
        Me.WinToolTipDocumento.Size = New System.Drawing.Size(24, 8)
        Me.WinToolTipDocumento.TabIndex = 283
        Me.WinToolTipDocumento.Text = "WinToolTip1"
        '
        'FormObraOficialAportaciones
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(848, 526)
        Me.Controls.Add(Me.groupBoxEstado)
        Me.Controls.Add(Me.WinbuttonOO)
        Me.Controls.Add(Me.groupCoeficientes)
        Me.Controls.Add(Me.radioC)
        Me.Controls.Add(Me.radioB)
        Me.Controls.Add(Me.radioA)
        Me.Controls.Add(Me.pictureConfirmacion)
        Me.Controls.Add(Me.labelConfirmacion)
        Me.Controls.Add(Me.groupfases)
        Me.Controls.Add(Me.groupPresupuestos)
        Me.Controls.Add(Me.groupHonorarios)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.groupPc)
        Me.Controls.Add(Me.WinToolTipDocumento)
        Me.Name = "FormObraOficialAportaciones"
        Me.Text = "FormObraOficialAportaciones"
        Me.Controls.SetChildIndex(Me.WinToolTipDocumento, 0)
        Me.Controls.SetChildIndex(Me.groupPc, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.groupHonorarios, 0)
        Me.Controls.SetChildIndex(Me.groupPresupuestos, 0)
        Me.Controls.SetChildIndex(Me.groupfases, 0)
        Me.Controls.SetChildIndex(Me.labelConfirmacion, 0)
        Me.Controls.SetChildIndex(Me.pictureConfirmacion, 0)
        Me.Controls.SetChildIndex(Me.radioA, 0)
        Me.Controls.SetChildIndex(Me.radioB, 0)
        Me.Controls.SetChildIndex(Me.radioC, 0)
        Me.Controls.SetChildIndex(Me.groupCoeficientes, 0)
        Me.Controls.SetChildIndex(Me.WinbuttonOO, 0)
        Me.Controls.SetChildIndex(Me.groupBoxEstado, 0)
        Me.groupPc.ResumeLayout(False)
        Me.groupfases.ResumeLayout(False)
        CType(Me.GridFases, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupPresupuestos.ResumeLayout(False)
        Me.groupHonorarios.ResumeLayout(False)
        Me.panelBotones.ResumeLayout(False)
        Me.groupCoeficientes.ResumeLayout(False)
        Me.groupBoxEstado.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
