Partial Class FormPago
    Inherits Gui.Forms.WinForm

    Friend WithEvents GridResumenes As Gui.Forms.WinDataGrid
    Friend WithEvents groupboxResumenesPendientes As Gui.Forms.WinGroupBox
    Friend WithEvents labelCuentaTalones As Gui.Forms.WinLabel
    Friend WithEvents textboxCuentaTalones As Gui.Forms.WinTextBox
    Friend WithEvents labelCuentaTransferencias As Gui.Forms.WinLabel
    Friend WithEvents LabelFecha As Gui.Forms.WinLabel
    Friend WithEvents groupboxPagos As Gui.Forms.WinGroupBox
    Friend WithEvents textboxCuentaTransferencias As Gui.Forms.WinTextBox
    Friend WithEvents dtFecha As Gui.Forms.WinDateTimePicker
    Friend WithEvents dtFechaPagosRealizadosInicial As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaPagosRealizadosInicial As Gui.Forms.WinLabel
    Friend WithEvents dtFechaPagosRealizadosFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaPagosRealizadosFinal As Gui.Forms.WinLabel
    Friend WithEvents comboCanales As Gui.Forms.WinComboBox
    Friend WithEvents LabelLiq As Gui.Forms.WinLabel
    Friend WithEvents labelCanal As Gui.Forms.WinLabel
    Friend WithEvents textboxLiq As Gui.Forms.WinTextBox
    Friend WithEvents gridPagosRealizados As Gui.Forms.WinDataGrid
    Friend WithEvents textboxNumTalon As Gui.Forms.WinTextBox
    Friend WithEvents LabelNumTalon As Gui.Forms.WinLabel
    Friend WithEvents PrintPreviewDialogTransferencias As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents PrintPreviewDialogResumenes As System.Windows.Forms.PrintPreviewDialog

