Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Partial Public Class FormDatosTecnicosNuevoCalculo2016
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    ' NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    ' Se puede modificar usando el Diseñador de Windows Forms.  
    ' No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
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
        Me.groupboxsuperficies = New Gui.Forms.WinGroupBox
        Me.LinkLabelSoloEnvolvente = New Gui.Forms.WinLinkLabel
        Me.checkboxDocumentacionParcialVisada = New Gui.Forms.WinCheckBox
        Me.WinLinkLabelEliminarLinea = New Gui.Forms.WinLinkLabel
        Me.CheckBoxHayElementosSoloEnvolvente = New Gui.Forms.WinCheckBox
        Me.WinLinkLabelUsos = New Gui.Forms.WinLinkLabel
        Me.LabelSuperficiesModificadas = New Gui.Forms.WinLabel
        Me.picIconoAyuda = New Gui.Forms.WinPictureBox
        Me.GroupBoxDatosNoEdificacion = New Gui.Forms.WinGroupBox
        Me.textboxVolumenDemolicion = New Gui.Forms.WinTextBox
        Me.ComboBoxUsocaracteristico = New Gui.Forms.WinComboBox
        Me.LabelUsoCararcteristico = New Gui.Forms.WinLabel
        Me.TextBoxEdificabilidad = New Gui.Forms.WinTextBox
        Me.labelEdificabilidad = New Gui.Forms.WinLabel
        Me.TextboxSuperficiebruta = New Gui.Forms.WinTextBox
        Me.LabelSuperficieBruta = New Gui.Forms.WinLabel
        Me.labelVolumenDemolicion = New Gui.Forms.WinLabel
        Me.GroupBoxTiposModificaciones = New Gui.Forms.WinGroupBox
        Me.comboTipoTramite = New Gui.Forms.WinComboBox
        Me.GroupBoxSustanciales = New Gui.Forms.WinGroupBox
        Me.CheckBoxRequerimientoMunicipal = New Gui.Forms.WinCheckBox
        Me.rbtModificacionesSustanciales = New Gui.Forms.WinRadioButton
        Me.rbtModificacionesBasicas = New Gui.Forms.WinRadioButton
        Me.CheckBoxModificacions = New Gui.Forms.WinCheckBox
        Me.CheckBoxNuevoDocumento = New Gui.Forms.WinCheckBox
        Me.labelTipoTramite = New Gui.Forms.WinLabel
        Me.GroupBoxComplejidad = New Gui.Forms.WinGroupBox
        Me.labelConfirmacion = New Gui.Forms.WinLabel
        Me.WinLinkLabeInfo = New Gui.Forms.WinLinkLabel
        Me.txtPrecioFinal = New Gui.Forms.WinTextBox
        Me.txtPrecio = New Gui.Forms.WinTextBox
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
        Me.groupBoxCaracteristicas = New Gui.Forms.WinGroupBox
        Me.ComboFaseDocumentacion = New Gui.Forms.WinComboBox
        Me.LabelFase = New Gui.Forms.WinLabel
        Me.comboboxTipoGrupoObra = New Gui.Forms.WinComboBox
        Me.comboTipoTramiteMunicipal = New Gui.Forms.WinComboBox
        Me.labelTrabajoDe = New Gui.Forms.WinLabel
        Me.labelTramiteMunicipal = New Gui.Forms.WinLabel
        Me.PanelFinalizar = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonFinalizar = New Gui.Forms.WinButton
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupDatos.SuspendLayout()
        Me.groupboxsuperficies.SuspendLayout()
        CType(Me.picIconoAyuda, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxDatosNoEdificacion.SuspendLayout()
        Me.GroupBoxTiposModificaciones.SuspendLayout()
        Me.GroupBoxSustanciales.SuspendLayout()
        Me.GroupBoxComplejidad.SuspendLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBoxCaracteristicas.SuspendLayout()
        Me.PanelFinalizar.SuspendLayout()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridSuperficies
        '
        Me.GridSuperficies.AllowDragSelectedCols = True
        Me.GridSuperficies.AllowResizeToFit = False
        Me.GridSuperficies.AllowSelection = CType((((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Any _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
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
        GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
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
        Me.GridSuperficies.Location = New System.Drawing.Point(8, 33)
        Me.GridSuperficies.Name = "GridSuperficies"
        Me.GridSuperficies.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSuperficies.ResourceKeyForTooltip = Nothing
        Me.GridSuperficies.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.VisibleAlways
        Me.GridSuperficies.ShowHandCursor = False
        Me.GridSuperficies.ShowPopUpForText = False
        Me.GridSuperficies.Size = New System.Drawing.Size(788, 167)
        Me.GridSuperficies.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridSuperficies.TabIndex = 18
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridSuperficies.TableStyle = GridStyleInfo1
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
        Me.groupDatos.Location = New System.Drawing.Point(8, 417)
        Me.groupDatos.Name = "groupDatos"
        Me.groupDatos.Size = New System.Drawing.Size(806, 54)
        Me.groupDatos.TabIndex = 226
        Me.groupDatos.TabStop = False
        Me.groupDatos.Tag = ""
        Me.groupDatos.text = "Datos Estadísticos   "
        Me.groupDatos.text = "Datos Estadísticos   "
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
        'groupboxsuperficies
        '
        Me.groupboxsuperficies.AllowChangeColor = False
        Me.groupboxsuperficies.Controls.Add(Me.LinkLabelSoloEnvolvente)
        Me.groupboxsuperficies.Controls.Add(Me.checkboxDocumentacionParcialVisada)
        Me.groupboxsuperficies.Controls.Add(Me.WinLinkLabelEliminarLinea)
        Me.groupboxsuperficies.Controls.Add(Me.CheckBoxHayElementosSoloEnvolvente)
        Me.groupboxsuperficies.Controls.Add(Me.WinLinkLabelUsos)
        Me.groupboxsuperficies.Controls.Add(Me.LabelSuperficiesModificadas)
        Me.groupboxsuperficies.Controls.Add(Me.picIconoAyuda)
        Me.groupboxsuperficies.Controls.Add(Me.GridSuperficies)
        Me.groupboxsuperficies.enabled = True
        Me.groupboxsuperficies.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupboxsuperficies.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupboxsuperficies.Location = New System.Drawing.Point(9, 168)
        Me.groupboxsuperficies.Name = "groupboxsuperficies"
        Me.groupboxsuperficies.Size = New System.Drawing.Size(804, 244)
        Me.groupboxsuperficies.TabIndex = 227
        Me.groupboxsuperficies.TabStop = False
        Me.groupboxsuperficies.Tag = "Invisible por el momento"
        Me.groupboxsuperficies.text = "Usos y Superficies   "
        Me.groupboxsuperficies.text = "Usos y Superficies   "
        Me.groupboxsuperficies.UseLabelTitle = True
        '
        'LinkLabelSoloEnvolvente
        '
        Me.LinkLabelSoloEnvolvente.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabelSoloEnvolvente.AutoSize = True
        Me.LinkLabelSoloEnvolvente.Cursor = System.Windows.Forms.Cursors.Hand
        Me.LinkLabelSoloEnvolvente.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LinkLabelSoloEnvolvente.IsBlinking = False
        Me.LinkLabelSoloEnvolvente.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.LinkLabelSoloEnvolvente.Location = New System.Drawing.Point(472, 206)
        Me.LinkLabelSoloEnvolvente.Name = "LinkLabelSoloEnvolvente"
        Me.LinkLabelSoloEnvolvente.ResourceKeyForTooltip = Nothing
        Me.LinkLabelSoloEnvolvente.Size = New System.Drawing.Size(40, 13)
        Me.LinkLabelSoloEnvolvente.TabIndex = 262
        Me.LinkLabelSoloEnvolvente.TabStop = True
        Me.LinkLabelSoloEnvolvente.Text = "Editar"
        Me.LinkLabelSoloEnvolvente.Visible = False
        '
        'checkboxDocumentacionParcialVisada
        '
        Me.checkboxDocumentacionParcialVisada.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.checkboxDocumentacionParcialVisada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxDocumentacionParcialVisada.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.checkboxDocumentacionParcialVisada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.checkboxDocumentacionParcialVisada.Location = New System.Drawing.Point(9, 223)
        Me.checkboxDocumentacionParcialVisada.Name = "checkboxDocumentacionParcialVisada"
        Me.checkboxDocumentacionParcialVisada.ResourceKeyForTooltip = Nothing
        Me.checkboxDocumentacionParcialVisada.Size = New System.Drawing.Size(478, 13)
        Me.checkboxDocumentacionParcialVisada.TabIndex = 245
        Me.checkboxDocumentacionParcialVisada.Text = "A documentación que se presenta inclúe algún proxecto parcial de instalacións xa v" & _
            "isado"
        '
        'WinLinkLabelEliminarLinea
        '
        Me.WinLinkLabelEliminarLinea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLinkLabelEliminarLinea.AutoSize = True
        Me.WinLinkLabelEliminarLinea.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelEliminarLinea.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelEliminarLinea.IsBlinking = False
        Me.WinLinkLabelEliminarLinea.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelEliminarLinea.Location = New System.Drawing.Point(531, 15)
        Me.WinLinkLabelEliminarLinea.Name = "WinLinkLabelEliminarLinea"
        Me.WinLinkLabelEliminarLinea.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelEliminarLinea.Size = New System.Drawing.Size(166, 13)
        Me.WinLinkLabelEliminarLinea.TabIndex = 263
        Me.WinLinkLabelEliminarLinea.TabStop = True
        Me.WinLinkLabelEliminarLinea.Text = "Eliminar linea de superficies "
        Me.WinLinkLabelEliminarLinea.Visible = False
        '
        'CheckBoxHayElementosSoloEnvolvente
        '
        Me.CheckBoxHayElementosSoloEnvolvente.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxHayElementosSoloEnvolvente.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxHayElementosSoloEnvolvente.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxHayElementosSoloEnvolvente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxHayElementosSoloEnvolvente.Location = New System.Drawing.Point(9, 206)
        Me.CheckBoxHayElementosSoloEnvolvente.Name = "CheckBoxHayElementosSoloEnvolvente"
        Me.CheckBoxHayElementosSoloEnvolvente.ResourceKeyForTooltip = Nothing
        Me.CheckBoxHayElementosSoloEnvolvente.Size = New System.Drawing.Size(487, 13)
        Me.CheckBoxHayElementosSoloEnvolvente.TabIndex = 264
        Me.CheckBoxHayElementosSoloEnvolvente.Text = "El trabajo incluye, exclusivamente, actuaciones cuya superficie no se computa para" & _
            " el cálculo"
        '
        'WinLinkLabelUsos
        '
        Me.WinLinkLabelUsos.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLinkLabelUsos.AutoSize = True
        Me.WinLinkLabelUsos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelUsos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelUsos.IsBlinking = False
        Me.WinLinkLabelUsos.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelUsos.Location = New System.Drawing.Point(703, 15)
        Me.WinLinkLabelUsos.Name = "WinLinkLabelUsos"
        Me.WinLinkLabelUsos.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelUsos.Size = New System.Drawing.Size(70, 13)
        Me.WinLinkLabelUsos.TabIndex = 261
        Me.WinLinkLabelUsos.TabStop = True
        Me.WinLinkLabelUsos.Text = "Editar Usos"
        Me.WinLinkLabelUsos.Visible = False
        '
        'LabelSuperficiesModificadas
        '
        Me.LabelSuperficiesModificadas.AllowChangeColor = False
        Me.LabelSuperficiesModificadas.BackColor = System.Drawing.SystemColors.Window
        Me.LabelSuperficiesModificadas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSuperficiesModificadas.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.LabelSuperficiesModificadas.ForeColor = System.Drawing.Color.Blue
        Me.LabelSuperficiesModificadas.Location = New System.Drawing.Point(8, 17)
        Me.LabelSuperficiesModificadas.Multiline = True
        Me.LabelSuperficiesModificadas.Name = "LabelSuperficiesModificadas"
        Me.LabelSuperficiesModificadas.ReadOnly = True
        Me.LabelSuperficiesModificadas.ResourceKeyForTooltip = Nothing
        Me.LabelSuperficiesModificadas.Size = New System.Drawing.Size(468, 13)
        Me.LabelSuperficiesModificadas.TabIndex = 260
        Me.LabelSuperficiesModificadas.TabStop = False
        Me.LabelSuperficiesModificadas.Text = "En modificaciones substanciales se computará solo la superficie reformada y las a" & _
            "mpliaciones"
        Me.LabelSuperficiesModificadas.Visible = False
        '
        'picIconoAyuda
        '
        Me.picIconoAyuda.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picIconoAyuda.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picIconoAyuda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picIconoAyuda.Location = New System.Drawing.Point(781, 13)
        Me.picIconoAyuda.Name = "picIconoAyuda"
        Me.picIconoAyuda.ResourceKeyForTooltip = Nothing
        Me.picIconoAyuda.Size = New System.Drawing.Size(16, 20)
        Me.picIconoAyuda.TabIndex = 259
        Me.picIconoAyuda.TabStop = False
        Me.picIconoAyuda.Visible = False
        '
        'GroupBoxDatosNoEdificacion
        '
        Me.GroupBoxDatosNoEdificacion.AllowChangeColor = False
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.textboxVolumenDemolicion)
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.ComboBoxUsocaracteristico)
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.LabelUsoCararcteristico)
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.TextBoxEdificabilidad)
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.labelEdificabilidad)
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.TextboxSuperficiebruta)
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.LabelSuperficieBruta)
        Me.GroupBoxDatosNoEdificacion.Controls.Add(Me.labelVolumenDemolicion)
        Me.GroupBoxDatosNoEdificacion.enabled = True
        Me.GroupBoxDatosNoEdificacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxDatosNoEdificacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxDatosNoEdificacion.Location = New System.Drawing.Point(8, 171)
        Me.GroupBoxDatosNoEdificacion.Name = "GroupBoxDatosNoEdificacion"
        Me.GroupBoxDatosNoEdificacion.Size = New System.Drawing.Size(805, 241)
        Me.GroupBoxDatosNoEdificacion.TabIndex = 244
        Me.GroupBoxDatosNoEdificacion.TabStop = False
        Me.GroupBoxDatosNoEdificacion.Tag = ""
        Me.GroupBoxDatosNoEdificacion.text = "Datos de Cálculo"
        Me.GroupBoxDatosNoEdificacion.text = "Datos de Cálculo"
        Me.GroupBoxDatosNoEdificacion.UseLabelTitle = True
        '
        'textboxVolumenDemolicion
        '
        Me.textboxVolumenDemolicion.AllowChangeColor = False
        Me.textboxVolumenDemolicion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxVolumenDemolicion.DecimalNumber = 0
        Me.textboxVolumenDemolicion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxVolumenDemolicion.Location = New System.Drawing.Point(324, 26)
        Me.textboxVolumenDemolicion.Name = "textboxVolumenDemolicion"
        Me.textboxVolumenDemolicion.NumberOfDecimalDigits = 2
        Me.textboxVolumenDemolicion.ResourceKeyForTooltip = Nothing
        Me.textboxVolumenDemolicion.Size = New System.Drawing.Size(84, 24)
        Me.textboxVolumenDemolicion.StoreDecimalNumber = True
        Me.textboxVolumenDemolicion.TabIndex = 226
        Me.textboxVolumenDemolicion.Text = "0,00"
        '
        'ComboBoxUsocaracteristico
        '
        Me.ComboBoxUsocaracteristico.AllowChangeColor = False
        Me.ComboBoxUsocaracteristico.AutoComplete = True
        Me.ComboBoxUsocaracteristico.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxUsocaracteristico.DisplayMember = Nothing
        Me.ComboBoxUsocaracteristico.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxUsocaracteristico.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxUsocaracteristico.Location = New System.Drawing.Point(218, 86)
        Me.ComboBoxUsocaracteristico.Name = "ComboBoxUsocaracteristico"
        Me.ComboBoxUsocaracteristico.ResourceKeyForTooltip = Nothing
        Me.ComboBoxUsocaracteristico.Size = New System.Drawing.Size(216, 24)
        Me.ComboBoxUsocaracteristico.TabIndex = 224
        Me.ComboBoxUsocaracteristico.TextoPrimerElemento = ""
        Me.ComboBoxUsocaracteristico.ValueMember = Nothing
        '
        'LabelUsoCararcteristico
        '
        Me.LabelUsoCararcteristico.AllowChangeColor = False
        Me.LabelUsoCararcteristico.BackColor = System.Drawing.SystemColors.Window
        Me.LabelUsoCararcteristico.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelUsoCararcteristico.Font = New System.Drawing.Font("Tahoma", 9.75!)
        Me.LabelUsoCararcteristico.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelUsoCararcteristico.Location = New System.Drawing.Point(10, 86)
        Me.LabelUsoCararcteristico.Multiline = True
        Me.LabelUsoCararcteristico.Name = "LabelUsoCararcteristico"
        Me.LabelUsoCararcteristico.ReadOnly = True
        Me.LabelUsoCararcteristico.ResourceKeyForTooltip = Nothing
        Me.LabelUsoCararcteristico.Size = New System.Drawing.Size(202, 24)
        Me.LabelUsoCararcteristico.TabIndex = 225
        Me.LabelUsoCararcteristico.TabStop = False
        Me.LabelUsoCararcteristico.Text = "Uso característico:"
        '
        'TextBoxEdificabilidad
        '
        Me.TextBoxEdificabilidad.AllowChangeColor = False
        Me.TextBoxEdificabilidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxEdificabilidad.DecimalNumber = 0
        Me.TextBoxEdificabilidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxEdificabilidad.Location = New System.Drawing.Point(218, 56)
        Me.TextBoxEdificabilidad.Name = "TextBoxEdificabilidad"
        Me.TextBoxEdificabilidad.NumberOfDecimalDigits = 2
        Me.TextBoxEdificabilidad.ResourceKeyForTooltip = Nothing
        Me.TextBoxEdificabilidad.Size = New System.Drawing.Size(84, 24)
        Me.TextBoxEdificabilidad.StoreDecimalNumber = True
        Me.TextBoxEdificabilidad.TabIndex = 221
        Me.TextBoxEdificabilidad.Text = "0,00"
        '
        'labelEdificabilidad
        '
        Me.labelEdificabilidad.AllowChangeColor = False
        Me.labelEdificabilidad.BackColor = System.Drawing.SystemColors.Window
        Me.labelEdificabilidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEdificabilidad.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelEdificabilidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEdificabilidad.Location = New System.Drawing.Point(10, 56)
        Me.labelEdificabilidad.Multiline = True
        Me.labelEdificabilidad.Name = "labelEdificabilidad"
        Me.labelEdificabilidad.ReadOnly = True
        Me.labelEdificabilidad.ResourceKeyForTooltip = Nothing
        Me.labelEdificabilidad.Size = New System.Drawing.Size(202, 24)
        Me.labelEdificabilidad.TabIndex = 223
        Me.labelEdificabilidad.TabStop = False
        Me.labelEdificabilidad.Text = "Edificabilidade en m2/m2:"
        '
        'TextboxSuperficiebruta
        '
        Me.TextboxSuperficiebruta.AllowChangeColor = False
        Me.TextboxSuperficiebruta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextboxSuperficiebruta.DecimalNumber = 0
        Me.TextboxSuperficiebruta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextboxSuperficiebruta.Location = New System.Drawing.Point(218, 26)
        Me.TextboxSuperficiebruta.Name = "TextboxSuperficiebruta"
        Me.TextboxSuperficiebruta.NumberOfDecimalDigits = 2
        Me.TextboxSuperficiebruta.ResourceKeyForTooltip = Nothing
        Me.TextboxSuperficiebruta.Size = New System.Drawing.Size(84, 24)
        Me.TextboxSuperficiebruta.StoreDecimalNumber = True
        Me.TextboxSuperficiebruta.TabIndex = 220
        Me.TextboxSuperficiebruta.Text = "0,00"
        '
        'LabelSuperficieBruta
        '
        Me.LabelSuperficieBruta.AllowChangeColor = False
        Me.LabelSuperficieBruta.BackColor = System.Drawing.SystemColors.Window
        Me.LabelSuperficieBruta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelSuperficieBruta.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelSuperficieBruta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelSuperficieBruta.Location = New System.Drawing.Point(10, 26)
        Me.LabelSuperficieBruta.Multiline = True
        Me.LabelSuperficieBruta.Name = "LabelSuperficieBruta"
        Me.LabelSuperficieBruta.ReadOnly = True
        Me.LabelSuperficieBruta.ResourceKeyForTooltip = Nothing
        Me.LabelSuperficieBruta.Size = New System.Drawing.Size(202, 24)
        Me.LabelSuperficieBruta.TabIndex = 222
        Me.LabelSuperficieBruta.TabStop = False
        Me.LabelSuperficieBruta.Text = "Superficie bruta do ámbito en Ha"
        '
        'labelVolumenDemolicion
        '
        Me.labelVolumenDemolicion.AllowChangeColor = False
        Me.labelVolumenDemolicion.BackColor = System.Drawing.SystemColors.Window
        Me.labelVolumenDemolicion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelVolumenDemolicion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelVolumenDemolicion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelVolumenDemolicion.Location = New System.Drawing.Point(14, 26)
        Me.labelVolumenDemolicion.Multiline = True
        Me.labelVolumenDemolicion.Name = "labelVolumenDemolicion"
        Me.labelVolumenDemolicion.ReadOnly = True
        Me.labelVolumenDemolicion.ResourceKeyForTooltip = Nothing
        Me.labelVolumenDemolicion.Size = New System.Drawing.Size(307, 24)
        Me.labelVolumenDemolicion.TabIndex = 227
        Me.labelVolumenDemolicion.TabStop = False
        Me.labelVolumenDemolicion.Text = "Volume en m3 da edificación a demoler ou baleirar"
        '
        'GroupBoxTiposModificaciones
        '
        Me.GroupBoxTiposModificaciones.AllowChangeColor = False
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.comboTipoTramite)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.GroupBoxSustanciales)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.CheckBoxModificacions)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.CheckBoxNuevoDocumento)
        Me.GroupBoxTiposModificaciones.Controls.Add(Me.labelTipoTramite)
        Me.GroupBoxTiposModificaciones.enabled = True
        Me.GroupBoxTiposModificaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTiposModificaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxTiposModificaciones.Location = New System.Drawing.Point(10, 113)
        Me.GroupBoxTiposModificaciones.Name = "GroupBoxTiposModificaciones"
        Me.GroupBoxTiposModificaciones.Size = New System.Drawing.Size(804, 52)
        Me.GroupBoxTiposModificaciones.TabIndex = 232
        Me.GroupBoxTiposModificaciones.TabStop = False
        Me.GroupBoxTiposModificaciones.text = "Tipo de modificaciones: Proxecto de edificacion   "
        Me.GroupBoxTiposModificaciones.text = "Tipo de modificaciones: Proxecto de edificacion   "
        Me.GroupBoxTiposModificaciones.UseLabelTitle = True
        '
        'comboTipoTramite
        '
        Me.comboTipoTramite.AllowChangeColor = False
        Me.comboTipoTramite.AutoComplete = True
        Me.comboTipoTramite.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoTramite.DisplayMember = Nothing
        Me.comboTipoTramite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoTramite.Location = New System.Drawing.Point(714, 22)
        Me.comboTipoTramite.Name = "comboTipoTramite"
        Me.comboTipoTramite.ResourceKeyForTooltip = Nothing
        Me.comboTipoTramite.Size = New System.Drawing.Size(84, 24)
        Me.comboTipoTramite.TabIndex = 244
        Me.comboTipoTramite.TextoPrimerElemento = ""
        Me.comboTipoTramite.ValueMember = Nothing
        '
        'GroupBoxSustanciales
        '
        Me.GroupBoxSustanciales.AllowChangeColor = True
        Me.GroupBoxSustanciales.Controls.Add(Me.CheckBoxRequerimientoMunicipal)
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesSustanciales)
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesBasicas)
        Me.GroupBoxSustanciales.enabled = True
        Me.GroupBoxSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxSustanciales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxSustanciales.Location = New System.Drawing.Point(226, 14)
        Me.GroupBoxSustanciales.Name = "GroupBoxSustanciales"
        Me.GroupBoxSustanciales.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GroupBoxSustanciales.Size = New System.Drawing.Size(396, 33)
        Me.GroupBoxSustanciales.TabIndex = 243
        Me.GroupBoxSustanciales.TabStop = False
        Me.GroupBoxSustanciales.text = ""
        Me.GroupBoxSustanciales.UseLabelTitle = True
        '
        'CheckBoxRequerimientoMunicipal
        '
        Me.CheckBoxRequerimientoMunicipal.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxRequerimientoMunicipal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxRequerimientoMunicipal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxRequerimientoMunicipal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxRequerimientoMunicipal.Location = New System.Drawing.Point(244, 12)
        Me.CheckBoxRequerimientoMunicipal.Name = "CheckBoxRequerimientoMunicipal"
        Me.CheckBoxRequerimientoMunicipal.ResourceKeyForTooltip = Nothing
        Me.CheckBoxRequerimientoMunicipal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxRequerimientoMunicipal.Size = New System.Drawing.Size(149, 16)
        Me.CheckBoxRequerimientoMunicipal.TabIndex = 245
        Me.CheckBoxRequerimientoMunicipal.Text = "Notificación administrativa"
        '
        'rbtModificacionesSustanciales
        '
        Me.rbtModificacionesSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesSustanciales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtModificacionesSustanciales.Location = New System.Drawing.Point(6, 12)
        Me.rbtModificacionesSustanciales.Name = "rbtModificacionesSustanciales"
        Me.rbtModificacionesSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesSustanciales.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rbtModificacionesSustanciales.Size = New System.Drawing.Size(129, 16)
        Me.rbtModificacionesSustanciales.TabIndex = 242
        Me.rbtModificacionesSustanciales.Text = "Modificación sustancial"
        Me.rbtModificacionesSustanciales.Visible = False
        '
        'rbtModificacionesBasicas
        '
        Me.rbtModificacionesBasicas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesBasicas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtModificacionesBasicas.Location = New System.Drawing.Point(138, 12)
        Me.rbtModificacionesBasicas.Name = "rbtModificacionesBasicas"
        Me.rbtModificacionesBasicas.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesBasicas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rbtModificacionesBasicas.Size = New System.Drawing.Size(110, 16)
        Me.rbtModificacionesBasicas.TabIndex = 241
        Me.rbtModificacionesBasicas.Text = "Corrección básica"
        Me.rbtModificacionesBasicas.Visible = False
        '
        'CheckBoxModificacions
        '
        Me.CheckBoxModificacions.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxModificacions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxModificacions.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.CheckBoxModificacions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxModificacions.Location = New System.Drawing.Point(118, 26)
        Me.CheckBoxModificacions.Name = "CheckBoxModificacions"
        Me.CheckBoxModificacions.ResourceKeyForTooltip = Nothing
        Me.CheckBoxModificacions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxModificacions.Size = New System.Drawing.Size(102, 15)
        Me.CheckBoxModificacions.TabIndex = 37
        Me.CheckBoxModificacions.Text = "Modificaciones"
        '
        'CheckBoxNuevoDocumento
        '
        Me.CheckBoxNuevoDocumento.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxNuevoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxNuevoDocumento.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.CheckBoxNuevoDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxNuevoDocumento.Location = New System.Drawing.Point(10, 26)
        Me.CheckBoxNuevoDocumento.Name = "CheckBoxNuevoDocumento"
        Me.CheckBoxNuevoDocumento.ResourceKeyForTooltip = Nothing
        Me.CheckBoxNuevoDocumento.Size = New System.Drawing.Size(128, 15)
        Me.CheckBoxNuevoDocumento.TabIndex = 36
        Me.CheckBoxNuevoDocumento.Text = "Nuevo Trabajo"
        '
        'labelTipoTramite
        '
        Me.labelTipoTramite.AllowChangeColor = False
        Me.labelTipoTramite.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipoTramite.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoTramite.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoTramite.Location = New System.Drawing.Point(629, 22)
        Me.labelTipoTramite.Multiline = True
        Me.labelTipoTramite.Name = "labelTipoTramite"
        Me.labelTipoTramite.ReadOnly = True
        Me.labelTipoTramite.ResourceKeyForTooltip = Nothing
        Me.labelTipoTramite.Size = New System.Drawing.Size(85, 17)
        Me.labelTipoTramite.TabIndex = 245
        Me.labelTipoTramite.TabStop = False
        Me.labelTipoTramite.Text = "Tipo Trámite:"
        '
        'GroupBoxComplejidad
        '
        Me.GroupBoxComplejidad.AllowChangeColor = False
        Me.GroupBoxComplejidad.Controls.Add(Me.labelConfirmacion)
        Me.GroupBoxComplejidad.Controls.Add(Me.WinLinkLabeInfo)
        Me.GroupBoxComplejidad.Controls.Add(Me.txtPrecioFinal)
        Me.GroupBoxComplejidad.Controls.Add(Me.txtPrecio)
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
        Me.GroupBoxComplejidad.Location = New System.Drawing.Point(8, 477)
        Me.GroupBoxComplejidad.Name = "GroupBoxComplejidad"
        Me.GroupBoxComplejidad.Size = New System.Drawing.Size(658, 85)
        Me.GroupBoxComplejidad.TabIndex = 236
        Me.GroupBoxComplejidad.TabStop = False
        Me.GroupBoxComplejidad.text = "Complexidade de Supervisión Total da Documentación    "
        Me.GroupBoxComplejidad.text = "Complexidade de Supervisión Total da Documentación    "
        Me.GroupBoxComplejidad.UseLabelTitle = True
        '
        'labelConfirmacion
        '
        Me.labelConfirmacion.AllowChangeColor = False
        Me.labelConfirmacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelConfirmacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfirmacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConfirmacion.Location = New System.Drawing.Point(532, 23)
        Me.labelConfirmacion.Multiline = True
        Me.labelConfirmacion.Name = "labelConfirmacion"
        Me.labelConfirmacion.ReadOnly = True
        Me.labelConfirmacion.ResourceKeyForTooltip = Nothing
        Me.labelConfirmacion.Size = New System.Drawing.Size(119, 15)
        Me.labelConfirmacion.TabIndex = 244
        Me.labelConfirmacion.TabStop = False
        Me.labelConfirmacion.Text = "Cálculo confirmado"
        '
        'WinLinkLabeInfo
        '
        Me.WinLinkLabeInfo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLinkLabeInfo.AutoSize = True
        Me.WinLinkLabeInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabeInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabeInfo.IsBlinking = False
        Me.WinLinkLabeInfo.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabeInfo.Location = New System.Drawing.Point(358, 25)
        Me.WinLinkLabeInfo.Name = "WinLinkLabeInfo"
        Me.WinLinkLabeInfo.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabeInfo.Size = New System.Drawing.Size(105, 14)
        Me.WinLinkLabeInfo.TabIndex = 245
        Me.WinLinkLabeInfo.TabStop = True
        Me.WinLinkLabeInfo.Text = "[+ detalle cálculo]"
        Me.WinLinkLabeInfo.Visible = False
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
        'pictureConfirmacion
        '
        Me.pictureConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacion.Location = New System.Drawing.Point(508, 23)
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
        Me.labelPrecioFinal.Location = New System.Drawing.Point(182, 52)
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
        Me.labelMotivo.Location = New System.Drawing.Point(356, 52)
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
        Me.comboMotivo.Location = New System.Drawing.Point(404, 52)
        Me.comboMotivo.Name = "comboMotivo"
        Me.comboMotivo.ResourceKeyForTooltip = Nothing
        Me.comboMotivo.Size = New System.Drawing.Size(248, 24)
        Me.comboMotivo.TabIndex = 27
        Me.comboMotivo.TextoPrimerElemento = ""
        Me.comboMotivo.ValueMember = Nothing
        '
        'LabelComplejidadFinal
        '
        Me.LabelComplejidadFinal.AllowChangeColor = False
        Me.LabelComplejidadFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelComplejidadFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelComplejidadFinal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelComplejidadFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelComplejidadFinal.Location = New System.Drawing.Point(5, 52)
        Me.LabelComplejidadFinal.Multiline = True
        Me.LabelComplejidadFinal.Name = "LabelComplejidadFinal"
        Me.LabelComplejidadFinal.ReadOnly = True
        Me.LabelComplejidadFinal.ResourceKeyForTooltip = Nothing
        Me.LabelComplejidadFinal.Size = New System.Drawing.Size(91, 24)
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
        Me.labelComplejidad.Location = New System.Drawing.Point(5, 24)
        Me.labelComplejidad.Multiline = True
        Me.labelComplejidad.Name = "labelComplejidad"
        Me.labelComplejidad.ReadOnly = True
        Me.labelComplejidad.ResourceKeyForTooltip = Nothing
        Me.labelComplejidad.Size = New System.Drawing.Size(91, 24)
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
        Me.ToolTipUsos.AutoPopDelay = 10000
        Me.ToolTipUsos.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ToolTipUsos.InitialDelay = 500
        Me.ToolTipUsos.ReshowDelay = 100
        '
        'groupBoxCaracteristicas
        '
        Me.groupBoxCaracteristicas.AllowChangeColor = False
        Me.groupBoxCaracteristicas.Controls.Add(Me.ComboFaseDocumentacion)
        Me.groupBoxCaracteristicas.Controls.Add(Me.LabelFase)
        Me.groupBoxCaracteristicas.Controls.Add(Me.comboboxTipoGrupoObra)
        Me.groupBoxCaracteristicas.Controls.Add(Me.comboTipoTramiteMunicipal)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelTrabajoDe)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelTramiteMunicipal)
        Me.groupBoxCaracteristicas.enabled = True
        Me.groupBoxCaracteristicas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBoxCaracteristicas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupBoxCaracteristicas.Location = New System.Drawing.Point(9, 6)
        Me.groupBoxCaracteristicas.Name = "groupBoxCaracteristicas"
        Me.groupBoxCaracteristicas.Size = New System.Drawing.Size(805, 102)
        Me.groupBoxCaracteristicas.TabIndex = 242
        Me.groupBoxCaracteristicas.TabStop = False
        Me.groupBoxCaracteristicas.text = "Características del Documento:   "
        Me.groupBoxCaracteristicas.text = "Características del Documento:   "
        Me.groupBoxCaracteristicas.UseLabelTitle = True
        '
        'ComboFaseDocumentacion
        '
        Me.ComboFaseDocumentacion.AllowChangeColor = False
        Me.ComboFaseDocumentacion.AutoComplete = True
        Me.ComboFaseDocumentacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboFaseDocumentacion.DisplayMember = Nothing
        Me.ComboFaseDocumentacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboFaseDocumentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboFaseDocumentacion.ItemHeight = 16
        Me.ComboFaseDocumentacion.Location = New System.Drawing.Point(135, 71)
        Me.ComboFaseDocumentacion.Name = "ComboFaseDocumentacion"
        Me.ComboFaseDocumentacion.ResourceKeyForTooltip = Nothing
        Me.ComboFaseDocumentacion.Size = New System.Drawing.Size(417, 24)
        Me.ComboFaseDocumentacion.TabIndex = 246
        Me.ComboFaseDocumentacion.TextoPrimerElemento = ""
        Me.ComboFaseDocumentacion.ValueMember = Nothing
        Me.ComboFaseDocumentacion.Visible = False
        '
        'LabelFase
        '
        Me.LabelFase.AllowChangeColor = False
        Me.LabelFase.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFase.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFase.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFase.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFase.Location = New System.Drawing.Point(8, 71)
        Me.LabelFase.Multiline = True
        Me.LabelFase.Name = "LabelFase"
        Me.LabelFase.ReadOnly = True
        Me.LabelFase.ResourceKeyForTooltip = Nothing
        Me.LabelFase.Size = New System.Drawing.Size(128, 17)
        Me.LabelFase.TabIndex = 247
        Me.LabelFase.TabStop = False
        Me.LabelFase.Text = "Documentación de:"
        '
        'comboboxTipoGrupoObra
        '
        Me.comboboxTipoGrupoObra.AllowChangeColor = False
        Me.comboboxTipoGrupoObra.AutoComplete = True
        Me.comboboxTipoGrupoObra.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboboxTipoGrupoObra.DisplayMember = Nothing
        Me.comboboxTipoGrupoObra.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboboxTipoGrupoObra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboboxTipoGrupoObra.ItemHeight = 16
        Me.comboboxTipoGrupoObra.Location = New System.Drawing.Point(135, 19)
        Me.comboboxTipoGrupoObra.Name = "comboboxTipoGrupoObra"
        Me.comboboxTipoGrupoObra.ResourceKeyForTooltip = Nothing
        Me.comboboxTipoGrupoObra.Size = New System.Drawing.Size(417, 24)
        Me.comboboxTipoGrupoObra.TabIndex = 236
        Me.comboboxTipoGrupoObra.TextoPrimerElemento = ""
        Me.comboboxTipoGrupoObra.ValueMember = Nothing
        '
        'comboTipoTramiteMunicipal
        '
        Me.comboTipoTramiteMunicipal.AllowChangeColor = False
        Me.comboTipoTramiteMunicipal.AutoComplete = True
        Me.comboTipoTramiteMunicipal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoTramiteMunicipal.DisplayMember = Nothing
        Me.comboTipoTramiteMunicipal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoTramiteMunicipal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoTramiteMunicipal.ItemHeight = 16
        Me.comboTipoTramiteMunicipal.Location = New System.Drawing.Point(135, 45)
        Me.comboTipoTramiteMunicipal.Name = "comboTipoTramiteMunicipal"
        Me.comboTipoTramiteMunicipal.ResourceKeyForTooltip = Nothing
        Me.comboTipoTramiteMunicipal.Size = New System.Drawing.Size(417, 24)
        Me.comboTipoTramiteMunicipal.TabIndex = 234
        Me.comboTipoTramiteMunicipal.TextoPrimerElemento = ""
        Me.comboTipoTramiteMunicipal.ValueMember = Nothing
        Me.comboTipoTramiteMunicipal.Visible = False
        '
        'labelTrabajoDe
        '
        Me.labelTrabajoDe.AllowChangeColor = False
        Me.labelTrabajoDe.BackColor = System.Drawing.SystemColors.Window
        Me.labelTrabajoDe.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTrabajoDe.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTrabajoDe.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTrabajoDe.Location = New System.Drawing.Point(8, 19)
        Me.labelTrabajoDe.Multiline = True
        Me.labelTrabajoDe.Name = "labelTrabajoDe"
        Me.labelTrabajoDe.ReadOnly = True
        Me.labelTrabajoDe.ResourceKeyForTooltip = Nothing
        Me.labelTrabajoDe.Size = New System.Drawing.Size(80, 17)
        Me.labelTrabajoDe.TabIndex = 16
        Me.labelTrabajoDe.TabStop = False
        Me.labelTrabajoDe.Text = "Trabajo de:"
        '
        'labelTramiteMunicipal
        '
        Me.labelTramiteMunicipal.AllowChangeColor = False
        Me.labelTramiteMunicipal.BackColor = System.Drawing.SystemColors.Window
        Me.labelTramiteMunicipal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTramiteMunicipal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTramiteMunicipal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTramiteMunicipal.Location = New System.Drawing.Point(8, 45)
        Me.labelTramiteMunicipal.Multiline = True
        Me.labelTramiteMunicipal.Name = "labelTramiteMunicipal"
        Me.labelTramiteMunicipal.ReadOnly = True
        Me.labelTramiteMunicipal.ResourceKeyForTooltip = Nothing
        Me.labelTramiteMunicipal.Size = New System.Drawing.Size(128, 17)
        Me.labelTramiteMunicipal.TabIndex = 235
        Me.labelTramiteMunicipal.TabStop = False
        Me.labelTramiteMunicipal.Text = "Tramite municipal:"
        '
        'PanelFinalizar
        '
        Me.PanelFinalizar.AllowChangeColor = False
        Me.PanelFinalizar.BackColor = System.Drawing.Color.Transparent
        Me.PanelFinalizar.Controls.Add(Me.buttonFinalizar)
        Me.PanelFinalizar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelFinalizar.Location = New System.Drawing.Point(712, 531)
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
        Me.panelBotones.Location = New System.Drawing.Point(672, 485)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(142, 39)
        Me.panelBotones.TabIndex = 67
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(74, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(62, 24)
        Me.buttonCancelar.TabIndex = 29
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(6, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardar.TabIndex = 28
        Me.buttonGuardar.Text = "Guardar"
        '
        'FormDatosTecnicosNuevoCalculo2016
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.ClientSize = New System.Drawing.Size(824, 570)
        Me.Controls.Add(Me.groupboxsuperficies)
        Me.Controls.Add(Me.GroupBoxTiposModificaciones)
        Me.Controls.Add(Me.groupBoxCaracteristicas)
        Me.Controls.Add(Me.PanelFinalizar)
        Me.Controls.Add(Me.GroupBoxComplejidad)
        Me.Controls.Add(Me.groupDatos)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GroupBoxDatosNoEdificacion)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.GrayText
        Me.Name = "FormDatosTecnicosNuevoCalculo2016"
        Me.Text = "FormDatosTecnicos"
        Me.Controls.SetChildIndex(Me.GroupBoxDatosNoEdificacion, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.groupDatos, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxComplejidad, 0)
        Me.Controls.SetChildIndex(Me.PanelFinalizar, 0)
        Me.Controls.SetChildIndex(Me.groupBoxCaracteristicas, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxTiposModificaciones, 0)
        Me.Controls.SetChildIndex(Me.groupboxsuperficies, 0)
        CType(Me.GridSuperficies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupDatos.ResumeLayout(False)
        Me.groupDatos.PerformLayout()
        Me.groupboxsuperficies.ResumeLayout(False)
        Me.groupboxsuperficies.PerformLayout()
        CType(Me.picIconoAyuda, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxDatosNoEdificacion.ResumeLayout(False)
        Me.GroupBoxDatosNoEdificacion.PerformLayout()
        Me.GroupBoxTiposModificaciones.ResumeLayout(False)
        Me.GroupBoxTiposModificaciones.PerformLayout()
        Me.GroupBoxSustanciales.ResumeLayout(False)
        Me.GroupBoxComplejidad.ResumeLayout(False)
        Me.GroupBoxComplejidad.PerformLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBoxCaracteristicas.ResumeLayout(False)
        Me.groupBoxCaracteristicas.PerformLayout()
        Me.PanelFinalizar.ResumeLayout(False)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
