<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormColaTrabajoCobros
  Inherits Gui.Forms.WinForm

#Region " Código generado por el Diseñador de Windows Forms "
  'Requerido por el Diseñador de Windows Forms
  Private components As System.ComponentModel.IContainer

  'Form reemplaza a Dispose para limpiar la lista de componentes.
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(disposing)
  End Sub
  Public WithEvents GridColaCobros As Gui.Forms.WinDataGrid
  Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
  Friend WithEvents WinLabelFecha As Gui.Forms.WinLabel
  Public WithEvents GridColaCobrosMinutas As Gui.Forms.WinDataGrid
  Friend WithEvents pictureEncargantes As Gui.Forms.WinPictureBox
  Friend WithEvents pictureColegiados As Gui.Forms.WinPictureBox
  Friend WithEvents labelimporte As Gui.Forms.WinLabel
  Friend WithEvents WinLabelImportePendenteMinutas As Gui.Forms.WinLabel
  Friend WithEvents winLabelImportePendente As Gui.Forms.WinLabel
  Friend WithEvents LabelImporteMinutas As Gui.Forms.WinLabel

  'Requerido por el Diseñador de Windows Forms
  'No se puede modificar utilizando el Diseñador de Windows Forms.
  'Se puede modificar utilizando el editor de código.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridColaCobros = New Gui.Forms.WinDataGrid
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.WinLabelFecha = New Gui.Forms.WinLabel
        Me.GridColaCobrosMinutas = New Gui.Forms.WinDataGrid
        Me.pictureEncargantes = New Gui.Forms.WinPictureBox
        Me.pictureColegiados = New Gui.Forms.WinPictureBox
        Me.winLabelImportePendente = New Gui.Forms.WinLabel
        Me.labelimporte = New Gui.Forms.WinLabel
        Me.LabelImporteMinutas = New Gui.Forms.WinLabel
        Me.WinLabelImportePendenteMinutas = New Gui.Forms.WinLabel
        CType(Me.GridColaCobros, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridColaCobrosMinutas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridColaCobros
        '
        Me.GridColaCobros.AllowDragSelectedCols = True
        Me.GridColaCobros.AllowResizeToFit = False
        Me.GridColaCobros.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColaCobros.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridColaCobros.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaCobros.EnableAddNew = False
        Me.GridColaCobros.EnableEdit = False
        Me.GridColaCobros.EnableRemove = False
        Me.GridColaCobros.ExtendedTextColumns = Nothing
        Me.GridColaCobros.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColaCobros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColaCobros.Location = New System.Drawing.Point(24, 304)
        Me.GridColaCobros.Name = "GridColaCobros"
        Me.GridColaCobros.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaCobros.ResourceKeyForTooltip = Nothing
        Me.GridColaCobros.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.SolidAndLightBorder_OnlyInCellEditing
        Me.GridColaCobros.ShowHandCursor = False
        Me.GridColaCobros.ShowPopUpForText = False
        Me.GridColaCobros.Size = New System.Drawing.Size(960, 312)
        Me.GridColaCobros.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.NoMultisortAndHideSortIcon
        Me.GridColaCobros.TabIndex = 1
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridColaCobros.TableStyle = GridStyleInfo1
        Me.GridColaCobros.ThemesEnabled = True
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(256, 8)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(96, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 8
        '
        'WinLabelFecha
        '
        Me.WinLabelFecha.AllowChangeColor = False
        Me.WinLabelFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinLabelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFecha.Location = New System.Drawing.Point(24, 8)
        Me.WinLabelFecha.Multiline = True
        Me.WinLabelFecha.Name = "WinLabelFecha"
        Me.WinLabelFecha.ReadOnly = True
        Me.WinLabelFecha.ResourceKeyForTooltip = Nothing
        Me.WinLabelFecha.Size = New System.Drawing.Size(232, 20)
        Me.WinLabelFecha.TabIndex = 9
        Me.WinLabelFecha.TabStop = False
        Me.WinLabelFecha.Text = "Efectos Economicos pendentes desde"
        '
        'GridColaCobrosMinutas
        '
        Me.GridColaCobrosMinutas.AllowDragSelectedCols = True
        Me.GridColaCobrosMinutas.AllowResizeToFit = False
        Me.GridColaCobrosMinutas.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColaCobrosMinutas.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridColaCobrosMinutas.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaCobrosMinutas.EnableAddNew = False
        Me.GridColaCobrosMinutas.EnableEdit = False
        Me.GridColaCobrosMinutas.EnableRemove = False
        Me.GridColaCobrosMinutas.ExtendedTextColumns = Nothing
        Me.GridColaCobrosMinutas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColaCobrosMinutas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColaCobrosMinutas.Location = New System.Drawing.Point(24, 40)
        Me.GridColaCobrosMinutas.Name = "GridColaCobrosMinutas"
        Me.GridColaCobrosMinutas.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaCobrosMinutas.ResourceKeyForTooltip = Nothing
        Me.GridColaCobrosMinutas.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.SolidAndLightBorder_OnlyInCellEditing
        Me.GridColaCobrosMinutas.ShowHandCursor = False
        Me.GridColaCobrosMinutas.ShowPopUpForText = False
        Me.GridColaCobrosMinutas.Size = New System.Drawing.Size(960, 240)
        Me.GridColaCobrosMinutas.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.NoMultisortAndHideSortIcon
        Me.GridColaCobrosMinutas.TabIndex = 10
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.GridColaCobrosMinutas.TableStyle = GridStyleInfo2
        Me.GridColaCobrosMinutas.ThemesEnabled = True
        '
        'pictureEncargantes
        '
        Me.pictureEncargantes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureEncargantes.Location = New System.Drawing.Point(2, 40)
        Me.pictureEncargantes.Name = "pictureEncargantes"
        Me.pictureEncargantes.ResourceKeyForTooltip = Nothing
        Me.pictureEncargantes.Size = New System.Drawing.Size(20, 16)
        Me.pictureEncargantes.TabIndex = 12
        Me.pictureEncargantes.TabStop = False
        '
        'pictureColegiados
        '
        Me.pictureColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureColegiados.Location = New System.Drawing.Point(8, 304)
        Me.pictureColegiados.Name = "pictureColegiados"
        Me.pictureColegiados.ResourceKeyForTooltip = Nothing
        Me.pictureColegiados.Size = New System.Drawing.Size(16, 24)
        Me.pictureColegiados.TabIndex = 11
        Me.pictureColegiados.TabStop = False
        '
        'winLabelImportePendente
        '
        Me.winLabelImportePendente.AllowChangeColor = False
        Me.winLabelImportePendente.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.winLabelImportePendente.BackColor = System.Drawing.SystemColors.Window
        Me.winLabelImportePendente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.winLabelImportePendente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.winLabelImportePendente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.winLabelImportePendente.Location = New System.Drawing.Point(544, 624)
        Me.winLabelImportePendente.Multiline = True
        Me.winLabelImportePendente.Name = "winLabelImportePendente"
        Me.winLabelImportePendente.ReadOnly = True
        Me.winLabelImportePendente.ResourceKeyForTooltip = Nothing
        Me.winLabelImportePendente.Size = New System.Drawing.Size(120, 20)
        Me.winLabelImportePendente.TabIndex = 13
        Me.winLabelImportePendente.TabStop = False
        Me.winLabelImportePendente.Text = "Importe pendente:"
        '
        'labelimporte
        '
        Me.labelimporte.AllowChangeColor = False
        Me.labelimporte.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labelimporte.BackColor = System.Drawing.SystemColors.Window
        Me.labelimporte.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelimporte.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelimporte.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelimporte.Location = New System.Drawing.Point(658, 624)
        Me.labelimporte.Multiline = True
        Me.labelimporte.Name = "labelimporte"
        Me.labelimporte.ReadOnly = True
        Me.labelimporte.ResourceKeyForTooltip = Nothing
        Me.labelimporte.Size = New System.Drawing.Size(96, 20)
        Me.labelimporte.TabIndex = 14
        Me.labelimporte.TabStop = False
        Me.labelimporte.Text = "0"
        Me.labelimporte.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelImporteMinutas
        '
        Me.LabelImporteMinutas.AllowChangeColor = False
        Me.LabelImporteMinutas.BackColor = System.Drawing.SystemColors.Window
        Me.LabelImporteMinutas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelImporteMinutas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelImporteMinutas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelImporteMinutas.Location = New System.Drawing.Point(658, 282)
        Me.LabelImporteMinutas.Multiline = True
        Me.LabelImporteMinutas.Name = "LabelImporteMinutas"
        Me.LabelImporteMinutas.ReadOnly = True
        Me.LabelImporteMinutas.ResourceKeyForTooltip = Nothing
        Me.LabelImporteMinutas.Size = New System.Drawing.Size(96, 20)
        Me.LabelImporteMinutas.TabIndex = 16
        Me.LabelImporteMinutas.TabStop = False
        Me.LabelImporteMinutas.Text = "0"
        Me.LabelImporteMinutas.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinLabelImportePendenteMinutas
        '
        Me.WinLabelImportePendenteMinutas.AllowChangeColor = False
        Me.WinLabelImportePendenteMinutas.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelImportePendenteMinutas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelImportePendenteMinutas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelImportePendenteMinutas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelImportePendenteMinutas.Location = New System.Drawing.Point(544, 282)
        Me.WinLabelImportePendenteMinutas.Multiline = True
        Me.WinLabelImportePendenteMinutas.Name = "WinLabelImportePendenteMinutas"
        Me.WinLabelImportePendenteMinutas.ReadOnly = True
        Me.WinLabelImportePendenteMinutas.ResourceKeyForTooltip = Nothing
        Me.WinLabelImportePendenteMinutas.Size = New System.Drawing.Size(120, 20)
        Me.WinLabelImportePendenteMinutas.TabIndex = 15
        Me.WinLabelImportePendenteMinutas.TabStop = False
        Me.WinLabelImportePendenteMinutas.Text = "Importe pendente:"
        '
        'FormColaTrabajoCobros
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1028, 662)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelImporteMinutas)
        Me.Controls.Add(Me.WinLabelImportePendenteMinutas)
        Me.Controls.Add(Me.labelimporte)
        Me.Controls.Add(Me.winLabelImportePendente)
        Me.Controls.Add(Me.pictureEncargantes)
        Me.Controls.Add(Me.pictureColegiados)
        Me.Controls.Add(Me.GridColaCobrosMinutas)
        Me.Controls.Add(Me.WinLabelFecha)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.GridColaCobros)
        Me.Name = "FormColaTrabajoCobros"
        Me.Text = "Cola Cobros"
        Me.Controls.SetChildIndex(Me.GridColaCobros, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFecha, 0)
        Me.Controls.SetChildIndex(Me.GridColaCobrosMinutas, 0)
        Me.Controls.SetChildIndex(Me.pictureColegiados, 0)
        Me.Controls.SetChildIndex(Me.pictureEncargantes, 0)
        Me.Controls.SetChildIndex(Me.winLabelImportePendente, 0)
        Me.Controls.SetChildIndex(Me.labelimporte, 0)
        Me.Controls.SetChildIndex(Me.WinLabelImportePendenteMinutas, 0)
        Me.Controls.SetChildIndex(Me.LabelImporteMinutas, 0)
        CType(Me.GridColaCobros, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridColaCobrosMinutas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region
End Class