#Region "Código generado por el Diseñador de Windows Forms "

    Private Sub InitializeComponent()
        Dim StyleInfo27 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim StyleInfo28 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormPago))
        Me.groupboxPagos = New Gui.Forms.WinGroupBox
        Me.labelCanal = New Gui.Forms.WinLabel
        Me.LabelLiq = New Gui.Forms.WinLabel
        Me.textboxLiq = New Gui.Forms.WinTextBox
        Me.comboCanales = New Gui.Forms.WinComboBox
        Me.dtFechaPagosRealizadosFinal = New Gui.Forms.WinDateTimePicker
        Me.LabelFechaPagosRealizadosFinal = New Gui.Forms.WinLabel
        Me.dtFechaPagosRealizadosInicial = New Gui.Forms.WinDateTimePicker
        Me.LabelFechaPagosRealizadosInicial = New Gui.Forms.WinLabel
        Me.gridPagosRealizados = New Gui.Forms.WinDataGrid
        Me.labelCuentaTalones = New Gui.Forms.WinLabel
        Me.textboxCuentaTalones = New Gui.Forms.WinTextBox
        Me.labelCuentaTransferencias = New Gui.Forms.WinLabel
        Me.textboxCuentaTransferencias = New Gui.Forms.WinTextBox
        Me.groupboxResumenesPendientes = New Gui.Forms.WinGroupBox
        Me.LabelNumTalon = New Gui.Forms.WinLabel
        Me.textboxNumTalon = New Gui.Forms.WinTextBox
        Me.dtFecha = New Gui.Forms.WinDateTimePicker
        Me.LabelFecha = New Gui.Forms.WinLabel
        Me.GridResumenes = New Gui.Forms.WinDataGrid
        Me.PrintPreviewDialogResumenes = New System.Windows.Forms.PrintPreviewDialog
        Me.groupboxPagos.SuspendLayout()
        CType(Me.gridPagosRealizados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupboxResumenesPendientes.SuspendLayout()
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupboxPagos
        '
        Me.groupboxPagos.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.groupboxPagos.Controls.Add(Me.labelCanal)
        Me.groupboxPagos.Controls.Add(Me.LabelLiq)
        Me.groupboxPagos.Controls.Add(Me.textboxLiq)
        Me.groupboxPagos.Controls.Add(Me.comboCanales)
        Me.groupboxPagos.Controls.Add(Me.dtFechaPagosRealizadosFinal)
        Me.groupboxPagos.Controls.Add(Me.LabelFechaPagosRealizadosFinal)
        Me.groupboxPagos.Controls.Add(Me.dtFechaPagosRealizadosInicial)
        Me.groupboxPagos.Controls.Add(Me.LabelFechaPagosRealizadosInicial)
        Me.groupboxPagos.Controls.Add(Me.gridPagosRealizados)
        Me.groupboxPagos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxPagos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxPagos.Location = New System.Drawing.Point(16, 248)
        Me.groupboxPagos.Name = "groupboxPagos"
        Me.groupboxPagos.Size = New System.Drawing.Size(760, 312)
        Me.groupboxPagos.TabIndex = 264
        Me.groupboxPagos.TabStop = False
        Me.groupboxPagos.text = "Pagos realizados"
        '
        'labelCanal
        '
        Me.labelCanal.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelCanal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCanal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCanal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelCanal.Location = New System.Drawing.Point(600, 24)
        Me.labelCanal.Multiline = True
        Me.labelCanal.Name = "labelCanal"
        Me.labelCanal.ReadOnly = True
        Me.labelCanal.ResourceKeyForTooltip = Nothing
        Me.labelCanal.Size = New System.Drawing.Size(48, 24)
        Me.labelCanal.TabIndex = 285
        Me.labelCanal.TabStop = False
        Me.labelCanal.Text = "Canal:"
        '
        'LabelLiq
        '
        Me.LabelLiq.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelLiq.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelLiq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelLiq.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelLiq.Location = New System.Drawing.Point(16, 24)
        Me.LabelLiq.Multiline = True
        Me.LabelLiq.Name = "LabelLiq"
        Me.LabelLiq.ReadOnly = True
        Me.LabelLiq.ResourceKeyForTooltip = Nothing
        Me.LabelLiq.Size = New System.Drawing.Size(72, 24)
        Me.LabelLiq.TabIndex = 284
        Me.LabelLiq.TabStop = False
        Me.LabelLiq.Text = "Liq.:"
        '
        'textboxLiq
        '
        Me.textboxLiq.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxLiq.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxLiq.DecimalNumber = 0
        Me.textboxLiq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxLiq.Location = New System.Drawing.Point(88, 24)
        Me.textboxLiq.MaxLength = 10
        Me.textboxLiq.Name = "textboxLiq"
        Me.textboxLiq.NumberOfDecimalDigits = 2
        Me.textboxLiq.ResourceKeyForTooltip = Nothing
        Me.textboxLiq.Size = New System.Drawing.Size(96, 24)
        Me.textboxLiq.StoreDecimalNumber = False
        Me.textboxLiq.TabIndex = 283
        Me.textboxLiq.Text = ""
        '
        'comboCanales
        '
        Me.comboCanales.AutoComplete = True
        Me.comboCanales.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.comboCanales.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboCanales.DisplayMember = Nothing
        Me.comboCanales.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCanales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboCanales.Location = New System.Drawing.Point(648, 24)
        Me.comboCanales.Name = "comboCanales"
        Me.comboCanales.ResourceKeyForTooltip = Nothing
        Me.comboCanales.Size = New System.Drawing.Size(96, 24)
        Me.comboCanales.TabIndex = 282
        Me.comboCanales.ValueMember = Nothing
        '
        'dtFechaPagosRealizadosFinal
        '
        Me.dtFechaPagosRealizadosFinal.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.dtFechaPagosRealizadosFinal.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtFechaPagosRealizadosFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaPagosRealizadosFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaPagosRealizadosFinal.Location = New System.Drawing.Point(496, 24)
        Me.dtFechaPagosRealizadosFinal.Name = "dtFechaPagosRealizadosFinal"
        Me.dtFechaPagosRealizadosFinal.Size = New System.Drawing.Size(96, 24)
        Me.dtFechaPagosRealizadosFinal.TabIndex = 281
        Me.dtFechaPagosRealizadosFinal.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'LabelFechaPagosRealizadosFinal
        '
        Me.LabelFechaPagosRealizadosFinal.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFechaPagosRealizadosFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaPagosRealizadosFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaPagosRealizadosFinal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFechaPagosRealizadosFinal.Location = New System.Drawing.Point(424, 24)
        Me.LabelFechaPagosRealizadosFinal.Multiline = True
        Me.LabelFechaPagosRealizadosFinal.Name = "LabelFechaPagosRealizadosFinal"
        Me.LabelFechaPagosRealizadosFinal.ReadOnly = True
        Me.LabelFechaPagosRealizadosFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaPagosRealizadosFinal.Size = New System.Drawing.Size(72, 24)
        Me.LabelFechaPagosRealizadosFinal.TabIndex = 280
        Me.LabelFechaPagosRealizadosFinal.TabStop = False
        Me.LabelFechaPagosRealizadosFinal.Text = "Fecha"
        '
        'dtFechaPagosRealizadosInicial
        '
        Me.dtFechaPagosRealizadosInicial.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.dtFechaPagosRealizadosInicial.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtFechaPagosRealizadosInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaPagosRealizadosInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaPagosRealizadosInicial.Location = New System.Drawing.Point(312, 24)
        Me.dtFechaPagosRealizadosInicial.Name = "dtFechaPagosRealizadosInicial"
        Me.dtFechaPagosRealizadosInicial.Size = New System.Drawing.Size(96, 24)
        Me.dtFechaPagosRealizadosInicial.TabIndex = 279
        Me.dtFechaPagosRealizadosInicial.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'LabelFechaPagosRealizadosInicial
        '
        Me.LabelFechaPagosRealizadosInicial.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFechaPagosRealizadosInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaPagosRealizadosInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaPagosRealizadosInicial.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFechaPagosRealizadosInicial.Location = New System.Drawing.Point(240, 24)
        Me.LabelFechaPagosRealizadosInicial.Multiline = True
        Me.LabelFechaPagosRealizadosInicial.Name = "LabelFechaPagosRealizadosInicial"
        Me.LabelFechaPagosRealizadosInicial.ReadOnly = True
        Me.LabelFechaPagosRealizadosInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaPagosRealizadosInicial.Size = New System.Drawing.Size(72, 24)
        Me.LabelFechaPagosRealizadosInicial.TabIndex = 278
        Me.LabelFechaPagosRealizadosInicial.TabStop = False
        Me.LabelFechaPagosRealizadosInicial.Text = "Fecha"
        '
        'gridPagosRealizados
        '
        Me.gridPagosRealizados.AllowDragSelectedCols = True
        Me.gridPagosRealizados.AllowResizeToFit = False
        Me.gridPagosRealizados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.gridPagosRealizados.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.gridPagosRealizados.ExtendedTextColumns = Nothing
        Me.gridPagosRealizados.Font = New Font("Tahoma", 8.0!)
        Me.gridPagosRealizados.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.gridPagosRealizados.Location = New System.Drawing.Point(16, 56)
        Me.gridPagosRealizados.Name = "gridPagosRealizados"
        Me.gridPagosRealizados.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.gridPagosRealizados.ResourceKeyForTooltip = Nothing
        Me.gridPagosRealizados.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridPagosRealizados.ShowHandCursor = False
        Me.gridPagosRealizados.ShowPopUpForText = False
        Me.gridPagosRealizados.Size = New System.Drawing.Size(728, 244)
        Me.gridPagosRealizados.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.gridPagosRealizados.TabIndex = 266
        StyleInfo27.CheckBoxOptions.CheckedValue = "1"
        StyleInfo27.CheckBoxOptions.UncheckedValue = "0"
        StyleInfo27.Font.Bold = False
        StyleInfo27.Font.Facename = "Tahoma"
        StyleInfo27.Font.Italic = False
        StyleInfo27.Font.Size = 8.0!
        StyleInfo27.Font.Strikeout = False
        StyleInfo27.Font.Underline = False
        Me.gridPagosRealizados.TableStyle = StyleInfo27
        Me.gridPagosRealizados.ThemesEnabled = True
        '
        'labelCuentaTalones
        '
        Me.labelCuentaTalones.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelCuentaTalones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCuentaTalones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCuentaTalones.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelCuentaTalones.Location = New System.Drawing.Point(416, 192)
        Me.labelCuentaTalones.Multiline = True
        Me.labelCuentaTalones.Name = "labelCuentaTalones"
        Me.labelCuentaTalones.ReadOnly = True
        Me.labelCuentaTalones.ResourceKeyForTooltip = Nothing
        Me.labelCuentaTalones.Size = New System.Drawing.Size(80, 24)
        Me.labelCuentaTalones.TabIndex = 274
        Me.labelCuentaTalones.TabStop = False
        Me.labelCuentaTalones.Text = "C. Talones"
        '
        'textboxCuentaTalones
        '
        Me.textboxCuentaTalones.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.textboxCuentaTalones.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textboxCuentaTalones.DecimalNumber = 0
        Me.textboxCuentaTalones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCuentaTalones.Location = New System.Drawing.Point(496, 192)
        Me.textboxCuentaTalones.MaxLength = 9
        Me.textboxCuentaTalones.Name = "textboxCuentaTalones"
        Me.textboxCuentaTalones.NumberOfDecimalDigits = 2
        Me.textboxCuentaTalones.ResourceKeyForTooltip = Nothing
        Me.textboxCuentaTalones.Size = New System.Drawing.Size(96, 24)
        Me.textboxCuentaTalones.StoreDecimalNumber = False
        Me.textboxCuentaTalones.TabIndex = 273
        Me.textboxCuentaTalones.Text = ""
        '
        'labelCuentaTransferencias
        '
        Me.labelCuentaTransferencias.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelCuentaTransferencias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCuentaTransferencias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCuentaTransferencias.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelCuentaTransferencias.Location = New System.Drawing.Point(200, 192)
        Me.labelCuentaTransferencias.Multiline = True
        Me.labelCuentaTransferencias.Name = "labelCuentaTransferencias"
        Me.labelCuentaTransferencias.ReadOnly = True
        Me.labelCuentaTransferencias.ResourceKeyForTooltip = Nothing
        Me.labelCuentaTransferencias.Size = New System.Drawing.Size(112, 24)
        Me.labelCuentaTransferencias.TabIndex = 272
        Me.labelCuentaTransferencias.TabStop = False
        Me.labelCuentaTransferencias.Text = "C. Transferencias"
        '
        'textboxCuentaTransferencias
        '
        Me.textboxCuentaTransferencias.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.textboxCuentaTransferencias.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.textboxCuentaTransferencias.DecimalNumber = 0
        Me.textboxCuentaTransferencias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCuentaTransferencias.Location = New System.Drawing.Point(312, 192)
        Me.textboxCuentaTransferencias.MaxLength = 9
        Me.textboxCuentaTransferencias.Name = "textboxCuentaTransferencias"
        Me.textboxCuentaTransferencias.NumberOfDecimalDigits = 2
        Me.textboxCuentaTransferencias.ResourceKeyForTooltip = Nothing
        Me.textboxCuentaTransferencias.Size = New System.Drawing.Size(96, 24)
        Me.textboxCuentaTransferencias.StoreDecimalNumber = False
        Me.textboxCuentaTransferencias.TabIndex = 271
        Me.textboxCuentaTransferencias.Text = ""
        '
        'groupboxResumenesPendientes
        '
        Me.groupboxResumenesPendientes.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.groupboxResumenesPendientes.Controls.Add(Me.LabelNumTalon)
        Me.groupboxResumenesPendientes.Controls.Add(Me.textboxNumTalon)
        Me.groupboxResumenesPendientes.Controls.Add(Me.dtFecha)
        Me.groupboxResumenesPendientes.Controls.Add(Me.LabelFecha)
        Me.groupboxResumenesPendientes.Controls.Add(Me.GridResumenes)
        Me.groupboxResumenesPendientes.Controls.Add(Me.labelCuentaTransferencias)
        Me.groupboxResumenesPendientes.Controls.Add(Me.textboxCuentaTransferencias)
        Me.groupboxResumenesPendientes.Controls.Add(Me.labelCuentaTalones)
        Me.groupboxResumenesPendientes.Controls.Add(Me.textboxCuentaTalones)
        Me.groupboxResumenesPendientes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxResumenesPendientes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxResumenesPendientes.Location = New System.Drawing.Point(16, 16)
        Me.groupboxResumenesPendientes.Name = "groupboxResumenesPendientes"
        Me.groupboxResumenesPendientes.Size = New System.Drawing.Size(760, 224)
        Me.groupboxResumenesPendientes.TabIndex = 265
        Me.groupboxResumenesPendientes.TabStop = False
        Me.groupboxResumenesPendientes.text = "Pagos Pendientes"
        '
        'LabelNumTalon
        '
        Me.LabelNumTalon.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelNumTalon.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumTalon.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelNumTalon.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelNumTalon.Location = New System.Drawing.Point(600, 192)
        Me.LabelNumTalon.Multiline = True
        Me.LabelNumTalon.Name = "LabelNumTalon"
        Me.LabelNumTalon.ReadOnly = True
        Me.LabelNumTalon.ResourceKeyForTooltip = Nothing
        Me.LabelNumTalon.Size = New System.Drawing.Size(104, 24)
        Me.LabelNumTalon.TabIndex = 279
        Me.LabelNumTalon.TabStop = False
        Me.LabelNumTalon.Text = "Nº último Talón"
        '
        'textboxNumTalon
        '
        Me.textboxNumTalon.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxNumTalon.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumTalon.DecimalNumber = 0
        Me.textboxNumTalon.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumTalon.Location = New System.Drawing.Point(704, 192)
        Me.textboxNumTalon.MaxLength = 10
        Me.textboxNumTalon.Name = "textboxNumTalon"
        Me.textboxNumTalon.NumberOfDecimalDigits = 0
        Me.textboxNumTalon.ResourceKeyForTooltip = Nothing
        Me.textboxNumTalon.Size = New System.Drawing.Size(40, 24)
        Me.textboxNumTalon.StoreDecimalNumber = True
        Me.textboxNumTalon.TabIndex = 278
        Me.textboxNumTalon.Text = "0"
        '
        'dtFecha
        '
        Me.dtFecha.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.dtFecha.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFecha.Location = New System.Drawing.Point(88, 192)
        Me.dtFecha.Name = "dtFecha"
        Me.dtFecha.Size = New System.Drawing.Size(96, 24)
        Me.dtFecha.TabIndex = 277
        Me.dtFecha.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'LabelFecha
        '
        Me.LabelFecha.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFecha.Location = New System.Drawing.Point(16, 192)
        Me.LabelFecha.Multiline = True
        Me.LabelFecha.Name = "LabelFecha"
        Me.LabelFecha.ReadOnly = True
        Me.LabelFecha.ResourceKeyForTooltip = Nothing
        Me.LabelFecha.Size = New System.Drawing.Size(64, 24)
        Me.LabelFecha.TabIndex = 276
        Me.LabelFecha.TabStop = False
        Me.LabelFecha.Text = "Fecha"
        '
        'GridResumenes
        '
        Me.GridResumenes.AllowDragSelectedCols = True
        Me.GridResumenes.AllowResizeToFit = False
        Me.GridResumenes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.GridResumenes.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridResumenes.ExtendedTextColumns = Nothing
        Me.GridResumenes.Font = New Font("Tahoma", 8.0!)
        Me.GridResumenes.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.GridResumenes.Location = New System.Drawing.Point(16, 24)
        Me.GridResumenes.Name = "GridResumenes"
        Me.GridResumenes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridResumenes.ResourceKeyForTooltip = Nothing
        Me.GridResumenes.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridResumenes.ShowHandCursor = False
        Me.GridResumenes.ShowPopUpForText = False
        Me.GridResumenes.Size = New System.Drawing.Size(728, 152)
        Me.GridResumenes.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridResumenes.TabIndex = 16
        StyleInfo28.CheckBoxOptions.CheckedValue = "1"
        StyleInfo28.CheckBoxOptions.UncheckedValue = "0"
        StyleInfo28.Font.Bold = False
        StyleInfo28.Font.Facename = "Tahoma"
        StyleInfo28.Font.Italic = False
        StyleInfo28.Font.Size = 8.0!
        StyleInfo28.Font.Strikeout = False
        StyleInfo28.Font.Underline = False
        Me.GridResumenes.TableStyle = StyleInfo28
        Me.GridResumenes.ThemesEnabled = True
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
        Me.PrintPreviewDialogResumenes.Location = New System.Drawing.Point(110, 145)
        Me.PrintPreviewDialogResumenes.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialogResumenes.Name = "PrintPreviewDialogResumenes"
        Me.PrintPreviewDialogResumenes.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialogResumenes.Visible = False
        '
        'FormPago
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(872, 582)
        Me.Controls.Add(Me.groupboxPagos)
        Me.Controls.Add(Me.groupboxResumenesPendientes)
        Me.Name = "FormPago"
        Me.Controls.SetChildIndex(Me.groupboxResumenesPendientes, 0)
        Me.Controls.SetChildIndex(Me.groupboxPagos, 0)
        Me.groupboxPagos.ResumeLayout(False)
        CType(Me.gridPagosRealizados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupboxResumenesPendientes.ResumeLayout(False)
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
