Imports Gui
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Provider
Imports Gui.Forms
Imports Gui.VisualSettings

Partial Class FormGestionVisado
    Inherits WinForm


#Region " Código generado por el Diseñador de Windows Forms "

    'Form invalida a Dispose para limpiar la lista de componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents panelBotones As PanelRedondo
    Public WithEvents buttonCancelar As WinButton
    Public WithEvents buttonGuardar As WinButton
    Public WithEvents GridGestionVisado As WinDataGrid
    Friend WithEvents LabelFechaFinal As WinLabel
    Friend WithEvents LabelFechaInicial As WinLabel
    Friend WithEvents WinDateTimePickerFechaEntradaII As WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaI As WinDateTimePicker
    Friend WithEvents checkboxPendientesAprobadoTecnico As WinCheckBox
    Friend WithEvents CheckBoxPendientesModificacionesTecnicas As WinCheckBox
    Friend WithEvents CheckBoxAprobadoTecnico As WinCheckBox
    Friend WithEvents Labelusuario As WinLabel
    Friend WithEvents cboVisadores As WinComboBox
    Friend WithEvents Labelnumeroregistros As WinLabel
    Public WithEvents TextoBoxRegistros As WinTextBox
    Friend WithEvents picturePendienteModificacionesTecnicas As WinPictureBox
    Friend WithEvents CheckBoxPendienteEnvio As WinCheckBox
    Friend WithEvents picturePendienteAprobadoTecnicoCorregido As WinPictureBox
    Friend WithEvents PictureAprobadoTecnico As WinPictureBox
    Friend WithEvents PicturePreparadoParaRetirar As WinPictureBox
    Friend WithEvents picturePendienteEnvio As WinPictureBox
    Friend WithEvents picturePendienteAprobadoTecnico As WinPictureBox
    Friend WithEvents labelpeso As WinLabel
    Public WithEvents textboxpeso As WinTextBox
    Friend WithEvents checkedListDelegaciones As System.Windows.Forms.CheckedListBox
    Friend WithEvents CheckBoxAprobadoAdministrativo As WinCheckBox
    Friend WithEvents CheckBoxPendienteAprobadoAdministrativo As WinCheckBox
    Friend WithEvents labelRevisadoAdm As WinLabel
    Friend WithEvents CheckBoxCFONoDiligenciados As WinCheckBox
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar utilizando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormGestionVisado))
        Me.GridGestionVisado = New Gui.Forms.WinDataGrid
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.checkboxPendientesAprobadoTecnico = New Gui.Forms.WinCheckBox
        Me.CheckBoxPendientesModificacionesTecnicas = New Gui.Forms.WinCheckBox
        Me.CheckBoxAprobadoTecnico = New Gui.Forms.WinCheckBox
        Me.cboVisadores = New Gui.Forms.WinComboBox
        Me.Labelusuario = New Gui.Forms.WinLabel
        Me.Labelnumeroregistros = New Gui.Forms.WinLabel
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.picturePendienteModificacionesTecnicas = New Gui.Forms.WinPictureBox
        Me.picturePendienteAprobadoTecnicoCorregido = New Gui.Forms.WinPictureBox
        Me.CheckBoxPendienteEnvio = New Gui.Forms.WinCheckBox
        Me.PictureAprobadoTecnico = New Gui.Forms.WinPictureBox
        Me.PicturePreparadoParaRetirar = New Gui.Forms.WinPictureBox
        Me.picturePendienteEnvio = New Gui.Forms.WinPictureBox
        Me.picturePendienteAprobadoTecnico = New Gui.Forms.WinPictureBox
        Me.textboxpeso = New Gui.Forms.WinTextBox
        Me.labelpeso = New Gui.Forms.WinLabel
        Me.checkedListDelegaciones = New System.Windows.Forms.CheckedListBox
        Me.CheckBoxAprobadoAdministrativo = New Gui.Forms.WinCheckBox
        Me.CheckBoxPendienteAprobadoAdministrativo = New Gui.Forms.WinCheckBox
        Me.labelRevisadoAdm = New Gui.Forms.WinLabel
        Me.CheckBoxCFONoDiligenciados = New Gui.Forms.WinCheckBox
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        CType(Me.GridGestionVisado, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picturePendienteModificacionesTecnicas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picturePendienteAprobadoTecnicoCorregido, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureAprobadoTecnico, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PicturePreparadoParaRetirar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picturePendienteEnvio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picturePendienteAprobadoTecnico, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridGestionVisado
        '
        Me.GridGestionVisado.AllowDragSelectedCols = True
        Me.GridGestionVisado.AllowResizeToFit = False
        Me.GridGestionVisado.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridGestionVisado.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridGestionVisado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.GridGestionVisado.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        GridBaseStyle1.Name = "Column Header"
        GridBaseStyle1.StyleInfo.BaseStyle = "Header"
        GridBaseStyle1.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle1.StyleInfo.Enabled = False
        GridBaseStyle1.StyleInfo.Font.Bold = False
        GridBaseStyle1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle2.Name = "Header"
        GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.CellType = "Header"
        GridBaseStyle2.StyleInfo.Font.Bold = True
        GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle3.Name = "Row Header"
        GridBaseStyle3.StyleInfo.BaseStyle = "Header"
        GridBaseStyle3.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle3.StyleInfo.Enabled = True
        GridBaseStyle3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridBaseStyle4.Name = "Standard"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle4.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        Me.GridGestionVisado.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
        Me.GridGestionVisado.EnableAddNew = False
        Me.GridGestionVisado.EnableEdit = False
        Me.GridGestionVisado.EnableRemove = False
        Me.GridGestionVisado.ExtendedTextColumns = Nothing
        Me.GridGestionVisado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridGestionVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridGestionVisado.Location = New System.Drawing.Point(8, 90)
        Me.GridGestionVisado.Name = "GridGestionVisado"
        Me.GridGestionVisado.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridGestionVisado.ResourceKeyForTooltip = Nothing
        Me.GridGestionVisado.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFocus
        Me.GridGestionVisado.ShowHandCursor = False
        Me.GridGestionVisado.ShowPopUpForText = False
        Me.GridGestionVisado.Size = New System.Drawing.Size(1144, 506)
        Me.GridGestionVisado.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridGestionVisado.TabIndex = 7
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridGestionVisado.TableStyle = GridStyleInfo1
        Me.GridGestionVisado.ThemesEnabled = True
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.AllowChangeColor = False
        Me.LabelFechaFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(8, 56)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(64, 20)
        Me.LabelFechaFinal.TabIndex = 16
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "Fecha Final"
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(8, 32)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(64, 20)
        Me.LabelFechaInicial.TabIndex = 15
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "Fecha Inicial"
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(72, 56)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 14
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(72, 32)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 13
        '
        'checkboxPendientesAprobadoTecnico
        '
        Me.checkboxPendientesAprobadoTecnico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxPendientesAprobadoTecnico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkboxPendientesAprobadoTecnico.Location = New System.Drawing.Point(238, 8)
        Me.checkboxPendientesAprobadoTecnico.Name = "checkboxPendientesAprobadoTecnico"
        Me.checkboxPendientesAprobadoTecnico.ResourceKeyForTooltip = Nothing
        Me.checkboxPendientesAprobadoTecnico.Size = New System.Drawing.Size(184, 16)
        Me.checkboxPendientesAprobadoTecnico.TabIndex = 18
        Me.checkboxPendientesAprobadoTecnico.Text = "Pendiente Aprobado Técnico"
        '
        'CheckBoxPendientesModificacionesTecnicas
        '
        Me.CheckBoxPendientesModificacionesTecnicas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxPendientesModificacionesTecnicas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxPendientesModificacionesTecnicas.Location = New System.Drawing.Point(238, 44)
        Me.CheckBoxPendientesModificacionesTecnicas.Name = "CheckBoxPendientesModificacionesTecnicas"
        Me.CheckBoxPendientesModificacionesTecnicas.ResourceKeyForTooltip = Nothing
        Me.CheckBoxPendientesModificacionesTecnicas.Size = New System.Drawing.Size(224, 16)
        Me.CheckBoxPendientesModificacionesTecnicas.TabIndex = 19
        Me.CheckBoxPendientesModificacionesTecnicas.Text = "Pendiente Modificaciones Técnicas"
        '
        'CheckBoxAprobadoTecnico
        '
        Me.CheckBoxAprobadoTecnico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxAprobadoTecnico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxAprobadoTecnico.Location = New System.Drawing.Point(238, 62)
        Me.CheckBoxAprobadoTecnico.Name = "CheckBoxAprobadoTecnico"
        Me.CheckBoxAprobadoTecnico.ResourceKeyForTooltip = Nothing
        Me.CheckBoxAprobadoTecnico.Size = New System.Drawing.Size(128, 16)
        Me.CheckBoxAprobadoTecnico.TabIndex = 21
        Me.CheckBoxAprobadoTecnico.Text = " Visado"
        '
        'cboVisadores
        '
        Me.cboVisadores.AllowChangeColor = False
        Me.cboVisadores.AutoComplete = False
        Me.cboVisadores.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cboVisadores.DisplayMember = Nothing
        Me.cboVisadores.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVisadores.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cboVisadores.Location = New System.Drawing.Point(72, 8)
        Me.cboVisadores.Name = "cboVisadores"
        Me.cboVisadores.ResourceKeyForTooltip = Nothing
        Me.cboVisadores.Size = New System.Drawing.Size(112, 24)
        Me.cboVisadores.TabIndex = 22
        Me.cboVisadores.ValueMember = Nothing
        '
        'Labelusuario
        '
        Me.Labelusuario.AllowChangeColor = False
        Me.Labelusuario.BackColor = System.Drawing.SystemColors.Window
        Me.Labelusuario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelusuario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelusuario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelusuario.Location = New System.Drawing.Point(8, 8)
        Me.Labelusuario.Multiline = True
        Me.Labelusuario.Name = "Labelusuario"
        Me.Labelusuario.ReadOnly = True
        Me.Labelusuario.ResourceKeyForTooltip = Nothing
        Me.Labelusuario.Size = New System.Drawing.Size(56, 20)
        Me.Labelusuario.TabIndex = 23
        Me.Labelusuario.TabStop = False
        Me.Labelusuario.Text = "Visador"
        '
        'Labelnumeroregistros
        '
        Me.Labelnumeroregistros.AllowChangeColor = False
        Me.Labelnumeroregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelnumeroregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelnumeroregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelnumeroregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelnumeroregistros.Location = New System.Drawing.Point(696, 40)
        Me.Labelnumeroregistros.Multiline = True
        Me.Labelnumeroregistros.Name = "Labelnumeroregistros"
        Me.Labelnumeroregistros.ReadOnly = True
        Me.Labelnumeroregistros.ResourceKeyForTooltip = Nothing
        Me.Labelnumeroregistros.Size = New System.Drawing.Size(64, 20)
        Me.Labelnumeroregistros.TabIndex = 24
        Me.Labelnumeroregistros.TabStop = False
        Me.Labelnumeroregistros.Text = "Registros:"
        Me.Labelnumeroregistros.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = 0
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(760, 40)
        Me.TextoBoxRegistros.MaxLength = 250
        Me.TextoBoxRegistros.Name = "TextoBoxRegistros"
        Me.TextoBoxRegistros.NumberOfDecimalDigits = 2
        Me.TextoBoxRegistros.ResourceKeyForTooltip = Nothing
        Me.TextoBoxRegistros.Size = New System.Drawing.Size(50, 24)
        Me.TextoBoxRegistros.StoreDecimalNumber = False
        Me.TextoBoxRegistros.TabIndex = 25
        '
        'picturePendienteModificacionesTecnicas
        '
        Me.picturePendienteModificacionesTecnicas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picturePendienteModificacionesTecnicas.Image = CType(resources.GetObject("picturePendienteModificacionesTecnicas.Image"), System.Drawing.Image)
        Me.picturePendienteModificacionesTecnicas.Location = New System.Drawing.Point(218, 44)
        Me.picturePendienteModificacionesTecnicas.Name = "picturePendienteModificacionesTecnicas"
        Me.picturePendienteModificacionesTecnicas.ResourceKeyForTooltip = Nothing
        Me.picturePendienteModificacionesTecnicas.Size = New System.Drawing.Size(16, 16)
        Me.picturePendienteModificacionesTecnicas.TabIndex = 240
        Me.picturePendienteModificacionesTecnicas.TabStop = False
        '
        'picturePendienteAprobadoTecnicoCorregido
        '
        Me.picturePendienteAprobadoTecnicoCorregido.Enabled = False
        Me.picturePendienteAprobadoTecnicoCorregido.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picturePendienteAprobadoTecnicoCorregido.Image = CType(resources.GetObject("picturePendienteAprobadoTecnicoCorregido.Image"), System.Drawing.Image)
        Me.picturePendienteAprobadoTecnicoCorregido.Location = New System.Drawing.Point(203, 8)
        Me.picturePendienteAprobadoTecnicoCorregido.Name = "picturePendienteAprobadoTecnicoCorregido"
        Me.picturePendienteAprobadoTecnicoCorregido.ResourceKeyForTooltip = Nothing
        Me.picturePendienteAprobadoTecnicoCorregido.Size = New System.Drawing.Size(16, 16)
        Me.picturePendienteAprobadoTecnicoCorregido.TabIndex = 241
        Me.picturePendienteAprobadoTecnicoCorregido.TabStop = False
        '
        'CheckBoxPendienteEnvio
        '
        Me.CheckBoxPendienteEnvio.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxPendienteEnvio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxPendienteEnvio.Location = New System.Drawing.Point(238, 8)
        Me.CheckBoxPendienteEnvio.Name = "CheckBoxPendienteEnvio"
        Me.CheckBoxPendienteEnvio.ResourceKeyForTooltip = Nothing
        Me.CheckBoxPendienteEnvio.Size = New System.Drawing.Size(224, 16)
        Me.CheckBoxPendienteEnvio.TabIndex = 242
        Me.CheckBoxPendienteEnvio.Text = "Pendiente primer envio"
        '
        'PictureAprobadoTecnico
        '
        Me.PictureAprobadoTecnico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PictureAprobadoTecnico.Image = CType(resources.GetObject("PictureAprobadoTecnico.Image"), System.Drawing.Image)
        Me.PictureAprobadoTecnico.Location = New System.Drawing.Point(218, 61)
        Me.PictureAprobadoTecnico.Name = "PictureAprobadoTecnico"
        Me.PictureAprobadoTecnico.ResourceKeyForTooltip = Nothing
        Me.PictureAprobadoTecnico.Size = New System.Drawing.Size(18, 16)
        Me.PictureAprobadoTecnico.TabIndex = 243
        Me.PictureAprobadoTecnico.TabStop = False
        '
        'PicturePreparadoParaRetirar
        '
        Me.PicturePreparadoParaRetirar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PicturePreparadoParaRetirar.Image = CType(resources.GetObject("PicturePreparadoParaRetirar.Image"), System.Drawing.Image)
        Me.PicturePreparadoParaRetirar.Location = New System.Drawing.Point(200, 61)
        Me.PicturePreparadoParaRetirar.Name = "PicturePreparadoParaRetirar"
        Me.PicturePreparadoParaRetirar.ResourceKeyForTooltip = Nothing
        Me.PicturePreparadoParaRetirar.Size = New System.Drawing.Size(18, 16)
        Me.PicturePreparadoParaRetirar.TabIndex = 245
        Me.PicturePreparadoParaRetirar.TabStop = False
        '
        'picturePendienteEnvio
        '
        Me.picturePendienteEnvio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picturePendienteEnvio.Image = CType(resources.GetObject("picturePendienteEnvio.Image"), System.Drawing.Image)
        Me.picturePendienteEnvio.Location = New System.Drawing.Point(218, 8)
        Me.picturePendienteEnvio.Name = "picturePendienteEnvio"
        Me.picturePendienteEnvio.ResourceKeyForTooltip = Nothing
        Me.picturePendienteEnvio.Size = New System.Drawing.Size(18, 16)
        Me.picturePendienteEnvio.TabIndex = 246
        Me.picturePendienteEnvio.TabStop = False
        '
        'picturePendienteAprobadoTecnico
        '
        Me.picturePendienteAprobadoTecnico.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.picturePendienteAprobadoTecnico.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picturePendienteAprobadoTecnico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picturePendienteAprobadoTecnico.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.picturePendienteAprobadoTecnico.Image = CType(resources.GetObject("picturePendienteAprobadoTecnico.Image"), System.Drawing.Image)
        Me.picturePendienteAprobadoTecnico.Location = New System.Drawing.Point(218, 8)
        Me.picturePendienteAprobadoTecnico.Name = "picturePendienteAprobadoTecnico"
        Me.picturePendienteAprobadoTecnico.ResourceKeyForTooltip = Nothing
        Me.picturePendienteAprobadoTecnico.Size = New System.Drawing.Size(18, 16)
        Me.picturePendienteAprobadoTecnico.TabIndex = 239
        Me.picturePendienteAprobadoTecnico.TabStop = False
        '
        'textboxpeso
        '
        Me.textboxpeso.AllowChangeColor = False
        Me.textboxpeso.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxpeso.DecimalNumber = 0
        Me.textboxpeso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxpeso.Location = New System.Drawing.Point(760, 64)
        Me.textboxpeso.MaxLength = 250
        Me.textboxpeso.Name = "textboxpeso"
        Me.textboxpeso.NumberOfDecimalDigits = 2
        Me.textboxpeso.ResourceKeyForTooltip = Nothing
        Me.textboxpeso.Size = New System.Drawing.Size(50, 24)
        Me.textboxpeso.StoreDecimalNumber = False
        Me.textboxpeso.TabIndex = 248
        '
        'labelpeso
        '
        Me.labelpeso.AllowChangeColor = False
        Me.labelpeso.BackColor = System.Drawing.SystemColors.Window
        Me.labelpeso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelpeso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelpeso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelpeso.Location = New System.Drawing.Point(696, 64)
        Me.labelpeso.Multiline = True
        Me.labelpeso.Name = "labelpeso"
        Me.labelpeso.ReadOnly = True
        Me.labelpeso.ResourceKeyForTooltip = Nothing
        Me.labelpeso.Size = New System.Drawing.Size(64, 20)
        Me.labelpeso.TabIndex = 247
        Me.labelpeso.TabStop = False
        Me.labelpeso.Text = "Peso:"
        Me.labelpeso.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'checkedListDelegaciones
        '
        Me.checkedListDelegaciones.CheckOnClick = True
        Me.checkedListDelegaciones.Location = New System.Drawing.Point(464, 8)
        Me.checkedListDelegaciones.Name = "checkedListDelegaciones"
        Me.checkedListDelegaciones.Size = New System.Drawing.Size(216, 79)
        Me.checkedListDelegaciones.TabIndex = 249
        '
        'CheckBoxAprobadoAdministrativo
        '
        Me.CheckBoxAprobadoAdministrativo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxAprobadoAdministrativo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxAprobadoAdministrativo.Location = New System.Drawing.Point(376, 28)
        Me.CheckBoxAprobadoAdministrativo.Name = "CheckBoxAprobadoAdministrativo"
        Me.CheckBoxAprobadoAdministrativo.ResourceKeyForTooltip = Nothing
        Me.CheckBoxAprobadoAdministrativo.Size = New System.Drawing.Size(32, 16)
        Me.CheckBoxAprobadoAdministrativo.TabIndex = 251
        Me.CheckBoxAprobadoAdministrativo.Text = "Si"
        '
        'CheckBoxPendienteAprobadoAdministrativo
        '
        Me.CheckBoxPendienteAprobadoAdministrativo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxPendienteAprobadoAdministrativo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxPendienteAprobadoAdministrativo.Location = New System.Drawing.Point(416, 28)
        Me.CheckBoxPendienteAprobadoAdministrativo.Name = "CheckBoxPendienteAprobadoAdministrativo"
        Me.CheckBoxPendienteAprobadoAdministrativo.ResourceKeyForTooltip = Nothing
        Me.CheckBoxPendienteAprobadoAdministrativo.Size = New System.Drawing.Size(40, 16)
        Me.CheckBoxPendienteAprobadoAdministrativo.TabIndex = 252
        Me.CheckBoxPendienteAprobadoAdministrativo.Text = "No"
        '
        'labelRevisadoAdm
        '
        Me.labelRevisadoAdm.AllowChangeColor = False
        Me.labelRevisadoAdm.BackColor = System.Drawing.SystemColors.Window
        Me.labelRevisadoAdm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelRevisadoAdm.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelRevisadoAdm.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelRevisadoAdm.Location = New System.Drawing.Point(264, 28)
        Me.labelRevisadoAdm.Multiline = True
        Me.labelRevisadoAdm.Name = "labelRevisadoAdm"
        Me.labelRevisadoAdm.ReadOnly = True
        Me.labelRevisadoAdm.ResourceKeyForTooltip = Nothing
        Me.labelRevisadoAdm.Size = New System.Drawing.Size(112, 16)
        Me.labelRevisadoAdm.TabIndex = 253
        Me.labelRevisadoAdm.TabStop = False
        Me.labelRevisadoAdm.Text = "Revisado Adm.(RA):"
        '
        'CheckBoxCFONoDiligenciados
        '
        Me.CheckBoxCFONoDiligenciados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCFONoDiligenciados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxCFONoDiligenciados.Location = New System.Drawing.Point(816, 64)
        Me.CheckBoxCFONoDiligenciados.Name = "CheckBoxCFONoDiligenciados"
        Me.CheckBoxCFONoDiligenciados.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCFONoDiligenciados.Size = New System.Drawing.Size(224, 16)
        Me.CheckBoxCFONoDiligenciados.TabIndex = 254
        Me.CheckBoxCFONoDiligenciados.Text = "Incluír CFOs no diligenciados"
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Enabled = False
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(958, 602)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(170, 40)
        Me.panelBotones.TabIndex = 6
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(75, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(75, 24)
        Me.buttonGuardar.TabIndex = 0
        Me.buttonGuardar.Text = "Guardar"
        '
        'FormGestionVisado
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1190, 681)
        Me.Controls.Add(Me.CheckBoxCFONoDiligenciados)
        Me.Controls.Add(Me.labelRevisadoAdm)
        Me.Controls.Add(Me.CheckBoxPendienteAprobadoAdministrativo)
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.textboxpeso)
        Me.Controls.Add(Me.labelpeso)
        Me.Controls.Add(Me.Labelusuario)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.Labelnumeroregistros)
        Me.Controls.Add(Me.CheckBoxAprobadoAdministrativo)
        Me.Controls.Add(Me.checkedListDelegaciones)
        Me.Controls.Add(Me.PicturePreparadoParaRetirar)
        Me.Controls.Add(Me.cboVisadores)
        Me.Controls.Add(Me.PictureAprobadoTecnico)
        Me.Controls.Add(Me.CheckBoxPendienteEnvio)
        Me.Controls.Add(Me.picturePendienteAprobadoTecnicoCorregido)
        Me.Controls.Add(Me.picturePendienteModificacionesTecnicas)
        Me.Controls.Add(Me.CheckBoxAprobadoTecnico)
        Me.Controls.Add(Me.CheckBoxPendientesModificacionesTecnicas)
        Me.Controls.Add(Me.checkboxPendientesAprobadoTecnico)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridGestionVisado)
        Me.Controls.Add(Me.picturePendienteEnvio)
        Me.Controls.Add(Me.picturePendienteAprobadoTecnico)
        Me.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ForeColor = System.Drawing.SystemColors.ActiveCaption
        Me.Name = "FormGestionVisado"
        Me.Text = "FormGestionVisado"
        Me.Controls.SetChildIndex(Me.picturePendienteAprobadoTecnico, 0)
        Me.Controls.SetChildIndex(Me.picturePendienteEnvio, 0)
        Me.Controls.SetChildIndex(Me.GridGestionVisado, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.checkboxPendientesAprobadoTecnico, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxPendientesModificacionesTecnicas, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxAprobadoTecnico, 0)
        Me.Controls.SetChildIndex(Me.picturePendienteModificacionesTecnicas, 0)
        Me.Controls.SetChildIndex(Me.picturePendienteAprobadoTecnicoCorregido, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxPendienteEnvio, 0)
        Me.Controls.SetChildIndex(Me.PictureAprobadoTecnico, 0)
        Me.Controls.SetChildIndex(Me.cboVisadores, 0)
        Me.Controls.SetChildIndex(Me.PicturePreparadoParaRetirar, 0)
        Me.Controls.SetChildIndex(Me.checkedListDelegaciones, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxAprobadoAdministrativo, 0)
        Me.Controls.SetChildIndex(Me.Labelnumeroregistros, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.Labelusuario, 0)
        Me.Controls.SetChildIndex(Me.labelpeso, 0)
        Me.Controls.SetChildIndex(Me.textboxpeso, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxPendienteAprobadoAdministrativo, 0)
        Me.Controls.SetChildIndex(Me.labelRevisadoAdm, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxCFONoDiligenciados, 0)
        CType(Me.GridGestionVisado, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picturePendienteModificacionesTecnicas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picturePendienteAprobadoTecnicoCorregido, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureAprobadoTecnico, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PicturePreparadoParaRetirar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picturePendienteEnvio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picturePendienteAprobadoTecnico, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region
End Class
