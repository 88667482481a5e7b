<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormFusionEntidades
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents labelNombre As Gui.Forms.WinLabel
    Friend WithEvents textboxNombre As Gui.Forms.WinTextBox
    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents textboxEntidad As Gui.Forms.WinTextBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents GridEntidades As Gui.Forms.WinDataGrid

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim TableStyle As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridEntidades = New Gui.Forms.WinDataGrid
        Me.labelNombre = New Gui.Forms.WinLabel
        Me.textboxNombre = New Gui.Forms.WinTextBox
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.textboxEntidad = New Gui.Forms.WinTextBox
        CType(Me.GridEntidades, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridEntidades
        '
        Me.GridEntidades.AllowDragSelectedCols = True
        Me.GridEntidades.AllowResizeToFit = False
        Me.GridEntidades.AllowSelection = CType((((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
                    Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend), Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridEntidades.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridEntidades.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridEntidades.ExtendedTextColumns = Nothing
        Me.GridEntidades.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridEntidades.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridEntidades.Location = New System.Drawing.Point(16, 48)
        Me.GridEntidades.Name = "GridEntidades"
        Me.GridEntidades.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridEntidades.ResourceKeyForTooltip = Nothing
        Me.GridEntidades.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridEntidades.ShowHandCursor = False
        Me.GridEntidades.ShowPopUpForText = False
        Me.GridEntidades.Size = New System.Drawing.Size(640, 264)
        Me.GridEntidades.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridEntidades.TabIndex = 253
        TableStyle.CheckBoxOptions.CheckedValue = "1"
        TableStyle.CheckBoxOptions.UncheckedValue = "0"
        TableStyle.Font.Bold = False
        TableStyle.Font.Facename = "Tahoma"
        TableStyle.Font.Italic = False
        TableStyle.Font.Size = 8.0!
        TableStyle.Font.Strikeout = False
        TableStyle.Font.Underline = False
        Me.GridEntidades.TableStyle = TableStyle
        Me.GridEntidades.ThemesEnabled = True
        '
        'labelNombre
        '
        Me.labelNombre.BackColor = System.Drawing.SystemColors.Control
        Me.labelNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNombre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNombre.Location = New System.Drawing.Point(40, 368)
        Me.labelNombre.Multiline = True
        Me.labelNombre.Name = "labelNombre"
        Me.labelNombre.ReadOnly = True
        Me.labelNombre.ResourceKeyForTooltip = Nothing
        Me.labelNombre.Size = New System.Drawing.Size(64, 24)
        Me.labelNombre.TabIndex = 257
        Me.labelNombre.TabStop = False
        Me.labelNombre.Text = "Nombre:"
        Me.labelNombre.Visible = False
        '
        'textboxNombre
        '
        Me.textboxNombre.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxNombre.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxNombre.DecimalNumber = 0
        Me.textboxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNombre.Location = New System.Drawing.Point(120, 368)
        Me.textboxNombre.MaxLength = 250
        Me.textboxNombre.Name = "textboxNombre"
        Me.textboxNombre.NumberOfDecimalDigits = 2
        Me.textboxNombre.ResourceKeyForTooltip = Nothing
        Me.textboxNombre.Size = New System.Drawing.Size(592, 24)
        Me.textboxNombre.StoreDecimalNumber = False
        Me.textboxNombre.TabIndex = 256
        Me.textboxNombre.Text = ""
        Me.textboxNombre.Visible = False
        '
        'labelEntidad
        '
        Me.labelEntidad.BackColor = System.Drawing.SystemColors.Control
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEntidad.Location = New System.Drawing.Point(16, 16)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(40, 24)
        Me.labelEntidad.TabIndex = 255
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "NIF:"
        '
        'textboxEntidad
        '
        Me.textboxEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxEntidad.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxEntidad.DecimalNumber = 0
        Me.textboxEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxEntidad.Location = New System.Drawing.Point(64, 16)
        Me.textboxEntidad.MaxLength = 12
        Me.textboxEntidad.Name = "textboxEntidad"
        Me.textboxEntidad.NumberOfDecimalDigits = 0
        Me.textboxEntidad.ResourceKeyForTooltip = Nothing
        Me.textboxEntidad.Size = New System.Drawing.Size(88, 24)
        Me.textboxEntidad.StoreDecimalNumber = False
        Me.textboxEntidad.TabIndex = 0
        Me.textboxEntidad.Text = ""
        '
        'FormFusionEntidades
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(808, 446)
        Me.Controls.Add(Me.GridEntidades)
        Me.Controls.Add(Me.labelNombre)
        Me.Controls.Add(Me.textboxNombre)
        Me.Controls.Add(Me.labelEntidad)
        Me.Controls.Add(Me.textboxEntidad)
        Me.Name = "FormFusionEntidades"
        Me.Text = "FormFusionEncargantes"
        Me.Controls.SetChildIndex(Me.textboxEntidad, 0)
        Me.Controls.SetChildIndex(Me.labelEntidad, 0)
        Me.Controls.SetChildIndex(Me.textboxNombre, 0)
        Me.Controls.SetChildIndex(Me.labelNombre, 0)
        Me.Controls.SetChildIndex(Me.GridEntidades, 0)
        CType(Me.GridEntidades, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
