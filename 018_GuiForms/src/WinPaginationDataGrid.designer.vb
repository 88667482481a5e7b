<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WinPaginationDataGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl invalida a Dispose para liberar la lista del contenedor de los componentes.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.Grid = New Gui.Forms.WinDataGrid
        Me.buttonPrevious = New Gui.Forms.WinButton
        Me.buttonNext = New Gui.Forms.WinButton
        Me.oWinLabelCurrentPage = New Gui.Forms.WinLabel
        Me.oWinLabelRegisterCount = New Gui.Forms.WinLabel
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Grid
        '
        Me.Grid.AllowDragSelectedCols = True
        Me.Grid.AllowResizeToFit = False
        Me.Grid.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Grid.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Grid.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Grid.ExtendedTextColumns = Nothing
        Me.Grid.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.Grid.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Grid.Location = New System.Drawing.Point(0, 0)
        Me.Grid.Name = "Grid"
        Me.Grid.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Grid.ResourceKeyForTooltip = Nothing
        Me.Grid.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideSelect
        Me.Grid.ShowHandCursor = False
        Me.Grid.ShowPopUpForText = False
        Me.Grid.Size = New System.Drawing.Size(432, 194)
        Me.Grid.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.None
        Me.Grid.TabIndex = 0
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.Grid.TableStyle = GridStyleInfo1
        Me.Grid.ThemesEnabled = True
        '
        'buttonPrevious
        '
        Me.buttonPrevious.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonPrevious.BackColor = System.Drawing.Color.Aqua
        Me.buttonPrevious.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonPrevious.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonPrevious.Location = New System.Drawing.Point(0, 194)
        Me.buttonPrevious.Name = "buttonPrevious"
        Me.buttonPrevious.ResourceKeyForBgImage = Nothing
        Me.buttonPrevious.ResourceKeyForTooltip = Nothing
        Me.buttonPrevious.Size = New System.Drawing.Size(68, 22)
        Me.buttonPrevious.TabIndex = 1
        Me.buttonPrevious.Text = "<< Previous"
        '
        'buttonNext
        '
        Me.buttonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonNext.BackColor = System.Drawing.Color.Aqua
        Me.buttonNext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonNext.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonNext.Location = New System.Drawing.Point(364, 194)
        Me.buttonNext.Name = "buttonNext"
        Me.buttonNext.ResourceKeyForBgImage = Nothing
        Me.buttonNext.ResourceKeyForTooltip = Nothing
        Me.buttonNext.Size = New System.Drawing.Size(68, 22)
        Me.buttonNext.TabIndex = 2
        Me.buttonNext.Text = "Next >>"
        '
        'oWinLabelCurrentPage
        '
        Me.oWinLabelCurrentPage.AllowChangeColor = False
        Me.oWinLabelCurrentPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.oWinLabelCurrentPage.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.oWinLabelCurrentPage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.oWinLabelCurrentPage.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.oWinLabelCurrentPage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.oWinLabelCurrentPage.Location = New System.Drawing.Point(77, 199)
        Me.oWinLabelCurrentPage.Multiline = True
        Me.oWinLabelCurrentPage.Name = "oWinLabelCurrentPage"
        Me.oWinLabelCurrentPage.ReadOnly = True
        Me.oWinLabelCurrentPage.ResourceKeyForTooltip = Nothing
        Me.oWinLabelCurrentPage.Size = New System.Drawing.Size(168, 17)
        Me.oWinLabelCurrentPage.TabIndex = 3
        Me.oWinLabelCurrentPage.TabStop = False
        Me.oWinLabelCurrentPage.Text = "Página 1 de 1"
        '
        'oWinLabelRegisterCount
        '
        Me.oWinLabelRegisterCount.AllowChangeColor = False
        Me.oWinLabelRegisterCount.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.oWinLabelRegisterCount.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.oWinLabelRegisterCount.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.oWinLabelRegisterCount.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.oWinLabelRegisterCount.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.oWinLabelRegisterCount.Location = New System.Drawing.Point(256, 199)
        Me.oWinLabelRegisterCount.Multiline = True
        Me.oWinLabelRegisterCount.Name = "oWinLabelRegisterCount"
        Me.oWinLabelRegisterCount.ReadOnly = True
        Me.oWinLabelRegisterCount.ResourceKeyForTooltip = Nothing
        Me.oWinLabelRegisterCount.Size = New System.Drawing.Size(100, 20)
        Me.oWinLabelRegisterCount.TabIndex = 4
        Me.oWinLabelRegisterCount.TabStop = False
        Me.oWinLabelRegisterCount.Text = "15000 elementos"
        '
        'WinPaginationDataGrid
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Controls.Add(Me.oWinLabelRegisterCount)
        Me.Controls.Add(Me.oWinLabelCurrentPage)
        Me.Controls.Add(Me.buttonNext)
        Me.Controls.Add(Me.buttonPrevious)
        Me.Controls.Add(Me.Grid)
        Me.Name = "WinPaginationDataGrid"
        Me.Size = New System.Drawing.Size(432, 216)
        CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents Grid As Gui.Forms.WinDataGrid
    Public WithEvents buttonPrevious As Gui.Forms.WinButton
    Public WithEvents buttonNext As Gui.Forms.WinButton
    Friend WithEvents oWinLabelCurrentPage As Gui.Forms.WinLabel
    Friend WithEvents oWinLabelRegisterCount As Gui.Forms.WinLabel
End Class
