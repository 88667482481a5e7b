Namespace Client
    Partial Friend Class FormTablesManager
      Inherits Gui.Forms.WinForm

      'Form overrides dispose to clean up the component list.
      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
          If Not (components Is Nothing) Then
            components.Dispose()
          End If
        End If
        MyBase.Dispose(disposing)
      End Sub

      'Required by the Windows Form Designer
      Private components As System.ComponentModel.IContainer

      'NOTE: The following procedure is required by the Windows Form Designer
      'It can be modified using the Windows Form Designer.
      'Do not modify it using the code editor.
      Friend WithEvents btSave As Gui.Forms.WinButton
      Friend WithEvents oWinDataGrid As Gui.Forms.WinPaginationDataGrid
      Friend WithEvents oGrid As Gui.Forms.WinDataGrid
      Friend WithEvents btRejectChanges As Gui.Forms.WinButton
      Friend WithEvents btCollapse As Gui.Forms.WinImageButton
      Friend WithEvents Panel1 As Gui.Forms.WinPanel
      Friend WithEvents btDelete As Gui.Forms.WinButton
      Friend WithEvents btRestore As Gui.Forms.WinButton
      Friend WithEvents WinRoundPanel1 As Gui.Forms.WinRoundPanel
      Friend WithEvents btCancel As Gui.Forms.WinButton
      Friend WithEvents btExpand As Gui.Forms.WinImageButton
      Friend WithEvents radioShowDeleted As Gui.Forms.WinRadioButton
      Friend WithEvents radioShowCurrent As Gui.Forms.WinRadioButton
      <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim oGridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.oWinDataGrid = New Gui.Forms.WinPaginationDataGrid
        Me.oGrid = New Gui.Forms.WinDataGrid
        Me.btRejectChanges = New Gui.Forms.WinButton
        Me.btSave = New Gui.Forms.WinButton
        Me.btCollapse = New Gui.Forms.WinImageButton
        Me.Panel1 = New Gui.Forms.WinPanel
        Me.radioShowCurrent = New Gui.Forms.WinRadioButton
        Me.radioShowDeleted = New Gui.Forms.WinRadioButton
        Me.btExpand = New Gui.Forms.WinImageButton
        Me.WinRoundPanel1 = New Gui.Forms.WinRoundPanel
        Me.btCancel = New Gui.Forms.WinButton
        Me.btRestore = New Gui.Forms.WinButton
        Me.btDelete = New Gui.Forms.WinButton
        CType(Me.oGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'oWinDataGrid
        '
        Me.oWinDataGrid.AllowChangeColor = False
        Me.oWinDataGrid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.oWinDataGrid.AutoScroll = True
        Me.oWinDataGrid.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.oWinDataGrid.CurrentPage = 1
        Me.oWinDataGrid.Location = New System.Drawing.Point(8, 8)
        Me.oWinDataGrid.Name = "oWinDataGrid"
        Me.oWinDataGrid.OrderingColumn = -1
        Me.oWinDataGrid.RegisterCount = 0
        Me.oWinDataGrid.RowsPerPage = 8
        Me.oWinDataGrid.ShowHandCursor = False
        Me.oWinDataGrid.Size = New System.Drawing.Size(648, 241)
        Me.oWinDataGrid.TabIndex = 0
        Me.oWinDataGrid.Visible = False
        '
        'oGrid
        '
        Me.oGrid.AllowDragSelectedCols = True
        Me.oGrid.AllowResizeToFit = False
        Me.oGrid.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.oGrid.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.oGrid.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.oGrid.ExtendedTextColumns = Nothing
        Me.oGrid.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.oGrid.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.oGrid.Location = New System.Drawing.Point(8, 8)
        Me.oGrid.Name = "oGrid"
        Me.oGrid.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.oGrid.ResourceKeyForTooltip = Nothing
        Me.oGrid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.oGrid.ShowHandCursor = False
        Me.oGrid.ShowPopUpForText = False
        Me.oGrid.Size = New System.Drawing.Size(648, 216)
        Me.oGrid.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.oGrid.TabIndex = 0
        oGridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        oGridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        oGridStyleInfo1.Font.Bold = False
        oGridStyleInfo1.Font.Facename = "Tahoma"
        oGridStyleInfo1.Font.Italic = False
        oGridStyleInfo1.Font.Size = 8.0!
        oGridStyleInfo1.Font.Strikeout = False
        oGridStyleInfo1.Font.Underline = False
        Me.oGrid.TableStyle = oGridStyleInfo1
        Me.oGrid.ThemesEnabled = True
        Me.oGrid.Visible = False
        '
        'btRejectChanges
        '
        Me.btRejectChanges.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRejectChanges.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRejectChanges.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRejectChanges.Location = New System.Drawing.Point(-232, 8)
        Me.btRejectChanges.Name = "btRejectChanges"
        Me.btRejectChanges.ResourceKeyForBgImage = Nothing
        Me.btRejectChanges.ResourceKeyForTooltip = Nothing
        Me.btRejectChanges.Size = New System.Drawing.Size(112, 21)
        Me.btRejectChanges.TabIndex = 2
        Me.btRejectChanges.Text = "RejectChanges"
        Me.btRejectChanges.Visible = False
        '
        'btSave
        '
        Me.btSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btSave.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btSave.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btSave.Location = New System.Drawing.Point(128, 8)
        Me.btSave.Name = "btSave"
        Me.btSave.ResourceKeyForBgImage = Nothing
        Me.btSave.ResourceKeyForTooltip = Nothing
        Me.btSave.Size = New System.Drawing.Size(112, 21)
        Me.btSave.TabIndex = 6
        Me.btSave.Text = "Save"
        '
        'btCollapse
        '
        Me.btCollapse.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCollapse.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.btCollapse.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btCollapse.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btCollapse.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCollapse.Location = New System.Drawing.Point(528, 8)
        Me.btCollapse.Name = "btCollapse"
        Me.btCollapse.ResourceKeyForImage = Nothing
        Me.btCollapse.ResourceKeyForImageDown = Nothing
        Me.btCollapse.ResourceKeyForImageOver = Nothing
        Me.btCollapse.ResourceKeyForText = Nothing
        Me.btCollapse.ResourceKeyForTooltip = Nothing
        Me.btCollapse.Size = New System.Drawing.Size(64, 21)
        Me.btCollapse.TabIndex = 0
        Me.btCollapse.TabStop = False
        Me.btCollapse.Text = "Collapse"
        Me.btCollapse.Visible = False
        '
        'Panel1
        '
        Me.Panel1.AllowChangeColor = False
        Me.Panel1.Controls.Add(Me.radioShowCurrent)
        Me.Panel1.Controls.Add(Me.radioShowDeleted)
        Me.Panel1.Controls.Add(Me.btExpand)
        Me.Panel1.Controls.Add(Me.WinRoundPanel1)
        Me.Panel1.Controls.Add(Me.btCollapse)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Panel1.Location = New System.Drawing.Point(0, 254)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(632, 64)
        Me.Panel1.TabIndex = 10
        '
        'radioShowCurrent
        '
        Me.radioShowCurrent.Checked = True
        Me.radioShowCurrent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowCurrent.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowCurrent.Location = New System.Drawing.Point(16, 8)
        Me.radioShowCurrent.Name = "radioShowCurrent"
        Me.radioShowCurrent.ResourceKeyForTooltip = Nothing
        Me.radioShowCurrent.Size = New System.Drawing.Size(248, 24)
        Me.radioShowCurrent.TabIndex = 15
        Me.radioShowCurrent.TabStop = True
        Me.radioShowCurrent.Text = "Show Current Rows"
        '
        'radioShowDeleted
        '
        Me.radioShowDeleted.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowDeleted.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowDeleted.Location = New System.Drawing.Point(272, 8)
        Me.radioShowDeleted.Name = "radioShowDeleted"
        Me.radioShowDeleted.ResourceKeyForTooltip = Nothing
        Me.radioShowDeleted.Size = New System.Drawing.Size(256, 24)
        Me.radioShowDeleted.TabIndex = 14
        Me.radioShowDeleted.Text = "Show Deleted Rows"
        '
        'btExpand
        '
        Me.btExpand.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btExpand.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btExpand.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btExpand.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.btExpand.Location = New System.Drawing.Point(528, 8)
        Me.btExpand.Name = "btExpand"
        Me.btExpand.ResourceKeyForImage = Nothing
        Me.btExpand.ResourceKeyForImageDown = Nothing
        Me.btExpand.ResourceKeyForImageOver = Nothing
        Me.btExpand.ResourceKeyForText = Nothing
        Me.btExpand.ResourceKeyForTooltip = Nothing
        Me.btExpand.Size = New System.Drawing.Size(64, 24)
        Me.btExpand.TabIndex = 0
        Me.btExpand.TabStop = False
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.btCancel)
        Me.WinRoundPanel1.Controls.Add(Me.btSave)
        Me.WinRoundPanel1.Controls.Add(Me.btRestore)
        Me.WinRoundPanel1.Controls.Add(Me.btDelete)
        Me.WinRoundPanel1.Controls.Add(Me.btRejectChanges)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(232, 32)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(408, 40)
        Me.WinRoundPanel1.TabIndex = 13
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(248, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(112, 21)
        Me.btCancel.TabIndex = 13
        Me.btCancel.Text = "Cancel"
        '
        'btRestore
        '
        Me.btRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btRestore.BackColor = System.Drawing.Color.Aqua
        Me.btRestore.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btRestore.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btRestore.Location = New System.Drawing.Point(8, 8)
        Me.btRestore.Name = "btRestore"
        Me.btRestore.ResourceKeyForBgImage = Nothing
        Me.btRestore.ResourceKeyForTooltip = Nothing
        Me.btRestore.Size = New System.Drawing.Size(112, 21)
        Me.btRestore.TabIndex = 12
        Me.btRestore.Text = "Restore Row"
        Me.btRestore.Visible = False
        '
        'btDelete
        '
        Me.btDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btDelete.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btDelete.Location = New System.Drawing.Point(8, 8)
        Me.btDelete.Name = "btDelete"
        Me.btDelete.ResourceKeyForBgImage = Nothing
        Me.btDelete.ResourceKeyForTooltip = Nothing
        Me.btDelete.Size = New System.Drawing.Size(112, 21)
        Me.btDelete.TabIndex = 11
        Me.btDelete.Text = "Delete Row"
        '
        'FormTablesManager
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(664, 318)
        Me.Controls.Add(Me.oWinDataGrid)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.oGrid)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(672, 224)
        Me.Name = "FormTablesManager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormTablesManager"
        Me.Controls.SetChildIndex(Me.oGrid, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.oWinDataGrid, 0)
        CType(Me.oGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

      End Sub

    End Class

End Namespace
