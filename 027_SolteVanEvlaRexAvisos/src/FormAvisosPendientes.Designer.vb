Partial Class FormAvisosPendientes
    Inherits Gui.Forms.WinForm


    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public WithEvents WinDataGridAvisosPendientes As Gui.Forms.WinDataGrid
    Friend WithEvents WinComboBoxSerie As Gui.Forms.WinComboBox
    Public WithEvents WinComboBoxCanal As Gui.Forms.WinComboBox
    Friend WithEvents WinLabelCanal As Gui.Forms.WinLabel
    Friend WithEvents WinLabelSerie As Gui.Forms.WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormAvisosPendientes))
        Me.WinDataGridAvisosPendientes = New Gui.Forms.WinDataGrid
        Me.WinComboBoxSerie = New Gui.Forms.WinComboBox
        Me.WinComboBoxCanal = New Gui.Forms.WinComboBox
        Me.WinLabelCanal = New Gui.Forms.WinLabel
        Me.WinLabelSerie = New Gui.Forms.WinLabel
        Me.PrintPreviewDialogAvisos = New System.Windows.Forms.PrintPreviewDialog
        CType(WinDataGridAvisosPendientes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinDataGridAvisosPendientes
        '
        Me.WinDataGridAvisosPendientes.AllowDragSelectedCols = True
        Me.WinDataGridAvisosPendientes.AllowResizeToFit = False
        Me.WinDataGridAvisosPendientes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridAvisosPendientes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinDataGridAvisosPendientes.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridAvisosPendientes.EnableAddNew = False
        Me.WinDataGridAvisosPendientes.EnableEdit = False
        Me.WinDataGridAvisosPendientes.EnableRemove = False
        Me.WinDataGridAvisosPendientes.ExtendedTextColumns = Nothing
        Me.WinDataGridAvisosPendientes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridAvisosPendientes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridAvisosPendientes.Location = New System.Drawing.Point(10, 72)
        Me.WinDataGridAvisosPendientes.Name = "WinDataGridAvisosPendientes"
        Me.WinDataGridAvisosPendientes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.WinDataGridAvisosPendientes.ResourceKeyForTooltip = Nothing
        Me.WinDataGridAvisosPendientes.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideSelection
        Me.WinDataGridAvisosPendientes.ShowHandCursor = False
        Me.WinDataGridAvisosPendientes.ShowPopUpForText = False
        Me.WinDataGridAvisosPendientes.Size = New System.Drawing.Size(800, 368)
        Me.WinDataGridAvisosPendientes.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGridAvisosPendientes.TabIndex = 1
        GridStyleInfo1.CheckBoxOptions.CheckedValue = CType("1", Object)
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = CType("0", Object)
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridAvisosPendientes.TableStyle = GridStyleInfo1
        Me.WinDataGridAvisosPendientes.ThemesEnabled = True
        '
        'WinComboBoxSerie
        '
        Me.WinComboBoxSerie.AllowChangeColor = False
        Me.WinComboBoxSerie.AutoComplete = False
        Me.WinComboBoxSerie.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboBoxSerie.DisplayMember = Nothing
        Me.WinComboBoxSerie.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxSerie.Location = New System.Drawing.Point(120, 16)
        Me.WinComboBoxSerie.Name = "WinComboBoxSerie"
        Me.WinComboBoxSerie.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxSerie.Size = New System.Drawing.Size(256, 24)
        Me.WinComboBoxSerie.TabIndex = 8
        Me.WinComboBoxSerie.ValueMember = Nothing
        '
        'WinComboBoxCanal
        '
        Me.WinComboBoxCanal.AllowChangeColor = False
        Me.WinComboBoxCanal.AutoComplete = False
        Me.WinComboBoxCanal.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboBoxCanal.DisplayMember = Nothing
        Me.WinComboBoxCanal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxCanal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxCanal.Location = New System.Drawing.Point(120, 40)
        Me.WinComboBoxCanal.Name = "WinComboBoxCanal"
        Me.WinComboBoxCanal.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxCanal.Size = New System.Drawing.Size(256, 24)
        Me.WinComboBoxCanal.TabIndex = 9
        Me.WinComboBoxCanal.ValueMember = Nothing
        '
        'WinLabelCanal
        '
        Me.WinLabelCanal.AllowChangeColor = False
        Me.WinLabelCanal.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCanal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCanal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCanal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCanal.Location = New System.Drawing.Point(10, 40)
        Me.WinLabelCanal.Multiline = True
        Me.WinLabelCanal.Name = "WinLabelCanal"
        Me.WinLabelCanal.ReadOnly = True
        Me.WinLabelCanal.ResourceKeyForTooltip = Nothing
        Me.WinLabelCanal.Size = New System.Drawing.Size(96, 20)
        Me.WinLabelCanal.TabIndex = 10
        Me.WinLabelCanal.TabStop = False
        Me.WinLabelCanal.Text = "WinLabelCanal"
        '
        'WinLabelSerie
        '
        Me.WinLabelSerie.AllowChangeColor = False
        Me.WinLabelSerie.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSerie.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSerie.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSerie.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelSerie.Location = New System.Drawing.Point(10, 16)
        Me.WinLabelSerie.Multiline = True
        Me.WinLabelSerie.Name = "WinLabelSerie"
        Me.WinLabelSerie.ReadOnly = True
        Me.WinLabelSerie.ResourceKeyForTooltip = Nothing
        Me.WinLabelSerie.Size = New System.Drawing.Size(100, 20)
        Me.WinLabelSerie.TabIndex = 11
        Me.WinLabelSerie.TabStop = False
        Me.WinLabelSerie.Text = "WinLabelSerie"
        '
        'PrintPreviewDialogAvisos
        '
        Me.PrintPreviewDialogAvisos.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogAvisos.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogAvisos.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogAvisos.Enabled = True
        Me.PrintPreviewDialogAvisos.Icon = CType(resources.GetObject("PrintPreviewDialogAvisos.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialogAvisos.Name = "PrintPreviewDialogArquitecto"
        Me.PrintPreviewDialogAvisos.Visible = False
        '
        'FormAvisosPendientes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(848, 478)
        Me.ControlBox = False
        Me.Controls.Add(Me.WinComboBoxSerie)
        Me.Controls.Add(Me.WinComboBoxCanal)
        Me.Controls.Add(Me.WinLabelCanal)
        Me.Controls.Add(Me.WinLabelSerie)
        Me.Controls.Add(Me.WinDataGridAvisosPendientes)
        Me.Name = "FormAvisosPendientes"
        Me.Text = "Avisos pendientes"
        Me.Controls.SetChildIndex(Me.WinDataGridAvisosPendientes, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSerie, 0)
        Me.Controls.SetChildIndex(Me.WinLabelCanal, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxCanal, 0)
        Me.Controls.SetChildIndex(Me.WinComboBoxSerie, 0)
        CType(WinDataGridAvisosPendientes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PrintPreviewDialogAvisos As System.Windows.Forms.PrintPreviewDialog
End Class
