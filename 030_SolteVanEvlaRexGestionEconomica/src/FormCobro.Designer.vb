Imports Gui.Forms

Partial Class FormCobro
    Inherits Gui.Forms.WinForm

    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents textboxEntidad As Gui.Forms.WinTextBox
    Friend WithEvents GridLineasCobro As Gui.Forms.WinDataGrid
    Friend WithEvents TextBoxImporteCobro As Gui.Forms.WinTextBox
    Friend WithEvents GridResumenes As Gui.Forms.WinDataGrid
    Friend WithEvents textBoxImporteTotal As Gui.Forms.WinTextBox
    Friend WithEvents textboxPendiente As Gui.Forms.WinTextBox
    Friend WithEvents labelImportePendiente As Gui.Forms.WinLabel
    Friend WithEvents labelImporteCobro As Gui.Forms.WinLabel
    Friend WithEvents LabelImporteResumenesSeleccionados As Gui.Forms.WinLabel
    Friend WithEvents labelNombre As Gui.Forms.WinLabel
    Friend WithEvents textboxNombre As Gui.Forms.WinTextBox
    Friend WithEvents labelImporteAnticipos As Gui.Forms.WinLabel
    Friend WithEvents textboxImporteAnticipos As Gui.Forms.WinTextBox
    Friend WithEvents PrintPreviewDialogResumenes As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents dtPickerFechaFactura As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaFactura As Gui.Forms.WinLabel
    Friend WithEvents WinLabelLineasCobro As Gui.Forms.WinLabel
    Friend WithEvents LabelLiq As Gui.Forms.WinLabel
    Friend WithEvents textboxLiq As Gui.Forms.WinTextBox
    Friend WithEvents gridDomiciliaciones As Gui.Forms.WinDataGrid
    Friend WithEvents dtFechaFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents dtFechaInicial As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents groupboxDomiciliaciones As Gui.Forms.WinGroupBox
    Friend WithEvents groupboxResumenesPendientes As Gui.Forms.WinGroupBox
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormCobro))
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.textboxEntidad = New Gui.Forms.WinTextBox
        Me.groupboxDomiciliaciones = New Gui.Forms.WinGroupBox
        Me.LabelLiq = New Gui.Forms.WinLabel
        Me.textboxLiq = New Gui.Forms.WinTextBox
        Me.dtFechaFinal = New Gui.Forms.WinDateTimePicker
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.dtFechaInicial = New Gui.Forms.WinDateTimePicker
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.gridDomiciliaciones = New Gui.Forms.WinDataGrid
        Me.labelImportePendiente = New Gui.Forms.WinLabel
        Me.textboxPendiente = New Gui.Forms.WinTextBox
        Me.labelImporteCobro = New Gui.Forms.WinLabel
        Me.TextBoxImporteCobro = New Gui.Forms.WinTextBox
        Me.GridLineasCobro = New Gui.Forms.WinDataGrid
        Me.LabelFechaFactura = New Gui.Forms.WinLabel
        Me.dtPickerFechaFactura = New Gui.Forms.WinDateTimePicker
        Me.groupboxResumenesPendientes = New Gui.Forms.WinGroupBox
        Me.WinLabelLineasCobro = New Gui.Forms.WinLabel
        Me.textboxImporteAnticipos = New Gui.Forms.WinTextBox
        Me.LabelImporteResumenesSeleccionados = New Gui.Forms.WinLabel
        Me.textBoxImporteTotal = New Gui.Forms.WinTextBox
        Me.GridResumenes = New Gui.Forms.WinDataGrid
        Me.labelImporteAnticipos = New Gui.Forms.WinLabel
        Me.labelNombre = New Gui.Forms.WinLabel
        Me.textboxNombre = New Gui.Forms.WinTextBox
        Me.PrintPreviewDialogResumenes = New System.Windows.Forms.PrintPreviewDialog
        Me.groupboxDomiciliaciones.SuspendLayout()
        CType(Me.gridDomiciliaciones, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridLineasCobro, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupboxResumenesPendientes.SuspendLayout()
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelEntidad
        '
        Me.labelEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEntidad.Location = New System.Drawing.Point(16, 8)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(112, 24)
        Me.labelEntidad.TabIndex = 252
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "Colegiado:"
        '
        'textboxEntidad
        '
        Me.textboxEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxEntidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxEntidad.DecimalNumber = 0.0!
        Me.textboxEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEntidad.Location = New System.Drawing.Point(128, 8)
        Me.textboxEntidad.Name = "textboxEntidad"
        Me.textboxEntidad.NumberOfDecimalDigits = 2
        Me.textboxEntidad.ResourceKeyForTooltip = Nothing
        Me.textboxEntidad.Size = New System.Drawing.Size(80, 24)
        Me.textboxEntidad.StoreDecimalNumber = False
        Me.textboxEntidad.TabIndex = 251
        Me.textboxEntidad.Text = ""
        '
        'groupboxDomiciliaciones
        '
        Me.groupboxDomiciliaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupboxDomiciliaciones.Controls.Add(Me.LabelLiq)
        Me.groupboxDomiciliaciones.Controls.Add(Me.textboxLiq)
        Me.groupboxDomiciliaciones.Controls.Add(Me.dtFechaFinal)
        Me.groupboxDomiciliaciones.Controls.Add(Me.LabelFechaFinal)
        Me.groupboxDomiciliaciones.Controls.Add(Me.dtFechaInicial)
        Me.groupboxDomiciliaciones.Controls.Add(Me.LabelFechaInicial)
        Me.groupboxDomiciliaciones.Controls.Add(Me.gridDomiciliaciones)
        Me.groupboxDomiciliaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxDomiciliaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxDomiciliaciones.Location = New System.Drawing.Point(16, 400)
        Me.groupboxDomiciliaciones.Name = "groupboxDomiciliaciones"
        Me.groupboxDomiciliaciones.Size = New System.Drawing.Size(736, 216)
        Me.groupboxDomiciliaciones.TabIndex = 264
        Me.groupboxDomiciliaciones.TabStop = False
        Me.groupboxDomiciliaciones.text = "Domiciliaciones Realizadas"
        '
        'LabelLiq
        '
        Me.LabelLiq.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelLiq.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelLiq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelLiq.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelLiq.Location = New System.Drawing.Point(16, 24)
        Me.LabelLiq.Multiline = True
        Me.LabelLiq.Name = "LabelLiq"
        Me.LabelLiq.ReadOnly = True
        Me.LabelLiq.ResourceKeyForTooltip = Nothing
        Me.LabelLiq.Size = New System.Drawing.Size(72, 24)
        Me.LabelLiq.TabIndex = 292
        Me.LabelLiq.TabStop = False
        Me.LabelLiq.Text = "Liquidación"
        '
        'textboxLiq
        '
        Me.textboxLiq.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxLiq.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxLiq.DecimalNumber = 0.0!
        Me.textboxLiq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxLiq.Location = New System.Drawing.Point(88, 24)
        Me.textboxLiq.MaxLength = 10
        Me.textboxLiq.Name = "textboxLiq"
        Me.textboxLiq.NumberOfDecimalDigits = 2
        Me.textboxLiq.ResourceKeyForTooltip = Nothing
        Me.textboxLiq.Size = New System.Drawing.Size(96, 24)
        Me.textboxLiq.StoreDecimalNumber = False
        Me.textboxLiq.TabIndex = 291
        Me.textboxLiq.Text = ""
        '
        'dtFechaFinal
        '
        Me.dtFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtFechaFinal.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaFinal.Location = New System.Drawing.Point(448, 24)
        Me.dtFechaFinal.Name = "dtFechaFinal"
        Me.dtFechaFinal.Size = New System.Drawing.Size(96, 24)
        Me.dtFechaFinal.TabIndex = 289
        Me.dtFechaFinal.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(376, 24)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(72, 24)
        Me.LabelFechaFinal.TabIndex = 288
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "Fecha"
        '
        'dtFechaInicial
        '
        Me.dtFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtFechaInicial.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaInicial.Location = New System.Drawing.Point(264, 24)
        Me.dtFechaInicial.Name = "dtFechaInicial"
        Me.dtFechaInicial.Size = New System.Drawing.Size(96, 24)
        Me.dtFechaInicial.TabIndex = 287
        Me.dtFechaInicial.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(200, 24)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(64, 24)
        Me.LabelFechaInicial.TabIndex = 286
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "Fecha"
        '
        'gridDomiciliaciones
        '
        Me.gridDomiciliaciones.AllowDragSelectedCols = True
        Me.gridDomiciliaciones.AllowResizeToFit = False
        Me.gridDomiciliaciones.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridDomiciliaciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridDomiciliaciones.ExtendedTextColumns = Nothing
        Me.gridDomiciliaciones.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridDomiciliaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridDomiciliaciones.Location = New System.Drawing.Point(16, 56)
        Me.gridDomiciliaciones.Name = "gridDomiciliaciones"
        Me.gridDomiciliaciones.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridDomiciliaciones.ResourceKeyForTooltip = Nothing
        Me.gridDomiciliaciones.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridDomiciliaciones.ShowHandCursor = False
        Me.gridDomiciliaciones.ShowPopUpForText = False
        Me.gridDomiciliaciones.Size = New System.Drawing.Size(704, 144)
        Me.gridDomiciliaciones.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.gridDomiciliaciones.TabIndex = 285
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.gridDomiciliaciones.TableStyle = GridStyleInfo1
        Me.gridDomiciliaciones.ThemesEnabled = True
        '
        'labelImportePendiente
        '
        Me.labelImportePendiente.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelImportePendiente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelImportePendiente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelImportePendiente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelImportePendiente.Location = New System.Drawing.Point(464, 296)
        Me.labelImportePendiente.Multiline = True
        Me.labelImportePendiente.Name = "labelImportePendiente"
        Me.labelImportePendiente.ReadOnly = True
        Me.labelImportePendiente.ResourceKeyForTooltip = Nothing
        Me.labelImportePendiente.Size = New System.Drawing.Size(120, 24)
        Me.labelImportePendiente.TabIndex = 274
        Me.labelImportePendiente.TabStop = False
        Me.labelImportePendiente.Text = "Importe pendiente:"
        '
        'textboxPendiente
        '
        Me.textboxPendiente.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxPendiente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxPendiente.DecimalNumber = 0.0!
        Me.textboxPendiente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxPendiente.Location = New System.Drawing.Point(584, 296)
        Me.textboxPendiente.Name = "textboxPendiente"
        Me.textboxPendiente.NumberOfDecimalDigits = 2
        Me.textboxPendiente.ReadOnly = True
        Me.textboxPendiente.ResourceKeyForTooltip = Nothing
        Me.textboxPendiente.Size = New System.Drawing.Size(96, 24)
        Me.textboxPendiente.StoreDecimalNumber = True
        Me.textboxPendiente.TabIndex = 273
        Me.textboxPendiente.Text = ""
        '
        'labelImporteCobro
        '
        Me.labelImporteCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelImporteCobro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelImporteCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelImporteCobro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelImporteCobro.Location = New System.Drawing.Point(488, 256)
        Me.labelImporteCobro.Multiline = True
        Me.labelImporteCobro.Name = "labelImporteCobro"
        Me.labelImporteCobro.ReadOnly = True
        Me.labelImporteCobro.ResourceKeyForTooltip = Nothing
        Me.labelImporteCobro.Size = New System.Drawing.Size(96, 24)
        Me.labelImporteCobro.TabIndex = 272
        Me.labelImporteCobro.TabStop = False
        Me.labelImporteCobro.Text = "Importe cobro"
        '
        'TextBoxImporteCobro
        '
        Me.TextBoxImporteCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TextBoxImporteCobro.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxImporteCobro.DecimalNumber = 0.0!
        Me.TextBoxImporteCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxImporteCobro.Location = New System.Drawing.Point(584, 256)
        Me.TextBoxImporteCobro.Name = "TextBoxImporteCobro"
        Me.TextBoxImporteCobro.NumberOfDecimalDigits = 2
        Me.TextBoxImporteCobro.ReadOnly = True
        Me.TextBoxImporteCobro.ResourceKeyForTooltip = Nothing
        Me.TextBoxImporteCobro.Size = New System.Drawing.Size(96, 24)
        Me.TextBoxImporteCobro.StoreDecimalNumber = True
        Me.TextBoxImporteCobro.TabIndex = 271
        Me.TextBoxImporteCobro.Text = ""
        '
        'GridLineasCobro
        '
        Me.GridLineasCobro.AllowDragSelectedCols = True
        Me.GridLineasCobro.AllowResizeToFit = False
        Me.GridLineasCobro.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridLineasCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridLineasCobro.ExtendedTextColumns = Nothing
        Me.GridLineasCobro.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridLineasCobro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridLineasCobro.Location = New System.Drawing.Point(16, 256)
        Me.GridLineasCobro.Name = "GridLineasCobro"
        Me.GridLineasCobro.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridLineasCobro.ResourceKeyForTooltip = Nothing
        Me.GridLineasCobro.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridLineasCobro.ShowHandCursor = False
        Me.GridLineasCobro.ShowPopUpForText = False
        Me.GridLineasCobro.Size = New System.Drawing.Size(432, 90)
        Me.GridLineasCobro.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridLineasCobro.TabIndex = 267
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.GridLineasCobro.TableStyle = GridStyleInfo2
        Me.GridLineasCobro.ThemesEnabled = True
        '
        'LabelFechaFactura
        '
        Me.LabelFechaFactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelFechaFactura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFactura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFactura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFactura.Location = New System.Drawing.Point(16, 192)
        Me.LabelFechaFactura.Multiline = True
        Me.LabelFechaFactura.Name = "LabelFechaFactura"
        Me.LabelFechaFactura.ReadOnly = True
        Me.LabelFechaFactura.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFactura.Size = New System.Drawing.Size(120, 24)
        Me.LabelFechaFactura.TabIndex = 276
        Me.LabelFechaFactura.TabStop = False
        Me.LabelFechaFactura.Text = "Fecha Factura"
        '
        'dtPickerFechaFactura
        '
        Me.dtPickerFechaFactura.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaFactura.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaFactura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaFactura.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaFactura.Location = New System.Drawing.Point(136, 192)
        Me.dtPickerFechaFactura.Name = "dtPickerFechaFactura"
        Me.dtPickerFechaFactura.Size = New System.Drawing.Size(96, 24)
        Me.dtPickerFechaFactura.TabIndex = 275
        '
        'groupboxResumenesPendientes
        '
        Me.groupboxResumenesPendientes.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupboxResumenesPendientes.Controls.Add(Me.WinLabelLineasCobro)
        Me.groupboxResumenesPendientes.Controls.Add(Me.textboxImporteAnticipos)
        Me.groupboxResumenesPendientes.Controls.Add(Me.LabelImporteResumenesSeleccionados)
        Me.groupboxResumenesPendientes.Controls.Add(Me.textBoxImporteTotal)
        Me.groupboxResumenesPendientes.Controls.Add(Me.GridResumenes)
        Me.groupboxResumenesPendientes.Controls.Add(Me.LabelFechaFactura)
        Me.groupboxResumenesPendientes.Controls.Add(Me.dtPickerFechaFactura)
        Me.groupboxResumenesPendientes.Controls.Add(Me.labelImporteAnticipos)
        Me.groupboxResumenesPendientes.Controls.Add(Me.labelImportePendiente)
        Me.groupboxResumenesPendientes.Controls.Add(Me.TextBoxImporteCobro)
        Me.groupboxResumenesPendientes.Controls.Add(Me.textboxPendiente)
        Me.groupboxResumenesPendientes.Controls.Add(Me.labelImporteCobro)
        Me.groupboxResumenesPendientes.Controls.Add(Me.GridLineasCobro)
        Me.groupboxResumenesPendientes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxResumenesPendientes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxResumenesPendientes.Location = New System.Drawing.Point(16, 32)
        Me.groupboxResumenesPendientes.Name = "groupboxResumenesPendientes"
        Me.groupboxResumenesPendientes.Size = New System.Drawing.Size(736, 360)
        Me.groupboxResumenesPendientes.TabIndex = 265
        Me.groupboxResumenesPendientes.TabStop = False
        Me.groupboxResumenesPendientes.text = "Domiciliaciones pendientes"
        '
        'WinLabelLineasCobro
        '
        Me.WinLabelLineasCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelLineasCobro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelLineasCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelLineasCobro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelLineasCobro.Location = New System.Drawing.Point(16, 232)
        Me.WinLabelLineasCobro.Multiline = True
        Me.WinLabelLineasCobro.Name = "WinLabelLineasCobro"
        Me.WinLabelLineasCobro.ReadOnly = True
        Me.WinLabelLineasCobro.ResourceKeyForTooltip = Nothing
        Me.WinLabelLineasCobro.Size = New System.Drawing.Size(120, 24)
        Me.WinLabelLineasCobro.TabIndex = 277
        Me.WinLabelLineasCobro.TabStop = False
        Me.WinLabelLineasCobro.text = "Lineas del Cobro"
        '
        'textboxImporteAnticipos
        '
        Me.textboxImporteAnticipos.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxImporteAnticipos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxImporteAnticipos.DecimalNumber = 0.0!
        Me.textboxImporteAnticipos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxImporteAnticipos.Location = New System.Drawing.Point(352, 192)
        Me.textboxImporteAnticipos.Name = "textboxImporteAnticipos"
        Me.textboxImporteAnticipos.NumberOfDecimalDigits = 2
        Me.textboxImporteAnticipos.ReadOnly = True
        Me.textboxImporteAnticipos.ResourceKeyForTooltip = Nothing
        Me.textboxImporteAnticipos.Size = New System.Drawing.Size(88, 24)
        Me.textboxImporteAnticipos.StoreDecimalNumber = True
        Me.textboxImporteAnticipos.TabIndex = 265
        Me.textboxImporteAnticipos.Text = ""
        '
        'LabelImporteResumenesSeleccionados
        '
        Me.LabelImporteResumenesSeleccionados.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelImporteResumenesSeleccionados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelImporteResumenesSeleccionados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelImporteResumenesSeleccionados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelImporteResumenesSeleccionados.Location = New System.Drawing.Point(448, 192)
        Me.LabelImporteResumenesSeleccionados.Multiline = True
        Me.LabelImporteResumenesSeleccionados.Name = "LabelImporteResumenesSeleccionados"
        Me.LabelImporteResumenesSeleccionados.ReadOnly = True
        Me.LabelImporteResumenesSeleccionados.ResourceKeyForTooltip = Nothing
        Me.LabelImporteResumenesSeleccionados.Size = New System.Drawing.Size(136, 24)
        Me.LabelImporteResumenesSeleccionados.TabIndex = 261
        Me.LabelImporteResumenesSeleccionados.TabStop = False
        Me.LabelImporteResumenesSeleccionados.Text = "Importe Liquidaciones:"
        '
        'textBoxImporteTotal
        '
        Me.textBoxImporteTotal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBoxImporteTotal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxImporteTotal.DecimalNumber = 0.0!
        Me.textBoxImporteTotal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxImporteTotal.Location = New System.Drawing.Point(584, 192)
        Me.textBoxImporteTotal.Name = "textBoxImporteTotal"
        Me.textBoxImporteTotal.NumberOfDecimalDigits = 2
        Me.textBoxImporteTotal.ReadOnly = True
        Me.textBoxImporteTotal.ResourceKeyForTooltip = Nothing
        Me.textBoxImporteTotal.Size = New System.Drawing.Size(96, 24)
        Me.textBoxImporteTotal.StoreDecimalNumber = True
        Me.textBoxImporteTotal.TabIndex = 260
        Me.textBoxImporteTotal.Text = ""
        '
        'GridResumenes
        '
        Me.GridResumenes.AllowDragSelectedCols = True
        Me.GridResumenes.AllowResizeToFit = False
        Me.GridResumenes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridResumenes.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridResumenes.ExtendedTextColumns = Nothing
        Me.GridResumenes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridResumenes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridResumenes.Location = New System.Drawing.Point(16, 24)
        Me.GridResumenes.Name = "GridResumenes"
        Me.GridResumenes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridResumenes.ResourceKeyForTooltip = Nothing
        Me.GridResumenes.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridResumenes.ShowHandCursor = False
        Me.GridResumenes.ShowPopUpForText = False
        Me.GridResumenes.Size = New System.Drawing.Size(704, 160)
        Me.GridResumenes.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridResumenes.TabIndex = 16
        GridStyleInfo3.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo3.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo3.Font.Bold = False
        GridStyleInfo3.Font.Facename = "Tahoma"
        GridStyleInfo3.Font.Italic = False
        GridStyleInfo3.Font.Size = 8.0!
        GridStyleInfo3.Font.Strikeout = False
        GridStyleInfo3.Font.Underline = False
        Me.GridResumenes.TableStyle = GridStyleInfo3
        Me.GridResumenes.ThemesEnabled = True
        '
        'labelImporteAnticipos
        '
        Me.labelImporteAnticipos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelImporteAnticipos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelImporteAnticipos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelImporteAnticipos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelImporteAnticipos.Location = New System.Drawing.Point(240, 192)
        Me.labelImporteAnticipos.Multiline = True
        Me.labelImporteAnticipos.Name = "labelImporteAnticipos"
        Me.labelImporteAnticipos.ReadOnly = True
        Me.labelImporteAnticipos.ResourceKeyForTooltip = Nothing
        Me.labelImporteAnticipos.Size = New System.Drawing.Size(112, 24)
        Me.labelImporteAnticipos.TabIndex = 263
        Me.labelImporteAnticipos.TabStop = False
        Me.labelImporteAnticipos.Text = "Importe Anticipos:"
        '
        'labelNombre
        '
        Me.labelNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNombre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNombre.Location = New System.Drawing.Point(216, 8)
        Me.labelNombre.Multiline = True
        Me.labelNombre.Name = "labelNombre"
        Me.labelNombre.ReadOnly = True
        Me.labelNombre.ResourceKeyForTooltip = Nothing
        Me.labelNombre.Size = New System.Drawing.Size(64, 24)
        Me.labelNombre.TabIndex = 267
        Me.labelNombre.TabStop = False
        Me.labelNombre.Text = "Nombre:"
        '
        'textboxNombre
        '
        Me.textboxNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxNombre.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNombre.DecimalNumber = 0.0!
        Me.textboxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNombre.Location = New System.Drawing.Point(280, 8)
        Me.textboxNombre.Name = "textboxNombre"
        Me.textboxNombre.NumberOfDecimalDigits = 2
        Me.textboxNombre.ResourceKeyForTooltip = Nothing
        Me.textboxNombre.Size = New System.Drawing.Size(472, 24)
        Me.textboxNombre.StoreDecimalNumber = False
        Me.textboxNombre.TabIndex = 266
        Me.textboxNombre.Text = ""
        '
        'PrintPreviewDialogResumenes
        '
        Me.PrintPreviewDialogResumenes.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogResumenes.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogResumenes.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogResumenes.Enabled = True
        ' The form's .resx is not among the sources: without it the dialog keeps the default icon.
        Try
            Me.PrintPreviewDialogResumenes.Icon = CType(resources.GetObject("PrintPreviewDialogResumenes.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.PrintPreviewDialogResumenes.Location = New System.Drawing.Point(88, 116)
        Me.PrintPreviewDialogResumenes.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialogResumenes.Name = "PrintPreviewDialogResumenes"
        Me.PrintPreviewDialogResumenes.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialogResumenes.Visible = False
        '
        'FormCobro
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(880, 670)
        Me.Controls.Add(Me.labelNombre)
        Me.Controls.Add(Me.textboxNombre)
        Me.Controls.Add(Me.groupboxDomiciliaciones)
        Me.Controls.Add(Me.labelEntidad)
        Me.Controls.Add(Me.textboxEntidad)
        Me.Controls.Add(Me.groupboxResumenesPendientes)
        Me.KeyPreview = True
        Me.Name = "FormCobro"
        Me.Controls.SetChildIndex(Me.groupboxResumenesPendientes, 0)
        Me.Controls.SetChildIndex(Me.textboxEntidad, 0)
        Me.Controls.SetChildIndex(Me.labelEntidad, 0)
        Me.Controls.SetChildIndex(Me.groupboxDomiciliaciones, 0)
        Me.Controls.SetChildIndex(Me.textboxNombre, 0)
        Me.Controls.SetChildIndex(Me.labelNombre, 0)
        Me.groupboxDomiciliaciones.ResumeLayout(False)
        CType(Me.gridDomiciliaciones, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridLineasCobro, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupboxResumenesPendientes.ResumeLayout(False)
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
