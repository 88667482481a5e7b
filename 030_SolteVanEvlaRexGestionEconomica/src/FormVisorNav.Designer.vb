Partial Class FormVisorNav

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents textboxExpediente As Gui.Forms.WinTextBox
    Friend WithEvents textboxDocumento As Gui.Forms.WinTextBox
    Friend WithEvents textboxColegiado As Gui.Forms.WinTextBox
    Friend WithEvents textboxEncargante As Gui.Forms.WinTextBox
    Friend WithEvents labelExp As Gui.Forms.WinLabel
    Friend WithEvents LabelCol As Gui.Forms.WinLabel
    Friend WithEvents LabelNif As Gui.Forms.WinLabel
    Friend WithEvents groupRegistrados As Gui.Forms.WinGroupBox
    Friend WithEvents CheckBoxSoloMin As Gui.Forms.WinCheckBox
    Friend WithEvents checkBoxSoloAport As Gui.Forms.WinCheckBox
    Friend WithEvents labelCopias As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxImprimiralregistrar As Gui.Forms.WinCheckBox
    Friend WithEvents comboFormaPago As Gui.Forms.WinComboBox
    Friend WithEvents labelImporte As Gui.Forms.WinLabel
    Friend WithEvents dtPickerFecha As Gui.Forms.WinDateTimePicker
    Friend WithEvents gridConceptos As Gui.Forms.WinDataGrid
    Friend WithEvents groupPendiente As Gui.Forms.WinGroupBox
    Friend WithEvents labelCuenta As Gui.Forms.WinLabel
    Friend WithEvents labelFechaFactura As Gui.Forms.WinLabel
    Friend WithEvents textBoxImporteTotal As Gui.Forms.WinTextBox
    Friend WithEvents labelEstadoRegistro As Gui.Forms.WinLabel
    Friend WithEvents gridHistorico As Gui.Forms.WinDataGrid
    Friend WithEvents gridFacturas As Gui.Forms.WinDataGrid
    Friend WithEvents textboxSegReg As Gui.Forms.WinTextBox
    Friend WithEvents groupboxTestCobro As Gui.Forms.WinGroupBox
    Friend WithEvents textboxseg As Gui.Forms.WinTextBox
    Friend WithEvents TextBoxInfo As Gui.Forms.WinTextBox
    Friend WithEvents textBoxTop As Gui.Forms.WinTextBox
    Friend WithEvents buttonCobrar As Gui.Forms.WinButton
    Friend WithEvents textboxCopias As Gui.Forms.WinNumericUpDown
    Friend WithEvents lblFacturado As Gui.Forms.WinLabel
    Friend WithEvents lblAceptado As Gui.Forms.WinLabel
    Friend WithEvents lblRetirado As Gui.Forms.WinLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.textboxExpediente = New Gui.Forms.WinTextBox
        Me.textboxDocumento = New Gui.Forms.WinTextBox
        Me.textboxColegiado = New Gui.Forms.WinTextBox
        Me.textboxEncargante = New Gui.Forms.WinTextBox
        Me.labelExp = New Gui.Forms.WinLabel
        Me.LabelCol = New Gui.Forms.WinLabel
        Me.LabelNif = New Gui.Forms.WinLabel
        Me.groupRegistrados = New Gui.Forms.WinGroupBox
        Me.gridFacturas = New Gui.Forms.WinDataGrid
        Me.gridHistorico = New Gui.Forms.WinDataGrid
        Me.CheckBoxSoloMin = New Gui.Forms.WinCheckBox
        Me.checkBoxSoloAport = New Gui.Forms.WinCheckBox
        Me.labelEstadoRegistro = New Gui.Forms.WinLabel
        Me.labelCopias = New Gui.Forms.WinLabel
        Me.CheckBoxImprimiralregistrar = New Gui.Forms.WinCheckBox
        Me.labelCuenta = New Gui.Forms.WinLabel
        Me.comboFormaPago = New Gui.Forms.WinComboBox
        Me.labelImporte = New Gui.Forms.WinLabel
        Me.textBoxImporteTotal = New Gui.Forms.WinTextBox
        Me.labelFechaFactura = New Gui.Forms.WinLabel
        Me.dtPickerFecha = New Gui.Forms.WinDateTimePicker
        Me.gridConceptos = New Gui.Forms.WinDataGrid
        Me.groupPendiente = New Gui.Forms.WinGroupBox
        Me.textboxCopias = New Gui.Forms.WinNumericUpDown
        Me.textboxSegReg = New Gui.Forms.WinTextBox
        Me.groupboxTestCobro = New Gui.Forms.WinGroupBox
        Me.textboxseg = New Gui.Forms.WinTextBox
        Me.TextBoxInfo = New Gui.Forms.WinTextBox
        Me.textBoxTop = New Gui.Forms.WinTextBox
        Me.buttonCobrar = New Gui.Forms.WinButton
        Me.lblFacturado = New Gui.Forms.WinLabel
        Me.lblRetirado = New Gui.Forms.WinLabel
        Me.lblAceptado = New Gui.Forms.WinLabel
        Me.groupRegistrados.SuspendLayout()
        CType(Me.gridFacturas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridHistorico, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridConceptos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupPendiente.SuspendLayout()
        CType(Me.textboxCopias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupboxTestCobro.SuspendLayout()
        Me.SuspendLayout()
        '
        'textboxExpediente
        '
        Me.textboxExpediente.AllowChangeColor = False
        Me.textboxExpediente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxExpediente.DecimalNumber = 0
        Me.textboxExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxExpediente.Location = New System.Drawing.Point(56, 8)
        Me.textboxExpediente.MaxLength = 8
        Me.textboxExpediente.Name = "textboxExpediente"
        Me.textboxExpediente.NumberOfDecimalDigits = 2
        Me.textboxExpediente.ResourceKeyForTooltip = Nothing
        Me.textboxExpediente.Size = New System.Drawing.Size(72, 24)
        Me.textboxExpediente.StoreDecimalNumber = False
        Me.textboxExpediente.TabIndex = 18
        Me.textboxExpediente.Text = ""
        '
        'textboxDocumento
        '
        Me.textboxDocumento.AllowChangeColor = False
        Me.textboxDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxDocumento.DecimalNumber = 0
        Me.textboxDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxDocumento.Location = New System.Drawing.Point(128, 8)
        Me.textboxDocumento.MaxLength = 3
        Me.textboxDocumento.Name = "textboxDocumento"
        Me.textboxDocumento.NumberOfDecimalDigits = 2
        Me.textboxDocumento.ResourceKeyForTooltip = Nothing
        Me.textboxDocumento.Size = New System.Drawing.Size(32, 24)
        Me.textboxDocumento.StoreDecimalNumber = False
        Me.textboxDocumento.TabIndex = 19
        Me.textboxDocumento.Text = ""
        '
        'textboxColegiado
        '
        Me.textboxColegiado.AllowChangeColor = False
        Me.textboxColegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxColegiado.DecimalNumber = 0
        Me.textboxColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegiado.Location = New System.Drawing.Point(200, 8)
        Me.textboxColegiado.MaxLength = 5
        Me.textboxColegiado.Name = "textboxColegiado"
        Me.textboxColegiado.NumberOfDecimalDigits = 2
        Me.textboxColegiado.ResourceKeyForTooltip = Nothing
        Me.textboxColegiado.Size = New System.Drawing.Size(56, 24)
        Me.textboxColegiado.StoreDecimalNumber = False
        Me.textboxColegiado.TabIndex = 20
        Me.textboxColegiado.Text = ""
        '
        'textboxEncargante
        '
        Me.textboxEncargante.AllowChangeColor = False
        Me.textboxEncargante.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxEncargante.DecimalNumber = 0
        Me.textboxEncargante.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEncargante.Location = New System.Drawing.Point(296, 8)
        Me.textboxEncargante.MaxLength = 15
        Me.textboxEncargante.Name = "textboxEncargante"
        Me.textboxEncargante.NumberOfDecimalDigits = 2
        Me.textboxEncargante.ResourceKeyForTooltip = Nothing
        Me.textboxEncargante.Size = New System.Drawing.Size(80, 24)
        Me.textboxEncargante.StoreDecimalNumber = False
        Me.textboxEncargante.TabIndex = 23
        Me.textboxEncargante.Text = ""
        '
        'labelExp
        '
        Me.labelExp.AllowChangeColor = False
        Me.labelExp.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelExp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExp.Location = New System.Drawing.Point(16, 8)
        Me.labelExp.Multiline = True
        Me.labelExp.Name = "labelExp"
        Me.labelExp.ReadOnly = True
        Me.labelExp.ResourceKeyForTooltip = Nothing
        Me.labelExp.Size = New System.Drawing.Size(40, 24)
        Me.labelExp.TabIndex = 273
        Me.labelExp.TabStop = False
        Me.labelExp.Text = "Doc."
        '
        'LabelCol
        '
        Me.LabelCol.AllowChangeColor = False
        Me.LabelCol.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelCol.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelCol.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelCol.Location = New System.Drawing.Point(168, 8)
        Me.LabelCol.Multiline = True
        Me.LabelCol.Name = "LabelCol"
        Me.LabelCol.ReadOnly = True
        Me.LabelCol.ResourceKeyForTooltip = Nothing
        Me.LabelCol.Size = New System.Drawing.Size(32, 24)
        Me.LabelCol.TabIndex = 275
        Me.LabelCol.TabStop = False
        Me.LabelCol.Text = "Col."
        '
        'LabelNif
        '
        Me.LabelNif.AllowChangeColor = False
        Me.LabelNif.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelNif.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelNif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNif.Location = New System.Drawing.Point(264, 8)
        Me.LabelNif.Multiline = True
        Me.LabelNif.Name = "LabelNif"
        Me.LabelNif.ReadOnly = True
        Me.LabelNif.ResourceKeyForTooltip = Nothing
        Me.LabelNif.Size = New System.Drawing.Size(32, 24)
        Me.LabelNif.TabIndex = 276
        Me.LabelNif.TabStop = False
        Me.LabelNif.Text = "Nif"
        '
        'groupRegistrados
        '
        Me.groupRegistrados.AllowChangeColor = False
        Me.groupRegistrados.Controls.Add(Me.gridFacturas)
        Me.groupRegistrados.Controls.Add(Me.gridHistorico)
        Me.groupRegistrados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupRegistrados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupRegistrados.Location = New System.Drawing.Point(8, 328)
        Me.groupRegistrados.Name = "groupRegistrados"
        Me.groupRegistrados.Size = New System.Drawing.Size(808, 280)
        Me.groupRegistrados.TabIndex = 285
        Me.groupRegistrados.TabStop = False
        Me.groupRegistrados.Text = "Cobros registrados"
        '
        'gridFacturas
        '
        Me.gridFacturas.AllowDragSelectedCols = True
        Me.gridFacturas.AllowResizeToFit = False
        Me.gridFacturas.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridFacturas.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridFacturas.ExtendedTextColumns = Nothing
        Me.gridFacturas.Font = CType(New System.Drawing.Font("Tahoma", 8.0!), System.Drawing.Font)
        Me.gridFacturas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridFacturas.Location = New System.Drawing.Point(16, 152)
        Me.gridFacturas.Name = "gridFacturas"
        Me.gridFacturas.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridFacturas.ResourceKeyForTooltip = Nothing
        Me.gridFacturas.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridFacturas.ShowHandCursor = False
        Me.gridFacturas.ShowPopUpForText = False
        Me.gridFacturas.Size = New System.Drawing.Size(776, 120)
        Me.gridFacturas.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridFacturas.TabIndex = 286
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.gridFacturas.TableStyle = GridStyleInfo1
        Me.gridFacturas.ThemesEnabled = True
        '
        'gridHistorico
        '
        Me.gridHistorico.AllowDragSelectedCols = True
        Me.gridHistorico.AllowResizeToFit = False
        Me.gridHistorico.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridHistorico.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorico.ExtendedTextColumns = Nothing
        Me.gridHistorico.Font = CType(New System.Drawing.Font("Tahoma", 8.0!), System.Drawing.Font)
        Me.gridHistorico.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridHistorico.Location = New System.Drawing.Point(16, 24)
        Me.gridHistorico.Name = "gridHistorico"
        Me.gridHistorico.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorico.ResourceKeyForTooltip = Nothing
        Me.gridHistorico.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridHistorico.ShowHandCursor = False
        Me.gridHistorico.ShowPopUpForText = False
        Me.gridHistorico.Size = New System.Drawing.Size(776, 120)
        Me.gridHistorico.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridHistorico.TabIndex = 285
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.gridHistorico.TableStyle = GridStyleInfo2
        Me.gridHistorico.ThemesEnabled = True
        '
        'CheckBoxSoloMin
        '
        Me.CheckBoxSoloMin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxSoloMin.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxSoloMin.Location = New System.Drawing.Point(504, 16)
        Me.CheckBoxSoloMin.Name = "CheckBoxSoloMin"
        Me.CheckBoxSoloMin.ResourceKeyForTooltip = Nothing
        Me.CheckBoxSoloMin.Size = New System.Drawing.Size(96, 16)
        Me.CheckBoxSoloMin.TabIndex = 287
        Me.CheckBoxSoloMin.Text = "Solo minutas"
        '
        'checkBoxSoloAport
        '
        Me.checkBoxSoloAport.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxSoloAport.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxSoloAport.Location = New System.Drawing.Point(384, 16)
        Me.checkBoxSoloAport.Name = "checkBoxSoloAport"
        Me.checkBoxSoloAport.ResourceKeyForTooltip = Nothing
        Me.checkBoxSoloAport.Size = New System.Drawing.Size(112, 16)
        Me.checkBoxSoloAport.TabIndex = 288
        Me.checkBoxSoloAport.Text = "Solo cost. tram."
        '
        'labelEstadoRegistro
        '
        Me.labelEstadoRegistro.AllowChangeColor = False
        Me.labelEstadoRegistro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEstadoRegistro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstadoRegistro.Font = New System.Drawing.Font("Tahoma", 11.0!, System.Drawing.FontStyle.Bold)
        Me.labelEstadoRegistro.ForeColor = System.Drawing.Color.Red
        Me.labelEstadoRegistro.Location = New System.Drawing.Point(624, 8)
        Me.labelEstadoRegistro.Multiline = True
        Me.labelEstadoRegistro.Name = "labelEstadoRegistro"
        Me.labelEstadoRegistro.ReadOnly = True
        Me.labelEstadoRegistro.ResourceKeyForTooltip = Nothing
        Me.labelEstadoRegistro.Size = New System.Drawing.Size(152, 24)
        Me.labelEstadoRegistro.TabIndex = 289
        Me.labelEstadoRegistro.TabStop = False
        Me.labelEstadoRegistro.Text = "Registrando ..."
        Me.labelEstadoRegistro.Visible = False
        '
        'labelCopias
        '
        Me.labelCopias.AllowChangeColor = False
        Me.labelCopias.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelCopias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCopias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCopias.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCopias.Location = New System.Drawing.Point(152, 248)
        Me.labelCopias.Multiline = True
        Me.labelCopias.Name = "labelCopias"
        Me.labelCopias.ReadOnly = True
        Me.labelCopias.ResourceKeyForTooltip = Nothing
        Me.labelCopias.Size = New System.Drawing.Size(48, 24)
        Me.labelCopias.TabIndex = 301
        Me.labelCopias.TabStop = False
        Me.labelCopias.Text = "Copias"
        '
        'CheckBoxImprimiralregistrar
        '
        Me.CheckBoxImprimiralregistrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxImprimiralregistrar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxImprimiralregistrar.Location = New System.Drawing.Point(8, 248)
        Me.CheckBoxImprimiralregistrar.Name = "CheckBoxImprimiralregistrar"
        Me.CheckBoxImprimiralregistrar.ResourceKeyForTooltip = Nothing
        Me.CheckBoxImprimiralregistrar.Size = New System.Drawing.Size(136, 16)
        Me.CheckBoxImprimiralregistrar.TabIndex = 299
        Me.CheckBoxImprimiralregistrar.Text = "Imprimir al registrar"
        '
        'labelCuenta
        '
        Me.labelCuenta.AllowChangeColor = False
        Me.labelCuenta.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelCuenta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCuenta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCuenta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCuenta.Location = New System.Drawing.Point(392, 248)
        Me.labelCuenta.Multiline = True
        Me.labelCuenta.Name = "labelCuenta"
        Me.labelCuenta.ReadOnly = True
        Me.labelCuenta.ResourceKeyForTooltip = Nothing
        Me.labelCuenta.Size = New System.Drawing.Size(48, 24)
        Me.labelCuenta.TabIndex = 298
        Me.labelCuenta.TabStop = False
        Me.labelCuenta.Text = "Canal"
        '
        'comboFormaPago
        '
        Me.comboFormaPago.AllowChangeColor = False
        Me.comboFormaPago.AutoComplete = True
        Me.comboFormaPago.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.comboFormaPago.DisplayMember = Nothing
        Me.comboFormaPago.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFormaPago.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboFormaPago.Location = New System.Drawing.Point(440, 248)
        Me.comboFormaPago.Name = "comboFormaPago"
        Me.comboFormaPago.ResourceKeyForTooltip = Nothing
        Me.comboFormaPago.Size = New System.Drawing.Size(216, 24)
        Me.comboFormaPago.TabIndex = 297
        Me.comboFormaPago.ValueMember = Nothing
        '
        'labelImporte
        '
        Me.labelImporte.AllowChangeColor = False
        Me.labelImporte.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelImporte.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelImporte.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelImporte.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelImporte.Location = New System.Drawing.Point(664, 248)
        Me.labelImporte.Multiline = True
        Me.labelImporte.Name = "labelImporte"
        Me.labelImporte.ReadOnly = True
        Me.labelImporte.ResourceKeyForTooltip = Nothing
        Me.labelImporte.Size = New System.Drawing.Size(56, 24)
        Me.labelImporte.TabIndex = 294
        Me.labelImporte.TabStop = False
        Me.labelImporte.Text = "Importe"
        '
        'textBoxImporteTotal
        '
        Me.textBoxImporteTotal.AllowChangeColor = False
        Me.textBoxImporteTotal.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textBoxImporteTotal.DecimalNumber = 0
        Me.textBoxImporteTotal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxImporteTotal.Location = New System.Drawing.Point(720, 248)
        Me.textBoxImporteTotal.Name = "textBoxImporteTotal"
        Me.textBoxImporteTotal.NumberOfDecimalDigits = 2
        Me.textBoxImporteTotal.ResourceKeyForTooltip = Nothing
        Me.textBoxImporteTotal.Size = New System.Drawing.Size(80, 24)
        Me.textBoxImporteTotal.StoreDecimalNumber = True
        Me.textBoxImporteTotal.TabIndex = 293
        Me.textBoxImporteTotal.Text = "0,00"
        '
        'labelFechaFactura
        '
        Me.labelFechaFactura.AllowChangeColor = False
        Me.labelFechaFactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaFactura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFactura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaFactura.Location = New System.Drawing.Point(248, 248)
        Me.labelFechaFactura.Multiline = True
        Me.labelFechaFactura.Name = "labelFechaFactura"
        Me.labelFechaFactura.ReadOnly = True
        Me.labelFechaFactura.ResourceKeyForTooltip = Nothing
        Me.labelFechaFactura.Size = New System.Drawing.Size(40, 24)
        Me.labelFechaFactura.TabIndex = 296
        Me.labelFechaFactura.TabStop = False
        Me.labelFechaFactura.Text = "Fecha"
        '
        'dtPickerFecha
        '
        Me.dtPickerFecha.AllowChangeColor = False
        Me.dtPickerFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtPickerFecha.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtPickerFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFecha.Location = New System.Drawing.Point(288, 248)
        Me.dtPickerFecha.Name = "dtPickerFecha"
        Me.dtPickerFecha.Size = New System.Drawing.Size(96, 24)
        Me.dtPickerFecha.TabIndex = 295
        '
        'gridConceptos
        '
        Me.gridConceptos.AllowDragSelectedCols = True
        Me.gridConceptos.AllowResizeToFit = False
        Me.gridConceptos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridConceptos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridConceptos.ExtendedTextColumns = Nothing
        Me.gridConceptos.Font = CType(New System.Drawing.Font("Tahoma", 8.0!), System.Drawing.Font)
        Me.gridConceptos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridConceptos.Location = New System.Drawing.Point(16, 24)
        Me.gridConceptos.Name = "gridConceptos"
        Me.gridConceptos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridConceptos.ResourceKeyForTooltip = Nothing
        Me.gridConceptos.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridConceptos.ShowHandCursor = False
        Me.gridConceptos.ShowPopUpForText = False
        Me.gridConceptos.Size = New System.Drawing.Size(776, 208)
        Me.gridConceptos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridConceptos.TabIndex = 292
        GridStyleInfo3.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo3.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo3.Font.Bold = False
        GridStyleInfo3.Font.Facename = "Tahoma"
        GridStyleInfo3.Font.Italic = False
        GridStyleInfo3.Font.Size = 8.0!
        GridStyleInfo3.Font.Strikeout = False
        GridStyleInfo3.Font.Underline = False
        Me.gridConceptos.TableStyle = GridStyleInfo3
        Me.gridConceptos.ThemesEnabled = True
        '
        'groupPendiente
        '
        Me.groupPendiente.AllowChangeColor = False
        Me.groupPendiente.Controls.Add(Me.textboxCopias)
        Me.groupPendiente.Controls.Add(Me.gridConceptos)
        Me.groupPendiente.Controls.Add(Me.labelCopias)
        Me.groupPendiente.Controls.Add(Me.CheckBoxImprimiralregistrar)
        Me.groupPendiente.Controls.Add(Me.labelCuenta)
        Me.groupPendiente.Controls.Add(Me.comboFormaPago)
        Me.groupPendiente.Controls.Add(Me.labelImporte)
        Me.groupPendiente.Controls.Add(Me.textBoxImporteTotal)
        Me.groupPendiente.Controls.Add(Me.labelFechaFactura)
        Me.groupPendiente.Controls.Add(Me.dtPickerFecha)
        Me.groupPendiente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupPendiente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupPendiente.Location = New System.Drawing.Point(8, 40)
        Me.groupPendiente.Name = "groupPendiente"
        Me.groupPendiente.Size = New System.Drawing.Size(808, 280)
        Me.groupPendiente.TabIndex = 302
        Me.groupPendiente.TabStop = False
        Me.groupPendiente.Text = "Cobros pendientes"
        '
        'textboxCopias
        '
        Me.textboxCopias.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.textboxCopias.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textboxCopias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCopias.Location = New System.Drawing.Point(200, 248)
        Me.textboxCopias.Name = "textboxCopias"
        Me.textboxCopias.ResourceKeyForTooltip = Nothing
        Me.textboxCopias.Size = New System.Drawing.Size(40, 24)
        Me.textboxCopias.TabIndex = 302
        Me.textboxCopias.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'textboxSegReg
        '
        Me.textboxSegReg.AllowChangeColor = False
        Me.textboxSegReg.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxSegReg.DecimalNumber = 0
        Me.textboxSegReg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxSegReg.Location = New System.Drawing.Point(776, 8)
        Me.textboxSegReg.MaxLength = 2
        Me.textboxSegReg.Name = "textboxSegReg"
        Me.textboxSegReg.NumberOfDecimalDigits = 0
        Me.textboxSegReg.ResourceKeyForTooltip = Nothing
        Me.textboxSegReg.Size = New System.Drawing.Size(40, 24)
        Me.textboxSegReg.StoreDecimalNumber = True
        Me.textboxSegReg.TabIndex = 307
        Me.textboxSegReg.Text = ""
        '
        'groupboxTestCobro
        '
        Me.groupboxTestCobro.AllowChangeColor = False
        Me.groupboxTestCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupboxTestCobro.Controls.Add(Me.textboxseg)
        Me.groupboxTestCobro.Controls.Add(Me.TextBoxInfo)
        Me.groupboxTestCobro.Controls.Add(Me.textBoxTop)
        Me.groupboxTestCobro.Controls.Add(Me.buttonCobrar)
        Me.groupboxTestCobro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxTestCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxTestCobro.Location = New System.Drawing.Point(8, 640)
        Me.groupboxTestCobro.Name = "groupboxTestCobro"
        Me.groupboxTestCobro.Size = New System.Drawing.Size(808, 64)
        Me.groupboxTestCobro.TabIndex = 308
        Me.groupboxTestCobro.TabStop = False
        Me.groupboxTestCobro.Text = "Test Cobro"
        '
        'textboxseg
        '
        Me.textboxseg.AllowChangeColor = False
        Me.textboxseg.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxseg.DecimalNumber = 0
        Me.textboxseg.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxseg.Location = New System.Drawing.Point(744, 20)
        Me.textboxseg.MaxLength = 2
        Me.textboxseg.Name = "textboxseg"
        Me.textboxseg.NumberOfDecimalDigits = 0
        Me.textboxseg.ResourceKeyForTooltip = Nothing
        Me.textboxseg.Size = New System.Drawing.Size(56, 24)
        Me.textboxseg.StoreDecimalNumber = True
        Me.textboxseg.TabIndex = 310
        Me.textboxseg.Text = ""
        '
        'TextBoxInfo
        '
        Me.TextBoxInfo.AllowChangeColor = False
        Me.TextBoxInfo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxInfo.DecimalNumber = 0
        Me.TextBoxInfo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxInfo.Location = New System.Drawing.Point(176, 20)
        Me.TextBoxInfo.MaxLength = 2
        Me.TextBoxInfo.Name = "TextBoxInfo"
        Me.TextBoxInfo.NumberOfDecimalDigits = 0
        Me.TextBoxInfo.ResourceKeyForTooltip = Nothing
        Me.TextBoxInfo.Size = New System.Drawing.Size(568, 24)
        Me.TextBoxInfo.StoreDecimalNumber = True
        Me.TextBoxInfo.TabIndex = 309
        Me.TextBoxInfo.Text = ""
        '
        'textBoxTop
        '
        Me.textBoxTop.AllowChangeColor = False
        Me.textBoxTop.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textBoxTop.DecimalNumber = 0
        Me.textBoxTop.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxTop.Location = New System.Drawing.Point(120, 20)
        Me.textBoxTop.MaxLength = 4
        Me.textBoxTop.Name = "textBoxTop"
        Me.textBoxTop.NumberOfDecimalDigits = 0
        Me.textBoxTop.ResourceKeyForTooltip = Nothing
        Me.textBoxTop.Size = New System.Drawing.Size(48, 24)
        Me.textBoxTop.StoreDecimalNumber = True
        Me.textBoxTop.TabIndex = 308
        Me.textBoxTop.Text = "10"
        '
        'buttonCobrar
        '
        Me.buttonCobrar.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.buttonCobrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCobrar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCobrar.Location = New System.Drawing.Point(8, 20)
        Me.buttonCobrar.Name = "buttonCobrar"
        Me.buttonCobrar.ResourceKeyForBgImage = Nothing
        Me.buttonCobrar.ResourceKeyForTooltip = Nothing
        Me.buttonCobrar.Size = New System.Drawing.Size(96, 24)
        Me.buttonCobrar.TabIndex = 307
        Me.buttonCobrar.Text = "Registrar"
        '
        'lblFacturado
        '
        Me.lblFacturado.AllowChangeColor = False
        Me.lblFacturado.BackColor = System.Drawing.SystemColors.Control
        Me.lblFacturado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblFacturado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblFacturado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblFacturado.Location = New System.Drawing.Point(8, 616)
        Me.lblFacturado.Multiline = True
        Me.lblFacturado.Name = "lblFacturado"
        Me.lblFacturado.ReadOnly = True
        Me.lblFacturado.ResourceKeyForTooltip = Nothing
        Me.lblFacturado.Size = New System.Drawing.Size(100, 16)
        Me.lblFacturado.TabIndex = 311
        Me.lblFacturado.TabStop = False
        Me.lblFacturado.Text = ""
        '
        'lblRetirado
        '
        Me.lblRetirado.AllowChangeColor = False
        Me.lblRetirado.BackColor = System.Drawing.SystemColors.Control
        Me.lblRetirado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblRetirado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblRetirado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblRetirado.Location = New System.Drawing.Point(232, 616)
        Me.lblRetirado.Multiline = True
        Me.lblRetirado.Name = "lblRetirado"
        Me.lblRetirado.ReadOnly = True
        Me.lblRetirado.ResourceKeyForTooltip = Nothing
        Me.lblRetirado.Size = New System.Drawing.Size(100, 16)
        Me.lblRetirado.TabIndex = 310
        Me.lblRetirado.TabStop = False
        Me.lblRetirado.Text = ""
        '
        'lblAceptado
        '
        Me.lblAceptado.AllowChangeColor = False
        Me.lblAceptado.BackColor = System.Drawing.SystemColors.Control
        Me.lblAceptado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblAceptado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.lblAceptado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblAceptado.Location = New System.Drawing.Point(120, 616)
        Me.lblAceptado.Multiline = True
        Me.lblAceptado.Name = "lblAceptado"
        Me.lblAceptado.ReadOnly = True
        Me.lblAceptado.ResourceKeyForTooltip = Nothing
        Me.lblAceptado.Size = New System.Drawing.Size(100, 16)
        Me.lblAceptado.TabIndex = 309
        Me.lblAceptado.TabStop = False
        Me.lblAceptado.Text = ""
        '
        'FormVisorNav
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(872, 746)
        Me.Controls.Add(Me.lblFacturado)
        Me.Controls.Add(Me.lblRetirado)
        Me.Controls.Add(Me.lblAceptado)
        Me.Controls.Add(Me.groupboxTestCobro)
        Me.Controls.Add(Me.textboxSegReg)
        Me.Controls.Add(Me.groupPendiente)
        Me.Controls.Add(Me.labelEstadoRegistro)
        Me.Controls.Add(Me.checkBoxSoloAport)
        Me.Controls.Add(Me.CheckBoxSoloMin)
        Me.Controls.Add(Me.groupRegistrados)
        Me.Controls.Add(Me.LabelNif)
        Me.Controls.Add(Me.LabelCol)
        Me.Controls.Add(Me.labelExp)
        Me.Controls.Add(Me.textboxEncargante)
        Me.Controls.Add(Me.textboxExpediente)
        Me.Controls.Add(Me.textboxDocumento)
        Me.Controls.Add(Me.textboxColegiado)
        Me.Name = "FormVisorNav"
        Me.Controls.SetChildIndex(Me.textboxColegiado, 0)
        Me.Controls.SetChildIndex(Me.textboxDocumento, 0)
        Me.Controls.SetChildIndex(Me.textboxExpediente, 0)
        Me.Controls.SetChildIndex(Me.textboxEncargante, 0)
        Me.Controls.SetChildIndex(Me.labelExp, 0)
        Me.Controls.SetChildIndex(Me.LabelCol, 0)
        Me.Controls.SetChildIndex(Me.LabelNif, 0)
        Me.Controls.SetChildIndex(Me.groupRegistrados, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxSoloMin, 0)
        Me.Controls.SetChildIndex(Me.checkBoxSoloAport, 0)
        Me.Controls.SetChildIndex(Me.labelEstadoRegistro, 0)
        Me.Controls.SetChildIndex(Me.groupPendiente, 0)
        Me.Controls.SetChildIndex(Me.textboxSegReg, 0)
        Me.Controls.SetChildIndex(Me.groupboxTestCobro, 0)
        Me.Controls.SetChildIndex(Me.lblAceptado, 0)
        Me.Controls.SetChildIndex(Me.lblRetirado, 0)
        Me.Controls.SetChildIndex(Me.lblFacturado, 0)
        Me.groupRegistrados.ResumeLayout(False)
        CType(Me.gridFacturas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridHistorico, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridConceptos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupPendiente.ResumeLayout(False)
        CType(Me.textboxCopias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupboxTestCobro.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
