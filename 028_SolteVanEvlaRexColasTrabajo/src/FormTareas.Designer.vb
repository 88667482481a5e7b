Partial Class FormTareas
    Inherits Gui.Forms.WinForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Private components As System.ComponentModel.IContainer
    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerFechaEntradaII As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelTarea As Gui.Forms.WinLabel
    Friend WithEvents comboUsuario As Gui.Forms.WinComboBox
    Friend WithEvents comboPrioridad As Gui.Forms.WinComboBox
    Friend WithEvents comboEstado As Gui.Forms.WinComboBox
    Friend WithEvents labelPrioridad As Gui.Forms.WinLabel
    Friend WithEvents labelEstado As Gui.Forms.WinLabel
    Public WithEvents GridTareas As Gui.Forms.WinDataGrid
    Friend WithEvents textboxAsunto As Gui.Forms.WinTextBox
    Friend WithEvents labelAsunto As Gui.Forms.WinLabel
    Friend WithEvents textboxTarea As Gui.Forms.WinTextBox
    Friend WithEvents labelColegiado As Gui.Forms.WinLabel
    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents textboxcolegiado As Gui.Forms.WinTextBox
    Public WithEvents TextoBoxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents Labelnumeroregistros As Gui.Forms.WinLabel
    Friend WithEvents labelAmbito As Gui.Forms.WinLabel
    Friend WithEvents comboAmbito As Gui.Forms.WinComboBox
    Friend WithEvents labelTipo As Gui.Forms.WinLabel
    Friend WithEvents comboTipo As Gui.Forms.WinComboBox
    Friend WithEvents txtCodExpediente As Gui.Forms.WinTextBox
    Friend WithEvents labelExpediente As Gui.Forms.WinLabel
    Friend WithEvents comboUsuarioCreador As Gui.Forms.WinComboBox
    Friend WithEvents labelUsuarioCreador As Gui.Forms.WinLabel
    Friend WithEvents txtDocumento As Gui.Forms.WinTextBox
    Friend WithEvents groupboxSolicitud As Gui.Forms.WinGroupBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridTareas = New Gui.Forms.WinDataGrid
        Me.comboPrioridad = New Gui.Forms.WinComboBox
        Me.comboEstado = New Gui.Forms.WinComboBox
        Me.labelPrioridad = New Gui.Forms.WinLabel
        Me.labelEstado = New Gui.Forms.WinLabel
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.textboxTarea = New Gui.Forms.WinTextBox
        Me.labelTarea = New Gui.Forms.WinLabel
        Me.comboUsuario = New Gui.Forms.WinComboBox
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.textboxAsunto = New Gui.Forms.WinTextBox
        Me.labelAsunto = New Gui.Forms.WinLabel
        Me.textboxcolegiado = New Gui.Forms.WinTextBox
        Me.labelColegiado = New Gui.Forms.WinLabel
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.Labelnumeroregistros = New Gui.Forms.WinLabel
        Me.labelAmbito = New Gui.Forms.WinLabel
        Me.comboAmbito = New Gui.Forms.WinComboBox
        Me.labelTipo = New Gui.Forms.WinLabel
        Me.comboTipo = New Gui.Forms.WinComboBox
        Me.txtCodExpediente = New Gui.Forms.WinTextBox
        Me.labelExpediente = New Gui.Forms.WinLabel
        Me.labelUsuarioCreador = New Gui.Forms.WinLabel
        Me.comboUsuarioCreador = New Gui.Forms.WinComboBox
        Me.txtDocumento = New Gui.Forms.WinTextBox
        Me.groupboxSolicitud = New Gui.Forms.WinGroupBox
        CType(Me.GridTareas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupboxSolicitud.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridTareas
        '
        Me.GridTareas.AllowDragSelectedCols = True
        Me.GridTareas.AllowResizeToFit = False
        Me.GridTareas.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.GridTareas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridTareas.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridTareas.EnableAddNew = False
        Me.GridTareas.EnableEdit = False
        Me.GridTareas.EnableRemove = False
        Me.GridTareas.ExtendedTextColumns = Nothing
        Me.GridTareas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridTareas.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.GridTareas.Location = New System.Drawing.Point(8, 256)
        Me.GridTareas.Name = "GridTareas"
        Me.GridTareas.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridTareas.ResourceKeyForTooltip = Nothing
        Me.GridTareas.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridTareas.ShowHandCursor = False
        Me.GridTareas.ShowPopUpForText = False
        Me.GridTareas.Size = New System.Drawing.Size(1032, 372)
        Me.GridTareas.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridTareas.TabIndex = 13
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridTareas.TableStyle = GridStyleInfo1
        Me.GridTareas.ThemesEnabled = True
        '
        'comboPrioridad
        '
        Me.comboPrioridad.AllowChangeColor = False
        Me.comboPrioridad.AutoComplete = True
        Me.comboPrioridad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboPrioridad.DisplayMember = Nothing
        Me.comboPrioridad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPrioridad.Enabled = False
        Me.comboPrioridad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboPrioridad.Location = New System.Drawing.Point(944, 648)
        Me.comboPrioridad.Name = "comboPrioridad"
        Me.comboPrioridad.ResourceKeyForTooltip = Nothing
        Me.comboPrioridad.Size = New System.Drawing.Size(72, 24)
        Me.comboPrioridad.TabIndex = 4
        Me.comboPrioridad.ValueMember = Nothing
        Me.comboPrioridad.Visible = False
        '
        'comboEstado
        '
        Me.comboEstado.AllowChangeColor = False
        Me.comboEstado.AutoComplete = True
        Me.comboEstado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstado.DisplayMember = Nothing
        Me.comboEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEstado.Location = New System.Drawing.Point(72, 96)
        Me.comboEstado.Name = "comboEstado"
        Me.comboEstado.ResourceKeyForTooltip = Nothing
        Me.comboEstado.Size = New System.Drawing.Size(192, 24)
        Me.comboEstado.TabIndex = 2
        Me.comboEstado.ValueMember = Nothing
        '
        'labelPrioridad
        '
        Me.labelPrioridad.AllowChangeColor = False
        Me.labelPrioridad.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelPrioridad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrioridad.Enabled = False
        Me.labelPrioridad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPrioridad.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelPrioridad.Location = New System.Drawing.Point(872, 648)
        Me.labelPrioridad.Multiline = True
        Me.labelPrioridad.Name = "labelPrioridad"
        Me.labelPrioridad.ReadOnly = True
        Me.labelPrioridad.ResourceKeyForTooltip = Nothing
        Me.labelPrioridad.Size = New System.Drawing.Size(64, 24)
        Me.labelPrioridad.TabIndex = 247
        Me.labelPrioridad.TabStop = False
        Me.labelPrioridad.Text = "Prioridad"
        Me.labelPrioridad.Visible = False
        '
        'labelEstado
        '
        Me.labelEstado.AllowChangeColor = False
        Me.labelEstado.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstado.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelEstado.Location = New System.Drawing.Point(8, 96)
        Me.labelEstado.Multiline = True
        Me.labelEstado.Name = "labelEstado"
        Me.labelEstado.ReadOnly = True
        Me.labelEstado.ResourceKeyForTooltip = Nothing
        Me.labelEstado.Size = New System.Drawing.Size(64, 24)
        Me.labelEstado.TabIndex = 248
        Me.labelEstado.TabStop = False
        Me.labelEstado.Text = "Estado"
        Me.labelEstado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.AllowChangeColor = False
        Me.LabelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(8, 32)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(64, 20)
        Me.LabelFechaFinal.TabIndex = 252
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "F. Final"
        Me.LabelFechaFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(8, 8)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(64, 20)
        Me.LabelFechaInicial.TabIndex = 251
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "F. Inicial"
        Me.LabelFechaInicial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(72, 32)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 11
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(72, 8)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 10
        '
        'textboxTarea
        '
        Me.textboxTarea.AllowChangeColor = False
        Me.textboxTarea.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxTarea.DecimalNumber = 0.0R
        Me.textboxTarea.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxTarea.Location = New System.Drawing.Point(72, 208)
        Me.textboxTarea.MaxLength = 1000
        Me.textboxTarea.Multiline = True
        Me.textboxTarea.Name = "textboxTarea"
        Me.textboxTarea.NumberOfDecimalDigits = 0
        Me.textboxTarea.ResourceKeyForTooltip = Nothing
        Me.textboxTarea.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxTarea.Size = New System.Drawing.Size(560, 40)
        Me.textboxTarea.StoreDecimalNumber = False
        Me.textboxTarea.TabIndex = 9
        Me.textboxTarea.Text = ""
        '
        'labelTarea
        '
        Me.labelTarea.AllowChangeColor = False
        Me.labelTarea.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelTarea.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTarea.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTarea.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTarea.Location = New System.Drawing.Point(8, 208)
        Me.labelTarea.Multiline = True
        Me.labelTarea.Name = "labelTarea"
        Me.labelTarea.ReadOnly = True
        Me.labelTarea.ResourceKeyForTooltip = Nothing
        Me.labelTarea.Size = New System.Drawing.Size(64, 24)
        Me.labelTarea.TabIndex = 255
        Me.labelTarea.TabStop = False
        Me.labelTarea.Text = "Detalles"
        Me.labelTarea.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboUsuario
        '
        Me.comboUsuario.AllowChangeColor = False
        Me.comboUsuario.AutoComplete = True
        Me.comboUsuario.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuario.DisplayMember = Nothing
        Me.comboUsuario.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboUsuario.Location = New System.Drawing.Point(96, 48)
        Me.comboUsuario.Name = "comboUsuario"
        Me.comboUsuario.ResourceKeyForTooltip = Nothing
        Me.comboUsuario.Size = New System.Drawing.Size(192, 24)
        Me.comboUsuario.TabIndex = 7
        Me.comboUsuario.ValueMember = Nothing
        '
        'labelEntidad
        '
        Me.labelEntidad.AllowChangeColor = False
        Me.labelEntidad.BackColor = System.Drawing.SystemColors.Window
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelEntidad.Location = New System.Drawing.Point(40, 48)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(56, 24)
        Me.labelEntidad.TabIndex = 257
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "Entidad"
        Me.labelEntidad.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxAsunto
        '
        Me.textboxAsunto.AllowChangeColor = False
        Me.textboxAsunto.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxAsunto.DecimalNumber = 0.0R
        Me.textboxAsunto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxAsunto.Location = New System.Drawing.Point(72, 184)
        Me.textboxAsunto.MaxLength = 255
        Me.textboxAsunto.Name = "textboxAsunto"
        Me.textboxAsunto.NumberOfDecimalDigits = 0
        Me.textboxAsunto.ResourceKeyForTooltip = Nothing
        Me.textboxAsunto.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxAsunto.Size = New System.Drawing.Size(560, 24)
        Me.textboxAsunto.StoreDecimalNumber = False
        Me.textboxAsunto.TabIndex = 8
        Me.textboxAsunto.Text = ""
        '
        'labelAsunto
        '
        Me.labelAsunto.AllowChangeColor = False
        Me.labelAsunto.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelAsunto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAsunto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAsunto.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelAsunto.Location = New System.Drawing.Point(8, 184)
        Me.labelAsunto.Multiline = True
        Me.labelAsunto.Name = "labelAsunto"
        Me.labelAsunto.ReadOnly = True
        Me.labelAsunto.ResourceKeyForTooltip = Nothing
        Me.labelAsunto.Size = New System.Drawing.Size(64, 24)
        Me.labelAsunto.TabIndex = 260
        Me.labelAsunto.TabStop = False
        Me.labelAsunto.Text = "Asunto"
        Me.labelAsunto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxcolegiado
        '
        Me.textboxcolegiado.AllowChangeColor = False
        Me.textboxcolegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxcolegiado.DecimalNumber = 0.0R
        Me.textboxcolegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxcolegiado.Location = New System.Drawing.Point(96, 24)
        Me.textboxcolegiado.MaxLength = 5
        Me.textboxcolegiado.Name = "textboxcolegiado"
        Me.textboxcolegiado.NumberOfDecimalDigits = 0
        Me.textboxcolegiado.ResourceKeyForTooltip = Nothing
        Me.textboxcolegiado.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textboxcolegiado.Size = New System.Drawing.Size(64, 24)
        Me.textboxcolegiado.StoreDecimalNumber = False
        Me.textboxcolegiado.TabIndex = 6
        Me.textboxcolegiado.Text = ""
        '
        'labelColegiado
        '
        Me.labelColegiado.AllowChangeColor = False
        Me.labelColegiado.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelColegiado.Location = New System.Drawing.Point(16, 24)
        Me.labelColegiado.Multiline = True
        Me.labelColegiado.Name = "labelColegiado"
        Me.labelColegiado.ReadOnly = True
        Me.labelColegiado.ResourceKeyForTooltip = Nothing
        Me.labelColegiado.Size = New System.Drawing.Size(80, 24)
        Me.labelColegiado.TabIndex = 262
        Me.labelColegiado.TabStop = False
        Me.labelColegiado.Text = "Nº Colegiado"
        Me.labelColegiado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = 0.0R
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(808, 224)
        Me.TextoBoxRegistros.MaxLength = 250
        Me.TextoBoxRegistros.Name = "TextoBoxRegistros"
        Me.TextoBoxRegistros.NumberOfDecimalDigits = 2
        Me.TextoBoxRegistros.ResourceKeyForTooltip = Nothing
        Me.TextoBoxRegistros.Size = New System.Drawing.Size(48, 24)
        Me.TextoBoxRegistros.StoreDecimalNumber = False
        Me.TextoBoxRegistros.TabIndex = 264
        Me.TextoBoxRegistros.Text = ""
        '
        'Labelnumeroregistros
        '
        Me.Labelnumeroregistros.AllowChangeColor = False
        Me.Labelnumeroregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelnumeroregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelnumeroregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelnumeroregistros.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.Labelnumeroregistros.Location = New System.Drawing.Point(656, 224)
        Me.Labelnumeroregistros.Multiline = True
        Me.Labelnumeroregistros.Name = "Labelnumeroregistros"
        Me.Labelnumeroregistros.ReadOnly = True
        Me.Labelnumeroregistros.ResourceKeyForTooltip = Nothing
        Me.Labelnumeroregistros.Size = New System.Drawing.Size(152, 20)
        Me.Labelnumeroregistros.TabIndex = 263
        Me.Labelnumeroregistros.TabStop = False
        Me.Labelnumeroregistros.Text = "Registros encontrados"
        Me.Labelnumeroregistros.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelAmbito
        '
        Me.labelAmbito.AllowChangeColor = False
        Me.labelAmbito.BackColor = System.Drawing.SystemColors.Window
        Me.labelAmbito.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAmbito.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAmbito.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelAmbito.Location = New System.Drawing.Point(8, 128)
        Me.labelAmbito.Multiline = True
        Me.labelAmbito.Name = "labelAmbito"
        Me.labelAmbito.ReadOnly = True
        Me.labelAmbito.ResourceKeyForTooltip = Nothing
        Me.labelAmbito.Size = New System.Drawing.Size(64, 24)
        Me.labelAmbito.TabIndex = 266
        Me.labelAmbito.TabStop = False
        Me.labelAmbito.Text = "Ambito"
        Me.labelAmbito.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboAmbito
        '
        Me.comboAmbito.AllowChangeColor = False
        Me.comboAmbito.AutoComplete = True
        Me.comboAmbito.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboAmbito.DisplayMember = Nothing
        Me.comboAmbito.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAmbito.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboAmbito.Location = New System.Drawing.Point(72, 128)
        Me.comboAmbito.Name = "comboAmbito"
        Me.comboAmbito.ResourceKeyForTooltip = Nothing
        Me.comboAmbito.Size = New System.Drawing.Size(192, 24)
        Me.comboAmbito.TabIndex = 3
        Me.comboAmbito.ValueMember = Nothing
        '
        'labelTipo
        '
        Me.labelTipo.AllowChangeColor = False
        Me.labelTipo.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipo.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelTipo.Location = New System.Drawing.Point(16, 152)
        Me.labelTipo.Multiline = True
        Me.labelTipo.Name = "labelTipo"
        Me.labelTipo.ReadOnly = True
        Me.labelTipo.ResourceKeyForTooltip = Nothing
        Me.labelTipo.Size = New System.Drawing.Size(56, 24)
        Me.labelTipo.TabIndex = 268
        Me.labelTipo.TabStop = False
        Me.labelTipo.Text = "Tipo"
        Me.labelTipo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboTipo
        '
        Me.comboTipo.AllowChangeColor = False
        Me.comboTipo.AutoComplete = True
        Me.comboTipo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipo.DisplayMember = Nothing
        Me.comboTipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipo.Location = New System.Drawing.Point(72, 152)
        Me.comboTipo.Name = "comboTipo"
        Me.comboTipo.ResourceKeyForTooltip = Nothing
        Me.comboTipo.Size = New System.Drawing.Size(192, 24)
        Me.comboTipo.TabIndex = 4
        Me.comboTipo.ValueMember = Nothing
        '
        'txtCodExpediente
        '
        Me.txtCodExpediente.AllowChangeColor = False
        Me.txtCodExpediente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtCodExpediente.DecimalNumber = 0.0R
        Me.txtCodExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtCodExpediente.Location = New System.Drawing.Point(72, 64)
        Me.txtCodExpediente.MaxLength = 9
        Me.txtCodExpediente.Name = "txtCodExpediente"
        Me.txtCodExpediente.NumberOfDecimalDigits = 0
        Me.txtCodExpediente.ResourceKeyForTooltip = Nothing
        Me.txtCodExpediente.Size = New System.Drawing.Size(88, 24)
        Me.txtCodExpediente.StoreDecimalNumber = False
        Me.txtCodExpediente.TabIndex = 0
        Me.txtCodExpediente.Text = ""
        '
        'labelExpediente
        '
        Me.labelExpediente.AllowChangeColor = False
        Me.labelExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.labelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelExpediente.Location = New System.Drawing.Point(0, 64)
        Me.labelExpediente.Multiline = True
        Me.labelExpediente.Name = "labelExpediente"
        Me.labelExpediente.ReadOnly = True
        Me.labelExpediente.ResourceKeyForTooltip = Nothing
        Me.labelExpediente.Size = New System.Drawing.Size(72, 24)
        Me.labelExpediente.TabIndex = 282
        Me.labelExpediente.TabStop = False
        Me.labelExpediente.Text = "Expediente"
        Me.labelExpediente.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelUsuarioCreador
        '
        Me.labelUsuarioCreador.AllowChangeColor = False
        Me.labelUsuarioCreador.BackColor = System.Drawing.SystemColors.Window
        Me.labelUsuarioCreador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioCreador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelUsuarioCreador.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelUsuarioCreador.Location = New System.Drawing.Point(280, 8)
        Me.labelUsuarioCreador.Multiline = True
        Me.labelUsuarioCreador.Name = "labelUsuarioCreador"
        Me.labelUsuarioCreador.ReadOnly = True
        Me.labelUsuarioCreador.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioCreador.Size = New System.Drawing.Size(152, 17)
        Me.labelUsuarioCreador.TabIndex = 287
        Me.labelUsuarioCreador.TabStop = False
        Me.labelUsuarioCreador.Text = "Usuario Creador"
        Me.labelUsuarioCreador.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboUsuarioCreador
        '
        Me.comboUsuarioCreador.AllowChangeColor = False
        Me.comboUsuarioCreador.AutoComplete = True
        Me.comboUsuarioCreador.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioCreador.DisplayMember = Nothing
        Me.comboUsuarioCreador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioCreador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboUsuarioCreador.Location = New System.Drawing.Point(432, 8)
        Me.comboUsuarioCreador.Name = "comboUsuarioCreador"
        Me.comboUsuarioCreador.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioCreador.Size = New System.Drawing.Size(192, 24)
        Me.comboUsuarioCreador.TabIndex = 10
        Me.comboUsuarioCreador.ValueMember = Nothing
        '
        'txtDocumento
        '
        Me.txtDocumento.AllowChangeColor = False
        Me.txtDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtDocumento.DecimalNumber = 0.0R
        Me.txtDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtDocumento.Location = New System.Drawing.Point(160, 64)
        Me.txtDocumento.MaxLength = 2
        Me.txtDocumento.Name = "txtDocumento"
        Me.txtDocumento.NumberOfDecimalDigits = 0
        Me.txtDocumento.ResourceKeyForTooltip = Nothing
        Me.txtDocumento.Size = New System.Drawing.Size(32, 24)
        Me.txtDocumento.StoreDecimalNumber = False
        Me.txtDocumento.TabIndex = 1
        Me.txtDocumento.Text = ""
        '
        'groupboxSolicitud
        '
        Me.groupboxSolicitud.AllowChangeColor = False
        Me.groupboxSolicitud.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.groupboxSolicitud.Controls.Add(Me.comboUsuario)
        Me.groupboxSolicitud.Controls.Add(Me.labelEntidad)
        Me.groupboxSolicitud.Controls.Add(Me.textboxcolegiado)
        Me.groupboxSolicitud.Controls.Add(Me.labelColegiado)
        Me.groupboxSolicitud.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxSolicitud.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxSolicitud.Location = New System.Drawing.Point(336, 88)
        Me.groupboxSolicitud.Name = "groupboxSolicitud"
        Me.groupboxSolicitud.Size = New System.Drawing.Size(296, 88)
        Me.groupboxSolicitud.TabIndex = 5
        Me.groupboxSolicitud.TabStop = False
        Me.groupboxSolicitud.text = "Solicitud de:"
        '
        'FormTareas
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1080, 678)
        Me.ControlBox = False
        Me.Controls.Add(Me.groupboxSolicitud)
        Me.Controls.Add(Me.txtDocumento)
        Me.Controls.Add(Me.labelUsuarioCreador)
        Me.Controls.Add(Me.comboUsuarioCreador)
        Me.Controls.Add(Me.txtCodExpediente)
        Me.Controls.Add(Me.labelExpediente)
        Me.Controls.Add(Me.labelTipo)
        Me.Controls.Add(Me.comboTipo)
        Me.Controls.Add(Me.labelAmbito)
        Me.Controls.Add(Me.comboAmbito)
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.Labelnumeroregistros)
        Me.Controls.Add(Me.textboxAsunto)
        Me.Controls.Add(Me.labelAsunto)
        Me.Controls.Add(Me.labelTarea)
        Me.Controls.Add(Me.textboxTarea)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.labelEstado)
        Me.Controls.Add(Me.labelPrioridad)
        Me.Controls.Add(Me.comboEstado)
        Me.Controls.Add(Me.comboPrioridad)
        Me.Controls.Add(Me.GridTareas)
        Me.Name = "FormTareas"
        Me.Text = "Cola Tareas"
        Me.Controls.SetChildIndex(Me.GridTareas, 0)
        Me.Controls.SetChildIndex(Me.comboPrioridad, 0)
        Me.Controls.SetChildIndex(Me.comboEstado, 0)
        Me.Controls.SetChildIndex(Me.labelPrioridad, 0)
        Me.Controls.SetChildIndex(Me.labelEstado, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.textboxTarea, 0)
        Me.Controls.SetChildIndex(Me.labelTarea, 0)
        Me.Controls.SetChildIndex(Me.labelAsunto, 0)
        Me.Controls.SetChildIndex(Me.textboxAsunto, 0)
        Me.Controls.SetChildIndex(Me.Labelnumeroregistros, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        Me.Controls.SetChildIndex(Me.comboAmbito, 0)
        Me.Controls.SetChildIndex(Me.labelAmbito, 0)
        Me.Controls.SetChildIndex(Me.comboTipo, 0)
        Me.Controls.SetChildIndex(Me.labelTipo, 0)
        Me.Controls.SetChildIndex(Me.labelExpediente, 0)
        Me.Controls.SetChildIndex(Me.txtCodExpediente, 0)
        Me.Controls.SetChildIndex(Me.comboUsuarioCreador, 0)
        Me.Controls.SetChildIndex(Me.labelUsuarioCreador, 0)
        Me.Controls.SetChildIndex(Me.txtDocumento, 0)
        Me.Controls.SetChildIndex(Me.groupboxSolicitud, 0)
        CType(Me.GridTareas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupboxSolicitud.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
