Partial Class FormDatosTecnicosEdificacion
    Inherits Gui.Forms.WinForm

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo9 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo13 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo18 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.labelTipoBaremacion = New Gui.Forms.WinLabel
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
        Me.WinLabelDetalle = New Gui.Forms.WinLabel
        Me.comboTipoBaremacion = New Gui.Forms.WinComboBox
        Me.groupCoeficientes = New Gui.Forms.WinGroupBox
        Me.LabelCaAnual = New Gui.Forms.WinLabel
        Me.labelCa = New Gui.Forms.WinLabel
        Me.textboxCaAnual = New Gui.Forms.WinTextBox
        Me.textboxCa = New Gui.Forms.WinTextBox
        Me.dtPickerFechaEntrada = New Gui.Forms.WinDateTimePicker
        Me.GroupMcModulo = New Gui.Forms.WinGroupBox
        Me.comboModulos = New Gui.Forms.WinComboBox
        Me.textboxMcAnterior = New Gui.Forms.WinTextBox
        Me.LabelMcAnterior = New Gui.Forms.WinLabel
        Me.textboxMcNegativo = New Gui.Forms.WinTextBox
        Me.LabelMcNegativo = New Gui.Forms.WinLabel
        Me.textboxMcPositivo = New Gui.Forms.WinTextBox
        Me.LabelMcPositivo = New Gui.Forms.WinLabel
        Me.labelModulo = New Gui.Forms.WinLabel
        Me.panelBotones = New PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.labelConfirmacion = New Gui.Forms.WinLabel
        Me.pictureConfirmacion = New Gui.Forms.WinPictureBox
        Me.GridSuperficiesPlanta = New Gui.Forms.WinDataGrid
        Me.GridSuperficies = New Gui.Forms.WinDataGrid
        Me.textBoxMcNeg = New Gui.Forms.WinTextBox
        Me.textBoxSuperficie = New Gui.Forms.WinTextBox
        Me.textboxMcPos = New Gui.Forms.WinTextBox
        Me.LabelMcPos = New Gui.Forms.WinLabel
        Me.textboxNumeroViviendas = New Gui.Forms.WinTextBox
        Me.labelPem = New Gui.Forms.WinLabel
        Me.labelNumeroViviendasAfectadas = New Gui.Forms.WinLabel
        Me.TextBoxPem = New Gui.Forms.WinTextBox
        Me.textboxNumeroViviendasAfectadas = New Gui.Forms.WinTextBox
        Me.LabelNumeroViviendas = New Gui.Forms.WinLabel
        Me.LabelSuperficie = New Gui.Forms.WinLabel
        Me.LabelMcNeg = New Gui.Forms.WinLabel
        Me.GroupSuperficies = New Gui.Forms.WinGroupBox
        Me.PanelGuardar = New PanelRedondo
        Me.ButtonGuardarDatosTecnicos = New Gui.Forms.WinButton
        Me.PanelFinalizar = New PanelRedondo
        Me.buttonFinalizar = New Gui.Forms.WinButton
        Me.WinDataGrid1 = New Gui.Forms.WinDataGrid
        Me.WinGroupBox2 = New Gui.Forms.WinGroupBox
        Me.groupboxBaremacion = New Gui.Forms.WinGroupBox
        Me.CheckBoxBasico = New Gui.Forms.WinCheckBox
        Me.groupfases.SuspendLayout()
        CType(Me.GridFases, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupPresupuestos.SuspendLayout()
        Me.groupHonorarios.SuspendLayout()
        Me.groupCoeficientes.SuspendLayout()
        Me.GroupMcModulo.SuspendLayout()
        Me.panelBotones.SuspendLayout()
        CType(Me.GridSuperficiesPlanta, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupSuperficies.SuspendLayout()
        Me.PanelGuardar.SuspendLayout()
        Me.PanelFinalizar.SuspendLayout()
        CType(Me.WinDataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinGroupBox2.SuspendLayout()
        Me.groupboxBaremacion.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelTipoBaremacion
        '
        Me.labelTipoBaremacion.AllowChangeColor = False
        Me.labelTipoBaremacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelTipoBaremacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoBaremacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTipoBaremacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoBaremacion.Location = New System.Drawing.Point(14, 24)
        Me.labelTipoBaremacion.Multiline = True
        Me.labelTipoBaremacion.Name = "labelTipoBaremacion"
        Me.labelTipoBaremacion.ReadOnly = True
        Me.labelTipoBaremacion.ResourceKeyForTooltip = Nothing
        Me.labelTipoBaremacion.Size = New System.Drawing.Size(114, 24)
        Me.labelTipoBaremacion.TabIndex = 217
        Me.labelTipoBaremacion.TabStop = False
        Me.labelTipoBaremacion.Text = "Tipo Baremación:"
        '
        'groupfases
        '
        Me.groupfases.AllowChangeColor = False
        Me.groupfases.Controls.Add(Me.GridFases)
        Me.groupfases.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupfases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupfases.Location = New System.Drawing.Point(256, 376)
        Me.groupfases.Name = "groupfases"
        Me.groupfases.Size = New System.Drawing.Size(520, 116)
        Me.groupfases.TabIndex = 216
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
        Me.GridFases.Location = New System.Drawing.Point(16, 18)
        Me.GridFases.Name = "GridFases"
        Me.GridFases.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridFases.ResourceKeyForTooltip = Nothing
        Me.GridFases.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridFases.ShowHandCursor = False
        Me.GridFases.ShowPopUpForText = False
        Me.GridFases.Size = New System.Drawing.Size(488, 90)
        Me.GridFases.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridFases.TabIndex = 211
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
        Me.groupPresupuestos.Location = New System.Drawing.Point(22, 376)
        Me.groupPresupuestos.Name = "groupPresupuestos"
        Me.groupPresupuestos.Size = New System.Drawing.Size(232, 116)
        Me.groupPresupuestos.TabIndex = 214
        Me.groupPresupuestos.TabStop = False
        Me.groupPresupuestos.Tag = "Invisible por el momento"
        Me.groupPresupuestos.text = "Presupuestos Cálculo"
        '
        'textBoxPmbAplicacion
        '
        Me.textBoxPmbAplicacion.AllowChangeColor = False
        Me.textBoxPmbAplicacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxPmbAplicacion.DecimalNumber = 0
        Me.textBoxPmbAplicacion.Enabled = False
        Me.textBoxPmbAplicacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxPmbAplicacion.Location = New System.Drawing.Point(128, 88)
        Me.textBoxPmbAplicacion.Name = "textBoxPmbAplicacion"
        Me.textBoxPmbAplicacion.NumberOfDecimalDigits = 2
        Me.textBoxPmbAplicacion.ResourceKeyForTooltip = Nothing
        Me.textBoxPmbAplicacion.Size = New System.Drawing.Size(96, 24)
        Me.textBoxPmbAplicacion.StoreDecimalNumber = True
        Me.textBoxPmbAplicacion.TabIndex = 223
        Me.textBoxPmbAplicacion.Text = "0,00"
        '
        'textBoxPmbEntrada
        '
        Me.textBoxPmbEntrada.AllowChangeColor = False
        Me.textBoxPmbEntrada.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxPmbEntrada.DecimalNumber = 0
        Me.textBoxPmbEntrada.Enabled = False
        Me.textBoxPmbEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxPmbEntrada.Location = New System.Drawing.Point(128, 56)
        Me.textBoxPmbEntrada.Name = "textBoxPmbEntrada"
        Me.textBoxPmbEntrada.NumberOfDecimalDigits = 2
        Me.textBoxPmbEntrada.ResourceKeyForTooltip = Nothing
        Me.textBoxPmbEntrada.Size = New System.Drawing.Size(96, 24)
        Me.textBoxPmbEntrada.StoreDecimalNumber = True
        Me.textBoxPmbEntrada.TabIndex = 222
        Me.textBoxPmbEntrada.Text = "0,00"
        '
        'textboxPmbActual
        '
        Me.textboxPmbActual.AllowChangeColor = False
        Me.textboxPmbActual.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxPmbActual.DecimalNumber = 0
        Me.textboxPmbActual.Enabled = False
        Me.textboxPmbActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPmbActual.Location = New System.Drawing.Point(128, 24)
        Me.textboxPmbActual.Name = "textboxPmbActual"
        Me.textboxPmbActual.NumberOfDecimalDigits = 2
        Me.textboxPmbActual.ResourceKeyForTooltip = Nothing
        Me.textboxPmbActual.Size = New System.Drawing.Size(96, 24)
        Me.textboxPmbActual.StoreDecimalNumber = True
        Me.textboxPmbActual.TabIndex = 59
        Me.textboxPmbActual.Text = "0,00"
        '
        'labelPmbActual
        '
        Me.labelPmbActual.AllowChangeColor = False
        Me.labelPmbActual.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelPmbActual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPmbActual.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPmbActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPmbActual.Location = New System.Drawing.Point(8, 24)
        Me.labelPmbActual.Multiline = True
        Me.labelPmbActual.Name = "labelPmbActual"
        Me.labelPmbActual.ReadOnly = True
        Me.labelPmbActual.ResourceKeyForTooltip = Nothing
        Me.labelPmbActual.Size = New System.Drawing.Size(120, 24)
        Me.labelPmbActual.TabIndex = 39
        Me.labelPmbActual.TabStop = False
        Me.labelPmbActual.Text = "Vol. Ref. Actual:"
        '
        'labelPmbAplicacion
        '
        Me.labelPmbAplicacion.AllowChangeColor = False
        Me.labelPmbAplicacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelPmbAplicacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPmbAplicacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPmbAplicacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPmbAplicacion.Location = New System.Drawing.Point(8, 88)
        Me.labelPmbAplicacion.Multiline = True
        Me.labelPmbAplicacion.Name = "labelPmbAplicacion"
        Me.labelPmbAplicacion.ReadOnly = True
        Me.labelPmbAplicacion.ResourceKeyForTooltip = Nothing
        Me.labelPmbAplicacion.Size = New System.Drawing.Size(120, 24)
        Me.labelPmbAplicacion.TabIndex = 37
        Me.labelPmbAplicacion.TabStop = False
        Me.labelPmbAplicacion.Text = "Vol.Ref.Aplicación:"
        '
        'labelPmbEntrada
        '
        Me.labelPmbEntrada.AllowChangeColor = False
        Me.labelPmbEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelPmbEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPmbEntrada.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPmbEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPmbEntrada.Location = New System.Drawing.Point(8, 56)
        Me.labelPmbEntrada.Multiline = True
        Me.labelPmbEntrada.Name = "labelPmbEntrada"
        Me.labelPmbEntrada.ReadOnly = True
        Me.labelPmbEntrada.ResourceKeyForTooltip = Nothing
        Me.labelPmbEntrada.Size = New System.Drawing.Size(120, 24)
        Me.labelPmbEntrada.TabIndex = 36
        Me.labelPmbEntrada.TabStop = False
        Me.labelPmbEntrada.Text = "Vol.ref.Actual/CA:"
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
        Me.groupHonorarios.Controls.Add(Me.WinLabelDetalle)
        Me.groupHonorarios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupHonorarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupHonorarios.Location = New System.Drawing.Point(22, 496)
        Me.groupHonorarios.Name = "groupHonorarios"
        Me.groupHonorarios.Size = New System.Drawing.Size(562, 88)
        Me.groupHonorarios.TabIndex = 213
        Me.groupHonorarios.TabStop = False
        Me.groupHonorarios.Tag = "Invisible por el momento"
        Me.groupHonorarios.text = "Honorarios"
        '
        'labelMotivo
        '
        Me.labelMotivo.AllowChangeColor = False
        Me.labelMotivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelMotivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMotivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMotivo.Location = New System.Drawing.Point(200, 56)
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
        Me.comboMotivo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboMotivo.DisplayMember = Nothing
        Me.comboMotivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboMotivo.Location = New System.Drawing.Point(272, 56)
        Me.comboMotivo.Name = "comboMotivo"
        Me.comboMotivo.ResourceKeyForTooltip = Nothing
        Me.comboMotivo.Size = New System.Drawing.Size(264, 24)
        Me.comboMotivo.TabIndex = 206
        Me.comboMotivo.ValueMember = Nothing
        '
        'textboxHonorariosRec
        '
        Me.textboxHonorariosRec.AllowChangeColor = False
        Me.textboxHonorariosRec.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxHonorariosRec.DecimalNumber = 0
        Me.textboxHonorariosRec.Enabled = False
        Me.textboxHonorariosRec.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosRec.Location = New System.Drawing.Point(80, 24)
        Me.textboxHonorariosRec.Name = "textboxHonorariosRec"
        Me.textboxHonorariosRec.NumberOfDecimalDigits = 2
        Me.textboxHonorariosRec.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosRec.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosRec.StoreDecimalNumber = True
        Me.textboxHonorariosRec.TabIndex = 59
        Me.textboxHonorariosRec.Text = "0,00"
        '
        'LabelHonorariosRec
        '
        Me.LabelHonorariosRec.AllowChangeColor = False
        Me.LabelHonorariosRec.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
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
        Me.labelHonorariosReales.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelHonorariosReales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosReales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHonorariosReales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosReales.Location = New System.Drawing.Point(368, 24)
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
        Me.labelHonorariosFinales.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelHonorariosFinales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHonorariosFinales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosFinales.Location = New System.Drawing.Point(184, 24)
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
        Me.textboxHonorariosReales.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxHonorariosReales.DecimalNumber = 0
        Me.textboxHonorariosReales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosReales.Location = New System.Drawing.Point(448, 24)
        Me.textboxHonorariosReales.Name = "textboxHonorariosReales"
        Me.textboxHonorariosReales.NumberOfDecimalDigits = 2
        Me.textboxHonorariosReales.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosReales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosReales.StoreDecimalNumber = True
        Me.textboxHonorariosReales.TabIndex = 35
        Me.textboxHonorariosReales.Text = "0,00"
        '
        'textboxHonorariosFinales
        '
        Me.textboxHonorariosFinales.AllowChangeColor = False
        Me.textboxHonorariosFinales.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxHonorariosFinales.DecimalNumber = 0
        Me.textboxHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosFinales.Location = New System.Drawing.Point(272, 24)
        Me.textboxHonorariosFinales.Name = "textboxHonorariosFinales"
        Me.textboxHonorariosFinales.NumberOfDecimalDigits = 2
        Me.textboxHonorariosFinales.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosFinales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosFinales.StoreDecimalNumber = True
        Me.textboxHonorariosFinales.TabIndex = 34
        Me.textboxHonorariosFinales.Text = "0,00"
        '
        'WinLabelDetalle
        '
        Me.WinLabelDetalle.AllowChangeColor = False
        Me.WinLabelDetalle.BackColor = System.Drawing.SystemColors.Info
        Me.WinLabelDetalle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDetalle.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelDetalle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDetalle.Location = New System.Drawing.Point(8, 56)
        Me.WinLabelDetalle.Multiline = True
        Me.WinLabelDetalle.Name = "WinLabelDetalle"
        Me.WinLabelDetalle.ReadOnly = True
        Me.WinLabelDetalle.ResourceKeyForTooltip = Nothing
        Me.WinLabelDetalle.Size = New System.Drawing.Size(160, 24)
        Me.WinLabelDetalle.TabIndex = 242
        Me.WinLabelDetalle.TabStop = False
        Me.WinLabelDetalle.Text = "Explicación:"
        Me.WinLabelDetalle.Visible = False
        '
        'comboTipoBaremacion
        '
        Me.comboTipoBaremacion.AllowChangeColor = False
        Me.comboTipoBaremacion.AutoComplete = True
        Me.comboTipoBaremacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoBaremacion.DisplayMember = Nothing
        Me.comboTipoBaremacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoBaremacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoBaremacion.Location = New System.Drawing.Point(128, 24)
        Me.comboTipoBaremacion.Name = "comboTipoBaremacion"
        Me.comboTipoBaremacion.ResourceKeyForTooltip = Nothing
        Me.comboTipoBaremacion.Size = New System.Drawing.Size(232, 24)
        Me.comboTipoBaremacion.TabIndex = 218
        Me.comboTipoBaremacion.ValueMember = Nothing
        '
        'groupCoeficientes
        '
        Me.groupCoeficientes.AllowChangeColor = False
        Me.groupCoeficientes.Controls.Add(Me.LabelCaAnual)
        Me.groupCoeficientes.Controls.Add(Me.labelCa)
        Me.groupCoeficientes.Controls.Add(Me.textboxCaAnual)
        Me.groupCoeficientes.Controls.Add(Me.textboxCa)
        Me.groupCoeficientes.Controls.Add(Me.dtPickerFechaEntrada)
        Me.groupCoeficientes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupCoeficientes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupCoeficientes.Location = New System.Drawing.Point(584, 304)
        Me.groupCoeficientes.Name = "groupCoeficientes"
        Me.groupCoeficientes.Size = New System.Drawing.Size(192, 64)
        Me.groupCoeficientes.TabIndex = 225
        Me.groupCoeficientes.TabStop = False
        Me.groupCoeficientes.Tag = "Invisible por el momento"
        Me.groupCoeficientes.text = "Coeficientes Actualización"
        '
        'LabelCaAnual
        '
        Me.LabelCaAnual.AllowChangeColor = False
        Me.LabelCaAnual.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.LabelCaAnual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCaAnual.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelCaAnual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelCaAnual.Location = New System.Drawing.Point(48, 16)
        Me.LabelCaAnual.Multiline = True
        Me.LabelCaAnual.Name = "LabelCaAnual"
        Me.LabelCaAnual.ReadOnly = True
        Me.LabelCaAnual.ResourceKeyForTooltip = Nothing
        Me.LabelCaAnual.Size = New System.Drawing.Size(32, 16)
        Me.LabelCaAnual.TabIndex = 224
        Me.LabelCaAnual.TabStop = False
        Me.LabelCaAnual.Text = "CA:"
        '
        'labelCa
        '
        Me.labelCa.AllowChangeColor = False
        Me.labelCa.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelCa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCa.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelCa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCa.Location = New System.Drawing.Point(8, 16)
        Me.labelCa.Multiline = True
        Me.labelCa.Name = "labelCa"
        Me.labelCa.ReadOnly = True
        Me.labelCa.ResourceKeyForTooltip = Nothing
        Me.labelCa.Size = New System.Drawing.Size(32, 16)
        Me.labelCa.TabIndex = 223
        Me.labelCa.TabStop = False
        Me.labelCa.Text = "Ca:"
        '
        'textboxCaAnual
        '
        Me.textboxCaAnual.AllowChangeColor = False
        Me.textboxCaAnual.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxCaAnual.DecimalNumber = 0
        Me.textboxCaAnual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCaAnual.Location = New System.Drawing.Point(48, 32)
        Me.textboxCaAnual.Name = "textboxCaAnual"
        Me.textboxCaAnual.NumberOfDecimalDigits = 2
        Me.textboxCaAnual.ResourceKeyForTooltip = Nothing
        Me.textboxCaAnual.Size = New System.Drawing.Size(41, 24)
        Me.textboxCaAnual.StoreDecimalNumber = True
        Me.textboxCaAnual.TabIndex = 222
        Me.textboxCaAnual.Text = ""
        '
        'textboxCa
        '
        Me.textboxCa.AllowChangeColor = False
        Me.textboxCa.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxCa.DecimalNumber = 0
        Me.textboxCa.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCa.Location = New System.Drawing.Point(8, 32)
        Me.textboxCa.Name = "textboxCa"
        Me.textboxCa.NumberOfDecimalDigits = 2
        Me.textboxCa.ResourceKeyForTooltip = Nothing
        Me.textboxCa.Size = New System.Drawing.Size(41, 24)
        Me.textboxCa.StoreDecimalNumber = True
        Me.textboxCa.TabIndex = 221
        Me.textboxCa.Text = ""
        '
        'dtPickerFechaEntrada
        '
        Me.dtPickerFechaEntrada.AllowChangeColor = False
        Me.dtPickerFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaEntrada.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaEntrada.Location = New System.Drawing.Point(88, 32)
        Me.dtPickerFechaEntrada.Name = "dtPickerFechaEntrada"
        Me.dtPickerFechaEntrada.Size = New System.Drawing.Size(96, 24)
        Me.dtPickerFechaEntrada.TabIndex = 226
        Me.dtPickerFechaEntrada.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'GroupMcModulo
        '
        Me.GroupMcModulo.AllowChangeColor = False
        Me.GroupMcModulo.Controls.Add(Me.comboModulos)
        Me.GroupMcModulo.Controls.Add(Me.textboxMcAnterior)
        Me.GroupMcModulo.Controls.Add(Me.LabelMcAnterior)
        Me.GroupMcModulo.Controls.Add(Me.textboxMcNegativo)
        Me.GroupMcModulo.Controls.Add(Me.LabelMcNegativo)
        Me.GroupMcModulo.Controls.Add(Me.textboxMcPositivo)
        Me.GroupMcModulo.Controls.Add(Me.LabelMcPositivo)
        Me.GroupMcModulo.Controls.Add(Me.labelModulo)
        Me.GroupMcModulo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupMcModulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupMcModulo.Location = New System.Drawing.Point(22, 304)
        Me.GroupMcModulo.Name = "GroupMcModulo"
        Me.GroupMcModulo.Size = New System.Drawing.Size(560, 64)
        Me.GroupMcModulo.TabIndex = 224
        Me.GroupMcModulo.TabStop = False
        Me.GroupMcModulo.Tag = "Invisible por el momento"
        Me.GroupMcModulo.text = "Mc y modulo"
        '
        'comboModulos
        '
        Me.comboModulos.AllowChangeColor = False
        Me.comboModulos.AutoComplete = True
        Me.comboModulos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboModulos.DisplayMember = Nothing
        Me.comboModulos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboModulos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboModulos.Location = New System.Drawing.Point(448, 32)
        Me.comboModulos.Name = "comboModulos"
        Me.comboModulos.ResourceKeyForTooltip = Nothing
        Me.comboModulos.Size = New System.Drawing.Size(104, 24)
        Me.comboModulos.TabIndex = 221
        Me.comboModulos.ValueMember = Nothing
        '
        'textboxMcAnterior
        '
        Me.textboxMcAnterior.AllowChangeColor = False
        Me.textboxMcAnterior.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxMcAnterior.DecimalNumber = 0
        Me.textboxMcAnterior.Enabled = False
        Me.textboxMcAnterior.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxMcAnterior.Location = New System.Drawing.Point(320, 32)
        Me.textboxMcAnterior.Name = "textboxMcAnterior"
        Me.textboxMcAnterior.NumberOfDecimalDigits = 2
        Me.textboxMcAnterior.ResourceKeyForTooltip = Nothing
        Me.textboxMcAnterior.Size = New System.Drawing.Size(70, 24)
        Me.textboxMcAnterior.StoreDecimalNumber = True
        Me.textboxMcAnterior.TabIndex = 220
        Me.textboxMcAnterior.Text = "0,00"
        '
        'LabelMcAnterior
        '
        Me.LabelMcAnterior.AllowChangeColor = False
        Me.LabelMcAnterior.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.LabelMcAnterior.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMcAnterior.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMcAnterior.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMcAnterior.Location = New System.Drawing.Point(264, 32)
        Me.LabelMcAnterior.Multiline = True
        Me.LabelMcAnterior.Name = "LabelMcAnterior"
        Me.LabelMcAnterior.ReadOnly = True
        Me.LabelMcAnterior.ResourceKeyForTooltip = Nothing
        Me.LabelMcAnterior.Size = New System.Drawing.Size(56, 24)
        Me.LabelMcAnterior.TabIndex = 219
        Me.LabelMcAnterior.TabStop = False
        Me.LabelMcAnterior.Text = "Mc Ant.:"
        '
        'textboxMcNegativo
        '
        Me.textboxMcNegativo.AllowChangeColor = False
        Me.textboxMcNegativo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxMcNegativo.DecimalNumber = 0
        Me.textboxMcNegativo.Enabled = False
        Me.textboxMcNegativo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxMcNegativo.Location = New System.Drawing.Point(192, 32)
        Me.textboxMcNegativo.Name = "textboxMcNegativo"
        Me.textboxMcNegativo.NumberOfDecimalDigits = 2
        Me.textboxMcNegativo.ResourceKeyForTooltip = Nothing
        Me.textboxMcNegativo.Size = New System.Drawing.Size(70, 24)
        Me.textboxMcNegativo.StoreDecimalNumber = True
        Me.textboxMcNegativo.TabIndex = 218
        Me.textboxMcNegativo.Text = "0,00"
        '
        'LabelMcNegativo
        '
        Me.LabelMcNegativo.AllowChangeColor = False
        Me.LabelMcNegativo.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.LabelMcNegativo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMcNegativo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMcNegativo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMcNegativo.Location = New System.Drawing.Point(136, 32)
        Me.LabelMcNegativo.Multiline = True
        Me.LabelMcNegativo.Name = "LabelMcNegativo"
        Me.LabelMcNegativo.ReadOnly = True
        Me.LabelMcNegativo.ResourceKeyForTooltip = Nothing
        Me.LabelMcNegativo.Size = New System.Drawing.Size(58, 24)
        Me.LabelMcNegativo.TabIndex = 217
        Me.LabelMcNegativo.TabStop = False
        Me.LabelMcNegativo.Text = "Mc Neg.:"
        '
        'textboxMcPositivo
        '
        Me.textboxMcPositivo.AllowChangeColor = False
        Me.textboxMcPositivo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxMcPositivo.DecimalNumber = 0
        Me.textboxMcPositivo.Enabled = False
        Me.textboxMcPositivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxMcPositivo.Location = New System.Drawing.Point(64, 32)
        Me.textboxMcPositivo.Name = "textboxMcPositivo"
        Me.textboxMcPositivo.NumberOfDecimalDigits = 2
        Me.textboxMcPositivo.ResourceKeyForTooltip = Nothing
        Me.textboxMcPositivo.Size = New System.Drawing.Size(70, 24)
        Me.textboxMcPositivo.StoreDecimalNumber = True
        Me.textboxMcPositivo.TabIndex = 215
        Me.textboxMcPositivo.Text = "0,00"
        '
        'LabelMcPositivo
        '
        Me.LabelMcPositivo.AllowChangeColor = False
        Me.LabelMcPositivo.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.LabelMcPositivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMcPositivo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMcPositivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMcPositivo.Location = New System.Drawing.Point(8, 32)
        Me.LabelMcPositivo.Multiline = True
        Me.LabelMcPositivo.Name = "LabelMcPositivo"
        Me.LabelMcPositivo.ReadOnly = True
        Me.LabelMcPositivo.ResourceKeyForTooltip = Nothing
        Me.LabelMcPositivo.Size = New System.Drawing.Size(56, 24)
        Me.LabelMcPositivo.TabIndex = 213
        Me.LabelMcPositivo.TabStop = False
        Me.LabelMcPositivo.Text = "Mc Pos.:"
        '
        'labelModulo
        '
        Me.labelModulo.AllowChangeColor = False
        Me.labelModulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.labelModulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelModulo.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelModulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelModulo.Location = New System.Drawing.Point(392, 32)
        Me.labelModulo.Multiline = True
        Me.labelModulo.Name = "labelModulo"
        Me.labelModulo.ReadOnly = True
        Me.labelModulo.ResourceKeyForTooltip = Nothing
        Me.labelModulo.Size = New System.Drawing.Size(56, 24)
        Me.labelModulo.TabIndex = 39
        Me.labelModulo.TabStop = False
        Me.labelModulo.Text = "Modulo:"
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(584, 256)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 38)
        Me.panelBotones.TabIndex = 228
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
        Me.buttonCancelar.TabIndex = 37
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(7, 7)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(73, 24)
        Me.buttonGuardar.TabIndex = 36
        Me.buttonGuardar.Text = "Guardar"
        '
        'labelConfirmacion
        '
        Me.labelConfirmacion.AllowChangeColor = False
        Me.labelConfirmacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelConfirmacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfirmacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConfirmacion.Location = New System.Drawing.Point(624, 24)
        Me.labelConfirmacion.Multiline = True
        Me.labelConfirmacion.Name = "labelConfirmacion"
        Me.labelConfirmacion.ReadOnly = True
        Me.labelConfirmacion.ResourceKeyForTooltip = Nothing
        Me.labelConfirmacion.Size = New System.Drawing.Size(136, 24)
        Me.labelConfirmacion.TabIndex = 238
        Me.labelConfirmacion.TabStop = False
        Me.labelConfirmacion.Text = "Cálculo confirmado"
        '
        'pictureConfirmacion
        '
        Me.pictureConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacion.Location = New System.Drawing.Point(592, 24)
        Me.pictureConfirmacion.Name = "pictureConfirmacion"
        Me.pictureConfirmacion.ResourceKeyForTooltip = Nothing
        Me.pictureConfirmacion.Size = New System.Drawing.Size(24, 24)
        Me.pictureConfirmacion.TabIndex = 237
        Me.pictureConfirmacion.TabStop = False
        '
        'GridSuperficiesPlanta
        '
        Me.GridSuperficiesPlanta.AllowDragSelectedCols = True
        Me.GridSuperficiesPlanta.AllowResizeToFit = False
        Me.GridSuperficiesPlanta.AllowSelection = CType(((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridSuperficiesPlanta.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSuperficiesPlanta.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridSuperficiesPlanta.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficiesPlanta.EnableEdit = False
        Me.GridSuperficiesPlanta.ExtendedTextColumns = Nothing
        Me.GridSuperficiesPlanta.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridSuperficiesPlanta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSuperficiesPlanta.Location = New System.Drawing.Point(12, 24)
        Me.GridSuperficiesPlanta.Name = "GridSuperficiesPlanta"
        Me.GridSuperficiesPlanta.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficiesPlanta.ResourceKeyForTooltip = Nothing
        Me.GridSuperficiesPlanta.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridSuperficiesPlanta.ShowHandCursor = False
        Me.GridSuperficiesPlanta.ShowPopUpForText = False
        Me.GridSuperficiesPlanta.Size = New System.Drawing.Size(760, 172)
        Me.GridSuperficiesPlanta.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridSuperficiesPlanta.TabIndex = 0
        GridStyleInfo9.Font.Bold = False
        GridStyleInfo9.Font.Facename = "Tahoma"
        GridStyleInfo9.Font.Italic = False
        GridStyleInfo9.Font.Size = 8.0!
        GridStyleInfo9.Font.Strikeout = False
        GridStyleInfo9.Font.Underline = False
        Me.GridSuperficiesPlanta.TableStyle = GridStyleInfo9
        Me.GridSuperficiesPlanta.ThemesEnabled = True
        Me.GridSuperficiesPlanta.Visible = False
        '
        'GridSuperficies
        '
        Me.GridSuperficies.AllowDragSelectedCols = True
        Me.GridSuperficies.AllowResizeToFit = False
        Me.GridSuperficies.AllowSelection = CType(((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridSuperficies.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSuperficies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridSuperficies.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficies.ExtendedTextColumns = Nothing
        Me.GridSuperficies.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridSuperficies.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSuperficies.Location = New System.Drawing.Point(12, 24)
        Me.GridSuperficies.Name = "GridSuperficies"
        Me.GridSuperficies.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficies.ResourceKeyForTooltip = Nothing
        Me.GridSuperficies.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridSuperficies.ShowHandCursor = False
        Me.GridSuperficies.ShowPopUpForText = False
        Me.GridSuperficies.Size = New System.Drawing.Size(760, 172)
        Me.GridSuperficies.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridSuperficies.TabIndex = 0
        GridStyleInfo13.Font.Bold = False
        GridStyleInfo13.Font.Facename = "Tahoma"
        GridStyleInfo13.Font.Italic = False
        GridStyleInfo13.Font.Size = 8.0!
        GridStyleInfo13.Font.Strikeout = False
        GridStyleInfo13.Font.Underline = False
        Me.GridSuperficies.TableStyle = GridStyleInfo13
        Me.GridSuperficies.ThemesEnabled = True
        '
        'textBoxMcNeg
        '
        Me.textBoxMcNeg.AllowChangeColor = False
        Me.textBoxMcNeg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.textBoxMcNeg.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxMcNeg.DecimalNumber = 0
        Me.textBoxMcNeg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxMcNeg.Location = New System.Drawing.Point(610, 208)
        Me.textBoxMcNeg.Name = "textBoxMcNeg"
        Me.textBoxMcNeg.NumberOfDecimalDigits = 2
        Me.textBoxMcNeg.ReadOnly = True
        Me.textBoxMcNeg.ResourceKeyForTooltip = Nothing
        Me.textBoxMcNeg.Size = New System.Drawing.Size(70, 24)
        Me.textBoxMcNeg.StoreDecimalNumber = True
        Me.textBoxMcNeg.TabIndex = 63
        Me.textBoxMcNeg.Text = ""
        '
        'textBoxSuperficie
        '
        Me.textBoxSuperficie.AllowChangeColor = False
        Me.textBoxSuperficie.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.textBoxSuperficie.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxSuperficie.DecimalNumber = 0
        Me.textBoxSuperficie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxSuperficie.Location = New System.Drawing.Point(354, 208)
        Me.textBoxSuperficie.Name = "textBoxSuperficie"
        Me.textBoxSuperficie.NumberOfDecimalDigits = 2
        Me.textBoxSuperficie.ReadOnly = True
        Me.textBoxSuperficie.ResourceKeyForTooltip = Nothing
        Me.textBoxSuperficie.Size = New System.Drawing.Size(72, 24)
        Me.textBoxSuperficie.StoreDecimalNumber = True
        Me.textBoxSuperficie.TabIndex = 59
        Me.textBoxSuperficie.Text = ""
        '
        'textboxMcPos
        '
        Me.textboxMcPos.AllowChangeColor = False
        Me.textboxMcPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.textboxMcPos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxMcPos.DecimalNumber = 0
        Me.textboxMcPos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxMcPos.Location = New System.Drawing.Point(482, 208)
        Me.textboxMcPos.Name = "textboxMcPos"
        Me.textboxMcPos.NumberOfDecimalDigits = 2
        Me.textboxMcPos.ReadOnly = True
        Me.textboxMcPos.ResourceKeyForTooltip = Nothing
        Me.textboxMcPos.Size = New System.Drawing.Size(70, 24)
        Me.textboxMcPos.StoreDecimalNumber = True
        Me.textboxMcPos.TabIndex = 61
        Me.textboxMcPos.Text = ""
        '
        'LabelMcPos
        '
        Me.LabelMcPos.AllowChangeColor = False
        Me.LabelMcPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LabelMcPos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelMcPos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMcPos.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMcPos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMcPos.Location = New System.Drawing.Point(426, 208)
        Me.LabelMcPos.Multiline = True
        Me.LabelMcPos.Name = "LabelMcPos"
        Me.LabelMcPos.ReadOnly = True
        Me.LabelMcPos.ResourceKeyForTooltip = Nothing
        Me.LabelMcPos.Size = New System.Drawing.Size(58, 24)
        Me.LabelMcPos.TabIndex = 60
        Me.LabelMcPos.TabStop = False
        Me.LabelMcPos.Text = "Mc Pos.:"
        '
        'textboxNumeroViviendas
        '
        Me.textboxNumeroViviendas.AllowChangeColor = False
        Me.textboxNumeroViviendas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.textboxNumeroViviendas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumeroViviendas.DecimalNumber = 0.0R
        Me.textboxNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroViviendas.Location = New System.Drawing.Point(162, 208)
        Me.textboxNumeroViviendas.Name = "textboxNumeroViviendas"
        Me.textboxNumeroViviendas.NumberOfDecimalDigits = 0
        Me.textboxNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroViviendas.Size = New System.Drawing.Size(40, 24)
        Me.textboxNumeroViviendas.StoreDecimalNumber = True
        Me.textboxNumeroViviendas.TabIndex = 7
        Me.textboxNumeroViviendas.Text = ""
        '
        'labelPem
        '
        Me.labelPem.AllowChangeColor = False
        Me.labelPem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.labelPem.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelPem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPem.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPem.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPem.Location = New System.Drawing.Point(10, 208)
        Me.labelPem.Multiline = True
        Me.labelPem.Name = "labelPem"
        Me.labelPem.ReadOnly = True
        Me.labelPem.ResourceKeyForTooltip = Nothing
        Me.labelPem.Size = New System.Drawing.Size(36, 16)
        Me.labelPem.TabIndex = 37
        Me.labelPem.TabStop = False
        Me.labelPem.Text = "PEM:"
        '
        'labelNumeroViviendasAfectadas
        '
        Me.labelNumeroViviendasAfectadas.AllowChangeColor = False
        Me.labelNumeroViviendasAfectadas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.labelNumeroViviendasAfectadas.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelNumeroViviendasAfectadas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelNumeroViviendasAfectadas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumeroViviendasAfectadas.Location = New System.Drawing.Point(202, 208)
        Me.labelNumeroViviendasAfectadas.Multiline = True
        Me.labelNumeroViviendasAfectadas.Name = "labelNumeroViviendasAfectadas"
        Me.labelNumeroViviendasAfectadas.ReadOnly = True
        Me.labelNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.labelNumeroViviendasAfectadas.Size = New System.Drawing.Size(76, 24)
        Me.labelNumeroViviendasAfectadas.TabIndex = 36
        Me.labelNumeroViviendasAfectadas.TabStop = False
        Me.labelNumeroViviendasAfectadas.Text = "Incremento:"
        '
        'TextBoxPem
        '
        Me.TextBoxPem.AllowChangeColor = False
        Me.TextBoxPem.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.TextBoxPem.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxPem.DecimalNumber = 0
        Me.TextBoxPem.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxPem.Location = New System.Drawing.Point(42, 208)
        Me.TextBoxPem.Name = "TextBoxPem"
        Me.TextBoxPem.NumberOfDecimalDigits = 2
        Me.TextBoxPem.ResourceKeyForTooltip = Nothing
        Me.TextBoxPem.Size = New System.Drawing.Size(85, 24)
        Me.TextBoxPem.StoreDecimalNumber = True
        Me.TextBoxPem.TabIndex = 6
        Me.TextBoxPem.Text = ""
        '
        'textboxNumeroViviendasAfectadas
        '
        Me.textboxNumeroViviendasAfectadas.AllowChangeColor = False
        Me.textboxNumeroViviendasAfectadas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.textboxNumeroViviendasAfectadas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumeroViviendasAfectadas.DecimalNumber = 0
        Me.textboxNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroViviendasAfectadas.Location = New System.Drawing.Point(278, 208)
        Me.textboxNumeroViviendasAfectadas.Name = "textboxNumeroViviendasAfectadas"
        Me.textboxNumeroViviendasAfectadas.NumberOfDecimalDigits = 0
        Me.textboxNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroViviendasAfectadas.Size = New System.Drawing.Size(38, 24)
        Me.textboxNumeroViviendasAfectadas.StoreDecimalNumber = True
        Me.textboxNumeroViviendasAfectadas.TabIndex = 8
        Me.textboxNumeroViviendasAfectadas.Text = ""
        '
        'LabelNumeroViviendas
        '
        Me.LabelNumeroViviendas.AllowChangeColor = False
        Me.LabelNumeroViviendas.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LabelNumeroViviendas.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelNumeroViviendas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumeroViviendas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroViviendas.Location = New System.Drawing.Point(130, 208)
        Me.LabelNumeroViviendas.Multiline = True
        Me.LabelNumeroViviendas.Name = "LabelNumeroViviendas"
        Me.LabelNumeroViviendas.ReadOnly = True
        Me.LabelNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroViviendas.Size = New System.Drawing.Size(34, 24)
        Me.LabelNumeroViviendas.TabIndex = 39
        Me.LabelNumeroViviendas.TabStop = False
        Me.LabelNumeroViviendas.Text = "Viv.:"
        '
        'LabelSuperficie
        '
        Me.LabelSuperficie.AllowChangeColor = False
        Me.LabelSuperficie.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LabelSuperficie.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelSuperficie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSuperficie.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSuperficie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelSuperficie.Location = New System.Drawing.Point(318, 208)
        Me.LabelSuperficie.Multiline = True
        Me.LabelSuperficie.Name = "LabelSuperficie"
        Me.LabelSuperficie.ReadOnly = True
        Me.LabelSuperficie.ResourceKeyForTooltip = Nothing
        Me.LabelSuperficie.Size = New System.Drawing.Size(38, 24)
        Me.LabelSuperficie.TabIndex = 53
        Me.LabelSuperficie.TabStop = False
        Me.LabelSuperficie.Text = "Sup.:"
        '
        'LabelMcNeg
        '
        Me.LabelMcNeg.AllowChangeColor = False
        Me.LabelMcNeg.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.LabelMcNeg.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelMcNeg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMcNeg.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMcNeg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMcNeg.Location = New System.Drawing.Point(554, 208)
        Me.LabelMcNeg.Multiline = True
        Me.LabelMcNeg.Name = "LabelMcNeg"
        Me.LabelMcNeg.ReadOnly = True
        Me.LabelMcNeg.ResourceKeyForTooltip = Nothing
        Me.LabelMcNeg.Size = New System.Drawing.Size(58, 24)
        Me.LabelMcNeg.TabIndex = 62
        Me.LabelMcNeg.TabStop = False
        Me.LabelMcNeg.Text = "Mc Neg.:"
        '
        'GroupSuperficies
        '
        Me.GroupSuperficies.AllowChangeColor = False
        Me.GroupSuperficies.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GroupSuperficies.Controls.Add(Me.textBoxSuperficie)
        Me.GroupSuperficies.Controls.Add(Me.textboxNumeroViviendasAfectadas)
        Me.GroupSuperficies.Controls.Add(Me.textboxNumeroViviendas)
        Me.GroupSuperficies.Controls.Add(Me.textBoxMcNeg)
        Me.GroupSuperficies.Controls.Add(Me.TextBoxPem)
        Me.GroupSuperficies.Controls.Add(Me.PanelGuardar)
        Me.GroupSuperficies.Controls.Add(Me.textboxMcPos)
        Me.GroupSuperficies.Controls.Add(Me.LabelMcPos)
        Me.GroupSuperficies.Controls.Add(Me.LabelNumeroViviendas)
        Me.GroupSuperficies.Controls.Add(Me.labelNumeroViviendasAfectadas)
        Me.GroupSuperficies.Controls.Add(Me.LabelMcNeg)
        Me.GroupSuperficies.Controls.Add(Me.labelPem)
        Me.GroupSuperficies.Controls.Add(Me.GridSuperficies)
        Me.GroupSuperficies.Controls.Add(Me.GridSuperficiesPlanta)
        Me.GroupSuperficies.Controls.Add(Me.LabelSuperficie)
        Me.GroupSuperficies.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupSuperficies.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupSuperficies.Location = New System.Drawing.Point(8, 8)
        Me.GroupSuperficies.Name = "GroupSuperficies"
        Me.GroupSuperficies.Size = New System.Drawing.Size(784, 240)
        Me.GroupSuperficies.TabIndex = 239
        Me.GroupSuperficies.TabStop = False
        Me.GroupSuperficies.text = "Superficies a baremar"
        '
        'PanelGuardar
        '
        Me.PanelGuardar.AllowChangeColor = False
        Me.PanelGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.PanelGuardar.BackColor = System.Drawing.Color.Transparent
        Me.PanelGuardar.Controls.Add(Me.ButtonGuardarDatosTecnicos)
        Me.PanelGuardar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelGuardar.Location = New System.Drawing.Point(682, 200)
        Me.PanelGuardar.Name = "PanelGuardar"
        Me.PanelGuardar.Size = New System.Drawing.Size(88, 35)
        Me.PanelGuardar.TabIndex = 229
        '
        'ButtonGuardarDatosTecnicos
        '
        Me.ButtonGuardarDatosTecnicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonGuardarDatosTecnicos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonGuardarDatosTecnicos.Location = New System.Drawing.Point(8, 6)
        Me.ButtonGuardarDatosTecnicos.Name = "ButtonGuardarDatosTecnicos"
        Me.ButtonGuardarDatosTecnicos.ResourceKeyForBgImage = Nothing
        Me.ButtonGuardarDatosTecnicos.ResourceKeyForTooltip = Nothing
        Me.ButtonGuardarDatosTecnicos.Size = New System.Drawing.Size(72, 24)
        Me.ButtonGuardarDatosTecnicos.TabIndex = 9
        Me.ButtonGuardarDatosTecnicos.Text = "Guardar"
        '
        'PanelFinalizar
        '
        Me.PanelFinalizar.AllowChangeColor = False
        Me.PanelFinalizar.BackColor = System.Drawing.Color.Transparent
        Me.PanelFinalizar.Controls.Add(Me.buttonFinalizar)
        Me.PanelFinalizar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelFinalizar.Location = New System.Drawing.Point(664, 600)
        Me.PanelFinalizar.Name = "PanelFinalizar"
        Me.PanelFinalizar.Size = New System.Drawing.Size(96, 38)
        Me.PanelFinalizar.TabIndex = 241
        '
        'buttonFinalizar
        '
        Me.buttonFinalizar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonFinalizar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonFinalizar.Location = New System.Drawing.Point(8, 7)
        Me.buttonFinalizar.Name = "buttonFinalizar"
        Me.buttonFinalizar.ResourceKeyForBgImage = Nothing
        Me.buttonFinalizar.ResourceKeyForTooltip = Nothing
        Me.buttonFinalizar.Size = New System.Drawing.Size(80, 24)
        Me.buttonFinalizar.TabIndex = 38
        Me.buttonFinalizar.Text = "Finalizar"
        '
        'WinDataGrid1
        '
        Me.WinDataGrid1.AllowDragSelectedCols = True
        Me.WinDataGrid1.AllowResizeToFit = False
        Me.WinDataGrid1.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.WinDataGrid1.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGrid1.ExtendedTextColumns = Nothing
        Me.WinDataGrid1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGrid1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGrid1.Location = New System.Drawing.Point(16, 24)
        Me.WinDataGrid1.Name = "WinDataGrid1"
        Me.WinDataGrid1.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGrid1.ResourceKeyForTooltip = Nothing
        Me.WinDataGrid1.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.WinDataGrid1.ShowHandCursor = False
        Me.WinDataGrid1.ShowPopUpForText = False
        Me.WinDataGrid1.Size = New System.Drawing.Size(200, 24)
        Me.WinDataGrid1.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGrid1.TabIndex = 6
        GridStyleInfo18.Font.Bold = False
        GridStyleInfo18.Font.Facename = "Tahoma"
        GridStyleInfo18.Font.Italic = False
        GridStyleInfo18.Font.Size = 8.0!
        GridStyleInfo18.Font.Strikeout = False
        GridStyleInfo18.Font.Underline = False
        Me.WinDataGrid1.TableStyle = GridStyleInfo18
        Me.WinDataGrid1.ThemesEnabled = True
        '
        'WinGroupBox2
        '
        Me.WinGroupBox2.AllowChangeColor = False
        Me.WinGroupBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinGroupBox2.Controls.Add(Me.WinDataGrid1)
        Me.WinGroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBox2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupBox2.Location = New System.Drawing.Point(16, 600)
        Me.WinGroupBox2.Name = "WinGroupBox2"
        Me.WinGroupBox2.Size = New System.Drawing.Size(240, 48)
        Me.WinGroupBox2.TabIndex = 12
        Me.WinGroupBox2.TabStop = False
        Me.WinGroupBox2.Tag = "Borrar esta group box,solo está para probar"
        Me.WinGroupBox2.text = "intermedia"
        Me.WinGroupBox2.Visible = False
        '
        'groupboxBaremacion
        '
        Me.groupboxBaremacion.AllowChangeColor = False
        Me.groupboxBaremacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupboxBaremacion.Controls.Add(Me.comboTipoBaremacion)
        Me.groupboxBaremacion.Controls.Add(Me.labelConfirmacion)
        Me.groupboxBaremacion.Controls.Add(Me.labelTipoBaremacion)
        Me.groupboxBaremacion.Controls.Add(Me.panelBotones)
        Me.groupboxBaremacion.Controls.Add(Me.CheckBoxBasico)
        Me.groupboxBaremacion.Controls.Add(Me.pictureConfirmacion)
        Me.groupboxBaremacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxBaremacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxBaremacion.Location = New System.Drawing.Point(8, 256)
        Me.groupboxBaremacion.Name = "groupboxBaremacion"
        Me.groupboxBaremacion.Size = New System.Drawing.Size(784, 336)
        Me.groupboxBaremacion.TabIndex = 240
        Me.groupboxBaremacion.TabStop = False
        Me.groupboxBaremacion.Tag = ""
        Me.groupboxBaremacion.text = "Baremación"
        '
        'CheckBoxBasico
        '
        Me.CheckBoxBasico.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxBasico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxBasico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxBasico.Location = New System.Drawing.Point(368, 24)
        Me.CheckBoxBasico.Name = "CheckBoxBasico"
        Me.CheckBoxBasico.ResourceKeyForTooltip = Nothing
        Me.CheckBoxBasico.Size = New System.Drawing.Size(216, 24)
        Me.CheckBoxBasico.TabIndex = 242
        Me.CheckBoxBasico.Text = "Básico non presentado a Visado"
        Me.CheckBoxBasico.Visible = False
        '
        'FormDatosTecnicosEdificacion
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(832, 670)
        Me.Controls.Add(Me.PanelFinalizar)
        Me.Controls.Add(Me.GroupSuperficies)
        Me.Controls.Add(Me.WinGroupBox2)
        Me.Controls.Add(Me.groupfases)
        Me.Controls.Add(Me.groupPresupuestos)
        Me.Controls.Add(Me.groupHonorarios)
        Me.Controls.Add(Me.GroupMcModulo)
        Me.Controls.Add(Me.groupCoeficientes)
        Me.Controls.Add(Me.groupboxBaremacion)
        Me.Name = "FormDatosTecnicosEdificacion"
        Me.Text = "FormDatosTecnicosEdificacion"
        Me.Controls.SetChildIndex(Me.groupboxBaremacion, 0)
        Me.Controls.SetChildIndex(Me.groupCoeficientes, 0)
        Me.Controls.SetChildIndex(Me.GroupMcModulo, 0)
        Me.Controls.SetChildIndex(Me.groupHonorarios, 0)
        Me.Controls.SetChildIndex(Me.groupPresupuestos, 0)
        Me.Controls.SetChildIndex(Me.groupfases, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBox2, 0)
        Me.Controls.SetChildIndex(Me.GroupSuperficies, 0)
        Me.Controls.SetChildIndex(Me.PanelFinalizar, 0)
        Me.groupfases.ResumeLayout(False)
        CType(Me.GridFases, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupPresupuestos.ResumeLayout(False)
        Me.groupHonorarios.ResumeLayout(False)
        Me.groupCoeficientes.ResumeLayout(False)
        Me.GroupMcModulo.ResumeLayout(False)
        Me.panelBotones.ResumeLayout(False)
        CType(Me.GridSuperficiesPlanta, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupSuperficies.ResumeLayout(False)
        Me.PanelGuardar.ResumeLayout(False)
        Me.PanelFinalizar.ResumeLayout(False)
        CType(Me.WinDataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinGroupBox2.ResumeLayout(False)
        Me.groupboxBaremacion.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
