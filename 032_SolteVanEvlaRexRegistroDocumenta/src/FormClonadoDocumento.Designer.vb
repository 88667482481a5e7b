Partial Public Class FormClonadoDocumento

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
    Friend WithEvents gridfases As Gui.Forms.WinDataGrid
    Friend WithEvents comboFases As Gui.Forms.WinComboBox
    Friend WithEvents buttonAnadir As Gui.Forms.WinButton
    Friend WithEvents groupFasesGrupos As Gui.Forms.WinGroupBox
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents checkSuperficies As Gui.Forms.WinCheckBox
    Friend WithEvents comboTitulo As Gui.Forms.WinComboBox
    Friend WithEvents labelTitulo As Gui.Forms.WinLabel
    Friend WithEvents dtPickerFechaEntrada As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaEntrada As Gui.Forms.WinLabel
    Public WithEvents TextoBoxTituloComplementario As Gui.Forms.WinTextBox
    Friend WithEvents gridAtributos As Gui.Forms.WinDataGrid
    Friend WithEvents CheckBoxITE As Gui.Forms.WinCheckBox
    Friend WithEvents GroupBoxTipoDocumento As Gui.Forms.WinGroupBox
    Friend WithEvents CheckBoxAdicional As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxCambiosNonEdif As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxCambiosEdif As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxModificacions As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxNuevoDocumento As Gui.Forms.WinCheckBox
    Friend WithEvents GroupBoxSustanciales As Gui.Forms.WinGroupBox
    Friend WithEvents rbtModificacionesSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents rbtModificacionesNoSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents ToolTipDoc As System.Windows.Forms.ToolTip
    Friend WithEvents labelDelegacionEntrega As Gui.Forms.WinLabel
    Friend WithEvents ComboBoxEntregadoEn As Gui.Forms.WinComboBox
    Friend WithEvents GroupBoxNuevoCalculoTipoCorreccion As Gui.Forms.WinGroupBox
    Friend WithEvents rbtNuevoCalculoModificacionesSustanciales As Gui.Forms.WinRadioButton
    Friend WithEvents rbtNuevoCalculoModificacionesBasicas As Gui.Forms.WinRadioButton
    Friend WithEvents CheckBoxNuevoCalculoModificaciones As Gui.Forms.WinCheckBox
    Friend WithEvents checkBoxNuevoCalculoNuevoDocumento As Gui.Forms.WinCheckBox
    Friend WithEvents GroupBoxNuevoCalculoTiposModificaciones As Gui.Forms.WinGroupBox

