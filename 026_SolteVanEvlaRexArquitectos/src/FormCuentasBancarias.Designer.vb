Partial Class FormCuentasBancarias
    Inherits Gui.Forms.WinForm

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents GridCuentasBancarias As Gui.Forms.WinDataGrid
    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents textboxEntidad As Gui.Forms.WinTextBox
    Friend WithEvents radioShowCurrent As Gui.Forms.WinRadioButton
    Friend WithEvents radioShowDeleted As Gui.Forms.WinRadioButton
    Friend WithEvents WinRoundPanel1 As Gui.Forms.WinRoundPanel
    Friend WithEvents btCancel As Gui.Forms.WinButton
    Friend WithEvents btSave As Gui.Forms.WinButton

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridCuentasBancarias = New Gui.Forms.WinDataGrid
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.textboxEntidad = New Gui.Forms.WinTextBox
        Me.radioShowCurrent = New Gui.Forms.WinRadioButton
        Me.radioShowDeleted = New Gui.Forms.WinRadioButton
        Me.WinRoundPanel1 = New Gui.Forms.WinRoundPanel
        Me.btCancel = New Gui.Forms.WinButton
        Me.btSave = New Gui.Forms.WinButton
        CType(Me.GridCuentasBancarias, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridCuentasBancarias
        '
        Me.GridCuentasBancarias.AllowDragSelectedCols = True
        Me.GridCuentasBancarias.AllowResizeToFit = False
        Me.GridCuentasBancarias.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridCuentasBancarias.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridCuentasBancarias.ExtendedTextColumns = Nothing
        Me.GridCuentasBancarias.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.GridCuentasBancarias.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridCuentasBancarias.Location = New System.Drawing.Point(8, 8)
        Me.GridCuentasBancarias.Name = "GridCuentasBancarias"
        Me.GridCuentasBancarias.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridCuentasBancarias.ResourceKeyForTooltip = Nothing
        Me.GridCuentasBancarias.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GridCuentasBancarias.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridCuentasBancarias.ShowHandCursor = False
        Me.GridCuentasBancarias.ShowPopUpForText = False
        Me.GridCuentasBancarias.Size = New System.Drawing.Size(800, 184)
        Me.GridCuentasBancarias.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridCuentasBancarias.TabIndex = 213
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.25!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        GridStyleInfo1.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer)))
        Me.GridCuentasBancarias.TableStyle = GridStyleInfo1
        Me.GridCuentasBancarias.ThemesEnabled = True
        '
        'labelEntidad
        '
        Me.labelEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEntidad.Location = New System.Drawing.Point(16, 160)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(80, 24)
        Me.labelEntidad.TabIndex = 219
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "Entidad:"
        '
        'textboxEntidad
        '
        Me.textboxEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxEntidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxEntidad.DecimalNumber = 0
        Me.textboxEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEntidad.Location = New System.Drawing.Point(96, 160)
        Me.textboxEntidad.Name = "textboxEntidad"
        Me.textboxEntidad.NumberOfDecimalDigits = 2
        Me.textboxEntidad.ResourceKeyForTooltip = Nothing
        Me.textboxEntidad.Size = New System.Drawing.Size(96, 24)
        Me.textboxEntidad.StoreDecimalNumber = False
        Me.textboxEntidad.TabIndex = 218
        Me.textboxEntidad.Text = ""
        '
        'radioShowCurrent
        '
        Me.radioShowCurrent.Checked = True
        Me.radioShowCurrent.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowCurrent.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowCurrent.Location = New System.Drawing.Point(16, 200)
        Me.radioShowCurrent.Name = "radioShowCurrent"
        Me.radioShowCurrent.ResourceKeyForTooltip = Nothing
        Me.radioShowCurrent.Size = New System.Drawing.Size(168, 24)
        Me.radioShowCurrent.TabIndex = 222
        Me.radioShowCurrent.TabStop = True
        Me.radioShowCurrent.Text = "Show Current Rows"
        '
        'radioShowDeleted
        '
        Me.radioShowDeleted.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioShowDeleted.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioShowDeleted.Location = New System.Drawing.Point(192, 200)
        Me.radioShowDeleted.Name = "radioShowDeleted"
        Me.radioShowDeleted.ResourceKeyForTooltip = Nothing
        Me.radioShowDeleted.Size = New System.Drawing.Size(160, 24)
        Me.radioShowDeleted.TabIndex = 221
        Me.radioShowDeleted.Text = "Show Deleted Rows"
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.btCancel)
        Me.WinRoundPanel1.Controls.Add(Me.btSave)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(560, 200)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(248, 40)
        Me.WinRoundPanel1.TabIndex = 223
        '
        'btCancel
        '
        Me.btCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.btCancel.Location = New System.Drawing.Point(128, 8)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.ResourceKeyForBgImage = Nothing
        Me.btCancel.ResourceKeyForTooltip = Nothing
        Me.btCancel.Size = New System.Drawing.Size(112, 24)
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
        Me.btSave.Size = New System.Drawing.Size(112, 24)
        Me.btSave.TabIndex = 6
        Me.btSave.Text = "Save"
        '
        'FormCuentasBancarias
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(834, 248)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.radioShowCurrent)
        Me.Controls.Add(Me.radioShowDeleted)
        Me.Controls.Add(Me.labelEntidad)
        Me.Controls.Add(Me.textboxEntidad)
        Me.Controls.Add(Me.GridCuentasBancarias)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCuentasBancarias"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cuentas Bancarias"
        Me.Controls.SetChildIndex(Me.GridCuentasBancarias, 0)
        Me.Controls.SetChildIndex(Me.textboxEntidad, 0)
        Me.Controls.SetChildIndex(Me.labelEntidad, 0)
        Me.Controls.SetChildIndex(Me.radioShowDeleted, 0)
        Me.Controls.SetChildIndex(Me.radioShowCurrent, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        CType(Me.GridCuentasBancarias, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
