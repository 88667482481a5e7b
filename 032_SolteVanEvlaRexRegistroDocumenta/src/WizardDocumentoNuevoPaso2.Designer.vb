Partial Class WizardDocumentoNuevoPaso2
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Form.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim GridLight_Style As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.treeCarpetas = New WinControls.ListView.TreeListView
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.LoadingCircleCargaArbol = New MRG.Controls.UI.LoadingCircle
        Me.grid = New Gui.Forms.WinDataGrid
        Me.chkSuperficies = New VIBlend.WinForms.Controls.vCheckBox
        Me.chkClonarColegiados = New VIBlend.WinForms.Controls.vCheckBox
        Me.WinLabelTramite = New Gui.Forms.WinLinkLabel
        Me.picHelp = New Gui.Forms.WinPictureBox
        Me.WinPictureFase = New Gui.Forms.WinPictureBox
        Me.picHelpClaves = New Gui.Forms.WinPictureBox
        Me.labelGrupoRaiz1 = New Gui.Forms.WinLabel
        Me.rbtTipoEstructuraGuiada = New Gui.Forms.WinRadioButton
        Me.rbtTipoEstructuraNoGuiada = New Gui.Forms.WinRadioButton
        Me.GroupBoxTipoEstructura = New Gui.Forms.WinGroupBox
        Me.WinLabeltipoestructura = New Gui.Forms.WinLabel
        Me.ToolTipPaso2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTipPaso3 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.grid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureFase, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHelpClaves, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxTipoEstructura.SuspendLayout()
        Me.SuspendLayout()
        '
        'treeCarpetas
        '
        Me.treeCarpetas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeCarpetas.BorderStyle = WinControls.ListView.Enums.BorderStyleType.None
        Me.treeCarpetas.CheckBoxes = True
        Me.treeCarpetas.CheckBoxSelection = System.Windows.Forms.ItemActivation.OneClick
        Me.treeCarpetas.CheckBoxStyle = WinControls.ListView.Enums.CheckBoxStyle.MediumCheckBox
        Me.treeCarpetas.ColumnHeaderColor = System.Drawing.Color.Silver
        Me.treeCarpetas.ColumnHeaderTipoBoton = True
        Me.treeCarpetas.DefaultFolderImages = False
        Me.treeCarpetas.DefaultImageIndex = -1
        Me.treeCarpetas.DefaultSelectedImageIndex = -1
        Me.treeCarpetas.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.treeCarpetas.Location = New System.Drawing.Point(4, 186)
        Me.treeCarpetas.Name = "treeCarpetas"
        Me.treeCarpetas.Size = New System.Drawing.Size(724, 336)
        Me.treeCarpetas.TabIndex = 30
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'LoadingCircleCargaArbol
        '
        Me.LoadingCircleCargaArbol.Active = False
        Me.LoadingCircleCargaArbol.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LoadingCircleCargaArbol.Color = System.Drawing.Color.DarkGray
        Me.LoadingCircleCargaArbol.InnerCircleRadius = 5
        Me.LoadingCircleCargaArbol.Location = New System.Drawing.Point(4, 186)
        Me.LoadingCircleCargaArbol.Name = "LoadingCircleCargaArbol"
        Me.LoadingCircleCargaArbol.NumberSpoke = 12
        Me.LoadingCircleCargaArbol.OuterCircleRadius = 11
        Me.LoadingCircleCargaArbol.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.LoadingCircleCargaArbol.RotationSpeed = 100
        Me.LoadingCircleCargaArbol.Size = New System.Drawing.Size(724, 336)
        Me.LoadingCircleCargaArbol.SpokeThickness = 2
        Me.LoadingCircleCargaArbol.StylePreset = MRG.Controls.UI.LoadingCircle.StylePresets.MacOSX
        Me.LoadingCircleCargaArbol.TabIndex = 31
        Me.LoadingCircleCargaArbol.Text = "LoadingCircle1"
        Me.LoadingCircleCargaArbol.Visible = False
        '
        'grid
        '
        Me.grid.AllowDragSelectedCols = True
        Me.grid.AllowResizeToFit = False
        Me.grid.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grid.BackColor = System.Drawing.Color.White
        Me.grid.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.grid.EnableAddNew = False
        Me.grid.EnableRemove = False
        Me.grid.ExtendedTextColumns = Nothing
        Me.grid.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.grid.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.grid.Location = New System.Drawing.Point(4, 36)
        Me.grid.Name = "grid"
        Me.grid.Properties.BackgroundColor = System.Drawing.Color.White
        Me.grid.ResourceKeyForTooltip = Nothing
        Me.grid.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.grid.ShowHandCursor = False
        Me.grid.ShowPopUpForText = False
        Me.grid.Size = New System.Drawing.Size(724, 120)
        Me.grid.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.grid.TabIndex = 266
        GridLight_Style.CheckBoxOptions.CheckedValue = "1"
        GridLight_Style.CheckBoxOptions.UncheckedValue = "0"
        GridLight_Style.Font.Bold = False
        GridLight_Style.Font.Facename = "Tahoma"
        GridLight_Style.Font.Italic = False
        GridLight_Style.Font.Size = 9.0!
        GridLight_Style.Font.Strikeout = False
        GridLight_Style.Font.Underline = False
        Me.grid.TableStyle = GridLight_Style
        Me.grid.TabStop = False
        Me.grid.ThemesEnabled = True
        Me.grid.Visible = False
        '
        'chkSuperficies
        '
        Me.chkSuperficies.AutoSize = True
        Me.chkSuperficies.BackColor = System.Drawing.Color.Transparent
        Me.chkSuperficies.Checked = True
        Me.chkSuperficies.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSuperficies.Location = New System.Drawing.Point(125, 15)
        Me.chkSuperficies.Name = "chkSuperficies"
        Me.chkSuperficies.Size = New System.Drawing.Size(88, 17)
        Me.chkSuperficies.TabIndex = 270
        Me.chkSuperficies.Text = "VCheckBox1"
        Me.chkSuperficies.UseVisualStyleBackColor = False
        Me.chkSuperficies.VIBlendTheme = CType(4, VIBlend.Utilities.VIBLEND_THEME)
        Me.chkSuperficies.Visible = False
        '
        'chkClonarColegiados
        '
        Me.chkClonarColegiados.AutoSize = True
        Me.chkClonarColegiados.BackColor = System.Drawing.Color.Transparent
        Me.chkClonarColegiados.Checked = True
        Me.chkClonarColegiados.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkClonarColegiados.Location = New System.Drawing.Point(4, 15)
        Me.chkClonarColegiados.Name = "chkClonarColegiados"
        Me.chkClonarColegiados.Size = New System.Drawing.Size(88, 17)
        Me.chkClonarColegiados.TabIndex = 271
        Me.chkClonarColegiados.Text = "VCheckBox1"
        Me.chkClonarColegiados.UseVisualStyleBackColor = False
        Me.chkClonarColegiados.VIBlendTheme = CType(4, VIBlend.Utilities.VIBLEND_THEME)
        Me.chkClonarColegiados.Visible = False
        '
        'WinLabelTramite
        '
        Me.WinLabelTramite.BackColor = System.Drawing.Color.White
        Me.WinLabelTramite.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelTramite.IsBlinking = False
        Me.WinLabelTramite.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLabelTramite.LinkColor = System.Drawing.Color.Gray
        Me.WinLabelTramite.Location = New System.Drawing.Point(98, 10)
        Me.WinLabelTramite.Name = "WinLabelTramite"
        Me.WinLabelTramite.ResourceKeyForTooltip = Nothing
        Me.WinLabelTramite.Size = New System.Drawing.Size(603, 17)
        Me.WinLabelTramite.TabIndex = 273
        Me.WinLabelTramite.TabStop = True
        Me.WinLabelTramite.Text = "Tramite"
        Me.WinLabelTramite.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'picHelp
        '
        Me.picHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picHelp.Location = New System.Drawing.Point(707, 10)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.ResourceKeyForTooltip = "TextAyuda"
        Me.picHelp.Size = New System.Drawing.Size(21, 20)
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHelp.TabIndex = 277
        Me.picHelp.TabStop = False
        '
        'WinPictureFase
        '
        Me.WinPictureFase.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureFase.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureFase.Location = New System.Drawing.Point(15, 10)
        Me.WinPictureFase.Name = "WinPictureFase"
        Me.WinPictureFase.ResourceKeyForTooltip = Nothing
        Me.WinPictureFase.Size = New System.Drawing.Size(33, 26)
        Me.WinPictureFase.TabIndex = 278
        Me.WinPictureFase.TabStop = False
        '
        'picHelpClaves
        '
        Me.picHelpClaves.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelpClaves.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picHelpClaves.Location = New System.Drawing.Point(700, 170)
        Me.picHelpClaves.Name = "picHelpClaves"
        Me.picHelpClaves.ResourceKeyForTooltip = "TextinfoTooltipClavesnombrearchivos"
        Me.picHelpClaves.Size = New System.Drawing.Size(21, 20)
        Me.picHelpClaves.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHelpClaves.TabIndex = 277
        Me.picHelpClaves.TabStop = False
        '
        'labelGrupoRaiz1
        '
        Me.labelGrupoRaiz1.AllowChangeColor = False
        Me.labelGrupoRaiz1.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.labelGrupoRaiz1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelGrupoRaiz1.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelGrupoRaiz1.Location = New System.Drawing.Point(0, 0)
        Me.labelGrupoRaiz1.Multiline = True
        Me.labelGrupoRaiz1.Name = "labelGrupoRaiz1"
        Me.labelGrupoRaiz1.ReadOnly = True
        Me.labelGrupoRaiz1.ResourceKeyForTooltip = Nothing
        Me.labelGrupoRaiz1.Size = New System.Drawing.Size(170, 14)
        Me.labelGrupoRaiz1.TabIndex = 280
        Me.labelGrupoRaiz1.TabStop = False
        Me.labelGrupoRaiz1.Text = " OBRAS "
        '
        'rbtTipoEstructuraGuiada
        '
        Me.rbtTipoEstructuraGuiada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtTipoEstructuraGuiada.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtTipoEstructuraGuiada.Location = New System.Drawing.Point(4, 7)
        Me.rbtTipoEstructuraGuiada.Name = "rbtTipoEstructuraGuiada"
        Me.rbtTipoEstructuraGuiada.ResourceKeyForTooltip = Nothing
        Me.rbtTipoEstructuraGuiada.Size = New System.Drawing.Size(60, 16)
        Me.rbtTipoEstructuraGuiada.TabIndex = 241
        Me.rbtTipoEstructuraGuiada.Text = "Guiada"
        '
        'rbtTipoEstructuraNoGuiada
        '
        Me.rbtTipoEstructuraNoGuiada.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtTipoEstructuraNoGuiada.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtTipoEstructuraNoGuiada.Location = New System.Drawing.Point(68, 7)
        Me.rbtTipoEstructuraNoGuiada.Name = "rbtTipoEstructuraNoGuiada"
        Me.rbtTipoEstructuraNoGuiada.ResourceKeyForTooltip = Nothing
        Me.rbtTipoEstructuraNoGuiada.Size = New System.Drawing.Size(70, 16)
        Me.rbtTipoEstructuraNoGuiada.TabIndex = 242
        Me.rbtTipoEstructuraNoGuiada.Text = "No guiada"
        '
        'GroupBoxTipoEstructura
        '
        Me.GroupBoxTipoEstructura.AllowChangeColor = True
        Me.GroupBoxTipoEstructura.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxTipoEstructura.Controls.Add(Me.rbtTipoEstructuraNoGuiada)
        Me.GroupBoxTipoEstructura.Controls.Add(Me.rbtTipoEstructuraGuiada)
        Me.GroupBoxTipoEstructura.enabled = True
        Me.GroupBoxTipoEstructura.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTipoEstructura.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxTipoEstructura.Location = New System.Drawing.Point(470, 156)
        Me.GroupBoxTipoEstructura.Name = "GroupBoxTipoEstructura"
        Me.GroupBoxTipoEstructura.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBoxTipoEstructura.Size = New System.Drawing.Size(150, 30)
        Me.GroupBoxTipoEstructura.TabIndex = 274
        Me.GroupBoxTipoEstructura.TabStop = False
        Me.GroupBoxTipoEstructura.text = ""
        Me.GroupBoxTipoEstructura.UseLabelTitle = True
        Me.GroupBoxTipoEstructura.Visible = False
        '
        'WinLabeltipoestructura
        '
        Me.WinLabeltipoestructura.AllowChangeColor = False
        Me.WinLabeltipoestructura.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLabeltipoestructura.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinLabeltipoestructura.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabeltipoestructura.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabeltipoestructura.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabeltipoestructura.Location = New System.Drawing.Point(4, 164)
        Me.WinLabeltipoestructura.Multiline = True
        Me.WinLabeltipoestructura.Name = "WinLabeltipoestructura"
        Me.WinLabeltipoestructura.ReadOnly = True
        Me.WinLabeltipoestructura.ResourceKeyForTooltip = Nothing
        Me.WinLabeltipoestructura.Size = New System.Drawing.Size(458, 15)
        Me.WinLabeltipoestructura.TabIndex = 276
        Me.WinLabeltipoestructura.TabStop = False
        Me.WinLabeltipoestructura.Text = "Titulo:"
        Me.WinLabeltipoestructura.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ToolTipPaso2
        '
        Me.ToolTipPaso2.AutoPopDelay = 20000
        Me.ToolTipPaso2.InitialDelay = 500
        Me.ToolTipPaso2.ReshowDelay = 100
        '
        'ToolTipPaso3
        '
        Me.ToolTipPaso3.AutoPopDelay = 20000
        Me.ToolTipPaso3.InitialDelay = 500
        Me.ToolTipPaso3.ReshowDelay = 100
        '
        'WizardDocumentoNuevoPaso2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.WinLabeltipoestructura)
        Me.Controls.Add(Me.labelGrupoRaiz1)
        Me.Controls.Add(Me.WinPictureFase)
        Me.Controls.Add(Me.picHelp)
        Me.Controls.Add(Me.picHelpClaves)
        Me.Controls.Add(Me.grid)
        Me.Controls.Add(Me.GroupBoxTipoEstructura)
        Me.Controls.Add(Me.WinLabelTramite)
        Me.Controls.Add(Me.chkSuperficies)
        Me.Controls.Add(Me.chkClonarColegiados)
        Me.Controls.Add(Me.treeCarpetas)
        Me.Controls.Add(Me.LoadingCircleCargaArbol)
        Me.Name = "WizardDocumentoNuevoPaso2"
        Me.Size = New System.Drawing.Size(732, 570)
        CType(Me.grid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHelpClaves, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureFase, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxTipoEstructura.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents treeCarpetas As WinControls.ListView.TreeListView
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents LoadingCircleCargaArbol As MRG.Controls.UI.LoadingCircle
    Public WithEvents grid As Gui.Forms.WinDataGrid
    Friend WithEvents chkSuperficies As VIBlend.WinForms.Controls.vCheckBox
    Friend WithEvents chkClonarColegiados As VIBlend.WinForms.Controls.vCheckBox
    Friend WithEvents WinLabelTramite As Gui.Forms.WinLinkLabel
    Friend WithEvents picHelp As Gui.Forms.WinPictureBox
    Friend WithEvents picHelpClaves As Gui.Forms.WinPictureBox
    Friend WithEvents WinPictureFase As Gui.Forms.WinPictureBox
    Friend WithEvents labelGrupoRaiz1 As Gui.Forms.WinLabel
    Friend WithEvents rbtTipoEstructuraGuiada As Gui.Forms.WinRadioButton
    Friend WithEvents rbtTipoEstructuraNoGuiada As Gui.Forms.WinRadioButton
    Friend WithEvents GroupBoxTipoEstructura As Gui.Forms.WinGroupBox
    Friend WithEvents WinLabeltipoestructura As Gui.Forms.WinLabel
    Friend WithEvents ToolTipPaso2 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTipPaso3 As System.Windows.Forms.ToolTip

End Class