#Region " Windows Form Designer generated code "


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim gridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim gridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.gridfases = New Gui.Forms.WinDataGrid()
        Me.groupFasesGrupos = New Gui.Forms.WinGroupBox()
        Me.buttonAnadir = New Gui.Forms.WinButton()
        Me.comboFases = New Gui.Forms.WinComboBox()
        Me.checkSuperficies = New Gui.Forms.WinCheckBox()
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonGuardar = New Gui.Forms.WinButton()
        Me.comboTitulo = New Gui.Forms.WinComboBox()
        Me.labelTitulo = New Gui.Forms.WinLabel()
        Me.dtPickerFechaEntrada = New Gui.Forms.WinDateTimePicker()
        Me.labelFechaEntrada = New Gui.Forms.WinLabel()
        Me.TextoBoxTituloComplementario = New Gui.Forms.WinTextBox()
        Me.gridAtributos = New Gui.Forms.WinDataGrid()
        Me.CheckBoxITE = New Gui.Forms.WinCheckBox()
        Me.GroupBoxTipoDocumento = New Gui.Forms.WinGroupBox()
        Me.GroupBoxSustanciales = New Gui.Forms.WinGroupBox()
        Me.rbtModificacionesSustanciales = New Gui.Forms.WinRadioButton()
        Me.rbtModificacionesNoSustanciales = New Gui.Forms.WinRadioButton()
        Me.CheckBoxAdicional = New Gui.Forms.WinCheckBox()
        Me.CheckBoxCambiosNonEdif = New Gui.Forms.WinCheckBox()
        Me.CheckBoxCambiosEdif = New Gui.Forms.WinCheckBox()
        Me.CheckBoxModificacions = New Gui.Forms.WinCheckBox()
        Me.CheckBoxNuevoDocumento = New Gui.Forms.WinCheckBox()
        Me.GroupBoxNuevoCalculoTipoCorreccion = New Gui.Forms.WinGroupBox()
        Me.rbtNuevoCalculoModificacionesSustanciales = New Gui.Forms.WinRadioButton()
        Me.rbtNuevoCalculoModificacionesBasicas = New Gui.Forms.WinRadioButton()
        Me.CheckBoxNuevoCalculoModificaciones = New Gui.Forms.WinCheckBox()
        Me.checkBoxNuevoCalculoNuevoDocumento = New Gui.Forms.WinCheckBox()
        Me.ToolTipDoc = New System.Windows.Forms.ToolTip(Me.components)
        Me.labelDelegacionEntrega = New Gui.Forms.WinLabel()
        Me.ComboBoxEntregadoEn = New Gui.Forms.WinComboBox()
        Me.GroupBoxNuevoCalculoTiposModificaciones = New Gui.Forms.WinGroupBox()
        CType(Me.gridfases, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupFasesGrupos.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        CType(Me.gridAtributos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxTipoDocumento.SuspendLayout()
        Me.GroupBoxSustanciales.SuspendLayout()
        Me.GroupBoxNuevoCalculoTipoCorreccion.SuspendLayout()
        Me.GroupBoxNuevoCalculoTiposModificaciones.SuspendLayout()
        Me.SuspendLayout()
        '
        'gridfases
        '
        Me.gridfases.AllowDragSelectedCols = True
        Me.gridfases.AllowResizeToFit = False
        Me.gridfases.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridfases.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridfases.ExtendedTextColumns = Nothing
        Me.gridfases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gridfases.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridfases.Location = New System.Drawing.Point(16, 64)
        Me.gridfases.Name = "gridfases"
        Me.gridfases.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridfases.ResourceKeyForTooltip = Nothing
        Me.gridfases.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideWhenLostFocus
        Me.gridfases.ShowHandCursor = False
        Me.gridfases.ShowPopUpForText = False
        Me.gridfases.Size = New System.Drawing.Size(552, 120)
        Me.gridfases.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridfases.TabIndex = 5
        gridStyleInfo1.CheckBoxOptions.CheckedValue = CType("1", Object)
        gridStyleInfo1.CheckBoxOptions.UncheckedValue = CType("0", Object)
        gridStyleInfo1.Font.Bold = False
        gridStyleInfo1.Font.Facename = "Tahoma"
        gridStyleInfo1.Font.Italic = False
        gridStyleInfo1.Font.Size = 10.0!
        gridStyleInfo1.Font.Strikeout = False
        gridStyleInfo1.Font.Underline = False
        Me.gridfases.TableStyle = gridStyleInfo1
        Me.gridfases.ThemesEnabled = True
        '
        'groupFasesGrupos
        '
        Me.groupFasesGrupos.AllowChangeColor = False
        Me.groupFasesGrupos.Controls.Add(Me.buttonAnadir)
        Me.groupFasesGrupos.Controls.Add(Me.comboFases)
        Me.groupFasesGrupos.Controls.Add(Me.gridfases)
        Me.groupFasesGrupos.enabled = True
        Me.groupFasesGrupos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupFasesGrupos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupFasesGrupos.Location = New System.Drawing.Point(8, 190)
        Me.groupFasesGrupos.Name = "groupFasesGrupos"
        Me.groupFasesGrupos.Size = New System.Drawing.Size(816, 200)
        Me.groupFasesGrupos.TabIndex = 10
        Me.groupFasesGrupos.TabStop = False
        Me.groupFasesGrupos.text = "Añadir Fases, Grupos"
        Me.groupFasesGrupos.text = "Añadir Fases, Grupos"
        Me.groupFasesGrupos.UseLabelTitle = True
        '
        'buttonAnadir
        '
        Me.buttonAnadir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAnadir.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAnadir.Location = New System.Drawing.Point(280, 32)
        Me.buttonAnadir.Name = "buttonAnadir"
        Me.buttonAnadir.ResourceKeyForBgImage = Nothing
        Me.buttonAnadir.ResourceKeyForTooltip = Nothing
        Me.buttonAnadir.Size = New System.Drawing.Size(80, 24)
        Me.buttonAnadir.TabIndex = 4
        Me.buttonAnadir.Text = "Añadir"
        '
        'comboFases
        '
        Me.comboFases.AllowChangeColor = False
        Me.comboFases.AutoComplete = False
        Me.comboFases.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboFases.DisplayMember = Nothing
        Me.comboFases.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFases.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboFases.Location = New System.Drawing.Point(16, 32)
        Me.comboFases.Name = "comboFases"
        Me.comboFases.ResourceKeyForTooltip = Nothing
        Me.comboFases.Size = New System.Drawing.Size(256, 24)
        Me.comboFases.TabIndex = 3
        Me.comboFases.ValueMember = Nothing
        '
        'checkSuperficies
        '
        Me.checkSuperficies.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSuperficies.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkSuperficies.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.checkSuperficies.Location = New System.Drawing.Point(271, 53)
        Me.checkSuperficies.Name = "checkSuperficies"
        Me.checkSuperficies.ResourceKeyForTooltip = Nothing
        Me.checkSuperficies.Size = New System.Drawing.Size(128, 16)
        Me.checkSuperficies.TabIndex = 6
        Me.checkSuperficies.Text = "Clonar Superficies"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonGuardar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(652, 404)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(152, 40)
        Me.WinRoundPanel1.TabIndex = 9
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(80, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(64, 24)
        Me.buttonCancelar.TabIndex = 8
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardar.TabIndex = 7
        Me.buttonGuardar.Text = "Aceptar"
        '
        'comboTitulo
        '
        Me.comboTitulo.AllowChangeColor = False
        Me.comboTitulo.AutoComplete = True
        Me.comboTitulo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTitulo.DisplayMember = Nothing
        Me.comboTitulo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTitulo.Location = New System.Drawing.Point(56, 8)
        Me.comboTitulo.Name = "comboTitulo"
        Me.comboTitulo.ResourceKeyForTooltip = Nothing
        Me.comboTitulo.Size = New System.Drawing.Size(456, 24)
        Me.comboTitulo.TabIndex = 0
        Me.comboTitulo.ValueMember = Nothing
        '
        'labelTitulo
        '
        Me.labelTitulo.AllowChangeColor = False
        Me.labelTitulo.BackColor = System.Drawing.SystemColors.Window
        Me.labelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTitulo.Location = New System.Drawing.Point(8, 8)
        Me.labelTitulo.Multiline = True
        Me.labelTitulo.Name = "labelTitulo"
        Me.labelTitulo.ReadOnly = True
        Me.labelTitulo.ResourceKeyForTooltip = Nothing
        Me.labelTitulo.Size = New System.Drawing.Size(48, 17)
        Me.labelTitulo.TabIndex = 22
        Me.labelTitulo.TabStop = False
        Me.labelTitulo.Text = "Título:"
        '
        'dtPickerFechaEntrada
        '
        Me.dtPickerFechaEntrada.AllowChangeColor = False
        Me.dtPickerFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaEntrada.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaEntrada.Location = New System.Drawing.Point(153, 48)
        Me.dtPickerFechaEntrada.Name = "dtPickerFechaEntrada"
        Me.dtPickerFechaEntrada.Size = New System.Drawing.Size(96, 24)
        Me.dtPickerFechaEntrada.TabIndex = 2
        '
        'labelFechaEntrada
        '
        Me.labelFechaEntrada.AllowChangeColor = False
        Me.labelFechaEntrada.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaEntrada.Location = New System.Drawing.Point(59, 48)
        Me.labelFechaEntrada.Multiline = True
        Me.labelFechaEntrada.Name = "labelFechaEntrada"
        Me.labelFechaEntrada.ReadOnly = True
        Me.labelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.labelFechaEntrada.Size = New System.Drawing.Size(80, 16)
        Me.labelFechaEntrada.TabIndex = 24
        Me.labelFechaEntrada.TabStop = False
        Me.labelFechaEntrada.Text = "F.  Entrada:"
        '
        'TextoBoxTituloComplementario
        '
        Me.TextoBoxTituloComplementario.AllowChangeColor = False
        Me.TextoBoxTituloComplementario.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxTituloComplementario.DecimalNumber = 0R
        Me.TextoBoxTituloComplementario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxTituloComplementario.Location = New System.Drawing.Point(512, 8)
        Me.TextoBoxTituloComplementario.Name = "TextoBoxTituloComplementario"
        Me.TextoBoxTituloComplementario.NumberOfDecimalDigits = 2
        Me.TextoBoxTituloComplementario.ResourceKeyForTooltip = Nothing
        Me.TextoBoxTituloComplementario.Size = New System.Drawing.Size(312, 24)
        Me.TextoBoxTituloComplementario.StoreDecimalNumber = False
        Me.TextoBoxTituloComplementario.TabIndex = 1
        '
        'gridAtributos
        '
        Me.gridAtributos.AllowDragSelectedCols = True
        Me.gridAtributos.AllowResizeToFit = False
        Me.gridAtributos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridAtributos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridAtributos.EnableIntelliMouse = True
        Me.gridAtributos.ExtendedTextColumns = Nothing
        Me.gridAtributos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gridAtributos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridAtributos.HorizontalThumbTrack = True
        Me.gridAtributos.Location = New System.Drawing.Point(600, 36)
        Me.gridAtributos.Name = "gridAtributos"
        Me.gridAtributos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridAtributos.Properties.RowHeaders = False
        Me.gridAtributos.ResourceKeyForTooltip = Nothing
        Me.gridAtributos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideWhenLostFocus
        Me.gridAtributos.ShowHandCursor = False
        Me.gridAtributos.ShowPopUpForText = False
        Me.gridAtributos.Size = New System.Drawing.Size(210, 70)
        Me.gridAtributos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridAtributos.TabIndex = 25
        gridStyleInfo2.CheckBoxOptions.CheckedValue = CType("1", Object)
        gridStyleInfo2.CheckBoxOptions.UncheckedValue = CType("0", Object)
        gridStyleInfo2.Font.Bold = False
        gridStyleInfo2.Font.Facename = "Tahoma"
        gridStyleInfo2.Font.Italic = False
        gridStyleInfo2.Font.Size = 10.0!
        gridStyleInfo2.Font.Strikeout = False
        gridStyleInfo2.Font.Underline = False
        Me.gridAtributos.TableStyle = gridStyleInfo2
        Me.gridAtributos.TabStop = False
        Me.gridAtributos.Text = "gridAtributos"
        Me.gridAtributos.ThemesEnabled = True
        Me.gridAtributos.VerticalThumbTrack = True
        '
        'CheckBoxITE
        '
        Me.CheckBoxITE.BackColor = System.Drawing.Color.White
        Me.CheckBoxITE.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxITE.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxITE.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxITE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxITE.Location = New System.Drawing.Point(8, 56)
        Me.CheckBoxITE.Name = "CheckBoxITE"
        Me.CheckBoxITE.ResourceKeyForTooltip = Nothing
        Me.CheckBoxITE.Size = New System.Drawing.Size(32, 24)
        Me.CheckBoxITE.TabIndex = 31
        Me.CheckBoxITE.UseVisualStyleBackColor = False
        Me.CheckBoxITE.Visible = False
        '
        'GroupBoxTipoDocumento
        '
        Me.GroupBoxTipoDocumento.AllowChangeColor = False
        Me.GroupBoxTipoDocumento.BackColor = System.Drawing.SystemColors.Window
        Me.GroupBoxTipoDocumento.Controls.Add(Me.GroupBoxSustanciales)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxAdicional)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxCambiosNonEdif)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxCambiosEdif)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxModificacions)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxNuevoDocumento)
        Me.GroupBoxTipoDocumento.enabled = True
        Me.GroupBoxTipoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTipoDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxTipoDocumento.Location = New System.Drawing.Point(8, 112)
        Me.GroupBoxTipoDocumento.Name = "GroupBoxTipoDocumento"
        Me.GroupBoxTipoDocumento.Size = New System.Drawing.Size(816, 71)
        Me.GroupBoxTipoDocumento.TabIndex = 53
        Me.GroupBoxTipoDocumento.TabStop = False
        Me.GroupBoxTipoDocumento.text = "Tipo de Documento:"
        Me.GroupBoxTipoDocumento.text = "Tipo de Documento:"
        Me.GroupBoxTipoDocumento.UseLabelTitle = True
        '
        'GroupBoxSustanciales
        '
        Me.GroupBoxSustanciales.AllowChangeColor = True
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesSustanciales)
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesNoSustanciales)
        Me.GroupBoxSustanciales.enabled = True
        Me.GroupBoxSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxSustanciales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxSustanciales.Location = New System.Drawing.Point(624, 9)
        Me.GroupBoxSustanciales.Name = "GroupBoxSustanciales"
        Me.GroupBoxSustanciales.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GroupBoxSustanciales.Size = New System.Drawing.Size(183, 30)
        Me.GroupBoxSustanciales.TabIndex = 242
        Me.GroupBoxSustanciales.TabStop = False
        Me.GroupBoxSustanciales.text = ""
        Me.GroupBoxSustanciales.UseLabelTitle = True
        Me.GroupBoxSustanciales.Visible = False
        '
        'rbtModificacionesSustanciales
        '
        Me.rbtModificacionesSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesSustanciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtModificacionesSustanciales.Location = New System.Drawing.Point(1, 12)
        Me.rbtModificacionesSustanciales.Name = "rbtModificacionesSustanciales"
        Me.rbtModificacionesSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesSustanciales.Size = New System.Drawing.Size(80, 16)
        Me.rbtModificacionesSustanciales.TabIndex = 0
        Me.rbtModificacionesSustanciales.Text = "Sustanciales"
        Me.rbtModificacionesSustanciales.Visible = False
        '
        'rbtModificacionesNoSustanciales
        '
        Me.rbtModificacionesNoSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesNoSustanciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtModificacionesNoSustanciales.Location = New System.Drawing.Point(83, 12)
        Me.rbtModificacionesNoSustanciales.Name = "rbtModificacionesNoSustanciales"
        Me.rbtModificacionesNoSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesNoSustanciales.Size = New System.Drawing.Size(96, 16)
        Me.rbtModificacionesNoSustanciales.TabIndex = 1
        Me.rbtModificacionesNoSustanciales.Text = "No sustanciales"
        Me.rbtModificacionesNoSustanciales.Visible = False
        '
        'CheckBoxAdicional
        '
        Me.CheckBoxAdicional.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxAdicional.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxAdicional.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxAdicional.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxAdicional.Location = New System.Drawing.Point(414, 53)
        Me.CheckBoxAdicional.Name = "CheckBoxAdicional"
        Me.CheckBoxAdicional.ResourceKeyForTooltip = Nothing
        Me.CheckBoxAdicional.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxAdicional.Size = New System.Drawing.Size(156, 15)
        Me.CheckBoxAdicional.TabIndex = 35
        Me.CheckBoxAdicional.Text = "Documentación adicional"
        Me.CheckBoxAdicional.Visible = False
        '
        'CheckBoxCambiosNonEdif
        '
        Me.CheckBoxCambiosNonEdif.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxCambiosNonEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCambiosNonEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxCambiosNonEdif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxCambiosNonEdif.Location = New System.Drawing.Point(414, 37)
        Me.CheckBoxCambiosNonEdif.Name = "CheckBoxCambiosNonEdif"
        Me.CheckBoxCambiosNonEdif.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCambiosNonEdif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxCambiosNonEdif.Size = New System.Drawing.Size(224, 16)
        Me.CheckBoxCambiosNonEdif.TabIndex = 34
        Me.CheckBoxCambiosNonEdif.Text = "Cambios que non afectan a edificación"
        Me.CheckBoxCambiosNonEdif.Visible = False
        '
        'CheckBoxCambiosEdif
        '
        Me.CheckBoxCambiosEdif.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxCambiosEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCambiosEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxCambiosEdif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxCambiosEdif.Location = New System.Drawing.Point(414, 21)
        Me.CheckBoxCambiosEdif.Name = "CheckBoxCambiosEdif"
        Me.CheckBoxCambiosEdif.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCambiosEdif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxCambiosEdif.Size = New System.Drawing.Size(210, 16)
        Me.CheckBoxCambiosEdif.TabIndex = 33
        Me.CheckBoxCambiosEdif.Text = "Cambios que afectan a edificación"
        Me.CheckBoxCambiosEdif.Visible = False
        '
        'CheckBoxModificacions
        '
        Me.CheckBoxModificacions.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxModificacions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxModificacions.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxModificacions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxModificacions.Location = New System.Drawing.Point(136, 24)
        Me.CheckBoxModificacions.Name = "CheckBoxModificacions"
        Me.CheckBoxModificacions.ResourceKeyForTooltip = Nothing
        Me.CheckBoxModificacions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxModificacions.Size = New System.Drawing.Size(272, 20)
        Me.CheckBoxModificacions.TabIndex = 32
        Me.CheckBoxModificacions.Text = "Modificaciones sobre documentación visada"
        '
        'CheckBoxNuevoDocumento
        '
        Me.CheckBoxNuevoDocumento.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxNuevoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxNuevoDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxNuevoDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxNuevoDocumento.Location = New System.Drawing.Point(8, 24)
        Me.CheckBoxNuevoDocumento.Name = "CheckBoxNuevoDocumento"
        Me.CheckBoxNuevoDocumento.ResourceKeyForTooltip = Nothing
        Me.CheckBoxNuevoDocumento.Size = New System.Drawing.Size(128, 20)
        Me.CheckBoxNuevoDocumento.TabIndex = 31
        Me.CheckBoxNuevoDocumento.Text = "Nuevo Documento"
        '
        'GroupBoxNuevoCalculoTipoCorreccion
        '
        Me.GroupBoxNuevoCalculoTipoCorreccion.AllowChangeColor = True
        Me.GroupBoxNuevoCalculoTipoCorreccion.Controls.Add(Me.rbtNuevoCalculoModificacionesSustanciales)
        Me.GroupBoxNuevoCalculoTipoCorreccion.Controls.Add(Me.rbtNuevoCalculoModificacionesBasicas)
        Me.GroupBoxNuevoCalculoTipoCorreccion.enabled = True
        Me.GroupBoxNuevoCalculoTipoCorreccion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxNuevoCalculoTipoCorreccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxNuevoCalculoTipoCorreccion.Location = New System.Drawing.Point(418, 20)
        Me.GroupBoxNuevoCalculoTipoCorreccion.Name = "GroupBoxNuevoCalculoTipoCorreccion"
        Me.GroupBoxNuevoCalculoTipoCorreccion.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GroupBoxNuevoCalculoTipoCorreccion.Size = New System.Drawing.Size(260, 32)
        Me.GroupBoxNuevoCalculoTipoCorreccion.TabIndex = 243
        Me.GroupBoxNuevoCalculoTipoCorreccion.TabStop = False
        Me.GroupBoxNuevoCalculoTipoCorreccion.text = ""
        Me.GroupBoxNuevoCalculoTipoCorreccion.UseLabelTitle = True
        Me.GroupBoxNuevoCalculoTipoCorreccion.Visible = False
        '
        'rbtNuevoCalculoModificacionesSustanciales
        '
        Me.rbtNuevoCalculoModificacionesSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtNuevoCalculoModificacionesSustanciales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNuevoCalculoModificacionesSustanciales.Location = New System.Drawing.Point(118, 12)
        Me.rbtNuevoCalculoModificacionesSustanciales.Name = "rbtNuevoCalculoModificacionesSustanciales"
        Me.rbtNuevoCalculoModificacionesSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtNuevoCalculoModificacionesSustanciales.Size = New System.Drawing.Size(135, 16)
        Me.rbtNuevoCalculoModificacionesSustanciales.TabIndex = 242
        Me.rbtNuevoCalculoModificacionesSustanciales.Text = "Modificación sustancial"
        Me.rbtNuevoCalculoModificacionesSustanciales.Visible = False
        '
        'rbtNuevoCalculoModificacionesBasicas
        '
        Me.rbtNuevoCalculoModificacionesBasicas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtNuevoCalculoModificacionesBasicas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNuevoCalculoModificacionesBasicas.Location = New System.Drawing.Point(2, 12)
        Me.rbtNuevoCalculoModificacionesBasicas.Name = "rbtNuevoCalculoModificacionesBasicas"
        Me.rbtNuevoCalculoModificacionesBasicas.ResourceKeyForTooltip = Nothing
        Me.rbtNuevoCalculoModificacionesBasicas.Size = New System.Drawing.Size(110, 16)
        Me.rbtNuevoCalculoModificacionesBasicas.TabIndex = 241
        Me.rbtNuevoCalculoModificacionesBasicas.Text = "Corrección básica"
        Me.rbtNuevoCalculoModificacionesBasicas.Visible = False
        '
        'CheckBoxNuevoCalculoModificaciones
        '
        Me.CheckBoxNuevoCalculoModificaciones.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxNuevoCalculoModificaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxNuevoCalculoModificaciones.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.CheckBoxNuevoCalculoModificaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxNuevoCalculoModificaciones.Location = New System.Drawing.Point(152, 33)
        Me.CheckBoxNuevoCalculoModificaciones.Name = "CheckBoxNuevoCalculoModificaciones"
        Me.CheckBoxNuevoCalculoModificaciones.ResourceKeyForTooltip = Nothing
        Me.CheckBoxNuevoCalculoModificaciones.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxNuevoCalculoModificaciones.Size = New System.Drawing.Size(264, 15)
        Me.CheckBoxNuevoCalculoModificaciones.TabIndex = 37
        Me.CheckBoxNuevoCalculoModificaciones.Text = "Modificaciones sobre documentación visada"
        '
        'checkBoxNuevoCalculoNuevoDocumento
        '
        Me.checkBoxNuevoCalculoNuevoDocumento.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.checkBoxNuevoCalculoNuevoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxNuevoCalculoNuevoDocumento.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.checkBoxNuevoCalculoNuevoDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.checkBoxNuevoCalculoNuevoDocumento.Location = New System.Drawing.Point(18, 33)
        Me.checkBoxNuevoCalculoNuevoDocumento.Name = "checkBoxNuevoCalculoNuevoDocumento"
        Me.checkBoxNuevoCalculoNuevoDocumento.ResourceKeyForTooltip = Nothing
        Me.checkBoxNuevoCalculoNuevoDocumento.Size = New System.Drawing.Size(128, 15)
        Me.checkBoxNuevoCalculoNuevoDocumento.TabIndex = 36
        Me.checkBoxNuevoCalculoNuevoDocumento.Text = "Nuevo Documento"
        '
        'ToolTipDoc
        '
        Me.ToolTipDoc.AutoPopDelay = 30000
        Me.ToolTipDoc.InitialDelay = 500
        Me.ToolTipDoc.ReshowDelay = 100
        '
        'labelDelegacionEntrega
        '
        Me.labelDelegacionEntrega.AllowChangeColor = False
        Me.labelDelegacionEntrega.BackColor = System.Drawing.SystemColors.Window
        Me.labelDelegacionEntrega.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDelegacionEntrega.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDelegacionEntrega.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDelegacionEntrega.Location = New System.Drawing.Point(59, 75)
        Me.labelDelegacionEntrega.Multiline = True
        Me.labelDelegacionEntrega.Name = "labelDelegacionEntrega"
        Me.labelDelegacionEntrega.ReadOnly = True
        Me.labelDelegacionEntrega.ResourceKeyForTooltip = Nothing
        Me.labelDelegacionEntrega.Size = New System.Drawing.Size(88, 24)
        Me.labelDelegacionEntrega.TabIndex = 56
        Me.labelDelegacionEntrega.TabStop = False
        Me.labelDelegacionEntrega.Text = "Entregado en:"
        Me.labelDelegacionEntrega.Visible = False
        '
        'ComboBoxEntregadoEn
        '
        Me.ComboBoxEntregadoEn.AllowChangeColor = False
        Me.ComboBoxEntregadoEn.AutoComplete = False
        Me.ComboBoxEntregadoEn.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxEntregadoEn.DisplayMember = Nothing
        Me.ComboBoxEntregadoEn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEntregadoEn.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxEntregadoEn.Location = New System.Drawing.Point(153, 75)
        Me.ComboBoxEntregadoEn.Name = "ComboBoxEntregadoEn"
        Me.ComboBoxEntregadoEn.ResourceKeyForTooltip = Nothing
        Me.ComboBoxEntregadoEn.Size = New System.Drawing.Size(52, 24)
        Me.ComboBoxEntregadoEn.TabIndex = 55
        Me.ComboBoxEntregadoEn.ValueMember = Nothing
        Me.ComboBoxEntregadoEn.Visible = False
        '
        'GroupBoxNuevoCalculoTiposModificaciones
        '
        Me.GroupBoxNuevoCalculoTiposModificaciones.AllowChangeColor = False
        Me.GroupBoxNuevoCalculoTiposModificaciones.BackColor = System.Drawing.SystemColors.Window
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.GroupBoxNuevoCalculoTipoCorreccion)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.CheckBoxNuevoCalculoModificaciones)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.checkBoxNuevoCalculoNuevoDocumento)
        Me.GroupBoxNuevoCalculoTiposModificaciones.enabled = True
        Me.GroupBoxNuevoCalculoTiposModificaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxNuevoCalculoTiposModificaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Location = New System.Drawing.Point(8, 109)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Name = "GroupBoxNuevoCalculoTiposModificaciones"
        Me.GroupBoxNuevoCalculoTiposModificaciones.Size = New System.Drawing.Size(816, 71)
        Me.GroupBoxNuevoCalculoTiposModificaciones.TabIndex = 57
        Me.GroupBoxNuevoCalculoTiposModificaciones.TabStop = False
        Me.GroupBoxNuevoCalculoTiposModificaciones.text = "Tipo de Documento:"
        Me.GroupBoxNuevoCalculoTiposModificaciones.text = "Tipo de Documento:"
        Me.GroupBoxNuevoCalculoTiposModificaciones.UseLabelTitle = True
        '
        'FormClonadoDocumento
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(834, 448)
        Me.Controls.Add(Me.GroupBoxNuevoCalculoTiposModificaciones)
        Me.Controls.Add(Me.labelDelegacionEntrega)
        Me.Controls.Add(Me.ComboBoxEntregadoEn)
        Me.Controls.Add(Me.GroupBoxTipoDocumento)
        Me.Controls.Add(Me.CheckBoxITE)
        Me.Controls.Add(Me.dtPickerFechaEntrada)
        Me.Controls.Add(Me.comboTitulo)
        Me.Controls.Add(Me.gridAtributos)
        Me.Controls.Add(Me.TextoBoxTituloComplementario)
        Me.Controls.Add(Me.labelFechaEntrada)
        Me.Controls.Add(Me.labelTitulo)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.groupFasesGrupos)
        Me.Controls.Add(Me.checkSuperficies)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormClonadoDocumento"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Generación rápida nuevo documento"
        Me.Controls.SetChildIndex(Me.checkSuperficies, 0)
        Me.Controls.SetChildIndex(Me.groupFasesGrupos, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.labelTitulo, 0)
        Me.Controls.SetChildIndex(Me.labelFechaEntrada, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxTituloComplementario, 0)
        Me.Controls.SetChildIndex(Me.gridAtributos, 0)
        Me.Controls.SetChildIndex(Me.comboTitulo, 0)
        Me.Controls.SetChildIndex(Me.dtPickerFechaEntrada, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxITE, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxTipoDocumento, 0)
        Me.Controls.SetChildIndex(Me.ComboBoxEntregadoEn, 0)
        Me.Controls.SetChildIndex(Me.labelDelegacionEntrega, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxNuevoCalculoTiposModificaciones, 0)
        CType(Me.gridfases, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupFasesGrupos.ResumeLayout(False)
        Me.groupFasesGrupos.PerformLayout()
        Me.WinRoundPanel1.ResumeLayout(False)
        CType(Me.gridAtributos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxTipoDocumento.ResumeLayout(False)
        Me.GroupBoxSustanciales.ResumeLayout(False)
        Me.GroupBoxNuevoCalculoTipoCorreccion.ResumeLayout(False)
        Me.GroupBoxNuevoCalculoTiposModificaciones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
