Imports Gui
Imports Gui.Forms
Imports Gui.FormsC
Imports Generic.Resources
Imports Generic.Security
Partial Class FormDatosTecnicosNuevoCalculo
    Inherits Gui.Forms.WinForm
    Implements IResourceKeys, IContextMenuProvider

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo7 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridSuperficies = New Gui.Forms.WinDataGrid
        Me.txtNumeroViviendas = New Gui.Forms.WinTextBox
        Me.LabelNumeroViviendas = New Gui.Forms.WinLabel
        Me.labelPem = New Gui.Forms.WinLabel
        Me.txtPEM = New Gui.Forms.WinTextBox
        Me.txtNumeroViviendasAfectadas = New Gui.Forms.WinTextBox
        Me.labelNumeroViviendasAfectadas = New Gui.Forms.WinLabel
        Me.groupDatos = New Gui.Forms.WinGroupBox
        Me.LabelSuperficie = New Gui.Forms.WinLabel
        Me.txtSuperficie = New Gui.Forms.WinTextBox
        Me.groupboxsuperfcies = New Gui.Forms.WinGroupBox
        Me.ChkSuperficiesNoRequierenRevisionNormativa = New Gui.Forms.WinCheckBox
        Me.GroupBoxTiposModificaciones = New Gui.Forms.WinGroupBox
        Me.GroupBoxSustanciales = New Gui.Forms.WinGroupBox
        Me.rbtModificacionesNoSustanciales = New Gui.Forms.WinRadioButton
        Me.rbtModificacionesSustanciales = New Gui.Forms.WinRadioButton
        Me.CheckBoxAdicional = New Gui.Forms.WinCheckBox
        Me.CheckBoxCambiosNonEdif = New Gui.Forms.WinCheckBox
        Me.CheckBoxCambiosEdif = New Gui.Forms.WinCheckBox
        Me.CheckBoxModificacions = New Gui.Forms.WinCheckBox
        Me.CheckBoxNuevoDocumento = New Gui.Forms.WinCheckBox
        Me.GroupBoxDocumentacionParcial = New Gui.Forms.WinGroupBox
        Me.checkedListDocumentacionVisada = New System.Windows.Forms.CheckedListBox
        Me.GroupBoxTipoObra = New Gui.Forms.WinGroupBox
        Me.LabelTipoReformaParcial = New Gui.Forms.WinLabel
        Me.LabeltipoInstalaciones = New Gui.Forms.WinLabel
        Me.chkCambioUso = New Gui.Forms.WinCheckBox
        Me.chkDemolicionParcial = New Gui.Forms.WinCheckBox
        Me.chkElementosSingulares = New Gui.Forms.WinCheckBox
        Me.chkReformaParcial = New Gui.Forms.WinCheckBox
        Me.chkReformaCompleta = New Gui.Forms.WinCheckBox
        Me.chkObraNueva = New Gui.Forms.WinCheckBox
        Me.chkEdificacion = New Gui.Forms.WinCheckBox
        Me.checkedListReformasParciales = New System.Windows.Forms.CheckedListBox
        Me.CheckedListTiposInstalaciones = New System.Windows.Forms.CheckedListBox
        Me.txtTiposInstalaciones = New Gui.Forms.WinTextBox
        Me.txtReformasParciales = New Gui.Forms.WinTextBox
        Me.CheckedListElementosSingulares = New System.Windows.Forms.CheckedListBox
        Me.TxtElementosSingulares = New Gui.Forms.WinTextBox
        Me.cmbElementosSingulares = New Gui.Forms.WinComboBox
        Me.GroupBoxComplejidad = New Gui.Forms.WinGroupBox
        Me.txtPrecioFinal = New Gui.Forms.WinTextBox
        Me.txtPrecio = New Gui.Forms.WinTextBox
        Me.labelConfirmacion = New Gui.Forms.WinLabel
        Me.pictureConfirmacion = New Gui.Forms.WinPictureBox
        Me.labelPrecioFinal = New Gui.Forms.WinLabel
        Me.labelPrecioVisado = New Gui.Forms.WinLabel
        Me.txtCdvFinal = New Gui.Forms.WinTextBox
        Me.labelMotivo = New Gui.Forms.WinLabel
        Me.comboMotivo = New Gui.Forms.WinComboBox
        Me.LabelComplejidadFinal = New Gui.Forms.WinLabel
        Me.labelComplejidad = New Gui.Forms.WinLabel
        Me.txtCdv = New Gui.Forms.WinTextBox
        Me.ToolTipUsos = New System.Windows.Forms.ToolTip(Me.components)
        Me.chkDireccionVisada = New Gui.Forms.WinCheckBox
        Me.PanelFinalizar = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonFinalizar = New Gui.Forms.WinButton
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupDatos.SuspendLayout()
        Me.groupboxsuperfcies.SuspendLayout()
        Me.GroupBoxTiposModificaciones.SuspendLayout()
        Me.GroupBoxSustanciales.SuspendLayout()
        Me.GroupBoxDocumentacionParcial.SuspendLayout()
        Me.GroupBoxTipoObra.SuspendLayout()
        Me.GroupBoxComplejidad.SuspendLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelFinalizar.SuspendLayout()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridSuperficies
        '
        Me.GridSuperficies.AllowDragSelectedCols = True
        Me.GridSuperficies.AllowResizeToFit = False
        Me.GridSuperficies.AllowSelection = CType(((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Any Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend), Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridSuperficies.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSuperficies.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridSuperficies.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        GridBaseStyle1.Name = "Column Header"
        GridBaseStyle1.StyleInfo.BaseStyle = "Header"
        GridBaseStyle1.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle1.StyleInfo.Enabled = False
        GridBaseStyle1.StyleInfo.Font.Bold = False
        GridBaseStyle1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle2.Name = "Header"
        GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
        GridBaseStyle2.StyleInfo.CellType = "Header"
        GridBaseStyle2.StyleInfo.Font.Bold = True
        GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle3.Name = "Standard"
        GridBaseStyle3.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle3.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle3.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        GridBaseStyle4.Name = "Row Header"
        GridBaseStyle4.StyleInfo.BaseStyle = "Header"
        GridBaseStyle4.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle4.StyleInfo.Enabled = True
        GridBaseStyle4.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        Me.GridSuperficies.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
        Me.GridSuperficies.EnableRemove = False
        Me.GridSuperficies.ExtendedTextColumns = Nothing
        Me.GridSuperficies.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridSuperficies.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSuperficies.Location = New System.Drawing.Point(8, 17)
        Me.GridSuperficies.Name = "GridSuperficies"
        Me.GridSuperficies.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficies.ResourceKeyForTooltip = Nothing
        Me.GridSuperficies.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridSuperficies.ShowHandCursor = False
        Me.GridSuperficies.ShowPopUpForText = False
        Me.GridSuperficies.Size = New System.Drawing.Size(776, 158)
        Me.GridSuperficies.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridSuperficies.TabIndex = 18
        GridStyleInfo7.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo7.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo7.Font.Bold = False
        GridStyleInfo7.Font.Facename = "Tahoma"
        GridStyleInfo7.Font.Italic = False
        GridStyleInfo7.Font.Size = 8.0!
        GridStyleInfo7.Font.Strikeout = False
        GridStyleInfo7.Font.Underline = False
        Me.GridSuperficies.TableStyle = GridStyleInfo7
        Me.GridSuperficies.ThemesEnabled = True
        '
        'txtNumeroViviendas
        '
        Me.txtNumeroViviendas.AllowChangeColor = False
        Me.txtNumeroViviendas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtNumeroViviendas.DecimalNumber = 0
        Me.txtNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtNumeroViviendas.Location = New System.Drawing.Point(96, 24)
        Me.txtNumeroViviendas.Name = "txtNumeroViviendas"
        Me.txtNumeroViviendas.NumberOfDecimalDigits = 0
        Me.txtNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.txtNumeroViviendas.Size = New System.Drawing.Size(40, 24)
        Me.txtNumeroViviendas.StoreDecimalNumber = True
        Me.txtNumeroViviendas.TabIndex = 19
        '
        'LabelNumeroViviendas
        '
        Me.LabelNumeroViviendas.AllowChangeColor = False
        Me.LabelNumeroViviendas.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumeroViviendas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumeroViviendas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroViviendas.Location = New System.Drawing.Point(8, 24)
        Me.LabelNumeroViviendas.Multiline = True
        Me.LabelNumeroViviendas.Name = "LabelNumeroViviendas"
        Me.LabelNumeroViviendas.ReadOnly = True
        Me.LabelNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroViviendas.Size = New System.Drawing.Size(88, 24)
        Me.LabelNumeroViviendas.TabIndex = 44
        Me.LabelNumeroViviendas.TabStop = False
        Me.LabelNumeroViviendas.Text = "Viv. (nuevas):"
        '
        'labelPem
        '
        Me.labelPem.AllowChangeColor = False
        Me.labelPem.BackColor = System.Drawing.SystemColors.Window
        Me.labelPem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPem.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPem.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPem.Location = New System.Drawing.Point(376, 24)
        Me.labelPem.Multiline = True
        Me.labelPem.Name = "labelPem"
        Me.labelPem.ReadOnly = True
        Me.labelPem.ResourceKeyForTooltip = Nothing
        Me.labelPem.Size = New System.Drawing.Size(36, 16)
        Me.labelPem.TabIndex = 43
        Me.labelPem.TabStop = False
        Me.labelPem.Text = "PEM:"
        '
        'txtPEM
        '
        Me.txtPEM.AllowChangeColor = False
        Me.txtPEM.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtPEM.DecimalNumber = 0
        Me.txtPEM.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtPEM.Location = New System.Drawing.Point(416, 24)
        Me.txtPEM.Name = "txtPEM"
        Me.txtPEM.NumberOfDecimalDigits = 2
        Me.txtPEM.ResourceKeyForTooltip = Nothing
        Me.txtPEM.Size = New System.Drawing.Size(96, 24)
        Me.txtPEM.StoreDecimalNumber = True
        Me.txtPEM.TabIndex = 21
        Me.txtPEM.Text = "0,00"
        '
        'txtNumeroViviendasAfectadas
        '
        Me.txtNumeroViviendasAfectadas.AllowChangeColor = False
        Me.txtNumeroViviendasAfectadas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtNumeroViviendasAfectadas.DecimalNumber = 0
        Me.txtNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtNumeroViviendasAfectadas.Location = New System.Drawing.Point(328, 24)
        Me.txtNumeroViviendasAfectadas.Name = "txtNumeroViviendasAfectadas"
        Me.txtNumeroViviendasAfectadas.NumberOfDecimalDigits = 0
        Me.txtNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.txtNumeroViviendasAfectadas.Size = New System.Drawing.Size(38, 24)
        Me.txtNumeroViviendasAfectadas.StoreDecimalNumber = True
        Me.txtNumeroViviendasAfectadas.TabIndex = 20
        '
        'labelNumeroViviendasAfectadas
        '
        Me.labelNumeroViviendasAfectadas.AllowChangeColor = False
        Me.labelNumeroViviendasAfectadas.BackColor = System.Drawing.SystemColors.Window
        Me.labelNumeroViviendasAfectadas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelNumeroViviendasAfectadas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumeroViviendasAfectadas.Location = New System.Drawing.Point(144, 24)
        Me.labelNumeroViviendasAfectadas.Multiline = True
        Me.labelNumeroViviendasAfectadas.Name = "labelNumeroViviendasAfectadas"
        Me.labelNumeroViviendasAfectadas.ReadOnly = True
        Me.labelNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.labelNumeroViviendasAfectadas.Size = New System.Drawing.Size(184, 24)
        Me.labelNumeroViviendasAfectadas.TabIndex = 61
        Me.labelNumeroViviendasAfectadas.TabStop = False
        Me.labelNumeroViviendasAfectadas.Text = "Viv. (incremento/decremento):"
        '
        'groupDatos
        '
        Me.groupDatos.AllowChangeColor = False
        Me.groupDatos.Controls.Add(Me.LabelSuperficie)
        Me.groupDatos.Controls.Add(Me.txtSuperficie)
        Me.groupDatos.Controls.Add(Me.txtNumeroViviendas)
        Me.groupDatos.Controls.Add(Me.LabelNumeroViviendas)
        Me.groupDatos.Controls.Add(Me.labelPem)
        Me.groupDatos.Controls.Add(Me.txtPEM)
        Me.groupDatos.Controls.Add(Me.txtNumeroViviendasAfectadas)
        Me.groupDatos.Controls.Add(Me.labelNumeroViviendasAfectadas)
        Me.groupDatos.enabled = True
        Me.groupDatos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupDatos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupDatos.Location = New System.Drawing.Point(8, 502)
        Me.groupDatos.Name = "groupDatos"
        Me.groupDatos.Size = New System.Drawing.Size(792, 56)
        Me.groupDatos.TabIndex = 226
        Me.groupDatos.TabStop = False
        Me.groupDatos.Tag = ""
        Me.groupDatos.text = "Datos Estadísticos"
        Me.groupDatos.text = "Datos Estadísticos"
        Me.groupDatos.UseLabelTitle = True
        '
        'LabelSuperficie
        '
        Me.LabelSuperficie.AllowChangeColor = False
        Me.LabelSuperficie.BackColor = System.Drawing.SystemColors.Window
        Me.LabelSuperficie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSuperficie.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSuperficie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelSuperficie.Location = New System.Drawing.Point(528, 24)
        Me.LabelSuperficie.Multiline = True
        Me.LabelSuperficie.Name = "LabelSuperficie"
        Me.LabelSuperficie.ReadOnly = True
        Me.LabelSuperficie.ResourceKeyForTooltip = Nothing
        Me.LabelSuperficie.Size = New System.Drawing.Size(72, 24)
        Me.LabelSuperficie.TabIndex = 64
        Me.LabelSuperficie.TabStop = False
        Me.LabelSuperficie.Text = "Superficie:"
        '
        'txtSuperficie
        '
        Me.txtSuperficie.AllowChangeColor = False
        Me.txtSuperficie.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtSuperficie.DecimalNumber = 0
        Me.txtSuperficie.Enabled = False
        Me.txtSuperficie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtSuperficie.Location = New System.Drawing.Point(600, 24)
        Me.txtSuperficie.Name = "txtSuperficie"
        Me.txtSuperficie.NumberOfDecimalDigits = 2
        Me.txtSuperficie.ReadOnly = True
        Me.txtSuperficie.ResourceKeyForTooltip = Nothing
        Me.txtSuperficie.Size = New System.Drawing.Size(80, 24)
        Me.txtSuperficie.StoreDecimalNumber = True
        Me.txtSuperficie.TabIndex = 22
        Me.txtSuperficie.Text = "0,00"
        '
        'groupboxsuperfcies
        '
        Me.groupboxsuperfcies.AllowChangeColor = False
        Me.groupboxsuperfcies.Controls.Add(Me.GridSuperficies)
        Me.groupboxsuperfcies.enabled = True
        Me.groupboxsuperfcies.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxsuperfcies.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxsuperfcies.Location = New System.Drawing.Point(8, 306)
        Me.groupboxsuperfcies.Name = "groupboxsuperfcies"
        Me.groupboxsuperfcies.Size = New System.Drawing.Size(792, 196)
        Me.groupboxsuperfcies.TabIndex = 227
        Me.groupboxsuperfcies.TabStop = False
        Me.groupboxsuperfcies.Tag = "Invisible por el momento"
        Me.groupboxsuperfcies.text = "Usos y Superficies"
        Me.groupboxsuperfcies.text = "Usos y Superficies"
        Me.groupboxsuperfcies.UseLabelTitle = True
        '
        'ChkSuperficiesNoRequierenRevisionNormativa
        '
        Me.ChkSuperficiesNoRequierenRevisionNormativa.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ChkSuperficiesNoRequierenRevisionNormativa.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkSuperficiesNoRequierenRevisionNormativa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.ChkSuperficiesNoRequierenRevisionNormativa.Location = New System.Drawing.Point(178, 11)
        Me.ChkSuperficiesNoRequierenRevisionNormativa.Name = "ChkSuperficiesNoRequierenRevisionNormativa"
        Me.ChkSuperficiesNoRequierenRevisionNormativa.ResourceKeyForTooltip = Nothing
        Me.ChkSuperficiesNoRequierenRevisionNormativa.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkSuperficiesNoRequierenRevisionNormativa.Size = New System.Drawing.Size(144, 38)
        Me.ChkSuperficiesNoRequierenRevisionNormativa.TabIndex = 17
        Me.ChkSuperficiesNoRequierenRevisionNormativa.Text = "Obra nova - Ampliacións"
        '
        'GroupBoxTiposModificaciones
        '
        Me.GroupBoxTiposModificaciones.AllowChangeColor = False
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.GroupBoxSustanciales)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.CheckBoxAdicional)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.CheckBoxCambiosNonEdif)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.CheckBoxCambiosEdif)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.CheckBoxModificacions)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.CheckBoxNuevoDocumento)
        Me.GroupBoxTiposModificaciones.enabled = True
        Me.GroupBoxTiposModificaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTiposModificaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxTiposModificaciones.Location = New System.Drawing.Point(8, 8)
        Me.GroupBoxTiposModificaciones.Name = "GroupBoxTiposModificaciones"
        Me.GroupBoxTiposModificaciones.Size = New System.Drawing.Size(792, 68)
        Me.GroupBoxTiposModificaciones.TabIndex = 232
        Me.GroupBoxTiposModificaciones.TabStop = False
        Me.GroupBoxTiposModificaciones.text = "Tipo de modificaciones"
        Me.GroupBoxTiposModificaciones.text = "Tipo de modificaciones"
        Me.GroupBoxTiposModificaciones.UseLabelTitle = True
        '
        'GroupBoxSustanciales
        '
        Me.GroupBoxSustanciales.AllowChangeColor = True
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesNoSustanciales)
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesSustanciales)
        Me.GroupBoxSustanciales.enabled = True
        Me.GroupBoxSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxSustanciales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxSustanciales.Location = New System.Drawing.Point(600, 9)
        Me.GroupBoxSustanciales.Name = "GroupBoxSustanciales"
        Me.GroupBoxSustanciales.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GroupBoxSustanciales.Size = New System.Drawing.Size(186, 30)
        Me.GroupBoxSustanciales.TabIndex = 240
        Me.GroupBoxSustanciales.TabStop = False
        Me.GroupBoxSustanciales.text = ""
        Me.GroupBoxSustanciales.UseLabelTitle = True
        '
        'rbtModificacionesNoSustanciales
        '
        Me.rbtModificacionesNoSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesNoSustanciales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtModificacionesNoSustanciales.Location = New System.Drawing.Point(84, 11)
        Me.rbtModificacionesNoSustanciales.Name = "rbtModificacionesNoSustanciales"
        Me.rbtModificacionesNoSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesNoSustanciales.Size = New System.Drawing.Size(96, 16)
        Me.rbtModificacionesNoSustanciales.TabIndex = 1
        Me.rbtModificacionesNoSustanciales.Text = "No sustanciales"
        Me.rbtModificacionesNoSustanciales.Visible = False
        '
        'rbtModificacionesSustanciales
        '
        Me.rbtModificacionesSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesSustanciales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtModificacionesSustanciales.Location = New System.Drawing.Point(2, 11)
        Me.rbtModificacionesSustanciales.Name = "rbtModificacionesSustanciales"
        Me.rbtModificacionesSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesSustanciales.Size = New System.Drawing.Size(80, 16)
        Me.rbtModificacionesSustanciales.TabIndex = 0
        Me.rbtModificacionesSustanciales.Text = "Sustanciales"
        Me.rbtModificacionesSustanciales.Visible = False
        '
        'CheckBoxAdicional
        '
        Me.CheckBoxAdicional.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxAdicional.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxAdicional.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxAdicional.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxAdicional.Location = New System.Drawing.Point(398, 50)
        Me.CheckBoxAdicional.Name = "CheckBoxAdicional"
        Me.CheckBoxAdicional.ResourceKeyForTooltip = Nothing
        Me.CheckBoxAdicional.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxAdicional.Size = New System.Drawing.Size(156, 15)
        Me.CheckBoxAdicional.TabIndex = 40
        Me.CheckBoxAdicional.Text = "Documentación adicional"
        Me.CheckBoxAdicional.Visible = False
        '
        'CheckBoxCambiosNonEdif
        '
        Me.CheckBoxCambiosNonEdif.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxCambiosNonEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCambiosNonEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxCambiosNonEdif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxCambiosNonEdif.Location = New System.Drawing.Point(398, 34)
        Me.CheckBoxCambiosNonEdif.Name = "CheckBoxCambiosNonEdif"
        Me.CheckBoxCambiosNonEdif.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCambiosNonEdif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxCambiosNonEdif.Size = New System.Drawing.Size(208, 16)
        Me.CheckBoxCambiosNonEdif.TabIndex = 39
        Me.CheckBoxCambiosNonEdif.Text = "Cambios que non afectan a edificación"
        Me.CheckBoxCambiosNonEdif.Visible = False
        '
        'CheckBoxCambiosEdif
        '
        Me.CheckBoxCambiosEdif.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxCambiosEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCambiosEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxCambiosEdif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxCambiosEdif.Location = New System.Drawing.Point(398, 18)
        Me.CheckBoxCambiosEdif.Name = "CheckBoxCambiosEdif"
        Me.CheckBoxCambiosEdif.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCambiosEdif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxCambiosEdif.Size = New System.Drawing.Size(200, 16)
        Me.CheckBoxCambiosEdif.TabIndex = 38
        Me.CheckBoxCambiosEdif.Text = "Cambios que afectan a edificación"
        Me.CheckBoxCambiosEdif.Visible = False
        '
        'CheckBoxModificacions
        '
        Me.CheckBoxModificacions.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxModificacions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxModificacions.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.CheckBoxModificacions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxModificacions.Location = New System.Drawing.Point(136, 25)
        Me.CheckBoxModificacions.Name = "CheckBoxModificacions"
        Me.CheckBoxModificacions.ResourceKeyForTooltip = Nothing
        Me.CheckBoxModificacions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxModificacions.Size = New System.Drawing.Size(264, 15)
        Me.CheckBoxModificacions.TabIndex = 37
        Me.CheckBoxModificacions.Text = "Modificaciones sobre documentación visada"
        '
        'CheckBoxNuevoDocumento
        '
        Me.CheckBoxNuevoDocumento.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxNuevoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxNuevoDocumento.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.CheckBoxNuevoDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxNuevoDocumento.Location = New System.Drawing.Point(7, 25)
        Me.CheckBoxNuevoDocumento.Name = "CheckBoxNuevoDocumento"
        Me.CheckBoxNuevoDocumento.ResourceKeyForTooltip = Nothing
        Me.CheckBoxNuevoDocumento.Size = New System.Drawing.Size(128, 15)
        Me.CheckBoxNuevoDocumento.TabIndex = 36
        Me.CheckBoxNuevoDocumento.Text = "Nuevo Documento"
        '
        'GroupBoxDocumentacionParcial
        '
        Me.GroupBoxDocumentacionParcial.AllowChangeColor = False
        Me.GroupBoxDocumentacionParcial.Controls.Add(Me.checkedListDocumentacionVisada)
        Me.GroupBoxDocumentacionParcial.enabled = True
        Me.GroupBoxDocumentacionParcial.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxDocumentacionParcial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxDocumentacionParcial.Location = New System.Drawing.Point(8, 76)
        Me.GroupBoxDocumentacionParcial.Name = "GroupBoxDocumentacionParcial"
        Me.GroupBoxDocumentacionParcial.Size = New System.Drawing.Size(792, 80)
        Me.GroupBoxDocumentacionParcial.TabIndex = 234
        Me.GroupBoxDocumentacionParcial.TabStop = False
        Me.GroupBoxDocumentacionParcial.text = "Documentación parcial previamente visada"
        Me.GroupBoxDocumentacionParcial.text = "Documentación parcial previamente visada"
        Me.GroupBoxDocumentacionParcial.UseLabelTitle = True
        '
        'checkedListDocumentacionVisada
        '
        Me.checkedListDocumentacionVisada.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkedListDocumentacionVisada.CheckOnClick = True
        Me.checkedListDocumentacionVisada.ColumnWidth = 250
        Me.checkedListDocumentacionVisada.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.checkedListDocumentacionVisada.Location = New System.Drawing.Point(8, 24)
        Me.checkedListDocumentacionVisada.MultiColumn = True
        Me.checkedListDocumentacionVisada.Name = "checkedListDocumentacionVisada"
        Me.checkedListDocumentacionVisada.Size = New System.Drawing.Size(776, 49)
        Me.checkedListDocumentacionVisada.TabIndex = 2
        '
        'GroupBoxTipoObra
        '
        Me.GroupBoxTipoObra.AllowChangeColor = False
        Me.GroupBoxTipoObra.Controls.Add(Me.ChkSuperficiesNoRequierenRevisionNormativa)
        Me.GroupBoxTipoObra.Controls.Add(Me.LabelTipoReformaParcial)
        Me.GroupBoxTipoObra.Controls.Add(Me.LabeltipoInstalaciones)
        Me.GroupBoxTipoObra.Controls.Add(Me.chkCambioUso)
        Me.GroupBoxTipoObra.Controls.Add(Me.chkDemolicionParcial)
        Me.GroupBoxTipoObra.Controls.Add(Me.chkElementosSingulares)
        Me.GroupBoxTipoObra.Controls.Add(Me.chkReformaParcial)
        Me.GroupBoxTipoObra.Controls.Add(Me.chkReformaCompleta)
        Me.GroupBoxTipoObra.Controls.Add(Me.chkObraNueva)
        Me.GroupBoxTipoObra.Controls.Add(Me.chkEdificacion)
        Me.GroupBoxTipoObra.Controls.Add(Me.checkedListReformasParciales)
        Me.GroupBoxTipoObra.Controls.Add(Me.CheckedListTiposInstalaciones)
        Me.GroupBoxTipoObra.Controls.Add(Me.txtTiposInstalaciones)
        Me.GroupBoxTipoObra.Controls.Add(Me.txtReformasParciales)
        Me.GroupBoxTipoObra.Controls.Add(Me.CheckedListElementosSingulares)
        Me.GroupBoxTipoObra.Controls.Add(Me.TxtElementosSingulares)
        Me.GroupBoxTipoObra.Controls.Add(Me.cmbElementosSingulares)
        Me.GroupBoxTipoObra.enabled = True
        Me.GroupBoxTipoObra.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTipoObra.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxTipoObra.Location = New System.Drawing.Point(8, 158)
        Me.GroupBoxTipoObra.Name = "GroupBoxTipoObra"
        Me.GroupBoxTipoObra.Size = New System.Drawing.Size(790, 148)
        Me.GroupBoxTipoObra.TabIndex = 235
        Me.GroupBoxTipoObra.TabStop = False
        Me.GroupBoxTipoObra.text = "Tipo de obra"
        Me.GroupBoxTipoObra.text = "Tipo de obra"
        Me.GroupBoxTipoObra.UseLabelTitle = True
        '
        'LabelTipoReformaParcial
        '
        Me.LabelTipoReformaParcial.AllowChangeColor = False
        Me.LabelTipoReformaParcial.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTipoReformaParcial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTipoReformaParcial.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTipoReformaParcial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelTipoReformaParcial.Location = New System.Drawing.Point(464, 45)
        Me.LabelTipoReformaParcial.Multiline = True
        Me.LabelTipoReformaParcial.Name = "LabelTipoReformaParcial"
        Me.LabelTipoReformaParcial.ReadOnly = True
        Me.LabelTipoReformaParcial.ResourceKeyForTooltip = Nothing
        Me.LabelTipoReformaParcial.Size = New System.Drawing.Size(104, 12)
        Me.LabelTipoReformaParcial.TabIndex = 49
        Me.LabelTipoReformaParcial.TabStop = False
        Me.LabelTipoReformaParcial.Text = "Reforma parcial de:"
        '
        'LabeltipoInstalaciones
        '
        Me.LabeltipoInstalaciones.AllowChangeColor = False
        Me.LabeltipoInstalaciones.BackColor = System.Drawing.SystemColors.Window
        Me.LabeltipoInstalaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabeltipoInstalaciones.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabeltipoInstalaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabeltipoInstalaciones.Location = New System.Drawing.Point(610, 60)
        Me.LabeltipoInstalaciones.Multiline = True
        Me.LabeltipoInstalaciones.Name = "LabeltipoInstalaciones"
        Me.LabeltipoInstalaciones.ReadOnly = True
        Me.LabeltipoInstalaciones.ResourceKeyForTooltip = Nothing
        Me.LabeltipoInstalaciones.Size = New System.Drawing.Size(170, 12)
        Me.LabeltipoInstalaciones.TabIndex = 45
        Me.LabeltipoInstalaciones.TabStop = False
        Me.LabeltipoInstalaciones.Text = "Reforma de instalaciones de:"
        '
        'chkCambioUso
        '
        Me.chkCambioUso.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCambioUso.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCambioUso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkCambioUso.Location = New System.Drawing.Point(128, 126)
        Me.chkCambioUso.Name = "chkCambioUso"
        Me.chkCambioUso.ResourceKeyForTooltip = Nothing
        Me.chkCambioUso.Size = New System.Drawing.Size(104, 16)
        Me.chkCambioUso.TabIndex = 8
        Me.chkCambioUso.Text = "Cambio de uso"
        Me.chkCambioUso.Visible = False
        '
        'chkDemolicionParcial
        '
        Me.chkDemolicionParcial.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDemolicionParcial.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDemolicionParcial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkDemolicionParcial.Location = New System.Drawing.Point(8, 126)
        Me.chkDemolicionParcial.Name = "chkDemolicionParcial"
        Me.chkDemolicionParcial.ResourceKeyForTooltip = Nothing
        Me.chkDemolicionParcial.Size = New System.Drawing.Size(120, 16)
        Me.chkDemolicionParcial.TabIndex = 7
        Me.chkDemolicionParcial.Text = "Demolición parcial"
        Me.chkDemolicionParcial.Visible = False
        '
        'chkElementosSingulares
        '
        Me.chkElementosSingulares.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkElementosSingulares.Font = New System.Drawing.Font("Tahoma", 8.5!)
        Me.chkElementosSingulares.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkElementosSingulares.Location = New System.Drawing.Point(8, 44)
        Me.chkElementosSingulares.Name = "chkElementosSingulares"
        Me.chkElementosSingulares.ResourceKeyForTooltip = Nothing
        Me.chkElementosSingulares.Size = New System.Drawing.Size(144, 16)
        Me.chkElementosSingulares.TabIndex = 10
        Me.chkElementosSingulares.Text = "Elementos singulares"
        '
        'chkReformaParcial
        '
        Me.chkReformaParcial.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkReformaParcial.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkReformaParcial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkReformaParcial.Location = New System.Drawing.Point(520, 21)
        Me.chkReformaParcial.Name = "chkReformaParcial"
        Me.chkReformaParcial.ResourceKeyForTooltip = Nothing
        Me.chkReformaParcial.Size = New System.Drawing.Size(260, 16)
        Me.chkReformaParcial.TabIndex = 6
        Me.chkReformaParcial.Text = "Reforma parcial"
        '
        'chkReformaCompleta
        '
        Me.chkReformaCompleta.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkReformaCompleta.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkReformaCompleta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkReformaCompleta.Location = New System.Drawing.Point(328, 22)
        Me.chkReformaCompleta.Name = "chkReformaCompleta"
        Me.chkReformaCompleta.ResourceKeyForTooltip = Nothing
        Me.chkReformaCompleta.Size = New System.Drawing.Size(208, 16)
        Me.chkReformaCompleta.TabIndex = 5
        Me.chkReformaCompleta.Text = "Reforma completa / Rehabilitación"
        '
        'chkObraNueva
        '
        Me.chkObraNueva.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkObraNueva.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.chkObraNueva.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkObraNueva.Location = New System.Drawing.Point(90, 22)
        Me.chkObraNueva.Name = "chkObraNueva"
        Me.chkObraNueva.ResourceKeyForTooltip = Nothing
        Me.chkObraNueva.Size = New System.Drawing.Size(88, 16)
        Me.chkObraNueva.TabIndex = 4
        Me.chkObraNueva.Text = "Obra nueva"
        '
        'chkEdificacion
        '
        Me.chkEdificacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkEdificacion.Font = New System.Drawing.Font("Tahoma", 8.5!)
        Me.chkEdificacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkEdificacion.Location = New System.Drawing.Point(7, 21)
        Me.chkEdificacion.Name = "chkEdificacion"
        Me.chkEdificacion.ResourceKeyForTooltip = Nothing
        Me.chkEdificacion.Size = New System.Drawing.Size(88, 16)
        Me.chkEdificacion.TabIndex = 3
        Me.chkEdificacion.Text = "Edificación:"
        '
        'checkedListReformasParciales
        '
        Me.checkedListReformasParciales.CheckOnClick = True
        Me.checkedListReformasParciales.ColumnWidth = 90
        Me.checkedListReformasParciales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkedListReformasParciales.Location = New System.Drawing.Point(464, 60)
        Me.checkedListReformasParciales.Name = "checkedListReformasParciales"
        Me.checkedListReformasParciales.Size = New System.Drawing.Size(140, 84)
        Me.checkedListReformasParciales.TabIndex = 15
        '
        'CheckedListTiposInstalaciones
        '
        Me.CheckedListTiposInstalaciones.CheckOnClick = True
        Me.CheckedListTiposInstalaciones.ColumnWidth = 120
        Me.CheckedListTiposInstalaciones.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckedListTiposInstalaciones.Location = New System.Drawing.Point(610, 74)
        Me.CheckedListTiposInstalaciones.Name = "CheckedListTiposInstalaciones"
        Me.CheckedListTiposInstalaciones.Size = New System.Drawing.Size(174, 68)
        Me.CheckedListTiposInstalaciones.TabIndex = 16
        Me.CheckedListTiposInstalaciones.Visible = False
        '
        'txtTiposInstalaciones
        '
        Me.txtTiposInstalaciones.AllowChangeColor = False
        Me.txtTiposInstalaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtTiposInstalaciones.DecimalNumber = 0
        Me.txtTiposInstalaciones.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTiposInstalaciones.Location = New System.Drawing.Point(610, 76)
        Me.txtTiposInstalaciones.Multiline = True
        Me.txtTiposInstalaciones.Name = "txtTiposInstalaciones"
        Me.txtTiposInstalaciones.NumberOfDecimalDigits = 0
        Me.txtTiposInstalaciones.ResourceKeyForTooltip = Nothing
        Me.txtTiposInstalaciones.Size = New System.Drawing.Size(174, 68)
        Me.txtTiposInstalaciones.StoreDecimalNumber = True
        Me.txtTiposInstalaciones.TabIndex = 48
        '
        'txtReformasParciales
        '
        Me.txtReformasParciales.AllowChangeColor = False
        Me.txtReformasParciales.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtReformasParciales.DecimalNumber = 0
        Me.txtReformasParciales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReformasParciales.Location = New System.Drawing.Point(464, 60)
        Me.txtReformasParciales.Multiline = True
        Me.txtReformasParciales.Name = "txtReformasParciales"
        Me.txtReformasParciales.NumberOfDecimalDigits = 0
        Me.txtReformasParciales.ResourceKeyForTooltip = Nothing
        Me.txtReformasParciales.Size = New System.Drawing.Size(140, 84)
        Me.txtReformasParciales.StoreDecimalNumber = True
        Me.txtReformasParciales.TabIndex = 47
        '
        'CheckedListElementosSingulares
        '
        Me.CheckedListElementosSingulares.CheckOnClick = True
        Me.CheckedListElementosSingulares.ColumnWidth = 250
        Me.CheckedListElementosSingulares.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckedListElementosSingulares.Location = New System.Drawing.Point(30, 60)
        Me.CheckedListElementosSingulares.Name = "CheckedListElementosSingulares"
        Me.CheckedListElementosSingulares.Size = New System.Drawing.Size(419, 84)
        Me.CheckedListElementosSingulares.TabIndex = 14
        '
        'TxtElementosSingulares
        '
        Me.TxtElementosSingulares.AllowChangeColor = False
        Me.TxtElementosSingulares.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TxtElementosSingulares.DecimalNumber = 0
        Me.TxtElementosSingulares.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtElementosSingulares.ForeColor = System.Drawing.Color.Gray
        Me.TxtElementosSingulares.Location = New System.Drawing.Point(32, 60)
        Me.TxtElementosSingulares.Multiline = True
        Me.TxtElementosSingulares.Name = "TxtElementosSingulares"
        Me.TxtElementosSingulares.NumberOfDecimalDigits = 0
        Me.TxtElementosSingulares.ResourceKeyForTooltip = Nothing
        Me.TxtElementosSingulares.Size = New System.Drawing.Size(426, 84)
        Me.TxtElementosSingulares.StoreDecimalNumber = True
        Me.TxtElementosSingulares.TabIndex = 11
        '
        'cmbElementosSingulares
        '
        Me.cmbElementosSingulares.AllowChangeColor = False
        Me.cmbElementosSingulares.AutoComplete = False
        Me.cmbElementosSingulares.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.cmbElementosSingulares.DisplayMember = Nothing
        Me.cmbElementosSingulares.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbElementosSingulares.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbElementosSingulares.Location = New System.Drawing.Point(40, 64)
        Me.cmbElementosSingulares.Name = "cmbElementosSingulares"
        Me.cmbElementosSingulares.ResourceKeyForTooltip = Nothing
        Me.cmbElementosSingulares.Size = New System.Drawing.Size(264, 24)
        Me.cmbElementosSingulares.TabIndex = 11
        Me.cmbElementosSingulares.ValueMember = Nothing
        Me.cmbElementosSingulares.Visible = False
        '
        'GroupBoxComplejidad
        '
        Me.GroupBoxComplejidad.AllowChangeColor = False
        Me.GroupBoxComplejidad.Controls.Add(Me.txtPrecioFinal)
        Me.GroupBoxComplejidad.Controls.Add(Me.txtPrecio)
        Me.GroupBoxComplejidad.Controls.Add(Me.labelConfirmacion)
        Me.GroupBoxComplejidad.Controls.Add(Me.pictureConfirmacion)
        Me.GroupBoxComplejidad.Controls.Add(Me.labelPrecioFinal)
        Me.GroupBoxComplejidad.Controls.Add(Me.labelPrecioVisado)
        Me.GroupBoxComplejidad.Controls.Add(Me.txtCdvFinal)
        Me.GroupBoxComplejidad.Controls.Add(Me.labelMotivo)
        Me.GroupBoxComplejidad.Controls.Add(Me.comboMotivo)
        Me.GroupBoxComplejidad.Controls.Add(Me.LabelComplejidadFinal)
        Me.GroupBoxComplejidad.Controls.Add(Me.labelComplejidad)
        Me.GroupBoxComplejidad.Controls.Add(Me.txtCdv)
        Me.GroupBoxComplejidad.enabled = True
        Me.GroupBoxComplejidad.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxComplejidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxComplejidad.Location = New System.Drawing.Point(8, 558)
        Me.GroupBoxComplejidad.Name = "GroupBoxComplejidad"
        Me.GroupBoxComplejidad.Size = New System.Drawing.Size(632, 82)
        Me.GroupBoxComplejidad.TabIndex = 236
        Me.GroupBoxComplejidad.TabStop = False
        Me.GroupBoxComplejidad.text = "Complexidade de Supervisión Total da Documentación"
        Me.GroupBoxComplejidad.text = "Complexidade de Supervisión Total da Documentación"
        Me.GroupBoxComplejidad.UseLabelTitle = True
        '
        'txtPrecioFinal
        '
        Me.txtPrecioFinal.AllowChangeColor = False
        Me.txtPrecioFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtPrecioFinal.DecimalNumber = 0
        Me.txtPrecioFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtPrecioFinal.Location = New System.Drawing.Point(268, 52)
        Me.txtPrecioFinal.Name = "txtPrecioFinal"
        Me.txtPrecioFinal.NumberOfDecimalDigits = 2
        Me.txtPrecioFinal.ResourceKeyForTooltip = Nothing
        Me.txtPrecioFinal.Size = New System.Drawing.Size(84, 24)
        Me.txtPrecioFinal.StoreDecimalNumber = True
        Me.txtPrecioFinal.TabIndex = 26
        Me.txtPrecioFinal.Text = "0,00"
        '
        'txtPrecio
        '
        Me.txtPrecio.AllowChangeColor = False
        Me.txtPrecio.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtPrecio.DecimalNumber = 0
        Me.txtPrecio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtPrecio.Location = New System.Drawing.Point(268, 24)
        Me.txtPrecio.Name = "txtPrecio"
        Me.txtPrecio.NumberOfDecimalDigits = 2
        Me.txtPrecio.ReadOnly = True
        Me.txtPrecio.ResourceKeyForTooltip = Nothing
        Me.txtPrecio.Size = New System.Drawing.Size(84, 24)
        Me.txtPrecio.StoreDecimalNumber = True
        Me.txtPrecio.TabIndex = 25
        Me.txtPrecio.Text = "0,00"
        '
        'labelConfirmacion
        '
        Me.labelConfirmacion.AllowChangeColor = False
        Me.labelConfirmacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelConfirmacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfirmacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConfirmacion.Location = New System.Drawing.Point(496, 24)
        Me.labelConfirmacion.Multiline = True
        Me.labelConfirmacion.Name = "labelConfirmacion"
        Me.labelConfirmacion.ReadOnly = True
        Me.labelConfirmacion.ResourceKeyForTooltip = Nothing
        Me.labelConfirmacion.Size = New System.Drawing.Size(120, 24)
        Me.labelConfirmacion.TabIndex = 244
        Me.labelConfirmacion.TabStop = False
        Me.labelConfirmacion.Text = "Cálculo confirmado"
        '
        'pictureConfirmacion
        '
        Me.pictureConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacion.Location = New System.Drawing.Point(476, 24)
        Me.pictureConfirmacion.Name = "pictureConfirmacion"
        Me.pictureConfirmacion.ResourceKeyForTooltip = Nothing
        Me.pictureConfirmacion.Size = New System.Drawing.Size(24, 24)
        Me.pictureConfirmacion.TabIndex = 243
        Me.pictureConfirmacion.TabStop = False
        '
        'labelPrecioFinal
        '
        Me.labelPrecioFinal.AllowChangeColor = False
        Me.labelPrecioFinal.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrecioFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrecioFinal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPrecioFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPrecioFinal.Location = New System.Drawing.Point(184, 52)
        Me.labelPrecioFinal.Multiline = True
        Me.labelPrecioFinal.Name = "labelPrecioFinal"
        Me.labelPrecioFinal.ReadOnly = True
        Me.labelPrecioFinal.ResourceKeyForTooltip = Nothing
        Me.labelPrecioFinal.Size = New System.Drawing.Size(80, 24)
        Me.labelPrecioFinal.TabIndex = 219
        Me.labelPrecioFinal.TabStop = False
        Me.labelPrecioFinal.Text = "Precio final:"
        '
        'labelPrecioVisado
        '
        Me.labelPrecioVisado.AllowChangeColor = False
        Me.labelPrecioVisado.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrecioVisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrecioVisado.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPrecioVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPrecioVisado.Location = New System.Drawing.Point(182, 24)
        Me.labelPrecioVisado.Multiline = True
        Me.labelPrecioVisado.Name = "labelPrecioVisado"
        Me.labelPrecioVisado.ReadOnly = True
        Me.labelPrecioVisado.ResourceKeyForTooltip = Nothing
        Me.labelPrecioVisado.Size = New System.Drawing.Size(88, 24)
        Me.labelPrecioVisado.TabIndex = 217
        Me.labelPrecioVisado.TabStop = False
        Me.labelPrecioVisado.Text = "Precio visado:"
        '
        'txtCdvFinal
        '
        Me.txtCdvFinal.AllowChangeColor = False
        Me.txtCdvFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtCdvFinal.DecimalNumber = 0
        Me.txtCdvFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtCdvFinal.Location = New System.Drawing.Point(96, 52)
        Me.txtCdvFinal.Name = "txtCdvFinal"
        Me.txtCdvFinal.NumberOfDecimalDigits = 2
        Me.txtCdvFinal.ResourceKeyForTooltip = Nothing
        Me.txtCdvFinal.Size = New System.Drawing.Size(84, 24)
        Me.txtCdvFinal.StoreDecimalNumber = True
        Me.txtCdvFinal.TabIndex = 24
        Me.txtCdvFinal.Text = "0,00"
        '
        'labelMotivo
        '
        Me.labelMotivo.AllowChangeColor = False
        Me.labelMotivo.BackColor = System.Drawing.SystemColors.Window
        Me.labelMotivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMotivo.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.labelMotivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMotivo.Location = New System.Drawing.Point(360, 52)
        Me.labelMotivo.Multiline = True
        Me.labelMotivo.Name = "labelMotivo"
        Me.labelMotivo.ReadOnly = True
        Me.labelMotivo.ResourceKeyForTooltip = Nothing
        Me.labelMotivo.Size = New System.Drawing.Size(48, 24)
        Me.labelMotivo.TabIndex = 216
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
        Me.comboMotivo.Location = New System.Drawing.Point(408, 52)
        Me.comboMotivo.Name = "comboMotivo"
        Me.comboMotivo.ResourceKeyForTooltip = Nothing
        Me.comboMotivo.Size = New System.Drawing.Size(216, 24)
        Me.comboMotivo.TabIndex = 27
        Me.comboMotivo.ValueMember = Nothing
        '
        'LabelComplejidadFinal
        '
        Me.LabelComplejidadFinal.AllowChangeColor = False
        Me.LabelComplejidadFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelComplejidadFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelComplejidadFinal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelComplejidadFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelComplejidadFinal.Location = New System.Drawing.Point(8, 52)
        Me.LabelComplejidadFinal.Multiline = True
        Me.LabelComplejidadFinal.Name = "LabelComplejidadFinal"
        Me.LabelComplejidadFinal.ReadOnly = True
        Me.LabelComplejidadFinal.ResourceKeyForTooltip = Nothing
        Me.LabelComplejidadFinal.Size = New System.Drawing.Size(80, 24)
        Me.LabelComplejidadFinal.TabIndex = 213
        Me.LabelComplejidadFinal.TabStop = False
        Me.LabelComplejidadFinal.Text = "Compl. final:"
        '
        'labelComplejidad
        '
        Me.labelComplejidad.AllowChangeColor = False
        Me.labelComplejidad.BackColor = System.Drawing.SystemColors.Window
        Me.labelComplejidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelComplejidad.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelComplejidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelComplejidad.Location = New System.Drawing.Point(8, 24)
        Me.labelComplejidad.Multiline = True
        Me.labelComplejidad.Name = "labelComplejidad"
        Me.labelComplejidad.ReadOnly = True
        Me.labelComplejidad.ResourceKeyForTooltip = Nothing
        Me.labelComplejidad.Size = New System.Drawing.Size(88, 24)
        Me.labelComplejidad.TabIndex = 210
        Me.labelComplejidad.TabStop = False
        Me.labelComplejidad.Text = "Complexidade:"
        '
        'txtCdv
        '
        Me.txtCdv.AllowChangeColor = False
        Me.txtCdv.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtCdv.DecimalNumber = 0
        Me.txtCdv.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtCdv.Location = New System.Drawing.Point(96, 24)
        Me.txtCdv.Name = "txtCdv"
        Me.txtCdv.NumberOfDecimalDigits = 2
        Me.txtCdv.ReadOnly = True
        Me.txtCdv.ResourceKeyForTooltip = Nothing
        Me.txtCdv.Size = New System.Drawing.Size(84, 24)
        Me.txtCdv.StoreDecimalNumber = True
        Me.txtCdv.TabIndex = 23
        Me.txtCdv.Text = "0,00"
        '
        'ToolTipUsos
        '
        Me.ToolTipUsos.AutoPopDelay = 30000
        Me.ToolTipUsos.InitialDelay = 500
        Me.ToolTipUsos.ReshowDelay = 100
        '
        'chkDireccionVisada
        '
        Me.chkDireccionVisada.BackColor = System.Drawing.SystemColors.Window
        Me.chkDireccionVisada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkDireccionVisada.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDireccionVisada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.chkDireccionVisada.Location = New System.Drawing.Point(16, 656)
        Me.chkDireccionVisada.Name = "chkDireccionVisada"
        Me.chkDireccionVisada.ResourceKeyForTooltip = Nothing
        Me.chkDireccionVisada.Size = New System.Drawing.Size(624, 16)
        Me.chkDireccionVisada.TabIndex = 240
        Me.chkDireccionVisada.Text = "Dirección de obra ya visada"
        Me.chkDireccionVisada.UseVisualStyleBackColor = False
        Me.chkDireccionVisada.Visible = False
        '
        'PanelFinalizar
        '
        Me.PanelFinalizar.AllowChangeColor = False
        Me.PanelFinalizar.BackColor = System.Drawing.Color.Transparent
        Me.PanelFinalizar.Controls.Add(Me.buttonFinalizar)
        Me.PanelFinalizar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelFinalizar.Location = New System.Drawing.Point(688, 610)
        Me.PanelFinalizar.Name = "PanelFinalizar"
        Me.PanelFinalizar.Size = New System.Drawing.Size(76, 36)
        Me.PanelFinalizar.TabIndex = 239
        '
        'buttonFinalizar
        '
        Me.buttonFinalizar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonFinalizar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonFinalizar.Location = New System.Drawing.Point(6, 6)
        Me.buttonFinalizar.Name = "buttonFinalizar"
        Me.buttonFinalizar.ResourceKeyForBgImage = Nothing
        Me.buttonFinalizar.ResourceKeyForTooltip = Nothing
        Me.buttonFinalizar.Size = New System.Drawing.Size(64, 24)
        Me.buttonFinalizar.TabIndex = 30
        Me.buttonFinalizar.Text = "Siguiente"
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Enabled = False
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(648, 568)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(152, 40)
        Me.panelBotones.TabIndex = 67
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(80, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(64, 24)
        Me.buttonCancelar.TabIndex = 29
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
        Me.buttonGuardar.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardar.TabIndex = 28
        Me.buttonGuardar.Text = "Guardar"
        '
        'FormDatosTecnicosNuevoCalculo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(888, 746)
        Me.Controls.Add(Me.chkDireccionVisada)
        Me.Controls.Add(Me.GroupBoxTiposModificaciones)
        Me.Controls.Add(Me.PanelFinalizar)
        Me.Controls.Add(Me.GroupBoxComplejidad)
        Me.Controls.Add(Me.GroupBoxTipoObra)
        Me.Controls.Add(Me.GroupBoxDocumentacionParcial)
        Me.Controls.Add(Me.groupboxsuperfcies)
        Me.Controls.Add(Me.groupDatos)
        Me.Controls.Add(Me.panelBotones)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Name = "FormDatosTecnicosNuevoCalculo"
        Me.Text = "FormDatosTecnicos"
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.groupDatos, 0)
        Me.Controls.SetChildIndex(Me.groupboxsuperfcies, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxDocumentacionParcial, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxTipoObra, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxComplejidad, 0)
        Me.Controls.SetChildIndex(Me.PanelFinalizar, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxTiposModificaciones, 0)
        Me.Controls.SetChildIndex(Me.chkDireccionVisada, 0)
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupDatos.ResumeLayout(False)
        Me.groupDatos.PerformLayout()
        Me.groupboxsuperfcies.ResumeLayout(False)
        Me.GroupBoxTiposModificaciones.ResumeLayout(False)
        Me.GroupBoxSustanciales.ResumeLayout(False)
        Me.GroupBoxDocumentacionParcial.ResumeLayout(False)
        Me.GroupBoxTipoObra.ResumeLayout(False)
        Me.GroupBoxTipoObra.PerformLayout()
        Me.GroupBoxComplejidad.ResumeLayout(False)
        Me.GroupBoxComplejidad.PerformLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelFinalizar.ResumeLayout(False)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
