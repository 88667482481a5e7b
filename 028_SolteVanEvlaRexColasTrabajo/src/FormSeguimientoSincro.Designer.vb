Imports Gui.Forms
Partial Class FormSeguimientoSincro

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

    Friend WithEvents WinDataGridDocs As WinDataGrid
    Friend WithEvents LabelFechaFinal As WinLabel
    Friend WithEvents WinDateTimePickerFechaEntradaII As WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaI As WinDateTimePicker
    Friend WithEvents textboxEntidad As Gui.Forms.WinTextBox
    Friend WithEvents LabelColegiado As Gui.Forms.WinLabel
    Friend WithEvents LabelBuscar As Gui.Forms.WinLabel
    Friend WithEvents cboFiltro As Gui.Forms.WinComboBox
    Friend WithEvents Labelregistros As Gui.Forms.WinLabel
    Public WithEvents TextoBoxRegistros As Gui.Forms.WinTextBox
    Public WithEvents TextBoxUsuarios As Gui.Forms.WinTextBox
    Friend WithEvents LabelUsuarios As WinLabel
    Friend WithEvents WinDataGridSincroPen As WinDataGrid
    Friend WithEvents cboTablas As Gui.Forms.WinComboBox
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents buttonAceptar As WinButton
    Friend WithEvents labelDatos As WinLabel
    Friend WithEvents LabelColPendiente As WinLabel
    Friend WithEvents buttonSincro As WinButton
    Friend WithEvents WinDataGridRegistros As Gui.Forms.WinDataGrid
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.WinDataGridDocs = New Gui.Forms.WinDataGrid
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.textboxEntidad = New Gui.Forms.WinTextBox
        Me.LabelColegiado = New Gui.Forms.WinLabel
        Me.cboFiltro = New Gui.Forms.WinComboBox
        Me.LabelBuscar = New Gui.Forms.WinLabel
        Me.Labelregistros = New Gui.Forms.WinLabel
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.TextBoxUsuarios = New Gui.Forms.WinTextBox
        Me.LabelUsuarios = New Gui.Forms.WinLabel
        Me.WinDataGridSincroPen = New Gui.Forms.WinDataGrid
        Me.cboTablas = New Gui.Forms.WinComboBox
        Me.LabelColPendiente = New Gui.Forms.WinLabel
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.labelDatos = New Gui.Forms.WinLabel
        Me.buttonSincro = New Gui.Forms.WinButton
        Me.WinDataGridRegistros = New Gui.Forms.WinDataGrid
        CType(Me.WinDataGridDocs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinDataGridSincroPen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinDataGridRegistros, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinDataGridDocs
        '
        Me.WinDataGridDocs.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.None
        Me.WinDataGridDocs.AllowDragSelectedCols = True
        Me.WinDataGridDocs.AllowResizeToFit = False
        Me.WinDataGridDocs.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridDocs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinDataGridDocs.BackColor = System.Drawing.Color.White
        Me.WinDataGridDocs.ExtendedTextColumns = Nothing
        Me.WinDataGridDocs.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridDocs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridDocs.Location = New System.Drawing.Point(8, 64)
        Me.WinDataGridDocs.Name = "WinDataGridDocs"
        Me.WinDataGridDocs.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridDocs.Properties.DisplayHorzLines = False
        Me.WinDataGridDocs.Properties.DisplayVertLines = False
        Me.WinDataGridDocs.ResourceKeyForTooltip = Nothing
        Me.WinDataGridDocs.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.WinDataGridDocs.ShowHandCursor = False
        Me.WinDataGridDocs.ShowPopUpForText = False
        Me.WinDataGridDocs.Size = New System.Drawing.Size(1220, 442)
        Me.WinDataGridDocs.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.WinDataGridDocs.TabIndex = 6
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridDocs.TableStyle = GridStyleInfo1
        Me.WinDataGridDocs.ThemesEnabled = True
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.AllowChangeColor = False
        Me.LabelFechaFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(192, 28)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(48, 20)
        Me.LabelFechaFinal.TabIndex = 15
        Me.LabelFechaFinal.TabStop = False
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(12, 26)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(56, 20)
        Me.LabelFechaInicial.TabIndex = 14
        Me.LabelFechaInicial.TabStop = False
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaII.CustomFormat = "dd-MM-yyyy HH:mm"
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(240, 24)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(116, 21)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 2
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.CustomFormat = "dd-MM-yyyy HH:mm"
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(68, 24)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(118, 21)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 1
        '
        'textboxEntidad
        '
        Me.textboxEntidad.AllowChangeColor = False
        Me.textboxEntidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxEntidad.DecimalNumber = 0
        Me.textboxEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEntidad.Location = New System.Drawing.Point(694, 23)
        Me.textboxEntidad.MaxLength = 0
        Me.textboxEntidad.Name = "textboxEntidad"
        Me.textboxEntidad.NumberOfDecimalDigits = 0
        Me.textboxEntidad.ResourceKeyForTooltip = Nothing
        Me.textboxEntidad.Size = New System.Drawing.Size(56, 24)
        Me.textboxEntidad.StoreDecimalNumber = False
        Me.textboxEntidad.TabIndex = 0
        Me.textboxEntidad.Text = " "
        '
        'LabelColegiado
        '
        Me.LabelColegiado.AllowChangeColor = False
        Me.LabelColegiado.BackColor = System.Drawing.SystemColors.Window
        Me.LabelColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColegiado.Location = New System.Drawing.Point(644, 28)
        Me.LabelColegiado.Multiline = True
        Me.LabelColegiado.Name = "LabelColegiado"
        Me.LabelColegiado.ReadOnly = True
        Me.LabelColegiado.ResourceKeyForTooltip = Nothing
        Me.LabelColegiado.Size = New System.Drawing.Size(52, 20)
        Me.LabelColegiado.TabIndex = 17
        Me.LabelColegiado.TabStop = False
        Me.LabelColegiado.Text = "Nº Col."
        '
        'cboFiltro
        '
        Me.cboFiltro.AllowChangeColor = False
        Me.cboFiltro.AutoComplete = False
        Me.cboFiltro.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cboFiltro.DisplayMember = Nothing
        Me.cboFiltro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFiltro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cboFiltro.Items.AddRange(New Object() {"", ": Check ", ": Check n", ": CheckFailed ", ": SincronizaciónFinalizada", ": UltimaSincronizacionComprobada", ": Error", ".pdf Size", ": Read", ": Write"})
        Me.cboFiltro.Location = New System.Drawing.Point(408, 24)
        Me.cboFiltro.MaxDropDownItems = 9
        Me.cboFiltro.Name = "cboFiltro"
        Me.cboFiltro.ResourceKeyForTooltip = Nothing
        Me.cboFiltro.Size = New System.Drawing.Size(230, 24)
        Me.cboFiltro.TabIndex = 3
        Me.cboFiltro.ValueMember = Nothing
        '
        'LabelBuscar
        '
        Me.LabelBuscar.AllowChangeColor = False
        Me.LabelBuscar.BackColor = System.Drawing.SystemColors.Window
        Me.LabelBuscar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelBuscar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelBuscar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelBuscar.Location = New System.Drawing.Point(362, 28)
        Me.LabelBuscar.Multiline = True
        Me.LabelBuscar.Name = "LabelBuscar"
        Me.LabelBuscar.ReadOnly = True
        Me.LabelBuscar.ResourceKeyForTooltip = Nothing
        Me.LabelBuscar.Size = New System.Drawing.Size(48, 20)
        Me.LabelBuscar.TabIndex = 24
        Me.LabelBuscar.TabStop = False
        '
        'Labelregistros
        '
        Me.Labelregistros.AllowChangeColor = False
        Me.Labelregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelregistros.Location = New System.Drawing.Point(759, 27)
        Me.Labelregistros.Multiline = True
        Me.Labelregistros.Name = "Labelregistros"
        Me.Labelregistros.ReadOnly = True
        Me.Labelregistros.ResourceKeyForTooltip = Nothing
        Me.Labelregistros.Size = New System.Drawing.Size(140, 20)
        Me.Labelregistros.TabIndex = 25
        Me.Labelregistros.TabStop = False
        Me.Labelregistros.Text = "Registros encontrados:"
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = 0
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(896, 28)
        Me.TextoBoxRegistros.MaxLength = 250
        Me.TextoBoxRegistros.Name = "TextoBoxRegistros"
        Me.TextoBoxRegistros.NumberOfDecimalDigits = 2
        Me.TextoBoxRegistros.ResourceKeyForTooltip = Nothing
        Me.TextoBoxRegistros.Size = New System.Drawing.Size(56, 24)
        Me.TextoBoxRegistros.StoreDecimalNumber = False
        Me.TextoBoxRegistros.TabIndex = 26
        '
        'TextBoxUsuarios
        '
        Me.TextBoxUsuarios.AllowChangeColor = False
        Me.TextBoxUsuarios.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxUsuarios.DecimalNumber = 0
        Me.TextBoxUsuarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxUsuarios.Location = New System.Drawing.Point(1008, 28)
        Me.TextBoxUsuarios.MaxLength = 250
        Me.TextBoxUsuarios.Name = "TextBoxUsuarios"
        Me.TextBoxUsuarios.NumberOfDecimalDigits = 2
        Me.TextBoxUsuarios.ResourceKeyForTooltip = Nothing
        Me.TextBoxUsuarios.Size = New System.Drawing.Size(48, 24)
        Me.TextBoxUsuarios.StoreDecimalNumber = False
        Me.TextBoxUsuarios.TabIndex = 27
        '
        'LabelUsuarios
        '
        Me.LabelUsuarios.AllowChangeColor = False
        Me.LabelUsuarios.BackColor = System.Drawing.SystemColors.Window
        Me.LabelUsuarios.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelUsuarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelUsuarios.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelUsuarios.Location = New System.Drawing.Point(952, 28)
        Me.LabelUsuarios.Multiline = True
        Me.LabelUsuarios.Name = "LabelUsuarios"
        Me.LabelUsuarios.ReadOnly = True
        Me.LabelUsuarios.ResourceKeyForTooltip = Nothing
        Me.LabelUsuarios.Size = New System.Drawing.Size(56, 20)
        Me.LabelUsuarios.TabIndex = 28
        Me.LabelUsuarios.TabStop = False
        Me.LabelUsuarios.Text = "Usuarios"
        '
        'WinDataGridSincroPen
        '
        Me.WinDataGridSincroPen.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.None
        Me.WinDataGridSincroPen.AllowDragSelectedCols = True
        Me.WinDataGridSincroPen.AllowResizeToFit = False
        Me.WinDataGridSincroPen.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridSincroPen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinDataGridSincroPen.BackColor = System.Drawing.Color.White
        Me.WinDataGridSincroPen.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ExcelLikeSelection) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.WinDataGridSincroPen.ExtendedTextColumns = Nothing
        Me.WinDataGridSincroPen.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridSincroPen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridSincroPen.Location = New System.Drawing.Point(8, 64)
        Me.WinDataGridSincroPen.Name = "WinDataGridSincroPen"
        Me.WinDataGridSincroPen.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridSincroPen.Properties.DisplayHorzLines = False
        Me.WinDataGridSincroPen.Properties.DisplayVertLines = False
        Me.WinDataGridSincroPen.ResourceKeyForTooltip = Nothing
        Me.WinDataGridSincroPen.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.WinDataGridSincroPen.ShowHandCursor = True
        Me.WinDataGridSincroPen.ShowPopUpForText = False
        Me.WinDataGridSincroPen.Size = New System.Drawing.Size(440, 480)
        Me.WinDataGridSincroPen.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.WinDataGridSincroPen.TabIndex = 29
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.WinDataGridSincroPen.TableStyle = GridStyleInfo2
        Me.WinDataGridSincroPen.ThemesEnabled = True
        '
        'cboTablas
        '
        Me.cboTablas.AllowChangeColor = False
        Me.cboTablas.AutoComplete = False
        Me.cboTablas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cboTablas.DisplayMember = Nothing
        Me.cboTablas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTablas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cboTablas.Location = New System.Drawing.Point(248, 80)
        Me.cboTablas.MaxDropDownItems = 9
        Me.cboTablas.Name = "cboTablas"
        Me.cboTablas.ResourceKeyForTooltip = Nothing
        Me.cboTablas.Size = New System.Drawing.Size(400, 24)
        Me.cboTablas.TabIndex = 4
        Me.cboTablas.ValueMember = Nothing
        Me.cboTablas.Visible = False
        '
        'LabelColPendiente
        '
        Me.LabelColPendiente.AllowChangeColor = False
        Me.LabelColPendiente.BackColor = System.Drawing.SystemColors.Window
        Me.LabelColPendiente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelColPendiente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColPendiente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColPendiente.Location = New System.Drawing.Point(24, 80)
        Me.LabelColPendiente.Multiline = True
        Me.LabelColPendiente.Name = "LabelColPendiente"
        Me.LabelColPendiente.ReadOnly = True
        Me.LabelColPendiente.ResourceKeyForTooltip = Nothing
        Me.LabelColPendiente.Size = New System.Drawing.Size(48, 20)
        Me.LabelColPendiente.TabIndex = 31
        Me.LabelColPendiente.TabStop = False
        Me.LabelColPendiente.Visible = False
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(656, 80)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(72, 22)
        Me.buttonAceptar.TabIndex = 5
        Me.buttonAceptar.Text = "Aceptar"
        '
        'labelDatos
        '
        Me.labelDatos.AllowChangeColor = False
        Me.labelDatos.BackColor = System.Drawing.SystemColors.Window
        Me.labelDatos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDatos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDatos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDatos.Location = New System.Drawing.Point(80, 80)
        Me.labelDatos.Multiline = True
        Me.labelDatos.Name = "labelDatos"
        Me.labelDatos.ReadOnly = True
        Me.labelDatos.ResourceKeyForTooltip = Nothing
        Me.labelDatos.Size = New System.Drawing.Size(160, 20)
        Me.labelDatos.TabIndex = 34
        Me.labelDatos.TabStop = False
        Me.labelDatos.Visible = False
        '
        'buttonSincro
        '
        Me.buttonSincro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonSincro.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonSincro.Location = New System.Drawing.Point(656, 112)
        Me.buttonSincro.Name = "buttonSincro"
        Me.buttonSincro.ResourceKeyForBgImage = Nothing
        Me.buttonSincro.ResourceKeyForTooltip = Nothing
        Me.buttonSincro.Size = New System.Drawing.Size(208, 22)
        Me.buttonSincro.TabIndex = 6
        Me.buttonSincro.Text = "Sincronizar"
        Me.buttonSincro.Visible = False
        '
        'WinDataGridRegistros
        '
        Me.WinDataGridRegistros.AllowDragSelectedCols = True
        Me.WinDataGridRegistros.AllowResizeToFit = False
        Me.WinDataGridRegistros.AllowSelection = CType((((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend), Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.WinDataGridRegistros.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridRegistros.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinDataGridRegistros.BackColor = System.Drawing.Color.White
        Me.WinDataGridRegistros.ExtendedTextColumns = Nothing
        Me.WinDataGridRegistros.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridRegistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.WinDataGridRegistros.Location = New System.Drawing.Point(16, 144)
        Me.WinDataGridRegistros.Name = "WinDataGridRegistros"
        Me.WinDataGridRegistros.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridRegistros.Properties.DisplayHorzLines = False
        Me.WinDataGridRegistros.Properties.DisplayVertLines = False
        Me.WinDataGridRegistros.ResourceKeyForTooltip = Nothing
        Me.WinDataGridRegistros.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.WinDataGridRegistros.ShowHandCursor = False
        Me.WinDataGridRegistros.ShowPopUpForText = False
        Me.WinDataGridRegistros.Size = New System.Drawing.Size(1208, 350)
        Me.WinDataGridRegistros.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGridRegistros.TabIndex = 36
        GridStyleInfo3.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo3.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo3.Font.Bold = False
        GridStyleInfo3.Font.Facename = "Tahoma"
        GridStyleInfo3.Font.Italic = False
        GridStyleInfo3.Font.Size = 8.0!
        GridStyleInfo3.Font.Strikeout = False
        GridStyleInfo3.Font.Underline = False
        Me.WinDataGridRegistros.TableStyle = GridStyleInfo3
        Me.WinDataGridRegistros.ThemesEnabled = True
        '
        'FormSeguimientoSincro
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1256, 558)
        Me.Controls.Add(Me.textboxEntidad)
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.cboFiltro)
        Me.Controls.Add(Me.buttonSincro)
        Me.Controls.Add(Me.WinDataGridRegistros)
        Me.Controls.Add(Me.labelDatos)
        Me.Controls.Add(Me.buttonAceptar)
        Me.Controls.Add(Me.LabelColPendiente)
        Me.Controls.Add(Me.cboTablas)
        Me.Controls.Add(Me.WinDataGridSincroPen)
        Me.Controls.Add(Me.LabelUsuarios)
        Me.Controls.Add(Me.TextBoxUsuarios)
        Me.Controls.Add(Me.LabelBuscar)
        Me.Controls.Add(Me.LabelColegiado)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.WinDataGridDocs)
        Me.Controls.Add(Me.Labelregistros)
        Me.Name = "FormSeguimientoSincro"
        Me.Text = "Seguimiento Sincro"
        Me.Controls.SetChildIndex(Me.Labelregistros, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridDocs, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.LabelColegiado, 0)
        Me.Controls.SetChildIndex(Me.LabelBuscar, 0)
        Me.Controls.SetChildIndex(Me.TextBoxUsuarios, 0)
        Me.Controls.SetChildIndex(Me.LabelUsuarios, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridSincroPen, 0)
        Me.Controls.SetChildIndex(Me.cboTablas, 0)
        Me.Controls.SetChildIndex(Me.LabelColPendiente, 0)
        Me.Controls.SetChildIndex(Me.buttonAceptar, 0)
        Me.Controls.SetChildIndex(Me.labelDatos, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridRegistros, 0)
        Me.Controls.SetChildIndex(Me.buttonSincro, 0)
        Me.Controls.SetChildIndex(Me.cboFiltro, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        Me.Controls.SetChildIndex(Me.textboxEntidad, 0)
        CType(Me.WinDataGridDocs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinDataGridSincroPen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinDataGridRegistros, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
