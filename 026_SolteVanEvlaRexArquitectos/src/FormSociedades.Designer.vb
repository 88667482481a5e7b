<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSociedades
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents butonCancelar As Gui.Forms.WinButton
    Friend WithEvents butonGuardar As Gui.Forms.WinButton
    Friend WithEvents butonBuscarColegiado As Gui.Forms.WinButton
    Friend WithEvents butonAgregar As Gui.Forms.WinButton
    Friend WithEvents UcBusquedayResultados As SolteVan.EvlaRex.UCBusquedayResultados
    Friend WithEvents GridSociedades As Gui.Forms.WinDataGrid
    Friend WithEvents butonAgregarColegiado As Gui.Forms.WinButton
    Friend WithEvents butonAgragarSociedad As Gui.Forms.WinButton
    Friend WithEvents Panel1 As Gui.Forms.WinPanel
    Friend WithEvents radioShowCurrent As Gui.Forms.WinRadioButton
    Friend WithEvents radioShowDeleted As Gui.Forms.WinRadioButton
    Friend WithEvents btExpand As Gui.Forms.WinImageButton
    Friend WithEvents WinRoundPanel3 As PanelRedondo
    Friend WithEvents btCancel As Gui.Forms.WinButton
    Friend WithEvents btSave As Gui.Forms.WinButton
    Friend WithEvents btRestore As Gui.Forms.WinButton
    Friend WithEvents btDelete As Gui.Forms.WinButton
    Friend WithEvents btRejectChanges As Gui.Forms.WinButton
    Friend WithEvents btCollapse As Gui.Forms.WinImageButton
    'Requerido por el Diseñador de Windows Forms
    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.butonCancelar = New Gui.Forms.WinButton
        Me.butonGuardar = New Gui.Forms.WinButton
        Me.butonBuscarColegiado = New Gui.Forms.WinButton
        Me.butonAgregar = New Gui.Forms.WinButton
        Me.UcBusquedayResultados = New SolteVan.EvlaRex.UCBusquedayResultados
        Me.GridSociedades = New Gui.Forms.WinDataGrid
        Me.butonAgregarColegiado = New Gui.Forms.WinButton
        Me.butonAgragarSociedad = New Gui.Forms.WinButton
        Me.Panel1 = New Gui.Forms.WinPanel
        Me.radioShowCurrent = New Gui.Forms.WinRadioButton
        Me.radioShowDeleted = New Gui.Forms.WinRadioButton
        Me.btExpand = New Gui.Forms.WinImageButton
        Me.WinRoundPanel3 = New SolteVan.EvlaRex.PanelRedondo
        Me.btCancel = New Gui.Forms.WinButton
        Me.btSave = New Gui.Forms.WinButton
        Me.btRejectChanges = New Gui.Forms.WinButton
        Me.btCollapse = New Gui.Forms.WinImageButton
        Me.btDelete = New Gui.Forms.WinButton
        Me.btRestore = New Gui.Forms.WinButton
        CType(Me.GridSociedades, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.WinRoundPanel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'butonCancelar
        '
        Me.butonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonCancelar.Location = New System.Drawing.Point(632, 232)
        Me.butonCancelar.Name = "butonCancelar"
        Me.butonCancelar.ResourceKeyForBgImage = Nothing
        Me.butonCancelar.ResourceKeyForTooltip = Nothing
        Me.butonCancelar.Size = New System.Drawing.Size(75, 22)
        Me.butonCancelar.TabIndex = 3
        Me.butonCancelar.Text = "Cerrar (c)"
        '
        'butonGuardar
        '
        Me.butonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonGuardar.Location = New System.Drawing.Point(552, 232)
        Me.butonGuardar.Name = "butonGuardar"
        Me.butonGuardar.ResourceKeyForBgImage = Nothing
        Me.butonGuardar.ResourceKeyForTooltip = Nothing
        Me.butonGuardar.Size = New System.Drawing.Size(75, 22)
        Me.butonGuardar.TabIndex = 2
        Me.butonGuardar.Text = "Guardar (c)"
        '
        'butonBuscarColegiado
        '
        Me.butonBuscarColegiado.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.butonBuscarColegiado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonBuscarColegiado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonBuscarColegiado.Location = New System.Drawing.Point(16, 216)
        Me.butonBuscarColegiado.Name = "butonBuscarColegiado"
        Me.butonBuscarColegiado.ResourceKeyForBgImage = Nothing
        Me.butonBuscarColegiado.ResourceKeyForTooltip = Nothing
        Me.butonBuscarColegiado.Size = New System.Drawing.Size(176, 24)
        Me.butonBuscarColegiado.TabIndex = 1
        Me.butonBuscarColegiado.Text = "Buscar Colegiado (c)"
        '
        'butonAgregar
        '
        Me.butonAgregar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonAgregar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonAgregar.Location = New System.Drawing.Point(0, 0)
        Me.butonAgregar.Name = "butonAgregar"
        Me.butonAgregar.ResourceKeyForBgImage = Nothing
        Me.butonAgregar.ResourceKeyForTooltip = Nothing
        Me.butonAgregar.Size = New System.Drawing.Size(75, 22)
        Me.butonAgregar.TabIndex = 0
        '
        'UcBusquedayResultados
        '
        Me.UcBusquedayResultados.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.UcBusquedayResultados.Location = New System.Drawing.Point(8, 288)
        Me.UcBusquedayResultados.Name = "UcBusquedayResultados"
        Me.UcBusquedayResultados.Size = New System.Drawing.Size(784, 216)
        Me.UcBusquedayResultados.TabIndex = 2
        Me.UcBusquedayResultados.Visible = False
        '
        'GridSociedades
        '
        Me.GridSociedades.AllowDragSelectedCols = True
        Me.GridSociedades.AllowResizeToFit = False
        Me.GridSociedades.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridSociedades.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSociedades.ExtendedTextColumns = CType(Nothing, Boolean())
        Me.GridSociedades.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GridSociedades.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridSociedades.Location = New System.Drawing.Point(8, 32)
        Me.GridSociedades.Name = "GridSociedades"
        Me.GridSociedades.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridSociedades.ResourceKeyForTooltip = Nothing
        Me.GridSociedades.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridSociedades.ShowHandCursor = False
        Me.GridSociedades.ShowPopUpForText = False
        Me.GridSociedades.Size = New System.Drawing.Size(778, 160)
        Me.GridSociedades.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridSociedades.TabIndex = 1
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 10.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridSociedades.TableStyle = GridStyleInfo1
        Me.GridSociedades.Text = "Sociedades"
        Me.GridSociedades.ThemesEnabled = True
        '
        'butonAgregarColegiado
        '
        Me.butonAgregarColegiado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonAgregarColegiado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonAgregarColegiado.Location = New System.Drawing.Point(344, 24)
        Me.butonAgregarColegiado.Name = "butonAgregarColegiado"
        Me.butonAgregarColegiado.ResourceKeyForBgImage = Nothing
        Me.butonAgregarColegiado.ResourceKeyForTooltip = Nothing
        Me.butonAgregarColegiado.Size = New System.Drawing.Size(112, 22)
        Me.butonAgregarColegiado.TabIndex = 0
        Me.butonAgregarColegiado.Text = "Agregar Colegiado"
        '
        'butonAgragarSociedad
        '
        Me.butonAgragarSociedad.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.butonAgragarSociedad.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.butonAgragarSociedad.Location = New System.Drawing.Point(344, 24)
        Me.butonAgragarSociedad.Name = "butonAgragarSociedad"
        Me.butonAgragarSociedad.ResourceKeyForBgImage = Nothing
        Me.butonAgragarSociedad.ResourceKeyForTooltip = Nothing
        Me.butonAgragarSociedad.Size = New System.Drawing.Size(112, 22)
        Me.butonAgragarSociedad.TabIndex = 9
        Me.butonAgragarSociedad.Text = "Agregar Sociedad"
        '
        'Panel1
        '
        Me.Panel1.AllowChangeColor = False
        Me.Panel1.Controls.Add(Me.radioShowCurrent)
        Me.Panel1.Controls.Add(Me.radioShowDeleted)
        Me.Panel1.Controls.Add(Me.btExpand)
        Me.Panel1.Controls.Add(Me.WinRoundPanel3)
        Me.Panel1.Controls.Add(Me.btCollapse)
        Me.Panel1.Controls.Add(Me.butonAgregarColegiado)
        Me.Panel1.Controls.Add(Me.butonAgragarSociedad)
        Me.Panel1.Controls.Add(Me.btDelete)
        Me.Panel1.Controls.Add(Me.btRestore)
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Panel1.Location = New System.Drawing.Point(8, 192)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(776, 64)
        Me.Panel1.TabIndex = 11
        '
        'radioShowCurrent
        '
        Me.radioShowCurrent.Checked = True
        Me.radioShowCurrent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowCurrent.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowCurrent.Location = New System.Drawing.Point(8, 24)
        Me.radioShowCurrent.Name = "radioShowCurrent"
        Me.radioShowCurrent.ResourceKeyForTooltip = Nothing
        Me.radioShowCurrent.Size = New System.Drawing.Size(152, 24)
        Me.radioShowCurrent.TabIndex = 15
        Me.radioShowCurrent.TabStop = True
        Me.radioShowCurrent.Text = "Show Current Rows"
        '
        'radioShowDeleted
        '
        Me.radioShowDeleted.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowDeleted.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowDeleted.Location = New System.Drawing.Point(176, 24)
        Me.radioShowDeleted.Name = "radioShowDeleted"
        Me.radioShowDeleted.ResourceKeyForTooltip = Nothing
        Me.radioShowDeleted.Size = New System.Drawing.Size(152, 24)
        Me.radioShowDeleted.TabIndex = 14
        Me.radioShowDeleted.Text = "Show Deleted Rows"
        '
        'btExpand
        '
        Me.btExpand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExpand.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btExpand.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btExpand.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.btExpand.Location = New System.Drawing.Point(704, 8)
        Me.btExpand.Name = "btExpand"
        Me.btExpand.ResourceKeyForImage = Nothing
        Me.btExpand.ResourceKeyForImageDown = Nothing
        Me.btExpand.ResourceKeyForImageOver = Nothing
        Me.btExpand.ResourceKeyForText = Nothing
        Me.btExpand.ResourceKeyForTooltip = Nothing
        Me.btExpand.Size = New System.Drawing.Size(32, 8)
        Me.btExpand.TabIndex = 0
        Me.btExpand.TabStop = False
        '
        'WinRoundPanel3
        '
        Me.WinRoundPanel3.AllowChangeColor = False
        Me.WinRoundPanel3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel3.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel3.Controls.Add(Me.btCancel)
        Me.WinRoundPanel3.Controls.Add(Me.btSave)
        Me.WinRoundPanel3.Controls.Add(Me.btRejectChanges)
        Me.WinRoundPanel3.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel3.Location = New System.Drawing.Point(592, 16)
        Me.WinRoundPanel3.Name = "WinRoundPanel3"
        Me.WinRoundPanel3.Size = New System.Drawing.Size(168, 36)
        Me.WinRoundPanel3.TabIndex = 13
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(88, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(72, 22)
        Me.btCancel.TabIndex = 13
        Me.btCancel.Text = "Cancel"
        '
        'btSave
        '
        Me.btSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btSave.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btSave.Location = New System.Drawing.Point(8, 8)
        Me.btSave.Name = "btSave"
        Me.btSave.ResourceKeyForBgImage = Nothing
        Me.btSave.ResourceKeyForTooltip = Nothing
        Me.btSave.Size = New System.Drawing.Size(72, 22)
        Me.btSave.TabIndex = 6
        Me.btSave.Text = "Save"
        '
        'btRejectChanges
        '
        Me.btRejectChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRejectChanges.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRejectChanges.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRejectChanges.Location = New System.Drawing.Point(-112, 8)
        Me.btRejectChanges.Name = "btRejectChanges"
        Me.btRejectChanges.ResourceKeyForBgImage = Nothing
        Me.btRejectChanges.ResourceKeyForTooltip = Nothing
        Me.btRejectChanges.Size = New System.Drawing.Size(112, 21)
        Me.btRejectChanges.TabIndex = 2
        Me.btRejectChanges.Text = "RejectChanges"
        Me.btRejectChanges.Visible = False
        '
        'btCollapse
        '
        Me.btCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCollapse.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.btCollapse.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btCollapse.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btCollapse.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCollapse.Location = New System.Drawing.Point(688, 8)
        Me.btCollapse.Name = "btCollapse"
        Me.btCollapse.ResourceKeyForImage = Nothing
        Me.btCollapse.ResourceKeyForImageDown = Nothing
        Me.btCollapse.ResourceKeyForImageOver = Nothing
        Me.btCollapse.ResourceKeyForText = Nothing
        Me.btCollapse.ResourceKeyForTooltip = Nothing
        Me.btCollapse.Size = New System.Drawing.Size(48, 8)
        Me.btCollapse.TabIndex = 0
        Me.btCollapse.TabStop = False
        Me.btCollapse.Text = "Collapse"
        Me.btCollapse.Visible = False
        '
        'btDelete
        '
        Me.btDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btDelete.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btDelete.Location = New System.Drawing.Point(472, 24)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.ResourceKeyForBgImage = Nothing
        Me.btDelete.ResourceKeyForTooltip = Nothing
        Me.btDelete.Size = New System.Drawing.Size(104, 22)
        Me.btDelete.TabIndex = 11
        Me.btDelete.Text = "Delete Row"
        '
        'btRestore
        '
        Me.btRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRestore.BackColor = System.Drawing.Color.Aqua
        Me.btRestore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRestore.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRestore.Location = New System.Drawing.Point(472, 24)
        Me.btRestore.Name = "btRestore"
        Me.btRestore.ResourceKeyForBgImage = Nothing
        Me.btRestore.ResourceKeyForTooltip = Nothing
        Me.btRestore.Size = New System.Drawing.Size(104, 22)
        Me.btRestore.TabIndex = 12
        Me.btRestore.Text = "Restore Row"
        Me.btRestore.Visible = False
        '
        'FormSociedades
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(824, 574)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.UcBusquedayResultados)
        Me.Controls.Add(Me.GridSociedades)
        Me.Name = "FormSociedades"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.GridSociedades, 0)
        Me.Controls.SetChildIndex(Me.UcBusquedayResultados, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        CType(Me.GridSociedades, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.WinRoundPanel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
