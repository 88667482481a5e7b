Partial Class FormGC
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerFechaEntradaII As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents comboPrioridad As Gui.Forms.WinComboBox
    Friend WithEvents comboEstado As Gui.Forms.WinComboBox
    Friend WithEvents labelEstado As Gui.Forms.WinLabel
    Public WithEvents GridTareas As Gui.Forms.WinDataGrid
    Friend WithEvents labelColegiado As Gui.Forms.WinLabel
    Friend WithEvents textboxcolegiado As Gui.Forms.WinTextBox
    Public WithEvents TextoBoxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents Labelnumeroregistros As Gui.Forms.WinLabel
    Friend WithEvents labelAmbito As Gui.Forms.WinLabel
    Friend WithEvents comboAmbito As Gui.Forms.WinComboBox
    Friend WithEvents txtCodExpediente As Gui.Forms.WinTextBox
    Friend WithEvents labelExpediente As Gui.Forms.WinLabel
    Friend WithEvents comboUsuarioApertura As Gui.Forms.WinComboBox
    Friend WithEvents txtDocumento As Gui.Forms.WinTextBox
    Public WithEvents GridUsuarios As Gui.Forms.WinDataGrid
    Public WithEvents GridAcciones As Gui.Forms.WinDataGrid
    Friend WithEvents labelProceso As Gui.Forms.WinLabel
    Friend WithEvents comboProcesos As Gui.Forms.WinComboBox
    Friend WithEvents comboUsuarioCierre As Gui.Forms.WinComboBox
    Friend WithEvents labelSolucion As Gui.Forms.WinLabel
    Friend WithEvents labelEstadoResolucion As Gui.Forms.WinLabel
    Friend WithEvents TextBoxObservaciones As Gui.Forms.WinTextBox
    Friend WithEvents textBoxSolucion As Gui.Forms.WinTextBox
    Friend WithEvents ComboBoxEstadoResolucion As Gui.Forms.WinComboBox
    Friend WithEvents comboTipoDeteccion As Gui.Forms.WinComboBox
    Friend WithEvents LabelTipoDeteccion As Gui.Forms.WinLabel
    Friend WithEvents labelUsuarioCierre As Gui.Forms.WinLabel
    Friend WithEvents labelObservaciones As Gui.Forms.WinLabel
    Friend WithEvents labelUsuarioDeApertura As Gui.Forms.WinLabel
    Friend WithEvents labelPrioridadInc As Gui.Forms.WinLabel
    Friend WithEvents labelNC As Gui.Forms.WinLabel
    Friend WithEvents labelEficaz As Gui.Forms.WinLabel
    Friend WithEvents LabelUsuariorevisor As Gui.Forms.WinLabel
    Friend WithEvents comboUsuarioRevisor As Gui.Forms.WinComboBox
    Friend WithEvents txtNCRelacionada As Gui.Forms.WinTextBox
    Friend WithEvents groupSGC As Gui.Forms.WinGroupBox
    Friend WithEvents comboEficaz As Gui.Forms.WinComboBox
    Friend WithEvents labelUsuarioActual As Gui.Forms.WinLabel
    Friend WithEvents comboUsuarioActual As Gui.Forms.WinComboBox
    Friend WithEvents gBoxFechaInicio As Gui.Forms.WinGroupBox
    Friend WithEvents gBoxIncidencia As Gui.Forms.WinGroupBox
    Friend WithEvents labeldescripcion As Gui.Forms.WinLabel
    Friend WithEvents textboxDescripcion As Gui.Forms.WinTextBox
    Friend WithEvents labelCausas As Gui.Forms.WinLabel
    Friend WithEvents textBoxCausas As Gui.Forms.WinTextBox
    Friend WithEvents gBoxResolucion As Gui.Forms.WinGroupBox
    Friend WithEvents WinDateTimePickerFechaFinI As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaFinII As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFechaFinDesde As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaFinHasta As Gui.Forms.WinLabel
    Friend WithEvents textboxCodigo As Gui.Forms.WinTextBox
    Friend WithEvents labelCodigo As Gui.Forms.WinLabel
    Friend WithEvents gBoxFechaFin As Gui.Forms.WinGroupBox
    'Requerido por el Diseñador de Windows Forms
    'No se puede modificar usando el Diseñador de Windows Forms. 
    'Se puede modificar usando el editor de códigos.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridTableStyle1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridTableStyle2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridTableStyle3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridTareas = New Gui.Forms.WinDataGrid
        Me.comboPrioridad = New Gui.Forms.WinComboBox
        Me.comboEstado = New Gui.Forms.WinComboBox
        Me.labelEstado = New Gui.Forms.WinLabel
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.labelNC = New Gui.Forms.WinLabel
        Me.textboxcolegiado = New Gui.Forms.WinTextBox
        Me.labelColegiado = New Gui.Forms.WinLabel
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.Labelnumeroregistros = New Gui.Forms.WinLabel
        Me.labelAmbito = New Gui.Forms.WinLabel
        Me.comboAmbito = New Gui.Forms.WinComboBox
        Me.txtCodExpediente = New Gui.Forms.WinTextBox
        Me.labelExpediente = New Gui.Forms.WinLabel
        Me.comboUsuarioApertura = New Gui.Forms.WinComboBox
        Me.txtDocumento = New Gui.Forms.WinTextBox
        Me.groupSGC = New Gui.Forms.WinGroupBox
        Me.comboEficaz = New Gui.Forms.WinComboBox
        Me.comboUsuarioRevisor = New Gui.Forms.WinComboBox
        Me.txtNCRelacionada = New Gui.Forms.WinTextBox
        Me.LabelUsuariorevisor = New Gui.Forms.WinLabel
        Me.labelEficaz = New Gui.Forms.WinLabel
        Me.GridUsuarios = New Gui.Forms.WinDataGrid
        Me.GridAcciones = New Gui.Forms.WinDataGrid
        Me.labelProceso = New Gui.Forms.WinLabel
        Me.comboProcesos = New Gui.Forms.WinComboBox
        Me.comboUsuarioCierre = New Gui.Forms.WinComboBox
        Me.TextBoxObservaciones = New Gui.Forms.WinTextBox
        Me.labelSolucion = New Gui.Forms.WinLabel
        Me.textBoxSolucion = New Gui.Forms.WinTextBox
        Me.ComboBoxEstadoResolucion = New Gui.Forms.WinComboBox
        Me.labelEstadoResolucion = New Gui.Forms.WinLabel
        Me.comboTipoDeteccion = New Gui.Forms.WinComboBox
        Me.LabelTipoDeteccion = New Gui.Forms.WinLabel
        Me.labelUsuarioCierre = New Gui.Forms.WinLabel
        Me.labelObservaciones = New Gui.Forms.WinLabel
        Me.labelUsuarioDeApertura = New Gui.Forms.WinLabel
        Me.labelPrioridadInc = New Gui.Forms.WinLabel
        Me.labelUsuarioActual = New Gui.Forms.WinLabel
        Me.comboUsuarioActual = New Gui.Forms.WinComboBox
        Me.gBoxFechaInicio = New Gui.Forms.WinGroupBox
        Me.LabelFechaFinDesde = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaFinI = New Gui.Forms.WinDateTimePicker
        Me.LabelFechaFinHasta = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaFinII = New Gui.Forms.WinDateTimePicker
        Me.gBoxIncidencia = New Gui.Forms.WinGroupBox
        Me.textboxCodigo = New Gui.Forms.WinTextBox
        Me.labelCodigo = New Gui.Forms.WinLabel
        Me.labelCausas = New Gui.Forms.WinLabel
        Me.textBoxCausas = New Gui.Forms.WinTextBox
        Me.labeldescripcion = New Gui.Forms.WinLabel
        Me.textboxDescripcion = New Gui.Forms.WinTextBox
        Me.gBoxResolucion = New Gui.Forms.WinGroupBox
        Me.gBoxFechaFin = New Gui.Forms.WinGroupBox
        CType(Me.GridTareas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupSGC.SuspendLayout()
        CType(Me.GridUsuarios, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridAcciones, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gBoxFechaInicio.SuspendLayout()
        Me.gBoxIncidencia.SuspendLayout()
        Me.gBoxResolucion.SuspendLayout()
        Me.gBoxFechaFin.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridTareas
        '
        Me.GridTareas.AllowDragSelectedCols = True
        Me.GridTareas.AllowResizeToFit = False
        Me.GridTareas.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridTareas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridTareas.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridTareas.EnableAddNew = False
        Me.GridTareas.EnableEdit = False
        Me.GridTareas.EnableRemove = False
        Me.GridTareas.ExtendedTextColumns = Nothing
        Me.GridTareas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridTareas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridTareas.Location = New System.Drawing.Point(6, 250)
        Me.GridTareas.Name = "GridTareas"
        Me.GridTareas.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridTareas.ResourceKeyForTooltip = Nothing
        Me.GridTareas.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridTareas.ShowHandCursor = False
        Me.GridTareas.ShowPopUpForText = False
        Me.GridTareas.Size = New System.Drawing.Size(812, 272)
        Me.GridTareas.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridTareas.TabIndex = 23
        GridTableStyle1.CheckBoxOptions.CheckedValue = "1"
        GridTableStyle1.CheckBoxOptions.UncheckedValue = "0"
        GridTableStyle1.Font.Bold = False
        GridTableStyle1.Font.Facename = "Tahoma"
        GridTableStyle1.Font.Italic = False
        GridTableStyle1.Font.Size = 8.0!
        GridTableStyle1.Font.Strikeout = False
        GridTableStyle1.Font.Underline = False
        Me.GridTareas.TableStyle = GridTableStyle1
        Me.GridTareas.ThemesEnabled = True
        '
        'comboPrioridad
        '
        Me.comboPrioridad.AllowChangeColor = False
        Me.comboPrioridad.AutoComplete = True
        Me.comboPrioridad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboPrioridad.DisplayMember = Nothing
        Me.comboPrioridad.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboPrioridad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboPrioridad.Location = New System.Drawing.Point(472, 40)
        Me.comboPrioridad.Name = "comboPrioridad"
        Me.comboPrioridad.ResourceKeyForTooltip = Nothing
        Me.comboPrioridad.Size = New System.Drawing.Size(72, 24)
        Me.comboPrioridad.TabIndex = 4
        Me.comboPrioridad.ValueMember = Nothing
        '
        'comboEstado
        '
        Me.comboEstado.AllowChangeColor = False
        Me.comboEstado.AutoComplete = True
        Me.comboEstado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstado.DisplayMember = Nothing
        Me.comboEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEstado.Location = New System.Drawing.Point(96, 16)
        Me.comboEstado.Name = "comboEstado"
        Me.comboEstado.ResourceKeyForTooltip = Nothing
        Me.comboEstado.Size = New System.Drawing.Size(96, 24)
        Me.comboEstado.TabIndex = 0
        Me.comboEstado.ValueMember = Nothing
        '
        'labelEstado
        '
        Me.labelEstado.AllowChangeColor = False
        Me.labelEstado.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstado.Location = New System.Drawing.Point(32, 16)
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
        Me.LabelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(134, 16)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(8, 20)
        Me.LabelFechaFinal.TabIndex = 252
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "a"
        Me.LabelFechaFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(2, 16)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(22, 20)
        Me.LabelFechaInicial.TabIndex = 251
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "De"
        Me.LabelFechaInicial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(144, 16)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 13
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(22, 16)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 12
        '
        'labelNC
        '
        Me.labelNC.AllowChangeColor = False
        Me.labelNC.BackColor = System.Drawing.SystemColors.Window
        Me.labelNC.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNC.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNC.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNC.Location = New System.Drawing.Point(90, 16)
        Me.labelNC.Multiline = True
        Me.labelNC.Name = "labelNC"
        Me.labelNC.ReadOnly = True
        Me.labelNC.ResourceKeyForTooltip = Nothing
        Me.labelNC.Size = New System.Drawing.Size(56, 24)
        Me.labelNC.TabIndex = 257
        Me.labelNC.TabStop = False
        Me.labelNC.Text = "NC rel.:"
        Me.labelNC.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxcolegiado
        '
        Me.textboxcolegiado.AllowChangeColor = False
        Me.textboxcolegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxcolegiado.DecimalNumber = 0
        Me.textboxcolegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxcolegiado.Location = New System.Drawing.Point(472, 64)
        Me.textboxcolegiado.Name = "textboxcolegiado"
        Me.textboxcolegiado.NumberOfDecimalDigits = 0
        Me.textboxcolegiado.ResourceKeyForTooltip = Nothing
        Me.textboxcolegiado.Size = New System.Drawing.Size(72, 24)
        Me.textboxcolegiado.StoreDecimalNumber = False
        Me.textboxcolegiado.TabIndex = 8
        Me.textboxcolegiado.Text = ""
        '
        'labelColegiado
        '
        Me.labelColegiado.AllowChangeColor = False
        Me.labelColegiado.BackColor = System.Drawing.SystemColors.Window
        Me.labelColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColegiado.Location = New System.Drawing.Point(424, 64)
        Me.labelColegiado.Multiline = True
        Me.labelColegiado.Name = "labelColegiado"
        Me.labelColegiado.ReadOnly = True
        Me.labelColegiado.ResourceKeyForTooltip = Nothing
        Me.labelColegiado.Size = New System.Drawing.Size(48, 20)
        Me.labelColegiado.TabIndex = 284
        Me.labelColegiado.TabStop = False
        Me.labelColegiado.Text = "Nº Col"
        Me.labelColegiado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = 0
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(702, 224)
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
        Me.Labelnumeroregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelnumeroregistros.Location = New System.Drawing.Point(560, 224)
        Me.Labelnumeroregistros.Multiline = True
        Me.Labelnumeroregistros.Name = "Labelnumeroregistros"
        Me.Labelnumeroregistros.ReadOnly = True
        Me.Labelnumeroregistros.ResourceKeyForTooltip = Nothing
        Me.Labelnumeroregistros.Size = New System.Drawing.Size(144, 20)
        Me.Labelnumeroregistros.TabIndex = 263
        Me.Labelnumeroregistros.TabStop = False
        Me.Labelnumeroregistros.Text = "Registros encontrados:"
        Me.Labelnumeroregistros.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelAmbito
        '
        Me.labelAmbito.AllowChangeColor = False
        Me.labelAmbito.BackColor = System.Drawing.SystemColors.Window
        Me.labelAmbito.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAmbito.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAmbito.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAmbito.Location = New System.Drawing.Point(24, 64)
        Me.labelAmbito.Multiline = True
        Me.labelAmbito.Name = "labelAmbito"
        Me.labelAmbito.ReadOnly = True
        Me.labelAmbito.ResourceKeyForTooltip = Nothing
        Me.labelAmbito.Size = New System.Drawing.Size(72, 24)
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
        Me.comboAmbito.Location = New System.Drawing.Point(96, 64)
        Me.comboAmbito.Name = "comboAmbito"
        Me.comboAmbito.ResourceKeyForTooltip = Nothing
        Me.comboAmbito.Size = New System.Drawing.Size(96, 24)
        Me.comboAmbito.TabIndex = 5
        Me.comboAmbito.ValueMember = Nothing
        '
        'txtCodExpediente
        '
        Me.txtCodExpediente.AllowChangeColor = False
        Me.txtCodExpediente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtCodExpediente.DecimalNumber = 0
        Me.txtCodExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtCodExpediente.Location = New System.Drawing.Point(288, 64)
        Me.txtCodExpediente.MaxLength = 9
        Me.txtCodExpediente.Name = "txtCodExpediente"
        Me.txtCodExpediente.NumberOfDecimalDigits = 0
        Me.txtCodExpediente.ResourceKeyForTooltip = Nothing
        Me.txtCodExpediente.Size = New System.Drawing.Size(80, 24)
        Me.txtCodExpediente.StoreDecimalNumber = False
        Me.txtCodExpediente.TabIndex = 6
        Me.txtCodExpediente.Text = ""
        '
        'labelExpediente
        '
        Me.labelExpediente.AllowChangeColor = False
        Me.labelExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.labelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExpediente.Location = New System.Drawing.Point(200, 64)
        Me.labelExpediente.Multiline = True
        Me.labelExpediente.Name = "labelExpediente"
        Me.labelExpediente.ReadOnly = True
        Me.labelExpediente.ResourceKeyForTooltip = Nothing
        Me.labelExpediente.Size = New System.Drawing.Size(88, 24)
        Me.labelExpediente.TabIndex = 282
        Me.labelExpediente.TabStop = False
        Me.labelExpediente.Text = "Expediente"
        Me.labelExpediente.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboUsuarioApertura
        '
        Me.comboUsuarioApertura.AllowChangeColor = False
        Me.comboUsuarioApertura.AutoComplete = True
        Me.comboUsuarioApertura.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioApertura.DisplayMember = Nothing
        Me.comboUsuarioApertura.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioApertura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboUsuarioApertura.Location = New System.Drawing.Point(288, 16)
        Me.comboUsuarioApertura.Name = "comboUsuarioApertura"
        Me.comboUsuarioApertura.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioApertura.Size = New System.Drawing.Size(112, 24)
        Me.comboUsuarioApertura.TabIndex = 1
        Me.comboUsuarioApertura.ValueMember = Nothing
        '
        'txtDocumento
        '
        Me.txtDocumento.AllowChangeColor = False
        Me.txtDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtDocumento.DecimalNumber = 0
        Me.txtDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtDocumento.Location = New System.Drawing.Point(368, 64)
        Me.txtDocumento.MaxLength = 2
        Me.txtDocumento.Name = "txtDocumento"
        Me.txtDocumento.NumberOfDecimalDigits = 0
        Me.txtDocumento.ResourceKeyForTooltip = Nothing
        Me.txtDocumento.Size = New System.Drawing.Size(32, 24)
        Me.txtDocumento.StoreDecimalNumber = False
        Me.txtDocumento.TabIndex = 7
        Me.txtDocumento.Text = ""
        '
        'groupSGC
        '
        Me.groupSGC.AllowChangeColor = False
        Me.groupSGC.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.groupSGC.Controls.Add(Me.comboEficaz)
        Me.groupSGC.Controls.Add(Me.comboUsuarioRevisor)
        Me.groupSGC.Controls.Add(Me.txtNCRelacionada)
        Me.groupSGC.Controls.Add(Me.labelNC)
        Me.groupSGC.Controls.Add(Me.LabelUsuariorevisor)
        Me.groupSGC.Controls.Add(Me.labelEficaz)
        Me.groupSGC.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupSGC.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupSGC.Location = New System.Drawing.Point(558, 150)
        Me.groupSGC.Name = "groupSGC"
        Me.groupSGC.Size = New System.Drawing.Size(258, 70)
        Me.groupSGC.TabIndex = 20
        Me.groupSGC.TabStop = False
        Me.groupSGC.text = "SGC"
        '
        'comboEficaz
        '
        Me.comboEficaz.AllowChangeColor = False
        Me.comboEficaz.AutoComplete = True
        Me.comboEficaz.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEficaz.DisplayMember = Nothing
        Me.comboEficaz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEficaz.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEficaz.ItemHeight = 16
        Me.comboEficaz.Location = New System.Drawing.Point(42, 16)
        Me.comboEficaz.Name = "comboEficaz"
        Me.comboEficaz.ResourceKeyForTooltip = Nothing
        Me.comboEficaz.Size = New System.Drawing.Size(48, 24)
        Me.comboEficaz.TabIndex = 21
        Me.comboEficaz.ValueMember = Nothing
        '
        'comboUsuarioRevisor
        '
        Me.comboUsuarioRevisor.AllowChangeColor = False
        Me.comboUsuarioRevisor.AutoComplete = True
        Me.comboUsuarioRevisor.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioRevisor.DisplayMember = Nothing
        Me.comboUsuarioRevisor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioRevisor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboUsuarioRevisor.Location = New System.Drawing.Point(144, 40)
        Me.comboUsuarioRevisor.Name = "comboUsuarioRevisor"
        Me.comboUsuarioRevisor.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioRevisor.Size = New System.Drawing.Size(110, 24)
        Me.comboUsuarioRevisor.TabIndex = 23
        Me.comboUsuarioRevisor.ValueMember = Nothing
        '
        'txtNCRelacionada
        '
        Me.txtNCRelacionada.AllowChangeColor = False
        Me.txtNCRelacionada.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtNCRelacionada.DecimalNumber = 0
        Me.txtNCRelacionada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtNCRelacionada.Location = New System.Drawing.Point(144, 16)
        Me.txtNCRelacionada.MaxLength = 100
        Me.txtNCRelacionada.Name = "txtNCRelacionada"
        Me.txtNCRelacionada.NumberOfDecimalDigits = 0
        Me.txtNCRelacionada.ResourceKeyForTooltip = Nothing
        Me.txtNCRelacionada.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtNCRelacionada.Size = New System.Drawing.Size(110, 24)
        Me.txtNCRelacionada.StoreDecimalNumber = False
        Me.txtNCRelacionada.TabIndex = 22
        Me.txtNCRelacionada.Text = ""
        '
        'LabelUsuariorevisor
        '
        Me.LabelUsuariorevisor.AllowChangeColor = False
        Me.LabelUsuariorevisor.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelUsuariorevisor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelUsuariorevisor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelUsuariorevisor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelUsuariorevisor.Location = New System.Drawing.Point(58, 45)
        Me.LabelUsuariorevisor.Multiline = True
        Me.LabelUsuariorevisor.Name = "LabelUsuariorevisor"
        Me.LabelUsuariorevisor.ReadOnly = True
        Me.LabelUsuariorevisor.ResourceKeyForTooltip = Nothing
        Me.LabelUsuariorevisor.Size = New System.Drawing.Size(88, 17)
        Me.LabelUsuariorevisor.TabIndex = 321
        Me.LabelUsuariorevisor.TabStop = False
        Me.LabelUsuariorevisor.Text = "Usu. Revisor:"
        Me.LabelUsuariorevisor.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelEficaz
        '
        Me.labelEficaz.AllowChangeColor = False
        Me.labelEficaz.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEficaz.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEficaz.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEficaz.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEficaz.Location = New System.Drawing.Point(3, 16)
        Me.labelEficaz.Multiline = True
        Me.labelEficaz.Name = "labelEficaz"
        Me.labelEficaz.ReadOnly = True
        Me.labelEficaz.ResourceKeyForTooltip = Nothing
        Me.labelEficaz.Size = New System.Drawing.Size(40, 24)
        Me.labelEficaz.TabIndex = 272
        Me.labelEficaz.TabStop = False
        Me.labelEficaz.Text = "Eficaz"
        Me.labelEficaz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'GridUsuarios
        '
        Me.GridUsuarios.AllowDragSelectedCols = True
        Me.GridUsuarios.AllowResizeToFit = False
        Me.GridUsuarios.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridUsuarios.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridUsuarios.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridUsuarios.EnableAddNew = False
        Me.GridUsuarios.EnableEdit = False
        Me.GridUsuarios.EnableRemove = False
        Me.GridUsuarios.ExtendedTextColumns = Nothing
        Me.GridUsuarios.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridUsuarios.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridUsuarios.Location = New System.Drawing.Point(6, 528)
        Me.GridUsuarios.Name = "GridUsuarios"
        Me.GridUsuarios.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridUsuarios.ResourceKeyForTooltip = Nothing
        Me.GridUsuarios.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridUsuarios.ShowHandCursor = False
        Me.GridUsuarios.ShowPopUpForText = False
        Me.GridUsuarios.Size = New System.Drawing.Size(306, 120)
        Me.GridUsuarios.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridUsuarios.TabIndex = 24
        GridTableStyle2.CheckBoxOptions.CheckedValue = "1"
        GridTableStyle2.CheckBoxOptions.UncheckedValue = "0"
        GridTableStyle2.Font.Bold = False
        GridTableStyle2.Font.Facename = "Tahoma"
        GridTableStyle2.Font.Italic = False
        GridTableStyle2.Font.Size = 8.0!
        GridTableStyle2.Font.Strikeout = False
        GridTableStyle2.Font.Underline = False
        Me.GridUsuarios.TableStyle = GridTableStyle2
        Me.GridUsuarios.ThemesEnabled = True
        '
        'GridAcciones
        '
        Me.GridAcciones.AllowDragSelectedCols = True
        Me.GridAcciones.AllowResizeToFit = False
        Me.GridAcciones.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridAcciones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridAcciones.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridAcciones.EnableAddNew = False
        Me.GridAcciones.EnableEdit = False
        Me.GridAcciones.EnableRemove = False
        Me.GridAcciones.ExtendedTextColumns = Nothing
        Me.GridAcciones.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridAcciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridAcciones.Location = New System.Drawing.Point(314, 528)
        Me.GridAcciones.Name = "GridAcciones"
        Me.GridAcciones.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridAcciones.ResourceKeyForTooltip = Nothing
        Me.GridAcciones.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridAcciones.ShowHandCursor = False
        Me.GridAcciones.ShowPopUpForText = False
        Me.GridAcciones.Size = New System.Drawing.Size(504, 120)
        Me.GridAcciones.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridAcciones.TabIndex = 25
        GridTableStyle3.CheckBoxOptions.CheckedValue = "1"
        GridTableStyle3.CheckBoxOptions.UncheckedValue = "0"
        GridTableStyle3.Font.Bold = False
        GridTableStyle3.Font.Facename = "Tahoma"
        GridTableStyle3.Font.Italic = False
        GridTableStyle3.Font.Size = 8.0!
        GridTableStyle3.Font.Strikeout = False
        GridTableStyle3.Font.Underline = False
        Me.GridAcciones.TableStyle = GridTableStyle3
        Me.GridAcciones.ThemesEnabled = True
        '
        'labelProceso
        '
        Me.labelProceso.AllowChangeColor = False
        Me.labelProceso.BackColor = System.Drawing.SystemColors.Window
        Me.labelProceso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProceso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProceso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProceso.Location = New System.Drawing.Point(224, 40)
        Me.labelProceso.Multiline = True
        Me.labelProceso.Name = "labelProceso"
        Me.labelProceso.ReadOnly = True
        Me.labelProceso.ResourceKeyForTooltip = Nothing
        Me.labelProceso.Size = New System.Drawing.Size(64, 24)
        Me.labelProceso.TabIndex = 291
        Me.labelProceso.TabStop = False
        Me.labelProceso.Text = "Proceso"
        Me.labelProceso.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboProcesos
        '
        Me.comboProcesos.AllowChangeColor = False
        Me.comboProcesos.AutoComplete = True
        Me.comboProcesos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboProcesos.DisplayMember = Nothing
        Me.comboProcesos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboProcesos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboProcesos.Location = New System.Drawing.Point(288, 40)
        Me.comboProcesos.Name = "comboProcesos"
        Me.comboProcesos.ResourceKeyForTooltip = Nothing
        Me.comboProcesos.Size = New System.Drawing.Size(112, 24)
        Me.comboProcesos.TabIndex = 3
        Me.comboProcesos.ValueMember = Nothing
        '
        'comboUsuarioCierre
        '
        Me.comboUsuarioCierre.AllowChangeColor = False
        Me.comboUsuarioCierre.AutoComplete = True
        Me.comboUsuarioCierre.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioCierre.DisplayMember = Nothing
        Me.comboUsuarioCierre.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioCierre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboUsuarioCierre.Location = New System.Drawing.Point(288, 16)
        Me.comboUsuarioCierre.Name = "comboUsuarioCierre"
        Me.comboUsuarioCierre.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioCierre.Size = New System.Drawing.Size(112, 24)
        Me.comboUsuarioCierre.TabIndex = 17
        Me.comboUsuarioCierre.ValueMember = Nothing
        '
        'TextBoxObservaciones
        '
        Me.TextBoxObservaciones.AllowChangeColor = False
        Me.TextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxObservaciones.DecimalNumber = 0
        Me.TextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxObservaciones.Location = New System.Drawing.Point(96, 64)
        Me.TextBoxObservaciones.MaxLength = 250
        Me.TextBoxObservaciones.Name = "TextBoxObservaciones"
        Me.TextBoxObservaciones.NumberOfDecimalDigits = 0
        Me.TextBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.TextBoxObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxObservaciones.Size = New System.Drawing.Size(448, 24)
        Me.TextBoxObservaciones.StoreDecimalNumber = False
        Me.TextBoxObservaciones.TabIndex = 19
        Me.TextBoxObservaciones.Text = ""
        '
        'labelSolucion
        '
        Me.labelSolucion.AllowChangeColor = False
        Me.labelSolucion.BackColor = System.Drawing.SystemColors.Window
        Me.labelSolucion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSolucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelSolucion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelSolucion.Location = New System.Drawing.Point(16, 40)
        Me.labelSolucion.Multiline = True
        Me.labelSolucion.Name = "labelSolucion"
        Me.labelSolucion.ReadOnly = True
        Me.labelSolucion.ResourceKeyForTooltip = Nothing
        Me.labelSolucion.Size = New System.Drawing.Size(80, 24)
        Me.labelSolucion.TabIndex = 316
        Me.labelSolucion.TabStop = False
        Me.labelSolucion.Text = "Solución"
        Me.labelSolucion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textBoxSolucion
        '
        Me.textBoxSolucion.AllowChangeColor = False
        Me.textBoxSolucion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxSolucion.DecimalNumber = 0
        Me.textBoxSolucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxSolucion.Location = New System.Drawing.Point(96, 40)
        Me.textBoxSolucion.MaxLength = 250
        Me.textBoxSolucion.Name = "textBoxSolucion"
        Me.textBoxSolucion.NumberOfDecimalDigits = 0
        Me.textBoxSolucion.ResourceKeyForTooltip = Nothing
        Me.textBoxSolucion.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textBoxSolucion.Size = New System.Drawing.Size(448, 24)
        Me.textBoxSolucion.StoreDecimalNumber = False
        Me.textBoxSolucion.TabIndex = 18
        Me.textBoxSolucion.Text = ""
        '
        'ComboBoxEstadoResolucion
        '
        Me.ComboBoxEstadoResolucion.AllowChangeColor = False
        Me.ComboBoxEstadoResolucion.AutoComplete = False
        Me.ComboBoxEstadoResolucion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxEstadoResolucion.DisplayMember = Nothing
        Me.ComboBoxEstadoResolucion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEstadoResolucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxEstadoResolucion.Location = New System.Drawing.Point(96, 16)
        Me.ComboBoxEstadoResolucion.Name = "ComboBoxEstadoResolucion"
        Me.ComboBoxEstadoResolucion.ResourceKeyForTooltip = Nothing
        Me.ComboBoxEstadoResolucion.Size = New System.Drawing.Size(96, 24)
        Me.ComboBoxEstadoResolucion.TabIndex = 16
        Me.ComboBoxEstadoResolucion.ValueMember = Nothing
        '
        'labelEstadoResolucion
        '
        Me.labelEstadoResolucion.AllowChangeColor = False
        Me.labelEstadoResolucion.BackColor = System.Drawing.SystemColors.Window
        Me.labelEstadoResolucion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstadoResolucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstadoResolucion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstadoResolucion.Location = New System.Drawing.Point(8, 16)
        Me.labelEstadoResolucion.Multiline = True
        Me.labelEstadoResolucion.Name = "labelEstadoResolucion"
        Me.labelEstadoResolucion.ReadOnly = True
        Me.labelEstadoResolucion.ResourceKeyForTooltip = Nothing
        Me.labelEstadoResolucion.Size = New System.Drawing.Size(88, 24)
        Me.labelEstadoResolucion.TabIndex = 311
        Me.labelEstadoResolucion.TabStop = False
        Me.labelEstadoResolucion.Text = "Estado res."
        Me.labelEstadoResolucion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'comboTipoDeteccion
        '
        Me.comboTipoDeteccion.AllowChangeColor = False
        Me.comboTipoDeteccion.AutoComplete = False
        Me.comboTipoDeteccion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoDeteccion.DisplayMember = Nothing
        Me.comboTipoDeteccion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoDeteccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoDeteccion.Location = New System.Drawing.Point(96, 40)
        Me.comboTipoDeteccion.Name = "comboTipoDeteccion"
        Me.comboTipoDeteccion.ResourceKeyForTooltip = Nothing
        Me.comboTipoDeteccion.Size = New System.Drawing.Size(96, 24)
        Me.comboTipoDeteccion.TabIndex = 2
        Me.comboTipoDeteccion.ValueMember = Nothing
        '
        'LabelTipoDeteccion
        '
        Me.LabelTipoDeteccion.AllowChangeColor = False
        Me.LabelTipoDeteccion.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTipoDeteccion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTipoDeteccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelTipoDeteccion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelTipoDeteccion.Location = New System.Drawing.Point(4, 40)
        Me.LabelTipoDeteccion.Multiline = True
        Me.LabelTipoDeteccion.Name = "LabelTipoDeteccion"
        Me.LabelTipoDeteccion.ReadOnly = True
        Me.LabelTipoDeteccion.ResourceKeyForTooltip = Nothing
        Me.LabelTipoDeteccion.Size = New System.Drawing.Size(96, 24)
        Me.LabelTipoDeteccion.TabIndex = 307
        Me.LabelTipoDeteccion.TabStop = False
        Me.LabelTipoDeteccion.Text = "Tipo Detección:"
        '
        'labelUsuarioCierre
        '
        Me.labelUsuarioCierre.AllowChangeColor = False
        Me.labelUsuarioCierre.BackColor = System.Drawing.SystemColors.Window
        Me.labelUsuarioCierre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioCierre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelUsuarioCierre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUsuarioCierre.Location = New System.Drawing.Point(200, 16)
        Me.labelUsuarioCierre.Multiline = True
        Me.labelUsuarioCierre.Name = "labelUsuarioCierre"
        Me.labelUsuarioCierre.ReadOnly = True
        Me.labelUsuarioCierre.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioCierre.Size = New System.Drawing.Size(80, 17)
        Me.labelUsuarioCierre.TabIndex = 318
        Me.labelUsuarioCierre.TabStop = False
        Me.labelUsuarioCierre.Text = "Usu. Cierre"
        Me.labelUsuarioCierre.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelObservaciones
        '
        Me.labelObservaciones.AllowChangeColor = False
        Me.labelObservaciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelObservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelObservaciones.Location = New System.Drawing.Point(2, 64)
        Me.labelObservaciones.Multiline = True
        Me.labelObservaciones.Name = "labelObservaciones"
        Me.labelObservaciones.ReadOnly = True
        Me.labelObservaciones.ResourceKeyForTooltip = Nothing
        Me.labelObservaciones.Size = New System.Drawing.Size(94, 20)
        Me.labelObservaciones.TabIndex = 320
        Me.labelObservaciones.TabStop = False
        Me.labelObservaciones.Text = "Observaciones:"
        Me.labelObservaciones.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelUsuarioDeApertura
        '
        Me.labelUsuarioDeApertura.AllowChangeColor = False
        Me.labelUsuarioDeApertura.BackColor = System.Drawing.SystemColors.Window
        Me.labelUsuarioDeApertura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioDeApertura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelUsuarioDeApertura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUsuarioDeApertura.Location = New System.Drawing.Point(192, 16)
        Me.labelUsuarioDeApertura.Multiline = True
        Me.labelUsuarioDeApertura.Name = "labelUsuarioDeApertura"
        Me.labelUsuarioDeApertura.ReadOnly = True
        Me.labelUsuarioDeApertura.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioDeApertura.Size = New System.Drawing.Size(96, 17)
        Me.labelUsuarioDeApertura.TabIndex = 321
        Me.labelUsuarioDeApertura.TabStop = False
        Me.labelUsuarioDeApertura.Text = "Usu. Apertura"
        Me.labelUsuarioDeApertura.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelPrioridadInc
        '
        Me.labelPrioridadInc.AllowChangeColor = False
        Me.labelPrioridadInc.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrioridadInc.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrioridadInc.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPrioridadInc.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPrioridadInc.Location = New System.Drawing.Point(400, 40)
        Me.labelPrioridadInc.Multiline = True
        Me.labelPrioridadInc.Name = "labelPrioridadInc"
        Me.labelPrioridadInc.ReadOnly = True
        Me.labelPrioridadInc.ResourceKeyForTooltip = Nothing
        Me.labelPrioridadInc.Size = New System.Drawing.Size(72, 24)
        Me.labelPrioridadInc.TabIndex = 322
        Me.labelPrioridadInc.TabStop = False
        Me.labelPrioridadInc.Text = "Prioridade:"
        Me.labelPrioridadInc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelUsuarioActual
        '
        Me.labelUsuarioActual.AllowChangeColor = False
        Me.labelUsuarioActual.BackColor = System.Drawing.SystemColors.Window
        Me.labelUsuarioActual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuarioActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelUsuarioActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelUsuarioActual.Location = New System.Drawing.Point(560, 24)
        Me.labelUsuarioActual.Multiline = True
        Me.labelUsuarioActual.Name = "labelUsuarioActual"
        Me.labelUsuarioActual.ReadOnly = True
        Me.labelUsuarioActual.ResourceKeyForTooltip = Nothing
        Me.labelUsuarioActual.Size = New System.Drawing.Size(80, 17)
        Me.labelUsuarioActual.TabIndex = 324
        Me.labelUsuarioActual.TabStop = False
        Me.labelUsuarioActual.Text = "Usu. Actual"
        '
        'comboUsuarioActual
        '
        Me.comboUsuarioActual.AllowChangeColor = False
        Me.comboUsuarioActual.AutoComplete = True
        Me.comboUsuarioActual.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboUsuarioActual.DisplayMember = Nothing
        Me.comboUsuarioActual.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboUsuarioActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboUsuarioActual.Location = New System.Drawing.Point(640, 24)
        Me.comboUsuarioActual.Name = "comboUsuarioActual"
        Me.comboUsuarioActual.ResourceKeyForTooltip = Nothing
        Me.comboUsuarioActual.Size = New System.Drawing.Size(112, 24)
        Me.comboUsuarioActual.TabIndex = 11
        Me.comboUsuarioActual.ValueMember = Nothing
        '
        'gBoxFechaInicio
        '
        Me.gBoxFechaInicio.AllowChangeColor = False
        Me.gBoxFechaInicio.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.gBoxFechaInicio.Controls.Add(Me.LabelFechaFinal)
        Me.gBoxFechaInicio.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.gBoxFechaInicio.Controls.Add(Me.LabelFechaInicial)
        Me.gBoxFechaInicio.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gBoxFechaInicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gBoxFechaInicio.Location = New System.Drawing.Point(558, 48)
        Me.gBoxFechaInicio.Name = "gBoxFechaInicio"
        Me.gBoxFechaInicio.Size = New System.Drawing.Size(258, 50)
        Me.gBoxFechaInicio.TabIndex = 12
        Me.gBoxFechaInicio.TabStop = False
        Me.gBoxFechaInicio.text = "Fecha Inicio"
        '
        'LabelFechaFinDesde
        '
        Me.LabelFechaFinDesde.AllowChangeColor = False
        Me.LabelFechaFinDesde.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinDesde.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinDesde.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinDesde.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinDesde.Location = New System.Drawing.Point(2, 16)
        Me.LabelFechaFinDesde.Multiline = True
        Me.LabelFechaFinDesde.Name = "LabelFechaFinDesde"
        Me.LabelFechaFinDesde.ReadOnly = True
        Me.LabelFechaFinDesde.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinDesde.Size = New System.Drawing.Size(22, 20)
        Me.LabelFechaFinDesde.TabIndex = 251
        Me.LabelFechaFinDesde.TabStop = False
        Me.LabelFechaFinDesde.Text = "De"
        Me.LabelFechaFinDesde.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinDateTimePickerFechaFinI
        '
        Me.WinDateTimePickerFechaFinI.AllowChangeColor = False
        Me.WinDateTimePickerFechaFinI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaFinI.Checked = False
        Me.WinDateTimePickerFechaFinI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaFinI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaFinI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaFinI.Location = New System.Drawing.Point(22, 16)
        Me.WinDateTimePickerFechaFinI.Name = "WinDateTimePickerFechaFinI"
        Me.WinDateTimePickerFechaFinI.ShowCheckBox = True
        Me.WinDateTimePickerFechaFinI.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerFechaFinI.TabIndex = 14
        '
        'LabelFechaFinHasta
        '
        Me.LabelFechaFinHasta.AllowChangeColor = False
        Me.LabelFechaFinHasta.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinHasta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinHasta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinHasta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinHasta.Location = New System.Drawing.Point(134, 16)
        Me.LabelFechaFinHasta.Multiline = True
        Me.LabelFechaFinHasta.Name = "LabelFechaFinHasta"
        Me.LabelFechaFinHasta.ReadOnly = True
        Me.LabelFechaFinHasta.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinHasta.Size = New System.Drawing.Size(8, 20)
        Me.LabelFechaFinHasta.TabIndex = 252
        Me.LabelFechaFinHasta.TabStop = False
        Me.LabelFechaFinHasta.Text = "a"
        Me.LabelFechaFinHasta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinDateTimePickerFechaFinII
        '
        Me.WinDateTimePickerFechaFinII.AllowChangeColor = False
        Me.WinDateTimePickerFechaFinII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaFinII.Checked = False
        Me.WinDateTimePickerFechaFinII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaFinII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaFinII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaFinII.Location = New System.Drawing.Point(144, 16)
        Me.WinDateTimePickerFechaFinII.Name = "WinDateTimePickerFechaFinII"
        Me.WinDateTimePickerFechaFinII.ShowCheckBox = True
        Me.WinDateTimePickerFechaFinII.Size = New System.Drawing.Size(110, 24)
        Me.WinDateTimePickerFechaFinII.TabIndex = 15
        '
        'gBoxIncidencia
        '
        Me.gBoxIncidencia.AllowChangeColor = False
        Me.gBoxIncidencia.Controls.Add(Me.comboUsuarioApertura)
        Me.gBoxIncidencia.Controls.Add(Me.textboxCodigo)
        Me.gBoxIncidencia.Controls.Add(Me.labelCodigo)
        Me.gBoxIncidencia.Controls.Add(Me.labelCausas)
        Me.gBoxIncidencia.Controls.Add(Me.textBoxCausas)
        Me.gBoxIncidencia.Controls.Add(Me.labeldescripcion)
        Me.gBoxIncidencia.Controls.Add(Me.textboxDescripcion)
        Me.gBoxIncidencia.Controls.Add(Me.txtDocumento)
        Me.gBoxIncidencia.Controls.Add(Me.textboxcolegiado)
        Me.gBoxIncidencia.Controls.Add(Me.comboAmbito)
        Me.gBoxIncidencia.Controls.Add(Me.labelProceso)
        Me.gBoxIncidencia.Controls.Add(Me.comboProcesos)
        Me.gBoxIncidencia.Controls.Add(Me.comboTipoDeteccion)
        Me.gBoxIncidencia.Controls.Add(Me.LabelTipoDeteccion)
        Me.gBoxIncidencia.Controls.Add(Me.labelPrioridadInc)
        Me.gBoxIncidencia.Controls.Add(Me.comboPrioridad)
        Me.gBoxIncidencia.Controls.Add(Me.labelUsuarioDeApertura)
        Me.gBoxIncidencia.Controls.Add(Me.comboEstado)
        Me.gBoxIncidencia.Controls.Add(Me.labelEstado)
        Me.gBoxIncidencia.Controls.Add(Me.labelAmbito)
        Me.gBoxIncidencia.Controls.Add(Me.labelExpediente)
        Me.gBoxIncidencia.Controls.Add(Me.txtCodExpediente)
        Me.gBoxIncidencia.Controls.Add(Me.labelColegiado)
        Me.gBoxIncidencia.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gBoxIncidencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gBoxIncidencia.Location = New System.Drawing.Point(6, 6)
        Me.gBoxIncidencia.Name = "gBoxIncidencia"
        Me.gBoxIncidencia.Size = New System.Drawing.Size(549, 144)
        Me.gBoxIncidencia.TabIndex = 0
        Me.gBoxIncidencia.TabStop = False
        Me.gBoxIncidencia.text = "Incidencia"
        '
        'textboxCodigo
        '
        Me.textboxCodigo.AllowChangeColor = False
        Me.textboxCodigo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxCodigo.DecimalNumber = 0
        Me.textboxCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCodigo.Location = New System.Drawing.Point(472, 16)
        Me.textboxCodigo.MaxLength = 50
        Me.textboxCodigo.Name = "textboxCodigo"
        Me.textboxCodigo.NumberOfDecimalDigits = 0
        Me.textboxCodigo.ResourceKeyForTooltip = Nothing
        Me.textboxCodigo.Size = New System.Drawing.Size(72, 24)
        Me.textboxCodigo.StoreDecimalNumber = False
        Me.textboxCodigo.TabIndex = 2
        Me.textboxCodigo.Text = ""
        '
        'labelCodigo
        '
        Me.labelCodigo.AllowChangeColor = False
        Me.labelCodigo.BackColor = System.Drawing.SystemColors.Window
        Me.labelCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCodigo.Location = New System.Drawing.Point(408, 16)
        Me.labelCodigo.Multiline = True
        Me.labelCodigo.Name = "labelCodigo"
        Me.labelCodigo.ReadOnly = True
        Me.labelCodigo.ResourceKeyForTooltip = Nothing
        Me.labelCodigo.Size = New System.Drawing.Size(64, 20)
        Me.labelCodigo.TabIndex = 326
        Me.labelCodigo.TabStop = False
        Me.labelCodigo.Text = "Codigo"
        Me.labelCodigo.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'labelCausas
        '
        Me.labelCausas.AllowChangeColor = False
        Me.labelCausas.BackColor = System.Drawing.SystemColors.Window
        Me.labelCausas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCausas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCausas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCausas.Location = New System.Drawing.Point(8, 110)
        Me.labelCausas.Multiline = True
        Me.labelCausas.Name = "labelCausas"
        Me.labelCausas.ReadOnly = True
        Me.labelCausas.ResourceKeyForTooltip = Nothing
        Me.labelCausas.Size = New System.Drawing.Size(88, 32)
        Me.labelCausas.TabIndex = 324
        Me.labelCausas.TabStop = False
        Me.labelCausas.Text = "Causas problables"
        Me.labelCausas.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textBoxCausas
        '
        Me.textBoxCausas.AllowChangeColor = False
        Me.textBoxCausas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxCausas.DecimalNumber = 0
        Me.textBoxCausas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxCausas.Location = New System.Drawing.Point(96, 112)
        Me.textBoxCausas.MaxLength = 250
        Me.textBoxCausas.Name = "textBoxCausas"
        Me.textBoxCausas.NumberOfDecimalDigits = 0
        Me.textBoxCausas.ResourceKeyForTooltip = Nothing
        Me.textBoxCausas.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.textBoxCausas.Size = New System.Drawing.Size(448, 24)
        Me.textBoxCausas.StoreDecimalNumber = False
        Me.textBoxCausas.TabIndex = 10
        Me.textBoxCausas.Text = ""
        '
        'labeldescripcion
        '
        Me.labeldescripcion.AllowChangeColor = False
        Me.labeldescripcion.BackColor = System.Drawing.SystemColors.Window
        Me.labeldescripcion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labeldescripcion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labeldescripcion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labeldescripcion.Location = New System.Drawing.Point(16, 88)
        Me.labeldescripcion.Multiline = True
        Me.labeldescripcion.Name = "labeldescripcion"
        Me.labeldescripcion.ReadOnly = True
        Me.labeldescripcion.ResourceKeyForTooltip = Nothing
        Me.labeldescripcion.Size = New System.Drawing.Size(80, 24)
        Me.labeldescripcion.TabIndex = 286
        Me.labeldescripcion.TabStop = False
        Me.labeldescripcion.Text = "Descripcion"
        Me.labeldescripcion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'textboxDescripcion
        '
        Me.textboxDescripcion.AllowChangeColor = False
        Me.textboxDescripcion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxDescripcion.DecimalNumber = 0
        Me.textboxDescripcion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxDescripcion.Location = New System.Drawing.Point(96, 88)
        Me.textboxDescripcion.MaxLength = 250
        Me.textboxDescripcion.Name = "textboxDescripcion"
        Me.textboxDescripcion.NumberOfDecimalDigits = 0
        Me.textboxDescripcion.ResourceKeyForTooltip = Nothing
        Me.textboxDescripcion.Size = New System.Drawing.Size(448, 24)
        Me.textboxDescripcion.StoreDecimalNumber = False
        Me.textboxDescripcion.TabIndex = 9
        Me.textboxDescripcion.Text = ""
        '
        'gBoxResolucion
        '
        Me.gBoxResolucion.AllowChangeColor = False
        Me.gBoxResolucion.Controls.Add(Me.TextBoxObservaciones)
        Me.gBoxResolucion.Controls.Add(Me.ComboBoxEstadoResolucion)
        Me.gBoxResolucion.Controls.Add(Me.labelEstadoResolucion)
        Me.gBoxResolucion.Controls.Add(Me.comboUsuarioCierre)
        Me.gBoxResolucion.Controls.Add(Me.labelUsuarioCierre)
        Me.gBoxResolucion.Controls.Add(Me.labelObservaciones)
        Me.gBoxResolucion.Controls.Add(Me.labelSolucion)
        Me.gBoxResolucion.Controls.Add(Me.textBoxSolucion)
        Me.gBoxResolucion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gBoxResolucion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gBoxResolucion.Location = New System.Drawing.Point(6, 150)
        Me.gBoxResolucion.Name = "gBoxResolucion"
        Me.gBoxResolucion.Size = New System.Drawing.Size(549, 96)
        Me.gBoxResolucion.TabIndex = 16
        Me.gBoxResolucion.TabStop = False
        Me.gBoxResolucion.text = "Resolución"
        '
        'gBoxFechaFin
        '
        Me.gBoxFechaFin.AllowChangeColor = False
        Me.gBoxFechaFin.Controls.Add(Me.WinDateTimePickerFechaFinI)
        Me.gBoxFechaFin.Controls.Add(Me.LabelFechaFinDesde)
        Me.gBoxFechaFin.Controls.Add(Me.LabelFechaFinHasta)
        Me.gBoxFechaFin.Controls.Add(Me.WinDateTimePickerFechaFinII)
        Me.gBoxFechaFin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.gBoxFechaFin.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gBoxFechaFin.Location = New System.Drawing.Point(558, 102)
        Me.gBoxFechaFin.Name = "gBoxFechaFin"
        Me.gBoxFechaFin.Size = New System.Drawing.Size(258, 48)
        Me.gBoxFechaFin.TabIndex = 325
        Me.gBoxFechaFin.TabStop = False
        Me.gBoxFechaFin.text = "Fecha Fin"
        '
        'FormGC
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1080, 678)
        Me.ControlBox = False
        Me.Controls.Add(Me.comboUsuarioActual)
        Me.Controls.Add(Me.gBoxFechaInicio)
        Me.Controls.Add(Me.gBoxFechaFin)
        Me.Controls.Add(Me.gBoxResolucion)
        Me.Controls.Add(Me.gBoxIncidencia)
        Me.Controls.Add(Me.labelUsuarioActual)
        Me.Controls.Add(Me.groupSGC)
        Me.Controls.Add(Me.GridAcciones)
        Me.Controls.Add(Me.GridUsuarios)
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.Labelnumeroregistros)
        Me.Controls.Add(Me.GridTareas)
        Me.Name = "FormGC"
        Me.Text = "Cola SGC incidencias"
        Me.Controls.SetChildIndex(Me.GridTareas, 0)
        Me.Controls.SetChildIndex(Me.Labelnumeroregistros, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        Me.Controls.SetChildIndex(Me.GridUsuarios, 0)
        Me.Controls.SetChildIndex(Me.GridAcciones, 0)
        Me.Controls.SetChildIndex(Me.groupSGC, 0)
        Me.Controls.SetChildIndex(Me.labelUsuarioActual, 0)
        Me.Controls.SetChildIndex(Me.gBoxIncidencia, 0)
        Me.Controls.SetChildIndex(Me.gBoxResolucion, 0)
        Me.Controls.SetChildIndex(Me.gBoxFechaFin, 0)
        Me.Controls.SetChildIndex(Me.gBoxFechaInicio, 0)
        Me.Controls.SetChildIndex(Me.comboUsuarioActual, 0)
        CType(Me.GridTareas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupSGC.ResumeLayout(False)
        CType(Me.GridUsuarios, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridAcciones, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gBoxFechaInicio.ResumeLayout(False)
        Me.gBoxIncidencia.ResumeLayout(False)
        Me.gBoxResolucion.ResumeLayout(False)
        Me.gBoxFechaFin.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
