<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardDocumentoNuevoPaso1
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.ToolTipPaso1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.labelObra = New Gui.Forms.WinLabel()
        Me.labelObraValor = New Gui.Forms.WinLabel()
        Me.VNavPaneEdificacion = New VIBlend.WinForms.Controls.vNavPane()
        Me.VNavPaneItemConstruccion = New VIBlend.WinForms.Controls.vNavPaneItem()
        Me.VNavPaneItemPlaneamiento = New VIBlend.WinForms.Controls.vNavPaneItem()
        Me.VNavPaneItemOutrosTrabajos = New VIBlend.WinForms.Controls.vNavPaneItem()
        Me.WinComboBoxTiposAutorizacionMunicipal = New Gui.Forms.WinComboBox()
        Me.picFaseOtrosTrabajos = New Gui.Forms.WinPictureBox()
        Me.picFaseUrbanismo = New Gui.Forms.WinPictureBox()
        Me.WinComboBoxTiposGruposTematicos = New Gui.Forms.WinComboBox()
        Me.WinPictureFase = New Gui.Forms.WinPictureBox()
        Me.LabelGrupoRaiz2 = New Gui.Forms.WinLabel()
        Me.LabelGrupoRaiz3 = New Gui.Forms.WinLabel()
        Me.labelGrupoRaiz1 = New Gui.Forms.WinLabel()
        Me.labelTipoGrupo = New Gui.Forms.WinLabel()
        Me.picHelp = New Gui.Forms.WinPictureBox()
        Me.WinLinkLabeInfo = New Gui.Forms.WinLinkLabel()
        Me.grid = New Gui.Forms.WinDataGrid()
        Me.labelInfoModoEncomendaExclusiva = New Gui.Forms.WinLabel()
        Me.WinLabelTramite = New Gui.Forms.WinLinkLabel()
        Me.labelparatamañocolumnafaseengrid = New Gui.Forms.WinLabel()
        Me.labelparatamañocolumnatrabajosengrid = New Gui.Forms.WinLabel()
        Me.VNavPaneEdificacion.SuspendLayout()
        CType(Me.picFaseOtrosTrabajos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFaseUrbanismo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureFase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        ' 
        ' ToolTipPaso1
        ' 
        Me.ToolTipPaso1.AutoPopDelay = 20000
        Me.ToolTipPaso1.InitialDelay = 500
        Me.ToolTipPaso1.ReshowDelay = 100
        ' 
        ' labelObra
        ' 
        Me.labelObra.AllowChangeColor = False
        Me.labelObra.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelObra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelObra.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Bold)
        Me.labelObra.Location = New System.Drawing.Point(5, 0)
        Me.labelObra.Multiline = True
        Me.labelObra.Name = "labelObra"
        Me.labelObra.ReadOnly = True
        Me.labelObra.ResourceKeyForTooltip = Nothing
        Me.labelObra.Size = New System.Drawing.Size(71, 20)
        Me.labelObra.TabIndex = 23
        Me.labelObra.TabStop = False
        Me.labelObra.Text = "Obra:"
        ' 
        ' labelObraValor
        ' 
        Me.labelObraValor.AllowChangeColor = False
        Me.labelObraValor.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelObraValor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelObraValor.Font = New System.Drawing.Font("Tahoma", 10.0F)
        Me.labelObraValor.Location = New System.Drawing.Point(72, 0)
        Me.labelObraValor.Multiline = True
        Me.labelObraValor.Name = "labelObraValor"
        Me.labelObraValor.ReadOnly = True
        Me.labelObraValor.ResourceKeyForTooltip = Nothing
        Me.labelObraValor.Size = New System.Drawing.Size(360, 20)
        Me.labelObraValor.TabIndex = 25
        Me.labelObraValor.TabStop = False
        Me.labelObraValor.Text = "titulo"
        ' 
        ' VNavPaneEdificacion
        ' 
        Me.VNavPaneEdificacion.Controls.Add(Me.VNavPaneItemConstruccion)
        Me.VNavPaneEdificacion.Controls.Add(Me.VNavPaneItemPlaneamiento)
        Me.VNavPaneEdificacion.Controls.Add(Me.VNavPaneItemOutrosTrabajos)
        Me.VNavPaneEdificacion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.VNavPaneEdificacion.IsExpandCollapseAnimationEnabled = False
        Me.VNavPaneEdificacion.Items.Add(Me.VNavPaneItemConstruccion)
        Me.VNavPaneEdificacion.Items.Add(Me.VNavPaneItemPlaneamiento)
        Me.VNavPaneEdificacion.Items.Add(Me.VNavPaneItemOutrosTrabajos)
        Me.VNavPaneEdificacion.Location = New System.Drawing.Point(5, 0)
        Me.VNavPaneEdificacion.Name = "VNavPaneEdificacion"
        Me.VNavPaneEdificacion.Size = New System.Drawing.Size(720, 66)
        Me.VNavPaneEdificacion.TabIndex = 27
        Me.VNavPaneEdificacion.VIBlendTheme = CType(4, VIBlend.Utilities.VIBLEND_THEME)
        ' 
        ' VNavPaneItemConstruccion
        ' 
        Me.VNavPaneItemConstruccion.BackColor = System.Drawing.Color.White
        Me.VNavPaneItemConstruccion.BackgroundBorder = System.Drawing.Color.White
        Me.VNavPaneItemConstruccion.Cursor = System.Windows.Forms.Cursors.Hand
        Me.VNavPaneItemConstruccion.DisabledBackgroundBorder = System.Drawing.Color.White
        Me.VNavPaneItemConstruccion.DisabledTextColor = System.Drawing.Color.White
        Me.VNavPaneItemConstruccion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VNavPaneItemConstruccion.HeaderHeight = 22
        Me.VNavPaneItemConstruccion.HeaderImageAlignment = System.Drawing.ContentAlignment.MiddleRight
        Me.VNavPaneItemConstruccion.HeaderText = "OBRAS"
        Me.VNavPaneItemConstruccion.ItemPanel.AutoScroll = True
        Me.VNavPaneItemConstruccion.ItemPanel.Location = New System.Drawing.Point(1, 22)
        Me.VNavPaneItemConstruccion.ItemPanel.Name = "ItemPanel"
        Me.VNavPaneItemConstruccion.ItemPanel.Size = New System.Drawing.Size(718, -1)
        Me.VNavPaneItemConstruccion.ItemPanel.TabIndex = 1
        Me.VNavPaneItemConstruccion.ItemPanel.Visible = False
        Me.VNavPaneItemConstruccion.Location = New System.Drawing.Point(0, 0)
        Me.VNavPaneItemConstruccion.Name = "VNavPaneItemConstruccion"
        Me.VNavPaneItemConstruccion.Size = New System.Drawing.Size(720, 22)
        Me.VNavPaneItemConstruccion.TabIndex = 0
        Me.VNavPaneItemConstruccion.Text = "Obras"
        Me.VNavPaneItemConstruccion.TooltipText = "OBRAS"
        ' 
        ' VNavPaneItemPlaneamiento
        ' 
        Me.VNavPaneItemPlaneamiento.AllowDrop = True
        Me.VNavPaneItemPlaneamiento.BackColor = System.Drawing.Color.White
        Me.VNavPaneItemPlaneamiento.BackgroundBorder = System.Drawing.Color.White
        Me.VNavPaneItemPlaneamiento.Cursor = System.Windows.Forms.Cursors.Hand
        Me.VNavPaneItemPlaneamiento.DisabledBackgroundBorder = System.Drawing.Color.White
        Me.VNavPaneItemPlaneamiento.DisabledTextColor = System.Drawing.Color.White
        Me.VNavPaneItemPlaneamiento.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VNavPaneItemPlaneamiento.HeaderHeight = 22
        Me.VNavPaneItemPlaneamiento.HeaderText = "PLANEAMENTO"
        Me.VNavPaneItemPlaneamiento.ItemPanel.AutoScroll = True
        Me.VNavPaneItemPlaneamiento.ItemPanel.Location = New System.Drawing.Point(1, 22)
        Me.VNavPaneItemPlaneamiento.ItemPanel.Name = "ItemPanel"
        Me.VNavPaneItemPlaneamiento.ItemPanel.Size = New System.Drawing.Size(718, -1)
        Me.VNavPaneItemPlaneamiento.ItemPanel.TabIndex = 1
        Me.VNavPaneItemPlaneamiento.ItemPanel.Visible = False
        Me.VNavPaneItemPlaneamiento.Location = New System.Drawing.Point(0, 22)
        Me.VNavPaneItemPlaneamiento.Name = "VNavPaneItemPlaneamiento"
        Me.VNavPaneItemPlaneamiento.Size = New System.Drawing.Size(720, 22)
        Me.VNavPaneItemPlaneamiento.TabIndex = 1
        Me.VNavPaneItemPlaneamiento.Text = "  PLANEAMENTO"
        Me.VNavPaneItemPlaneamiento.TooltipText = "PLANEAMENTO"
        ' 
        ' VNavPaneItemOutrosTrabajos
        ' 
        Me.VNavPaneItemOutrosTrabajos.BackColor = System.Drawing.Color.White
        Me.VNavPaneItemOutrosTrabajos.BackgroundBorder = System.Drawing.Color.White
        Me.VNavPaneItemOutrosTrabajos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.VNavPaneItemOutrosTrabajos.DisabledBackgroundBorder = System.Drawing.Color.White
        Me.VNavPaneItemOutrosTrabajos.DisabledTextColor = System.Drawing.Color.White
        Me.VNavPaneItemOutrosTrabajos.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.VNavPaneItemOutrosTrabajos.HeaderHeight = 22
        Me.VNavPaneItemOutrosTrabajos.HeaderText = "OUTROS TRABALLOS"
        Me.VNavPaneItemOutrosTrabajos.ItemPanel.AutoScroll = True
        Me.VNavPaneItemOutrosTrabajos.ItemPanel.Location = New System.Drawing.Point(1, 22)
        Me.VNavPaneItemOutrosTrabajos.ItemPanel.Name = "ItemPanel"
        Me.VNavPaneItemOutrosTrabajos.ItemPanel.Size = New System.Drawing.Size(718, 0)
        Me.VNavPaneItemOutrosTrabajos.ItemPanel.TabIndex = 1
        Me.VNavPaneItemOutrosTrabajos.Location = New System.Drawing.Point(0, 44)
        Me.VNavPaneItemOutrosTrabajos.Margin = New System.Windows.Forms.Padding(50)
        Me.VNavPaneItemOutrosTrabajos.Name = "VNavPaneItemOutrosTrabajos"
        Me.VNavPaneItemOutrosTrabajos.Size = New System.Drawing.Size(720, 22)
        Me.VNavPaneItemOutrosTrabajos.TabIndex = 2
        Me.VNavPaneItemOutrosTrabajos.TabStop = False
        Me.VNavPaneItemOutrosTrabajos.Text = "  OUTROS TRABALLOS"
        Me.VNavPaneItemOutrosTrabajos.TooltipText = "OUTROS TRABALLOS"
        ' 
        ' WinComboBoxTiposAutorizacionMunicipal
        ' 
        Me.WinComboBoxTiposAutorizacionMunicipal.AllowChangeColor = False
        Me.WinComboBoxTiposAutorizacionMunicipal.AutoComplete = False
        Me.WinComboBoxTiposAutorizacionMunicipal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxTiposAutorizacionMunicipal.DisplayMember = Nothing
        Me.WinComboBoxTiposAutorizacionMunicipal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTiposAutorizacionMunicipal.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinComboBoxTiposAutorizacionMunicipal.FormattingEnabled = True
        Me.WinComboBoxTiposAutorizacionMunicipal.Location = New System.Drawing.Point(316, 30)
        Me.WinComboBoxTiposAutorizacionMunicipal.Name = "WinComboBoxTiposAutorizacionMunicipal"
        Me.WinComboBoxTiposAutorizacionMunicipal.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTiposAutorizacionMunicipal.Size = New System.Drawing.Size(354, 22)
        Me.WinComboBoxTiposAutorizacionMunicipal.TabIndex = 13
        Me.WinComboBoxTiposAutorizacionMunicipal.TextoPrimerElemento = Nothing
        Me.WinComboBoxTiposAutorizacionMunicipal.ValueMember = Nothing
        Me.WinComboBoxTiposAutorizacionMunicipal.Visible = False
        ' 
        ' picFaseOtrosTrabajos
        ' 
        Me.picFaseOtrosTrabajos.Font = New System.Drawing.Font("Tahoma", 10.0F)
        Me.picFaseOtrosTrabajos.Location = New System.Drawing.Point(21, 13)
        Me.picFaseOtrosTrabajos.Name = "picFaseOtrosTrabajos"
        Me.picFaseOtrosTrabajos.ResourceKeyForTooltip = Nothing
        Me.picFaseOtrosTrabajos.Size = New System.Drawing.Size(24, 16)
        Me.picFaseOtrosTrabajos.TabIndex = 10
        Me.picFaseOtrosTrabajos.TabStop = False
        ' 
        ' picFaseUrbanismo
        ' 
        Me.picFaseUrbanismo.Font = New System.Drawing.Font("Tahoma", 10.0F)
        Me.picFaseUrbanismo.Location = New System.Drawing.Point(21, 13)
        Me.picFaseUrbanismo.Name = "picFaseUrbanismo"
        Me.picFaseUrbanismo.ResourceKeyForTooltip = Nothing
        Me.picFaseUrbanismo.Size = New System.Drawing.Size(24, 16)
        Me.picFaseUrbanismo.TabIndex = 8
        Me.picFaseUrbanismo.TabStop = False
        ' 
        ' WinComboBoxTiposGruposTematicos
        ' 
        Me.WinComboBoxTiposGruposTematicos.AllowChangeColor = False
        Me.WinComboBoxTiposGruposTematicos.AutoComplete = False
        Me.WinComboBoxTiposGruposTematicos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinComboBoxTiposGruposTematicos.DisplayMember = Nothing
        Me.WinComboBoxTiposGruposTematicos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTiposGruposTematicos.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinComboBoxTiposGruposTematicos.FormattingEnabled = True
        Me.WinComboBoxTiposGruposTematicos.Location = New System.Drawing.Point(56, 30)
        Me.WinComboBoxTiposGruposTematicos.Name = "WinComboBoxTiposGruposTematicos"
        Me.WinComboBoxTiposGruposTematicos.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTiposGruposTematicos.Size = New System.Drawing.Size(136, 22)
        Me.WinComboBoxTiposGruposTematicos.TabIndex = 266
        Me.WinComboBoxTiposGruposTematicos.TextoPrimerElemento = Nothing
        Me.WinComboBoxTiposGruposTematicos.ValueMember = Nothing
        Me.WinComboBoxTiposGruposTematicos.Visible = False
        ' 
        ' WinPictureFase
        ' 
        Me.WinPictureFase.Font = New System.Drawing.Font("Tahoma", 10.0F)
        Me.WinPictureFase.Location = New System.Drawing.Point(17, 26)
        Me.WinPictureFase.Name = "WinPictureFase"
        Me.WinPictureFase.ResourceKeyForTooltip = Nothing
        Me.WinPictureFase.Size = New System.Drawing.Size(33, 26)
        Me.WinPictureFase.TabIndex = 268
        Me.WinPictureFase.TabStop = False
        Me.WinPictureFase.Visible = False
        Me.WinPictureFase.Cursor = System.Windows.Forms.Cursors.Hand
        ' 
        ' LabelGrupoRaiz2
        ' 
        Me.LabelGrupoRaiz2.AllowChangeColor = False
        Me.LabelGrupoRaiz2.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.LabelGrupoRaiz2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelGrupoRaiz2.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelGrupoRaiz2.Location = New System.Drawing.Point(6, 648)
        Me.LabelGrupoRaiz2.Multiline = True
        Me.LabelGrupoRaiz2.Name = "LabelGrupoRaiz2"
        Me.LabelGrupoRaiz2.ReadOnly = True
        Me.LabelGrupoRaiz2.ResourceKeyForTooltip = Nothing
        Me.LabelGrupoRaiz2.Size = New System.Drawing.Size(285, 20)
        Me.LabelGrupoRaiz2.TabIndex = 269
        Me.LabelGrupoRaiz2.TabStop = False
        Me.LabelGrupoRaiz2.Text = " PLANEAMENTO"
        Me.LabelGrupoRaiz2.Visible = False
        ' 
        ' LabelGrupoRaiz3
        ' 
        Me.LabelGrupoRaiz3.AllowChangeColor = False
        Me.LabelGrupoRaiz3.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.LabelGrupoRaiz3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelGrupoRaiz3.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelGrupoRaiz3.Location = New System.Drawing.Point(6, 669)
        Me.LabelGrupoRaiz3.Multiline = True
        Me.LabelGrupoRaiz3.Name = "LabelGrupoRaiz3"
        Me.LabelGrupoRaiz3.ReadOnly = True
        Me.LabelGrupoRaiz3.ResourceKeyForTooltip = Nothing
        Me.LabelGrupoRaiz3.Size = New System.Drawing.Size(285, 20)
        Me.LabelGrupoRaiz3.TabIndex = 270
        Me.LabelGrupoRaiz3.TabStop = False
        Me.LabelGrupoRaiz3.Text = " OUTROS TRABALLOS"
        Me.LabelGrupoRaiz3.Visible = False
        ' 
        ' labelGrupoRaiz1
        ' 
        Me.labelGrupoRaiz1.AllowChangeColor = False
        Me.labelGrupoRaiz1.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelGrupoRaiz1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelGrupoRaiz1.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelGrupoRaiz1.Location = New System.Drawing.Point(6, 1)
        Me.labelGrupoRaiz1.Multiline = True
        Me.labelGrupoRaiz1.Name = "labelGrupoRaiz1"
        Me.labelGrupoRaiz1.ReadOnly = True
        Me.labelGrupoRaiz1.ResourceKeyForTooltip = Nothing
        Me.labelGrupoRaiz1.Size = New System.Drawing.Size(170, 20)
        Me.labelGrupoRaiz1.TabIndex = 271
        Me.labelGrupoRaiz1.TabStop = False
        Me.labelGrupoRaiz1.Text = " OBRAS"
        Me.labelGrupoRaiz1.Visible = False
        ' 
        ' labelTipoGrupo
        ' 
        Me.labelTipoGrupo.AllowChangeColor = False
        Me.labelTipoGrupo.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelTipoGrupo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoGrupo.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelTipoGrupo.Location = New System.Drawing.Point(6, 71)
        Me.labelTipoGrupo.Multiline = True
        Me.labelTipoGrupo.Name = "labelTipoGrupo"
        Me.labelTipoGrupo.ReadOnly = True
        Me.labelTipoGrupo.ResourceKeyForTooltip = Nothing
        Me.labelTipoGrupo.Size = New System.Drawing.Size(699, 73)
        Me.labelTipoGrupo.TabIndex = 274
        Me.labelTipoGrupo.TabStop = False
        Me.labelTipoGrupo.Text = "Seleccione Grupo..."
        ' 
        ' picHelp
        ' 
        Me.picHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelp.Font = New System.Drawing.Font("Tahoma", 10.0F)
        Me.picHelp.Location = New System.Drawing.Point(700, 32)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.ResourceKeyForTooltip = "TextAyuda"
        Me.picHelp.Size = New System.Drawing.Size(19, 20)
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHelp.TabIndex = 275
        Me.picHelp.TabStop = False
        Me.picHelp.Visible = False
        ' 
        ' WinLinkLabeInfo
        ' 
        Me.WinLinkLabeInfo.AutoSize = True
        Me.WinLinkLabeInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabeInfo.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabeInfo.IsBlinking = False
        Me.WinLinkLabeInfo.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabeInfo.Location = New System.Drawing.Point(180, 36)
        Me.WinLinkLabeInfo.Name = "WinLinkLabeInfo"
        Me.WinLinkLabeInfo.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabeInfo.Size = New System.Drawing.Size(89, 14)
        Me.WinLinkLabeInfo.TabIndex = 276
        Me.WinLinkLabeInfo.TabStop = True
        Me.WinLinkLabeInfo.Text = "[+ descripción]"
        Me.WinLinkLabeInfo.Visible = False
        ' 
        ' grid
        ' 
        Me.grid.AllowDragSelectedCols = True
        Me.grid.AllowResizeToFit = False
        Me.grid.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.grid.BackColor = System.Drawing.Color.White
        Me.grid.EnableAddNew = False
        Me.grid.EnableRemove = False
        Me.grid.ExtendedTextColumns = Nothing
        Me.grid.Font = New System.Drawing.Font("Tahoma", 9.0F)
        Me.grid.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grid.Location = New System.Drawing.Point(17, 71)
        Me.grid.Name = "grid"
        Me.grid.Properties.BackgroundColor = System.Drawing.Color.White
        Me.grid.ResourceKeyForTooltip = Nothing
        Me.grid.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.grid.ShowHandCursor = False
        Me.grid.ShowPopUpForText = False
        Me.grid.Size = New System.Drawing.Size(701, 447)
        Me.grid.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.grid.TabIndex = 265
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 9.0F
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.grid.TableStyle = GridStyleInfo1
        Me.grid.TabStop = False
        Me.grid.ThemesEnabled = True
        Me.grid.Visible = False
        ' 
        ' labelInfoModoEncomendaExclusiva
        ' 
        Me.labelInfoModoEncomendaExclusiva.AllowChangeColor = False
        Me.labelInfoModoEncomendaExclusiva.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelInfoModoEncomendaExclusiva.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelInfoModoEncomendaExclusiva.Font = New System.Drawing.Font("Tahoma", 8.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelInfoModoEncomendaExclusiva.Location = New System.Drawing.Point(20, 540)
        Me.labelInfoModoEncomendaExclusiva.Multiline = True
        Me.labelInfoModoEncomendaExclusiva.Name = "labelInfoModoEncomendaExclusiva"
        Me.labelInfoModoEncomendaExclusiva.ReadOnly = True
        Me.labelInfoModoEncomendaExclusiva.ResourceKeyForTooltip = Nothing
        Me.labelInfoModoEncomendaExclusiva.Size = New System.Drawing.Size(636, 16)
        Me.labelInfoModoEncomendaExclusiva.TabIndex = 279
        Me.labelInfoModoEncomendaExclusiva.TabStop = False
        Me.labelInfoModoEncomendaExclusiva.Text = "Se muestran en gris los trabajos profesionales que será posible tramitar en corr" & "espondencia con la tipología seleccionada."
        Me.labelInfoModoEncomendaExclusiva.Visible = False
        ' 
        ' WinLabelTramite
        ' 
        Me.WinLabelTramite.BackColor = System.Drawing.Color.White
        Me.WinLabelTramite.Font = New System.Drawing.Font("Tahoma", 9.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelTramite.IsBlinking = False
        Me.WinLabelTramite.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLabelTramite.LinkColor = System.Drawing.Color.Gray
        Me.WinLabelTramite.Location = New System.Drawing.Point(178, 33)
        Me.WinLabelTramite.Name = "WinLabelTramite"
        Me.WinLabelTramite.ResourceKeyForTooltip = Nothing
        Me.WinLabelTramite.Size = New System.Drawing.Size(504, 17)
        Me.WinLabelTramite.TabIndex = 280
        Me.WinLabelTramite.TabStop = True
        Me.WinLabelTramite.Text = "Tramite"
        Me.WinLabelTramite.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.WinLabelTramite.Visible = False
        ' 
        ' labelparatamañocolumnafaseengrid
        ' 
        Me.labelparatamañocolumnafaseengrid.AllowChangeColor = False
        Me.labelparatamañocolumnafaseengrid.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelparatamañocolumnafaseengrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelparatamañocolumnafaseengrid.Font = New System.Drawing.Font("Tahoma", 8.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelparatamañocolumnafaseengrid.Location = New System.Drawing.Point(6, 562)
        Me.labelparatamañocolumnafaseengrid.Multiline = True
        Me.labelparatamañocolumnafaseengrid.Name = "labelparatamañocolumnafaseengrid"
        Me.labelparatamañocolumnafaseengrid.ReadOnly = True
        Me.labelparatamañocolumnafaseengrid.ResourceKeyForTooltip = Nothing
        Me.labelparatamañocolumnafaseengrid.Size = New System.Drawing.Size(136, 21)
        Me.labelparatamañocolumnafaseengrid.TabIndex = 281
        Me.labelparatamañocolumnafaseengrid.TabStop = False
        Me.labelparatamañocolumnafaseengrid.Text = "labelparatamañocolumnafaseengrid"
        Me.labelparatamañocolumnafaseengrid.Visible = False
        ' 
        ' labelparatamañocolumnatrabajosengrid
        ' 
        Me.labelparatamañocolumnatrabajosengrid.AllowChangeColor = False
        Me.labelparatamañocolumnatrabajosengrid.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelparatamañocolumnatrabajosengrid.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelparatamañocolumnatrabajosengrid.Font = New System.Drawing.Font("Tahoma", 8.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelparatamañocolumnatrabajosengrid.Location = New System.Drawing.Point(148, 562)
        Me.labelparatamañocolumnatrabajosengrid.Multiline = True
        Me.labelparatamañocolumnatrabajosengrid.Name = "labelparatamañocolumnatrabajosengrid"
        Me.labelparatamañocolumnatrabajosengrid.ReadOnly = True
        Me.labelparatamañocolumnatrabajosengrid.ResourceKeyForTooltip = Nothing
        Me.labelparatamañocolumnatrabajosengrid.Size = New System.Drawing.Size(316, 17)
        Me.labelparatamañocolumnatrabajosengrid.TabIndex = 282
        Me.labelparatamañocolumnatrabajosengrid.TabStop = False
        Me.labelparatamañocolumnatrabajosengrid.Text = "labelparatamañocolumnatrabajosengrid"
        Me.labelparatamañocolumnatrabajosengrid.Visible = False
        ' 
        ' WizardDocumentoNuevoPaso1
        ' 
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.labelparatamañocolumnatrabajosengrid)
        Me.Controls.Add(Me.labelparatamañocolumnafaseengrid)
        Me.Controls.Add(Me.grid)
        Me.Controls.Add(Me.WinLabelTramite)
        Me.Controls.Add(Me.labelInfoModoEncomendaExclusiva)
        Me.Controls.Add(Me.WinLinkLabeInfo)
        Me.Controls.Add(Me.picHelp)
        Me.Controls.Add(Me.labelTipoGrupo)
        Me.Controls.Add(Me.labelGrupoRaiz1)
        Me.Controls.Add(Me.LabelGrupoRaiz3)
        Me.Controls.Add(Me.LabelGrupoRaiz2)
        Me.Controls.Add(Me.WinPictureFase)
        Me.Controls.Add(Me.WinComboBoxTiposAutorizacionMunicipal)
        Me.Controls.Add(Me.WinComboBoxTiposGruposTematicos)
        Me.Controls.Add(Me.VNavPaneEdificacion)
        Me.Controls.Add(Me.labelObraValor)
        Me.Controls.Add(Me.labelObra)
        Me.Name = "WizardDocumentoNuevoPaso1"
        Me.Size = New System.Drawing.Size(732, 570)
        Me.VNavPaneEdificacion.ResumeLayout(False)
        CType(Me.picFaseOtrosTrabajos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFaseUrbanismo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureFase, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents labelObra As Gui.Forms.WinLabel
    Friend WithEvents labelObraValor As Gui.Forms.WinLabel
    Friend WithEvents VNavPaneEdificacion As VIBlend.WinForms.Controls.vNavPane
    Friend WithEvents VNavPaneItemConstruccion As VIBlend.WinForms.Controls.vNavPaneItem
    Friend WithEvents VNavPaneItemPlaneamiento As VIBlend.WinForms.Controls.vNavPaneItem
    Friend WithEvents VNavPaneItemOutrosTrabajos As VIBlend.WinForms.Controls.vNavPaneItem
    Friend WithEvents WinComboBoxTiposAutorizacionMunicipal As Gui.Forms.WinComboBox
    Friend WithEvents picFaseOtrosTrabajos As Gui.Forms.WinPictureBox
    Friend WithEvents picFaseUrbanismo As Gui.Forms.WinPictureBox
    Friend WithEvents WinComboBoxTiposGruposTematicos As Gui.Forms.WinComboBox
    Friend WithEvents WinPictureFase As Gui.Forms.WinPictureBox
    Friend WithEvents ToolTipPaso1 As System.Windows.Forms.ToolTip
    Friend WithEvents LabelGrupoRaiz2 As Gui.Forms.WinLabel
    Friend WithEvents LabelGrupoRaiz3 As Gui.Forms.WinLabel
    Friend WithEvents labelGrupoRaiz1 As Gui.Forms.WinLabel
    Friend WithEvents labelTipoGrupo As Gui.Forms.WinLabel
    Friend WithEvents picHelp As Gui.Forms.WinPictureBox
    Friend WithEvents WinLinkLabeInfo As Gui.Forms.WinLinkLabel
    Public WithEvents grid As Gui.Forms.WinDataGrid
    Friend WithEvents labelInfoModoEncomendaExclusiva As Gui.Forms.WinLabel
    Friend WithEvents WinLabelTramite As Gui.Forms.WinLinkLabel
    Friend WithEvents labelparatamañocolumnafaseengrid As Gui.Forms.WinLabel
    Friend WithEvents labelparatamañocolumnatrabajosengrid As Gui.Forms.WinLabel
End Class
