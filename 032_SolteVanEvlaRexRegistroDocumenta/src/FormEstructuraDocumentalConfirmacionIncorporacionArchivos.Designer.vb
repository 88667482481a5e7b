<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormEstructuraDocumentalConfirmacionIncorporacionArchivos
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEstructuraDocumentalConfirmacionIncorporacionArchivos))
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo()
        Me.WinButtonAceptar = New Gui.Forms.WinButton()
        Me.winButtonCancelar = New Gui.Forms.WinButton()
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.Labeltitulo = New Gui.Forms.WinLabel()
        Me.GridArchivos = New Gui.Forms.WinDataGrid()
        Me.ToolTipGrid = New System.Windows.Forms.ToolTip(Me.components)
        Me.labelArchivos = New Gui.Forms.WinLabel()
        Me.picHelp = New Gui.Forms.WinPictureBox()
        Me.WinRoundPanel1.SuspendLayout()
        CType(Me.GridArchivos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Controls.Add(Me.winButtonCancelar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(776, 588)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(155, 40)
        Me.WinRoundPanel1.TabIndex = 48
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(66, 24)
        Me.WinButtonAceptar.TabIndex = 19
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'winButtonCancelar
        '
        Me.winButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.winButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.winButtonCancelar.Location = New System.Drawing.Point(81, 8)
        Me.winButtonCancelar.Name = "winButtonCancelar"
        Me.winButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.winButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.winButtonCancelar.Size = New System.Drawing.Size(66, 24)
        Me.winButtonCancelar.TabIndex = 20
        Me.winButtonCancelar.Text = "Cancelar"
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'Labeltitulo
        '
        Me.Labeltitulo.AllowChangeColor = False
        Me.Labeltitulo.BackColor = System.Drawing.SystemColors.Window
        Me.Labeltitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labeltitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labeltitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labeltitulo.Location = New System.Drawing.Point(21, 27)
        Me.Labeltitulo.Multiline = True
        Me.Labeltitulo.Name = "Labeltitulo"
        Me.Labeltitulo.ReadOnly = True
        Me.Labeltitulo.ResourceKeyForTooltip = Nothing
        Me.Labeltitulo.Size = New System.Drawing.Size(910, 48)
        Me.Labeltitulo.TabIndex = 51
        Me.Labeltitulo.TabStop = False
        Me.Labeltitulo.Text = resources.GetString("Labeltitulo.Text")
        '
        'GridArchivos
        '
        Me.GridArchivos.AllowDragSelectedCols = True
        Me.GridArchivos.AllowResizeToFit = False
        Me.GridArchivos.AllowSelection = CType((((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend), Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridArchivos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridArchivos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.GridArchivos.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        GridBaseStyle1.Name = "Column Header"
        GridBaseStyle1.StyleInfo.BaseStyle = "Header"
        GridBaseStyle1.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle1.StyleInfo.Enabled = False
        GridBaseStyle1.StyleInfo.Font.Bold = False
        GridBaseStyle1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Right
        GridBaseStyle2.Name = "Header"
        GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.CellType = "Header"
        GridBaseStyle2.StyleInfo.Font.Bold = True
        GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle3.Name = "Standard"
        GridBaseStyle3.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle3.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle3.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        GridBaseStyle4.Name = "Row Header"
        GridBaseStyle4.StyleInfo.BaseStyle = "Header"
        GridBaseStyle4.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle4.StyleInfo.Enabled = True
        GridBaseStyle4.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        Me.GridArchivos.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
        Me.GridArchivos.EnableAddNew = False
        Me.GridArchivos.EnableEdit = False
        Me.GridArchivos.EnableRemove = False
        Me.GridArchivos.ExtendedTextColumns = Nothing
        Me.GridArchivos.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.GridArchivos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridArchivos.Location = New System.Drawing.Point(21, 81)
        Me.GridArchivos.Name = "GridArchivos"
        Me.GridArchivos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridArchivos.ResourceKeyForTooltip = Nothing
        Me.GridArchivos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridArchivos.ShowHandCursor = False
        Me.GridArchivos.ShowPopUpForText = False
        Me.GridArchivos.Size = New System.Drawing.Size(929, 502)
        Me.GridArchivos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.GridArchivos.TabIndex = 56
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 9.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridArchivos.TableStyle = GridStyleInfo1
        Me.GridArchivos.ThemesEnabled = True
        '
        'labelArchivos
        '
        Me.labelArchivos.AllowChangeColor = False
        Me.labelArchivos.BackColor = System.Drawing.SystemColors.Window
        Me.labelArchivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelArchivos.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelArchivos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelArchivos.Location = New System.Drawing.Point(21, 3)
        Me.labelArchivos.Multiline = True
        Me.labelArchivos.Name = "labelArchivos"
        Me.labelArchivos.ReadOnly = True
        Me.labelArchivos.ResourceKeyForTooltip = Nothing
        Me.labelArchivos.Size = New System.Drawing.Size(705, 16)
        Me.labelArchivos.TabIndex = 57
        Me.labelArchivos.TabStop = False
        Me.labelArchivos.Text = "Trabajo"
        '
        'picHelp
        '
        Me.picHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picHelp.Location = New System.Drawing.Point(931, 24)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.ResourceKeyForTooltip = Nothing
        Me.picHelp.Size = New System.Drawing.Size(19, 20)
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHelp.TabIndex = 276
        Me.picHelp.TabStop = False
        '
        'FormEstructuraDocumentalConfirmacionIncorporacionArchivos
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(973, 634)
        Me.Controls.Add(Me.picHelp)
        Me.Controls.Add(Me.labelArchivos)
        Me.Controls.Add(Me.GridArchivos)
        Me.Controls.Add(Me.Labeltitulo)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEstructuraDocumentalConfirmacionIncorporacionArchivos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Asimilar -  indicar carpetas de destino de .pdfs"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.Labeltitulo, 0)
        Me.Controls.SetChildIndex(Me.GridArchivos, 0)
        Me.Controls.SetChildIndex(Me.labelArchivos, 0)
        Me.Controls.SetChildIndex(Me.picHelp, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        CType(Me.GridArchivos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents WinButtonAceptar As Gui.Forms.WinButton
    Friend WithEvents winButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents Labeltitulo As Gui.Forms.WinLabel
    Public WithEvents GridArchivos As Gui.Forms.WinDataGrid
    Friend WithEvents ToolTipGrid As System.Windows.Forms.ToolTip
    Friend WithEvents labelArchivos As Gui.Forms.WinLabel
    Friend WithEvents picHelp As Gui.Forms.WinPictureBox
End Class
