<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcColegiadosDocumento
    Inherits System.Windows.Forms.UserControl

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
        Dim gridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.dataGridColegiadosDocumento = New Gui.Forms.WinDataGrid
        CType(Me.dataGridColegiadosDocumento, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dataGridColegiadosDocumento
        '
        Me.dataGridColegiadosDocumento.AllowDragSelectedCols = True
        Me.dataGridColegiadosDocumento.AllowResizeToFit = False
        Me.dataGridColegiadosDocumento.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.dataGridColegiadosDocumento.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dataGridColegiadosDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.dataGridColegiadosDocumento.ControllerOptions = CType(115, Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.dataGridColegiadosDocumento.ExtendedTextColumns = Nothing
        Me.dataGridColegiadosDocumento.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.dataGridColegiadosDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.dataGridColegiadosDocumento.Location = New System.Drawing.Point(1, 0)
        Me.dataGridColegiadosDocumento.Name = "dataGridColegiadosDocumento"
        Me.dataGridColegiadosDocumento.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.dataGridColegiadosDocumento.ResourceKeyForTooltip = "TextToolTipVerColegiado"
        Me.dataGridColegiadosDocumento.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.dataGridColegiadosDocumento.ShowHandCursor = True
        Me.dataGridColegiadosDocumento.ShowPopUpForText = True
        Me.dataGridColegiadosDocumento.Size = New System.Drawing.Size(535, 170)
        Me.dataGridColegiadosDocumento.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.dataGridColegiadosDocumento.TabIndex = 17
        gridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        gridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        gridStyleInfo1.Font.Bold = False
        gridStyleInfo1.Font.Facename = "Tahoma"
        gridStyleInfo1.Font.Italic = False
        gridStyleInfo1.Font.Size = 8.0!
        gridStyleInfo1.Font.Strikeout = False
        gridStyleInfo1.Font.Underline = False
        Me.dataGridColegiadosDocumento.TableStyle = gridStyleInfo1
        Me.dataGridColegiadosDocumento.ThemesEnabled = True
        '
        'UcColegiadosDocumento
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dataGridColegiadosDocumento)
        Me.Name = "UcColegiadosDocumento"
        Me.Size = New System.Drawing.Size(563, 179)
        CType(Me.dataGridColegiadosDocumento, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents dataGridColegiadosDocumento As Gui.Forms.WinDataGrid
End Class
