<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormInformesDescargados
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
    Friend WithEvents WinLabelCarpetaInformes As Gui.Forms.WinLabel
    Friend WithEvents WinDataGridInformes As Gui.Forms.WinDataGrid
    Friend WithEvents WinLabelInformativo As Gui.Forms.WinLabel

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.WinLabelCarpetaInformes = New Gui.Forms.WinLabel
        Me.WinDataGridInformes = New Gui.Forms.WinDataGrid
        Me.WinLabelInformativo = New Gui.Forms.WinLabel
        CType(Me.WinDataGridInformes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinLabelCarpetaInformes
        '
        Me.WinLabelCarpetaInformes.AllowChangeColor = False
        Me.WinLabelCarpetaInformes.AutoSize = False
        Me.WinLabelCarpetaInformes.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelCarpetaInformes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCarpetaInformes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCarpetaInformes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCarpetaInformes.Location = New System.Drawing.Point(15, 14)
        Me.WinLabelCarpetaInformes.Multiline = True
        Me.WinLabelCarpetaInformes.Name = "WinLabelCarpetaInformes"
        Me.WinLabelCarpetaInformes.ReadOnly = True
        Me.WinLabelCarpetaInformes.ResourceKeyForTooltip = Nothing
        Me.WinLabelCarpetaInformes.Size = New System.Drawing.Size(690, 51)
        Me.WinLabelCarpetaInformes.TabIndex = 4
        Me.WinLabelCarpetaInformes.TabStop = False
        Me.WinLabelCarpetaInformes.Text = "WinLabel1"
        '
        'WinDataGridInformes
        '
        Me.WinDataGridInformes.ActivateCurrentCellBehavior = Syncfusion.Windows.Forms.Grid.GridCellActivateAction.None
        Me.WinDataGridInformes.AllowDragSelectedCols = True
        Me.WinDataGridInformes.AllowResizeToFit = False
        Me.WinDataGridInformes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridInformes.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinDataGridInformes.ControllerOptions = Syncfusion.Windows.Forms.Grid.GridControllerOptions.Excel
        Me.WinDataGridInformes.ExtendedTextColumns = Nothing
        Me.WinDataGridInformes.Font = New System.Drawing.Font("Tahoma", 8.25!)
        Me.WinDataGridInformes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridInformes.Location = New System.Drawing.Point(15, 75)
        Me.WinDataGridInformes.Name = "WinDataGridInformes"
        Me.WinDataGridInformes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinDataGridInformes.ResourceKeyForTooltip = Nothing
        Me.WinDataGridInformes.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideSelect
        Me.WinDataGridInformes.ShowHandCursor = True
        Me.WinDataGridInformes.ShowPopUpForText = False
        Me.WinDataGridInformes.Size = New System.Drawing.Size(691, 490)
        Me.WinDataGridInformes.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.OneClick
        Me.WinDataGridInformes.TabIndex = 5
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.25!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridInformes.TableStyle = GridStyleInfo1
        Me.WinDataGridInformes.Text = "WinDataGrid1"
        Me.WinDataGridInformes.ThemesEnabled = True
        '
        'WinLabelInformativo
        '
        Me.WinLabelInformativo.AllowChangeColor = False
        Me.WinLabelInformativo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelInformativo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelInformativo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelInformativo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelInformativo.Location = New System.Drawing.Point(15, 575)
        Me.WinLabelInformativo.Multiline = True
        Me.WinLabelInformativo.Name = "WinLabelInformativo"
        Me.WinLabelInformativo.ReadOnly = True
        Me.WinLabelInformativo.ResourceKeyForTooltip = Nothing
        Me.WinLabelInformativo.Size = New System.Drawing.Size(660, 20)
        Me.WinLabelInformativo.TabIndex = 6
        Me.WinLabelInformativo.TabStop = False
        Me.WinLabelInformativo.Text = "WinLabel1"
        Me.WinLabelInformativo.Visible = False
        '
        'FormInformesDescargados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(979, 668)
        Me.Controls.Add(Me.WinLabelInformativo)
        Me.Controls.Add(Me.WinDataGridInformes)
        Me.Controls.Add(Me.WinLabelCarpetaInformes)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FormInformesDescargados"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.Controls.SetChildIndex(Me.WinLabelCarpetaInformes, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridInformes, 0)
        Me.Controls.SetChildIndex(Me.WinLabelInformativo, 0)
        CType(Me.WinDataGridInformes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
