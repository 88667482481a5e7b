Imports Syncfusion.Windows.Forms.Grid

Partial Class FormAdminSeguridad
    Inherits Gui.Forms.WinForm

    Private components As System.ComponentModel.IContainer

    Friend WithEvents ComboPerRoles As Gui.Forms.WinComboBox
    Friend WithEvents LabelRoles As Gui.Forms.WinLabel
    Friend WithEvents LabelPerPermisos As Gui.Forms.WinLabel
    Friend WithEvents WinListViewUsuarios As Gui.Forms.WinListView
    Friend WithEvents ImageListUsuarios As System.Windows.Forms.ImageList
    Friend WithEvents WinButtonAnadirRol As Gui.Forms.WinButton
    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents WinDataGridPermisos As Gui.Forms.WinDataGrid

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim GridStyleInfoProp As Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormAdminSeguridad))
        GridStyleInfoProp = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.ComboPerRoles = New Gui.Forms.WinComboBox
        Me.LabelRoles = New Gui.Forms.WinLabel
        Me.LabelPerPermisos = New Gui.Forms.WinLabel
        Me.WinListViewUsuarios = New Gui.Forms.WinListView
        Me.ImageListUsuarios = New System.Windows.Forms.ImageList(Me.components)
        Me.WinButtonAnadirRol = New Gui.Forms.WinButton
        Me.WinRoundPanel1 = New PanelRedondo
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.WinDataGridPermisos = New Gui.Forms.WinDataGrid
        Me.WinRoundPanel1.SuspendLayout()
        CType(Me.WinDataGridPermisos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboPerRoles
        '
        Me.ComboPerRoles.AllowChangeColor = False
        Me.ComboPerRoles.AutoComplete = False
        Me.ComboPerRoles.CurrentEditionMode = Gui.EditionModes.None
        Me.ComboPerRoles.DisplayMember = Nothing
        Me.ComboPerRoles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboPerRoles.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboPerRoles.ItemHeight = 16
        Me.ComboPerRoles.Location = New System.Drawing.Point(217, 262)
        Me.ComboPerRoles.Name = "ComboPerRoles"
        Me.ComboPerRoles.ResourceKeyForTooltip = Nothing
        Me.ComboPerRoles.Size = New System.Drawing.Size(125, 24)
        Me.ComboPerRoles.TabIndex = 0
        Me.ComboPerRoles.ValueMember = Nothing
        '
        'LabelRoles
        '
        Me.LabelRoles.AllowChangeColor = False
        Me.LabelRoles.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.LabelRoles.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelRoles.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelRoles.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelRoles.Location = New System.Drawing.Point(149, 265)
        Me.LabelRoles.Multiline = True
        Me.LabelRoles.Name = "LabelRoles"
        Me.LabelRoles.ReadOnly = True
        Me.LabelRoles.ResourceKeyForTooltip = Nothing
        Me.LabelRoles.Size = New System.Drawing.Size(59, 17)
        Me.LabelRoles.TabIndex = 16
        Me.LabelRoles.TabStop = False
        Me.LabelRoles.Text = "Roles:"
        '
        'LabelPerPermisos
        '
        Me.LabelPerPermisos.AllowChangeColor = False
        Me.LabelPerPermisos.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer), CType(CType(227, Byte), Integer))
        Me.LabelPerPermisos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPerPermisos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPerPermisos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPerPermisos.Location = New System.Drawing.Point(16, 265)
        Me.LabelPerPermisos.Multiline = True
        Me.LabelPerPermisos.Name = "LabelPerPermisos"
        Me.LabelPerPermisos.ReadOnly = True
        Me.LabelPerPermisos.ResourceKeyForTooltip = Nothing
        Me.LabelPerPermisos.Size = New System.Drawing.Size(86, 17)
        Me.LabelPerPermisos.TabIndex = 13
        Me.LabelPerPermisos.TabStop = False
        Me.LabelPerPermisos.Text = "Permisos:"
        '
        'WinListViewUsuarios
        '
        Me.WinListViewUsuarios.AllowColumnReorder = True
        Me.WinListViewUsuarios.BackColor = System.Drawing.Color.White
        Me.WinListViewUsuarios.FullRowSelect = True
        Me.WinListViewUsuarios.HideSelection = False
        Me.WinListViewUsuarios.Location = New System.Drawing.Point(16, 20)
        Me.WinListViewUsuarios.Name = "WinListViewUsuarios"
        Me.WinListViewUsuarios.ResourceKeyForToolTip = Nothing
        Me.WinListViewUsuarios.ShowHandCursor = False
        Me.WinListViewUsuarios.Size = New System.Drawing.Size(474, 230)
        Me.WinListViewUsuarios.SmallImageList = Me.ImageListUsuarios
        Me.WinListViewUsuarios.TabIndex = 1
        Me.WinListViewUsuarios.View = System.Windows.Forms.View.Details
        '
        'ImageListUsuarios
        '
        Me.ImageListUsuarios.ImageSize = New System.Drawing.Size(16, 16)
        ' The form's .resx is not among the sources: without it the list's images are not loaded.
        Try
            Me.ImageListUsuarios.ImageStream = CType(resources.GetObject("ImageListUsuarios.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.ImageListUsuarios.TransparentColor = System.Drawing.Color.Transparent
        '
        'WinButtonAnadirRol
        '
        Me.WinButtonAnadirRol.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAnadirRol.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAnadirRol.Location = New System.Drawing.Point(350, 263)
        Me.WinButtonAnadirRol.Name = "WinButtonAnadirRol"
        Me.WinButtonAnadirRol.ResourceKeyForBgImage = Nothing
        Me.WinButtonAnadirRol.ResourceKeyForTooltip = Nothing
        Me.WinButtonAnadirRol.Size = New System.Drawing.Size(110, 20)
        Me.WinButtonAnadirRol.TabIndex = 2
        Me.WinButtonAnadirRol.Text = "Añadir Rol"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Enabled = False
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(315, 495)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(158, 38)
        Me.WinRoundPanel1.TabIndex = 22
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(80, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(70, 22)
        Me.WinButtonCancelar.TabIndex = 5
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(70, 22)
        Me.WinButtonAceptar.TabIndex = 4
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'WinDataGridPermisos
        '
        Me.WinDataGridPermisos.AllowDragSelectedCols = True
        Me.WinDataGridPermisos.AllowResizeToFit = False
        Me.WinDataGridPermisos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridPermisos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridPermisos.ExtendedTextColumns = Nothing
        Me.WinDataGridPermisos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDataGridPermisos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridPermisos.Location = New System.Drawing.Point(16, 295)
        Me.WinDataGridPermisos.Name = "WinDataGridPermisos"
        Me.WinDataGridPermisos.Properties.BackgroundColor = System.Drawing.Color.Empty
        Me.WinDataGridPermisos.ResourceKeyForTooltip = Nothing
        Me.WinDataGridPermisos.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.WinDataGridPermisos.ShowHandCursor = False
        Me.WinDataGridPermisos.ShowPopUpForText = False
        Me.WinDataGridPermisos.Size = New System.Drawing.Size(474, 190)
        Me.WinDataGridPermisos.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.WinDataGridPermisos.TabIndex = 3
        GridStyleInfoProp.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfoProp.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfoProp.Font.Bold = False
        GridStyleInfoProp.Font.Facename = "Tahoma"
        GridStyleInfoProp.Font.Italic = False
        GridStyleInfoProp.Font.Size = 10.0!
        GridStyleInfoProp.Font.Strikeout = False
        GridStyleInfoProp.Font.Underline = False
        Me.WinDataGridPermisos.TableStyle = GridStyleInfoProp
        Me.WinDataGridPermisos.TabStop = False
        Me.WinDataGridPermisos.Text = "WinDataGrid1"
        Me.WinDataGridPermisos.ThemesEnabled = True
        '
        'FormAdminSeguridad
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(879, 543)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.WinButtonAnadirRol)
        Me.Controls.Add(Me.WinListViewUsuarios)
        Me.Controls.Add(Me.ComboPerRoles)
        Me.Controls.Add(Me.WinDataGridPermisos)
        Me.Controls.Add(Me.LabelRoles)
        Me.Controls.Add(Me.LabelPerPermisos)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FormAdminSeguridad"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Administración de seguridad"
        Me.Controls.SetChildIndex(Me.LabelPerPermisos, 0)
        Me.Controls.SetChildIndex(Me.LabelRoles, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridPermisos, 0)
        Me.Controls.SetChildIndex(Me.ComboPerRoles, 0)
        Me.Controls.SetChildIndex(Me.WinListViewUsuarios, 0)
        Me.Controls.SetChildIndex(Me.WinButtonAnadirRol, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        CType(Me.WinDataGridPermisos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
