Partial Class FormAsientos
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
    Friend WithEvents panelBotones As Gui.Forms.WinRoundPanel
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents labelAsientoCobro As Gui.Forms.WinLabel
    Friend WithEvents labelAsientoLiquidacion As Gui.Forms.WinLabel
    Friend WithEvents GridCobro As Gui.Forms.WinDataGrid

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer
    Friend WithEvents GridLiquidacion As Gui.Forms.WinDataGrid

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim CellModel1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.labelAsientoCobro = New Gui.Forms.WinLabel
        Me.panelBotones = New Gui.Forms.WinRoundPanel
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.GridCobro = New Gui.Forms.WinDataGrid
        Me.GridLiquidacion = New Gui.Forms.WinDataGrid
        Me.labelAsientoLiquidacion = New Gui.Forms.WinLabel
        Me.panelBotones.SuspendLayout()
        CType(Me.GridCobro, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridLiquidacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelAsientoCobro
        '
        Me.labelAsientoCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelAsientoCobro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAsientoCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAsientoCobro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAsientoCobro.Location = New System.Drawing.Point(16, 16)
        Me.labelAsientoCobro.Multiline = True
        Me.labelAsientoCobro.Name = "labelAsientoCobro"
        Me.labelAsientoCobro.ReadOnly = True
        Me.labelAsientoCobro.ResourceKeyForTooltip = Nothing
        Me.labelAsientoCobro.Size = New System.Drawing.Size(136, 24)
        Me.labelAsientoCobro.TabIndex = 259
        Me.labelAsientoCobro.TabStop = False
        Me.labelAsientoCobro.Text = "Asiento Cobro"
        '
        'panelBotones
        '
        Me.panelBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(624, 392)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(88, 35)
        Me.panelBotones.TabIndex = 262
        '
        'buttonAceptar
        '
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(7, 7)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(73, 24)
        Me.buttonAceptar.TabIndex = 0
        Me.buttonAceptar.Text = "Aceptar"
        '
        'GridCobro
        '
        Me.GridCobro.AllowDragSelectedCols = True
        Me.GridCobro.AllowResizeToFit = False
        Me.GridCobro.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridCobro.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridCobro.ExtendedTextColumns = Nothing
        Me.GridCobro.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridCobro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridCobro.Location = New System.Drawing.Point(16, 40)
        Me.GridCobro.Name = "GridCobro"
        Me.GridCobro.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridCobro.ResourceKeyForTooltip = Nothing
        Me.GridCobro.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridCobro.ShowHandCursor = False
        Me.GridCobro.ShowPopUpForText = False
        Me.GridCobro.Size = New System.Drawing.Size(700, 130)
        Me.GridCobro.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridCobro.TabIndex = 263
        CellModel1.CheckBoxOptions.CheckedValue = "1"
        CellModel1.CheckBoxOptions.UncheckedValue = "0"
        CellModel1.Font.Bold = False
        CellModel1.Font.Facename = "Tahoma"
        CellModel1.Font.Italic = False
        CellModel1.Font.Size = 8.0!
        CellModel1.Font.Strikeout = False
        CellModel1.Font.Underline = False
        Me.GridCobro.TableStyle = CellModel1
        Me.GridCobro.ThemesEnabled = True
        '
        'GridLiquidacion
        '
        Me.GridLiquidacion.AllowDragSelectedCols = True
        Me.GridLiquidacion.AllowResizeToFit = False
        Me.GridLiquidacion.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridLiquidacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridLiquidacion.ExtendedTextColumns = Nothing
        Me.GridLiquidacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridLiquidacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridLiquidacion.Location = New System.Drawing.Point(16, 208)
        Me.GridLiquidacion.Name = "GridLiquidacion"
        Me.GridLiquidacion.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridLiquidacion.ResourceKeyForTooltip = Nothing
        Me.GridLiquidacion.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.GridLiquidacion.ShowHandCursor = False
        Me.GridLiquidacion.ShowPopUpForText = False
        Me.GridLiquidacion.Size = New System.Drawing.Size(700, 256)
        Me.GridLiquidacion.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridLiquidacion.TabIndex = 264
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridLiquidacion.TableStyle = GridStyleInfo1
        Me.GridLiquidacion.ThemesEnabled = True
        '
        'labelAsientoLiquidacion
        '
        Me.labelAsientoLiquidacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelAsientoLiquidacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAsientoLiquidacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelAsientoLiquidacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAsientoLiquidacion.Location = New System.Drawing.Point(16, 184)
        Me.labelAsientoLiquidacion.Multiline = True
        Me.labelAsientoLiquidacion.Name = "labelAsientoLiquidacion"
        Me.labelAsientoLiquidacion.ReadOnly = True
        Me.labelAsientoLiquidacion.ResourceKeyForTooltip = Nothing
        Me.labelAsientoLiquidacion.Size = New System.Drawing.Size(136, 24)
        Me.labelAsientoLiquidacion.TabIndex = 265
        Me.labelAsientoLiquidacion.TabStop = False
        Me.labelAsientoLiquidacion.Text = "Asiento Liquidación"
        '
        'FormAsientos
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(768, 480)
        Me.Controls.Add(Me.labelAsientoLiquidacion)
        Me.Controls.Add(Me.GridLiquidacion)
        Me.Controls.Add(Me.GridCobro)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.labelAsientoCobro)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormAsientos"
        Me.Text = "Asientos"
        Me.Controls.SetChildIndex(Me.labelAsientoCobro, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.GridCobro, 0)
        Me.Controls.SetChildIndex(Me.GridLiquidacion, 0)
        Me.Controls.SetChildIndex(Me.labelAsientoLiquidacion, 0)
        Me.panelBotones.ResumeLayout(False)
        CType(Me.GridCobro, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridLiquidacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
