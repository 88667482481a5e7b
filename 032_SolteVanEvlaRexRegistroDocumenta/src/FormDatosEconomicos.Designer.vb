Partial Class FormDatosEconomicos

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Controles "

    Friend WithEvents GroupInformacion As Gui.Forms.WinGroupBox
    Friend WithEvents GridColegiadosInfo As Gui.Forms.WinDataGrid
    Friend WithEvents gridEncargantesInfo As Gui.Forms.WinDataGrid
    Friend WithEvents GridConceptosMinutas As Gui.Forms.WinDataGrid
    Friend WithEvents groupConceptosEconomicos As Gui.Forms.WinGroupBox
    Friend WithEvents GridConceptos As Gui.Forms.WinDataGrid
    Friend WithEvents textBoxHonorariosFinales As Gui.Forms.WinTextBox
    Friend WithEvents textBoxHonorariosReales As Gui.Forms.WinTextBox
    Friend WithEvents labelHonorariosFinales As Gui.Forms.WinLabel
    Friend WithEvents labelHonorariosReales As Gui.Forms.WinLabel
    Friend WithEvents GridConceptosEditables As Gui.Forms.WinDataGrid
    Friend WithEvents labelConfirmacion As Gui.Forms.WinLabel
    Friend WithEvents pictureConfirmacion As Gui.Forms.WinPictureBox
    Friend WithEvents WinRoundPanel2 As PanelRedondo
    Friend WithEvents gridMinutasInfo As Gui.Forms.WinDataGrid
    Friend WithEvents labelMinutas As Gui.Forms.WinLabel
    Friend WithEvents labelRepartoAportaciones As Gui.Forms.WinLabel
    Friend WithEvents labelAsemas As Gui.Forms.WinLabel
    Friend WithEvents pictureColegiados As Gui.Forms.WinPictureBox
    Friend WithEvents pictureEncargantes As Gui.Forms.WinPictureBox
    Friend WithEvents checkBoxRecalculo As Gui.Forms.WinCheckBox
    Friend WithEvents labelCuotas As Gui.Forms.WinLabel
    Friend WithEvents labelMinutasCalculo As Gui.Forms.WinLabel
    Friend WithEvents labelinfominutas As Gui.Forms.WinLabel
    Friend WithEvents labelPrecioFinal As Gui.Forms.WinLabel
    Friend WithEvents WinLinkLabelEliminarLinea As Gui.Forms.WinLinkLabel
    Friend WithEvents ToolTipEco As System.Windows.Forms.ToolTip

#End Region

#Region "Buttons"
    Public WithEvents ButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonFinalizar As Gui.Forms.WinButton
#End Region

    Private components As System.ComponentModel.IContainer

    'Nota: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo4 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo5 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo6 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.GroupInformacion = New Gui.Forms.WinGroupBox()
        Me.WinLinkLabelEliminarLinea = New Gui.Forms.WinLinkLabel()
        Me.gridMinutasInfo = New Gui.Forms.WinDataGrid()
        Me.labelinfominutas = New Gui.Forms.WinLabel()
        Me.checkBoxRecalculo = New Gui.Forms.WinCheckBox()
        Me.pictureEncargantes = New Gui.Forms.WinPictureBox()
        Me.pictureColegiados = New Gui.Forms.WinPictureBox()
        Me.labelAsemas = New Gui.Forms.WinLabel()
        Me.labelRepartoAportaciones = New Gui.Forms.WinLabel()
        Me.labelMinutas = New Gui.Forms.WinLabel()
        Me.WinRoundPanel2 = New SolteVan.EvlaRex.PanelRedondo()
        Me.ButtonAceptar = New Gui.Forms.WinButton()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonFinalizar = New Gui.Forms.WinButton()
        Me.gridEncargantesInfo = New Gui.Forms.WinDataGrid()
        Me.GridColegiadosInfo = New Gui.Forms.WinDataGrid()
        Me.GridConceptosEditables = New Gui.Forms.WinDataGrid()
        Me.pictureConfirmacion = New Gui.Forms.WinPictureBox()
        Me.labelConfirmacion = New Gui.Forms.WinLabel()
        Me.textBoxHonorariosReales = New Gui.Forms.WinTextBox()
        Me.labelHonorariosFinales = New Gui.Forms.WinLabel()
        Me.labelHonorariosReales = New Gui.Forms.WinLabel()
        Me.textBoxHonorariosFinales = New Gui.Forms.WinTextBox()
        Me.groupConceptosEconomicos = New Gui.Forms.WinGroupBox()
        Me.labelMinutasCalculo = New Gui.Forms.WinLabel()
        Me.labelCuotas = New Gui.Forms.WinLabel()
        Me.GridConceptosMinutas = New Gui.Forms.WinDataGrid()
        Me.GridConceptos = New Gui.Forms.WinDataGrid()
        Me.labelPrecioFinal = New Gui.Forms.WinLabel()
        Me.ToolTipEco = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupInformacion.SuspendLayout()
        CType(Me.gridMinutasInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureEncargantes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureColegiados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinRoundPanel2.SuspendLayout()
        CType(Me.gridEncargantesInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridColegiadosInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridConceptosEditables, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupConceptosEconomicos.SuspendLayout()
        CType(Me.GridConceptosMinutas, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridConceptos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupInformacion
        '
        Me.GroupInformacion.AllowChangeColor = False
        Me.GroupInformacion.Controls.Add(Me.WinLinkLabelEliminarLinea)
        Me.GroupInformacion.Controls.Add(Me.gridMinutasInfo)
        Me.GroupInformacion.Controls.Add(Me.labelinfominutas)
        Me.GroupInformacion.Controls.Add(Me.checkBoxRecalculo)
        Me.GroupInformacion.Controls.Add(Me.pictureEncargantes)
        Me.GroupInformacion.Controls.Add(Me.pictureColegiados)
        Me.GroupInformacion.Controls.Add(Me.labelAsemas)
        Me.GroupInformacion.Controls.Add(Me.labelRepartoAportaciones)
        Me.GroupInformacion.Controls.Add(Me.labelMinutas)
        Me.GroupInformacion.Controls.Add(Me.WinRoundPanel2)
        Me.GroupInformacion.Controls.Add(Me.gridEncargantesInfo)
        Me.GroupInformacion.Controls.Add(Me.GridColegiadosInfo)
        Me.GroupInformacion.Controls.Add(Me.GridConceptosEditables)
        Me.GroupInformacion.enabled = True
        Me.GroupInformacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupInformacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupInformacion.Location = New System.Drawing.Point(8, 30)
        Me.GroupInformacion.Name = "GroupInformacion"
        Me.GroupInformacion.Size = New System.Drawing.Size(784, 218)
        Me.GroupInformacion.TabIndex = 9
        Me.GroupInformacion.TabStop = False
        Me.GroupInformacion.text = "Información economica"
        Me.GroupInformacion.text = "Información economica"
        Me.GroupInformacion.UseLabelTitle = True
        '
        'WinLinkLabelEliminarLinea
        '
        Me.WinLinkLabelEliminarLinea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLinkLabelEliminarLinea.AutoSize = True
        Me.WinLinkLabelEliminarLinea.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelEliminarLinea.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelEliminarLinea.IsBlinking = False
        Me.WinLinkLabelEliminarLinea.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelEliminarLinea.Location = New System.Drawing.Point(497, 117)
        Me.WinLinkLabelEliminarLinea.Name = "WinLinkLabelEliminarLinea"
        Me.WinLinkLabelEliminarLinea.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelEliminarLinea.Size = New System.Drawing.Size(95, 13)
        Me.WinLinkLabelEliminarLinea.TabIndex = 277
        Me.WinLinkLabelEliminarLinea.TabStop = True
        Me.WinLinkLabelEliminarLinea.Text = "Eliminar minuta"
        Me.WinLinkLabelEliminarLinea.Visible = False
        '
        'gridMinutasInfo
        '
        Me.gridMinutasInfo.AllowDragSelectedCols = True
        Me.gridMinutasInfo.AllowResizeToFit = False
        Me.gridMinutasInfo.AllowSelection = CType(((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Protected) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.[Alt]), Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.gridMinutasInfo.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridMinutasInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.gridMinutasInfo.ExtendedTextColumns = Nothing
        Me.gridMinutasInfo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridMinutasInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridMinutasInfo.Location = New System.Drawing.Point(32, 135)
        Me.gridMinutasInfo.Name = "gridMinutasInfo"
        Me.gridMinutasInfo.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.gridMinutasInfo.ResourceKeyForTooltip = Nothing
        Me.gridMinutasInfo.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.gridMinutasInfo.ShowHandCursor = False
        Me.gridMinutasInfo.ShowPopUpForText = False
        Me.gridMinutasInfo.Size = New System.Drawing.Size(576, 74)
        Me.gridMinutasInfo.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridMinutasInfo.TabIndex = 268
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.gridMinutasInfo.TableStyle = GridStyleInfo1
        Me.gridMinutasInfo.ThemesEnabled = True
        '
        'labelinfominutas
        '
        Me.labelinfominutas.AllowChangeColor = False
        Me.labelinfominutas.BackColor = System.Drawing.SystemColors.Window
        Me.labelinfominutas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelinfominutas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelinfominutas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelinfominutas.Location = New System.Drawing.Point(88, 119)
        Me.labelinfominutas.Multiline = True
        Me.labelinfominutas.Name = "labelinfominutas"
        Me.labelinfominutas.ReadOnly = True
        Me.labelinfominutas.ResourceKeyForTooltip = Nothing
        Me.labelinfominutas.Size = New System.Drawing.Size(403, 14)
        Me.labelinfominutas.TabIndex = 276
        Me.labelinfominutas.TabStop = False
        Me.labelinfominutas.Text = "Minutas"
        Me.labelinfominutas.Visible = False
        '
        'checkBoxRecalculo
        '
        Me.checkBoxRecalculo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxRecalculo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxRecalculo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.checkBoxRecalculo.Location = New System.Drawing.Point(624, 184)
        Me.checkBoxRecalculo.Name = "checkBoxRecalculo"
        Me.checkBoxRecalculo.ResourceKeyForTooltip = Nothing
        Me.checkBoxRecalculo.Size = New System.Drawing.Size(144, 24)
        Me.checkBoxRecalculo.TabIndex = 275
        Me.checkBoxRecalculo.Text = "Forzar recálculo"
        Me.checkBoxRecalculo.Visible = False
        '
        'pictureEncargantes
        '
        Me.pictureEncargantes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureEncargantes.Location = New System.Drawing.Point(4, 116)
        Me.pictureEncargantes.Name = "pictureEncargantes"
        Me.pictureEncargantes.ResourceKeyForTooltip = Nothing
        Me.pictureEncargantes.Size = New System.Drawing.Size(23, 16)
        Me.pictureEncargantes.TabIndex = 273
        Me.pictureEncargantes.TabStop = False
        '
        'pictureColegiados
        '
        Me.pictureColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureColegiados.Location = New System.Drawing.Point(4, 20)
        Me.pictureColegiados.Name = "pictureColegiados"
        Me.pictureColegiados.ResourceKeyForTooltip = Nothing
        Me.pictureColegiados.Size = New System.Drawing.Size(23, 24)
        Me.pictureColegiados.TabIndex = 272
        Me.pictureColegiados.TabStop = False
        '
        'labelAsemas
        '
        Me.labelAsemas.AllowChangeColor = False
        Me.labelAsemas.BackColor = System.Drawing.SystemColors.Window
        Me.labelAsemas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAsemas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAsemas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAsemas.Location = New System.Drawing.Point(616, 14)
        Me.labelAsemas.Multiline = True
        Me.labelAsemas.Name = "labelAsemas"
        Me.labelAsemas.ReadOnly = True
        Me.labelAsemas.ResourceKeyForTooltip = Nothing
        Me.labelAsemas.Size = New System.Drawing.Size(56, 24)
        Me.labelAsemas.TabIndex = 271
        Me.labelAsemas.TabStop = False
        Me.labelAsemas.Text = "Asemas"
        Me.labelAsemas.Visible = False
        '
        'labelRepartoAportaciones
        '
        Me.labelRepartoAportaciones.AllowChangeColor = False
        Me.labelRepartoAportaciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelRepartoAportaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelRepartoAportaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelRepartoAportaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelRepartoAportaciones.Location = New System.Drawing.Point(648, 200)
        Me.labelRepartoAportaciones.Multiline = True
        Me.labelRepartoAportaciones.Name = "labelRepartoAportaciones"
        Me.labelRepartoAportaciones.ReadOnly = True
        Me.labelRepartoAportaciones.ResourceKeyForTooltip = Nothing
        Me.labelRepartoAportaciones.Size = New System.Drawing.Size(64, 16)
        Me.labelRepartoAportaciones.TabIndex = 270
        Me.labelRepartoAportaciones.TabStop = False
        Me.labelRepartoAportaciones.Text = "% Aport."
        Me.labelRepartoAportaciones.Visible = False
        '
        'labelMinutas
        '
        Me.labelMinutas.AllowChangeColor = False
        Me.labelMinutas.BackColor = System.Drawing.SystemColors.Window
        Me.labelMinutas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMinutas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMinutas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMinutas.Location = New System.Drawing.Point(32, 117)
        Me.labelMinutas.Multiline = True
        Me.labelMinutas.Name = "labelMinutas"
        Me.labelMinutas.ReadOnly = True
        Me.labelMinutas.ResourceKeyForTooltip = Nothing
        Me.labelMinutas.Size = New System.Drawing.Size(56, 16)
        Me.labelMinutas.TabIndex = 269
        Me.labelMinutas.TabStop = False
        Me.labelMinutas.Text = "Minutas"
        '
        'WinRoundPanel2
        '
        Me.WinRoundPanel2.AllowChangeColor = False
        Me.WinRoundPanel2.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel2.Controls.Add(Me.ButtonAceptar)
        Me.WinRoundPanel2.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel2.Controls.Add(Me.buttonFinalizar)
        Me.WinRoundPanel2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel2.Location = New System.Drawing.Point(624, 136)
        Me.WinRoundPanel2.Name = "WinRoundPanel2"
        Me.WinRoundPanel2.Size = New System.Drawing.Size(144, 40)
        Me.WinRoundPanel2.TabIndex = 243
        '
        'ButtonAceptar
        '
        Me.ButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.ButtonAceptar.Name = "ButtonAceptar"
        Me.ButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.ButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.ButtonAceptar.Size = New System.Drawing.Size(60, 24)
        Me.ButtonAceptar.TabIndex = 243
        Me.ButtonAceptar.Text = "Guardar"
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
        Me.buttonCancelar.TabIndex = 244
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonFinalizar
        '
        Me.buttonFinalizar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonFinalizar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonFinalizar.Location = New System.Drawing.Point(48, 16)
        Me.buttonFinalizar.Name = "buttonFinalizar"
        Me.buttonFinalizar.ResourceKeyForBgImage = Nothing
        Me.buttonFinalizar.ResourceKeyForTooltip = Nothing
        Me.buttonFinalizar.Size = New System.Drawing.Size(62, 24)
        Me.buttonFinalizar.TabIndex = 245
        Me.buttonFinalizar.Text = "Finalizar"
        Me.buttonFinalizar.Visible = False
        '
        'gridEncargantesInfo
        '
        Me.gridEncargantesInfo.AllowDragSelectedCols = True
        Me.gridEncargantesInfo.AllowResizeToFit = False
        Me.gridEncargantesInfo.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridEncargantesInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridEncargantesInfo.ExtendedTextColumns = Nothing
        Me.gridEncargantesInfo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridEncargantesInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridEncargantesInfo.Location = New System.Drawing.Point(752, 184)
        Me.gridEncargantesInfo.Name = "gridEncargantesInfo"
        Me.gridEncargantesInfo.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridEncargantesInfo.ResourceKeyForTooltip = Nothing
        Me.gridEncargantesInfo.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.gridEncargantesInfo.ShowHandCursor = False
        Me.gridEncargantesInfo.ShowPopUpForText = False
        Me.gridEncargantesInfo.Size = New System.Drawing.Size(16, 24)
        Me.gridEncargantesInfo.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridEncargantesInfo.TabIndex = 232
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.gridEncargantesInfo.TableStyle = GridStyleInfo2
        Me.gridEncargantesInfo.ThemesEnabled = True
        Me.gridEncargantesInfo.Visible = False
        '
        'GridColegiadosInfo
        '
        Me.GridColegiadosInfo.AllowDragSelectedCols = True
        Me.GridColegiadosInfo.AllowResizeToFit = False
        Me.GridColegiadosInfo.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColegiadosInfo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridColegiadosInfo.ExtendedTextColumns = Nothing
        Me.GridColegiadosInfo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColegiadosInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColegiadosInfo.Location = New System.Drawing.Point(30, 20)
        Me.GridColegiadosInfo.Name = "GridColegiadosInfo"
        Me.GridColegiadosInfo.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridColegiadosInfo.ResourceKeyForTooltip = Nothing
        Me.GridColegiadosInfo.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridColegiadosInfo.ShowHandCursor = False
        Me.GridColegiadosInfo.ShowPopUpForText = False
        Me.GridColegiadosInfo.Size = New System.Drawing.Size(746, 90)
        Me.GridColegiadosInfo.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridColegiadosInfo.TabIndex = 228
        GridStyleInfo3.Font.Bold = False
        GridStyleInfo3.Font.Facename = "Tahoma"
        GridStyleInfo3.Font.Italic = False
        GridStyleInfo3.Font.Size = 8.0!
        GridStyleInfo3.Font.Strikeout = False
        GridStyleInfo3.Font.Underline = False
        Me.GridColegiadosInfo.TableStyle = GridStyleInfo3
        Me.GridColegiadosInfo.ThemesEnabled = True
        '
        'GridConceptosEditables
        '
        Me.GridConceptosEditables.AllowDragSelectedCols = True
        Me.GridConceptosEditables.AllowResizeToFit = False
        Me.GridConceptosEditables.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridConceptosEditables.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridConceptosEditables.ExtendedTextColumns = Nothing
        Me.GridConceptosEditables.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridConceptosEditables.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridConceptosEditables.Location = New System.Drawing.Point(616, 40)
        Me.GridConceptosEditables.Name = "GridConceptosEditables"
        Me.GridConceptosEditables.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridConceptosEditables.ResourceKeyForTooltip = Nothing
        Me.GridConceptosEditables.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridConceptosEditables.ShowHandCursor = False
        Me.GridConceptosEditables.ShowPopUpForText = False
        Me.GridConceptosEditables.Size = New System.Drawing.Size(160, 88)
        Me.GridConceptosEditables.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridConceptosEditables.TabIndex = 226
        GridStyleInfo4.Font.Bold = False
        GridStyleInfo4.Font.Facename = "Tahoma"
        GridStyleInfo4.Font.Italic = False
        GridStyleInfo4.Font.Size = 8.0!
        GridStyleInfo4.Font.Strikeout = False
        GridStyleInfo4.Font.Underline = False
        Me.GridConceptosEditables.TableStyle = GridStyleInfo4
        Me.GridConceptosEditables.ThemesEnabled = True
        Me.GridConceptosEditables.Visible = False
        '
        'pictureConfirmacion
        '
        Me.pictureConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacion.Location = New System.Drawing.Point(412, 8)
        Me.pictureConfirmacion.Name = "pictureConfirmacion"
        Me.pictureConfirmacion.ResourceKeyForTooltip = Nothing
        Me.pictureConfirmacion.Size = New System.Drawing.Size(24, 24)
        Me.pictureConfirmacion.TabIndex = 242
        Me.pictureConfirmacion.TabStop = False
        '
        'labelConfirmacion
        '
        Me.labelConfirmacion.AllowChangeColor = False
        Me.labelConfirmacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelConfirmacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfirmacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConfirmacion.Location = New System.Drawing.Point(432, 8)
        Me.labelConfirmacion.Multiline = True
        Me.labelConfirmacion.Name = "labelConfirmacion"
        Me.labelConfirmacion.ReadOnly = True
        Me.labelConfirmacion.ResourceKeyForTooltip = Nothing
        Me.labelConfirmacion.Size = New System.Drawing.Size(320, 24)
        Me.labelConfirmacion.TabIndex = 241
        Me.labelConfirmacion.TabStop = False
        Me.labelConfirmacion.Text = "Información para el calculo de efectos confirmada"
        '
        'textBoxHonorariosReales
        '
        Me.textBoxHonorariosReales.AllowChangeColor = False
        Me.textBoxHonorariosReales.CurrentEditionMode = Gui.EditionModes.None
        Me.textBoxHonorariosReales.DecimalNumber = 0
        Me.textBoxHonorariosReales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxHonorariosReales.Location = New System.Drawing.Point(272, 8)
        Me.textBoxHonorariosReales.Name = "textBoxHonorariosReales"
        Me.textBoxHonorariosReales.NumberOfDecimalDigits = 2
        Me.textBoxHonorariosReales.ResourceKeyForTooltip = Nothing
        Me.textBoxHonorariosReales.Size = New System.Drawing.Size(96, 24)
        Me.textBoxHonorariosReales.StoreDecimalNumber = True
        Me.textBoxHonorariosReales.TabIndex = 237
        Me.textBoxHonorariosReales.Visible = False
        '
        'labelHonorariosFinales
        '
        Me.labelHonorariosFinales.AllowChangeColor = False
        Me.labelHonorariosFinales.BackColor = System.Drawing.SystemColors.Window
        Me.labelHonorariosFinales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelHonorariosFinales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosFinales.Location = New System.Drawing.Point(8, 8)
        Me.labelHonorariosFinales.Multiline = True
        Me.labelHonorariosFinales.Name = "labelHonorariosFinales"
        Me.labelHonorariosFinales.ReadOnly = True
        Me.labelHonorariosFinales.ResourceKeyForTooltip = Nothing
        Me.labelHonorariosFinales.Size = New System.Drawing.Size(80, 24)
        Me.labelHonorariosFinales.TabIndex = 223
        Me.labelHonorariosFinales.TabStop = False
        Me.labelHonorariosFinales.Text = "Hon. Finales"
        Me.labelHonorariosFinales.Visible = False
        '
        'labelHonorariosReales
        '
        Me.labelHonorariosReales.AllowChangeColor = False
        Me.labelHonorariosReales.BackColor = System.Drawing.SystemColors.Window
        Me.labelHonorariosReales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosReales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelHonorariosReales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosReales.Location = New System.Drawing.Point(192, 8)
        Me.labelHonorariosReales.Multiline = True
        Me.labelHonorariosReales.Name = "labelHonorariosReales"
        Me.labelHonorariosReales.ReadOnly = True
        Me.labelHonorariosReales.ResourceKeyForTooltip = Nothing
        Me.labelHonorariosReales.Size = New System.Drawing.Size(80, 24)
        Me.labelHonorariosReales.TabIndex = 238
        Me.labelHonorariosReales.TabStop = False
        Me.labelHonorariosReales.Text = "Hon. Reales:"
        Me.labelHonorariosReales.Visible = False
        '
        'textBoxHonorariosFinales
        '
        Me.textBoxHonorariosFinales.AllowChangeColor = False
        Me.textBoxHonorariosFinales.CurrentEditionMode = Gui.EditionModes.None
        Me.textBoxHonorariosFinales.DecimalNumber = 0
        Me.textBoxHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxHonorariosFinales.Location = New System.Drawing.Point(88, 8)
        Me.textBoxHonorariosFinales.Name = "textBoxHonorariosFinales"
        Me.textBoxHonorariosFinales.NumberOfDecimalDigits = 2
        Me.textBoxHonorariosFinales.ResourceKeyForTooltip = Nothing
        Me.textBoxHonorariosFinales.Size = New System.Drawing.Size(96, 24)
        Me.textBoxHonorariosFinales.StoreDecimalNumber = True
        Me.textBoxHonorariosFinales.TabIndex = 222
        '
        'groupConceptosEconomicos
        '
        Me.groupConceptosEconomicos.AllowChangeColor = False
        Me.groupConceptosEconomicos.Controls.Add(Me.labelMinutasCalculo)
        Me.groupConceptosEconomicos.Controls.Add(Me.labelCuotas)
        Me.groupConceptosEconomicos.Controls.Add(Me.GridConceptosMinutas)
        Me.groupConceptosEconomicos.Controls.Add(Me.GridConceptos)
        Me.groupConceptosEconomicos.enabled = True
        Me.groupConceptosEconomicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupConceptosEconomicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupConceptosEconomicos.Location = New System.Drawing.Point(8, 254)
        Me.groupConceptosEconomicos.Name = "groupConceptosEconomicos"
        Me.groupConceptosEconomicos.Size = New System.Drawing.Size(784, 360)
        Me.groupConceptosEconomicos.TabIndex = 226
        Me.groupConceptosEconomicos.TabStop = False
        Me.groupConceptosEconomicos.text = "Conceptos Económicos"
        Me.groupConceptosEconomicos.text = "Conceptos Económicos"
        Me.groupConceptosEconomicos.UseLabelTitle = True
        '
        'labelMinutasCalculo
        '
        Me.labelMinutasCalculo.AllowChangeColor = False
        Me.labelMinutasCalculo.BackColor = System.Drawing.SystemColors.Window
        Me.labelMinutasCalculo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMinutasCalculo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMinutasCalculo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMinutasCalculo.Location = New System.Drawing.Point(16, 224)
        Me.labelMinutasCalculo.Multiline = True
        Me.labelMinutasCalculo.Name = "labelMinutasCalculo"
        Me.labelMinutasCalculo.ReadOnly = True
        Me.labelMinutasCalculo.ResourceKeyForTooltip = Nothing
        Me.labelMinutasCalculo.Size = New System.Drawing.Size(56, 16)
        Me.labelMinutasCalculo.TabIndex = 273
        Me.labelMinutasCalculo.TabStop = False
        Me.labelMinutasCalculo.Text = "Minutas"
        '
        'labelCuotas
        '
        Me.labelCuotas.AllowChangeColor = False
        Me.labelCuotas.BackColor = System.Drawing.SystemColors.Window
        Me.labelCuotas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCuotas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCuotas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCuotas.Location = New System.Drawing.Point(16, 16)
        Me.labelCuotas.Multiline = True
        Me.labelCuotas.Name = "labelCuotas"
        Me.labelCuotas.ReadOnly = True
        Me.labelCuotas.ResourceKeyForTooltip = Nothing
        Me.labelCuotas.Size = New System.Drawing.Size(56, 16)
        Me.labelCuotas.TabIndex = 272
        Me.labelCuotas.TabStop = False
        Me.labelCuotas.Text = "Cuotas"
        '
        'GridConceptosMinutas
        '
        Me.GridConceptosMinutas.AllowDragSelectedCols = True
        Me.GridConceptosMinutas.AllowResizeToFit = False
        Me.GridConceptosMinutas.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridConceptosMinutas.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridConceptosMinutas.ExtendedTextColumns = Nothing
        Me.GridConceptosMinutas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridConceptosMinutas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridConceptosMinutas.Location = New System.Drawing.Point(8, 240)
        Me.GridConceptosMinutas.Name = "GridConceptosMinutas"
        Me.GridConceptosMinutas.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridConceptosMinutas.Properties.ColHeaders = False
        Me.GridConceptosMinutas.ResourceKeyForTooltip = Nothing
        Me.GridConceptosMinutas.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridConceptosMinutas.ShowHandCursor = False
        Me.GridConceptosMinutas.ShowPopUpForText = False
        Me.GridConceptosMinutas.Size = New System.Drawing.Size(768, 112)
        Me.GridConceptosMinutas.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.None
        Me.GridConceptosMinutas.TabIndex = 15
        GridStyleInfo5.Font.Bold = False
        GridStyleInfo5.Font.Facename = "Tahoma"
        GridStyleInfo5.Font.Italic = False
        GridStyleInfo5.Font.Size = 8.0!
        GridStyleInfo5.Font.Strikeout = False
        GridStyleInfo5.Font.Underline = False
        Me.GridConceptosMinutas.TableStyle = GridStyleInfo5
        Me.GridConceptosMinutas.ThemesEnabled = True
        '
        'GridConceptos
        '
        Me.GridConceptos.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.None
        Me.GridConceptos.AllowDragSelectedCols = True
        Me.GridConceptos.AllowResizeToFit = False
        Me.GridConceptos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridConceptos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridConceptos.ExtendedTextColumns = Nothing
        Me.GridConceptos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridConceptos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridConceptos.Location = New System.Drawing.Point(8, 32)
        Me.GridConceptos.Name = "GridConceptos"
        Me.GridConceptos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridConceptos.ResourceKeyForTooltip = Nothing
        Me.GridConceptos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridConceptos.ShowHandCursor = False
        Me.GridConceptos.ShowPopUpForText = False
        Me.GridConceptos.Size = New System.Drawing.Size(768, 192)
        Me.GridConceptos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.None
        Me.GridConceptos.TabIndex = 14
        GridStyleInfo6.CellType = "Static"
        GridStyleInfo6.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo6.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo6.Clickable = False
        GridStyleInfo6.Font.Bold = False
        GridStyleInfo6.Font.Facename = "Tahoma"
        GridStyleInfo6.Font.Italic = False
        GridStyleInfo6.Font.Size = 8.0!
        GridStyleInfo6.Font.Strikeout = False
        GridStyleInfo6.Font.Underline = False
        GridStyleInfo6.ReadOnly = True
        Me.GridConceptos.TableStyle = GridStyleInfo6
        Me.GridConceptos.ThemesEnabled = True
        '
        'labelPrecioFinal
        '
        Me.labelPrecioFinal.AllowChangeColor = False
        Me.labelPrecioFinal.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrecioFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrecioFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPrecioFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPrecioFinal.Location = New System.Drawing.Point(8, 8)
        Me.labelPrecioFinal.Multiline = True
        Me.labelPrecioFinal.Name = "labelPrecioFinal"
        Me.labelPrecioFinal.ReadOnly = True
        Me.labelPrecioFinal.ResourceKeyForTooltip = Nothing
        Me.labelPrecioFinal.Size = New System.Drawing.Size(80, 24)
        Me.labelPrecioFinal.TabIndex = 243
        Me.labelPrecioFinal.TabStop = False
        Me.labelPrecioFinal.Text = "Precio Final:"
        '
        'ToolTipEco
        '
        Me.ToolTipEco.AutoPopDelay = 10000
        Me.ToolTipEco.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ToolTipEco.InitialDelay = 500
        Me.ToolTipEco.ReshowDelay = 100
        '
        'FormDatosEconomicos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(805, 254)
        Me.Controls.Add(Me.textBoxHonorariosReales)
        Me.Controls.Add(Me.textBoxHonorariosFinales)
        Me.Controls.Add(Me.labelPrecioFinal)
        Me.Controls.Add(Me.pictureConfirmacion)
        Me.Controls.Add(Me.GroupInformacion)
        Me.Controls.Add(Me.groupConceptosEconomicos)
        Me.Controls.Add(Me.labelConfirmacion)
        Me.Controls.Add(Me.labelHonorariosFinales)
        Me.Controls.Add(Me.labelHonorariosReales)
        Me.Name = "FormDatosEconomicos"
        Me.Text = "Conceptos Economicos"
        Me.Controls.SetChildIndex(Me.labelHonorariosReales, 0)
        Me.Controls.SetChildIndex(Me.labelHonorariosFinales, 0)
        Me.Controls.SetChildIndex(Me.labelConfirmacion, 0)
        Me.Controls.SetChildIndex(Me.groupConceptosEconomicos, 0)
        Me.Controls.SetChildIndex(Me.GroupInformacion, 0)
        Me.Controls.SetChildIndex(Me.pictureConfirmacion, 0)
        Me.Controls.SetChildIndex(Me.labelPrecioFinal, 0)
        Me.Controls.SetChildIndex(Me.textBoxHonorariosFinales, 0)
        Me.Controls.SetChildIndex(Me.textBoxHonorariosReales, 0)
        Me.GroupInformacion.ResumeLayout(False)
        Me.GroupInformacion.PerformLayout()
        CType(Me.gridMinutasInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureEncargantes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureColegiados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinRoundPanel2.ResumeLayout(False)
        CType(Me.gridEncargantesInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridColegiadosInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridConceptosEditables, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupConceptosEconomicos.ResumeLayout(False)
        Me.groupConceptosEconomicos.PerformLayout()
        CType(Me.GridConceptosMinutas, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridConceptos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
