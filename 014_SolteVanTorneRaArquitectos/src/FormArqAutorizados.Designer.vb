Partial Public Class FormArqAutorizados
    Inherits Gui.Forms.WinForm

    'Descartar invalidaciones de formularios de Dispose para limpiar la lista de componentes.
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

    Friend WithEvents chkCopyCertToSystem As Gui.Forms.WinCheckBox
    Friend WithEvents GroupBoxcertificados As Gui.Forms.WinGroupBox
    Friend WithEvents LabelMbdesde As Gui.Forms.WinLabel
    Friend WithEvents LabelMb As Gui.Forms.WinLabel
    Public WithEvents ComboBoxMb As Gui.Forms.WinComboBox
    Friend WithEvents txtpathDatos As Gui.Forms.WinTextBox
    Friend WithEvents labelRutaTorneRa As Gui.Forms.WinLabel
    Friend WithEvents buttonPath As Gui.Forms.WinButton
    Friend WithEvents ButtonGuardarPath As Gui.Forms.WinButton
    Friend WithEvents GridArqAutorizados As Gui.Forms.WinDataGrid
    Friend WithEvents panelBotones As EvlaRex.PanelRedondo
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents PanelRedondo1 As EvlaRex.PanelRedondo
    Friend WithEvents buttonGuardarAct As Gui.Forms.WinButton
    Friend WithEvents buttonCancelarAct As Gui.Forms.WinButton
    Friend WithEvents gridActExp As Gui.Forms.WinDataGrid
    Friend WithEvents PanelRedondo2 As EvlaRex.PanelRedondo
    Friend WithEvents gridDocs As Gui.Forms.WinDataGrid
    Friend WithEvents buttonDocsCancel As Gui.Forms.WinButton
    Friend WithEvents buttonDocsGuardar As Gui.Forms.WinButton
    Friend WithEvents PanelRedondo3 As EvlaRex.PanelRedondo
    Friend WithEvents GridUsuarios As Gui.Forms.WinDataGrid
    Friend WithEvents buttonCancelarUsuarios As Gui.Forms.WinButton
    Friend WithEvents buttonGuardarUsuarios As Gui.Forms.WinButton
    Friend WithEvents labelAviso As Gui.Forms.WinLabel
    Public WithEvents ComboBoxTipoPin As Gui.Forms.WinComboBox
    Friend WithEvents LabelTipoPeticionToken As Gui.Forms.WinLabel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridBaseStyle5 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle6 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle7 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle8 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridBaseStyle9 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle10 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle11 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle12 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo3 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim GridBaseStyle13 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle14 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle15 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridBaseStyle16 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle
        Dim GridStyleInfo4 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridArqAutorizados = New Gui.Forms.WinDataGrid
        Me.gridActExp = New Gui.Forms.WinDataGrid
        Me.gridDocs = New Gui.Forms.WinDataGrid
        Me.GridUsuarios = New Gui.Forms.WinDataGrid
        Me.labelAviso = New Gui.Forms.WinLabel
        Me.ComboBoxTipoPin = New Gui.Forms.WinComboBox
        Me.LabelTipoPeticionToken = New Gui.Forms.WinLabel
        Me.chkCopyCertToSystem = New Gui.Forms.WinCheckBox
        Me.GroupBoxcertificados = New Gui.Forms.WinGroupBox
        Me.LabelMb = New Gui.Forms.WinLabel
        Me.ComboBoxMb = New Gui.Forms.WinComboBox
        Me.LabelMbdesde = New Gui.Forms.WinLabel
        Me.PanelRedondo3 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonGuardarUsuarios = New Gui.Forms.WinButton
        Me.buttonCancelarUsuarios = New Gui.Forms.WinButton
        Me.PanelRedondo2 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonDocsGuardar = New Gui.Forms.WinButton
        Me.buttonDocsCancel = New Gui.Forms.WinButton
        Me.PanelRedondo1 = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonGuardarAct = New Gui.Forms.WinButton
        Me.buttonCancelarAct = New Gui.Forms.WinButton
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.txtpathDatos = New Gui.Forms.WinTextBox
        Me.labelRutaTorneRa = New Gui.Forms.WinLabel
        Me.buttonPath = New Gui.Forms.WinButton
        Me.ButtonGuardarPath = New Gui.Forms.WinButton
        CType(Me.GridArqAutorizados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridActExp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridDocs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridUsuarios, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxcertificados.SuspendLayout()
        Me.PanelRedondo3.SuspendLayout()
        Me.PanelRedondo2.SuspendLayout()
        Me.PanelRedondo1.SuspendLayout()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridArqAutorizados
        '
        Me.GridArqAutorizados.AllowDragSelectedCols = True
        Me.GridArqAutorizados.AllowResizeToFit = False
        Me.GridArqAutorizados.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridArqAutorizados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridArqAutorizados.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        GridBaseStyle1.Name = "Column Header"
        GridBaseStyle1.StyleInfo.BaseStyle = "Header"
        GridBaseStyle1.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle1.StyleInfo.Enabled = False
        GridBaseStyle1.StyleInfo.Font.Bold = False
        GridBaseStyle1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle2.Name = "Header"
        GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle2.StyleInfo.CellType = "Header"
        GridBaseStyle2.StyleInfo.Font.Bold = True
        GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle3.Name = "Row Header"
        GridBaseStyle3.StyleInfo.BaseStyle = "Header"
        GridBaseStyle3.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle3.StyleInfo.Enabled = True
        GridBaseStyle3.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridBaseStyle4.Name = "Standard"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle4.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle4.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        Me.GridArqAutorizados.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
        Me.GridArqAutorizados.EnableEdit = False
        Me.GridArqAutorizados.ExtendedTextColumns = Nothing
        Me.GridArqAutorizados.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridArqAutorizados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridArqAutorizados.Location = New System.Drawing.Point(16, 16)
        Me.GridArqAutorizados.Name = "GridArqAutorizados"
        Me.GridArqAutorizados.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridArqAutorizados.ResourceKeyForTooltip = Nothing
        Me.GridArqAutorizados.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayDotted_Border
        Me.GridArqAutorizados.ShowHandCursor = False
        Me.GridArqAutorizados.ShowPopUpForText = False
        Me.GridArqAutorizados.Size = New System.Drawing.Size(552, 72)
        Me.GridArqAutorizados.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridArqAutorizados.TabIndex = 10
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridArqAutorizados.TableStyle = GridStyleInfo1
        Me.GridArqAutorizados.ThemesEnabled = True
        '
        'gridActExp
        '
        Me.gridActExp.AllowDragSelectedCols = True
        Me.gridActExp.AllowResizeToFit = False
        Me.gridActExp.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.gridActExp.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridActExp.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        GridBaseStyle5.Name = "Column Header"
        GridBaseStyle5.StyleInfo.BaseStyle = "Header"
        GridBaseStyle5.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle5.StyleInfo.Enabled = False
        GridBaseStyle5.StyleInfo.Font.Bold = False
        GridBaseStyle5.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle6.Name = "Header"
        GridBaseStyle6.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle6.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle6.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle6.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle6.StyleInfo.CellType = "Header"
        GridBaseStyle6.StyleInfo.Font.Bold = True
        GridBaseStyle6.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle6.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle7.Name = "Row Header"
        GridBaseStyle7.StyleInfo.BaseStyle = "Header"
        GridBaseStyle7.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle7.StyleInfo.Enabled = True
        GridBaseStyle7.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridBaseStyle8.Name = "Standard"
        GridBaseStyle8.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle8.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle8.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        Me.gridActExp.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle5, GridBaseStyle6, GridBaseStyle7, GridBaseStyle8})
        Me.gridActExp.EnableEdit = False
        Me.gridActExp.ExtendedTextColumns = Nothing
        Me.gridActExp.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridActExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridActExp.Location = New System.Drawing.Point(16, 228)
        Me.gridActExp.Name = "gridActExp"
        Me.gridActExp.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridActExp.ResourceKeyForTooltip = Nothing
        Me.gridActExp.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayDotted_Border
        Me.gridActExp.ShowHandCursor = False
        Me.gridActExp.ShowPopUpForText = False
        Me.gridActExp.Size = New System.Drawing.Size(744, 138)
        Me.gridActExp.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridActExp.TabIndex = 24
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.gridActExp.TableStyle = GridStyleInfo2
        Me.gridActExp.ThemesEnabled = True
        '
        'gridDocs
        '
        Me.gridDocs.AllowDragSelectedCols = True
        Me.gridDocs.AllowResizeToFit = False
        Me.gridDocs.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.gridDocs.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridDocs.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        GridBaseStyle9.Name = "Column Header"
        GridBaseStyle9.StyleInfo.BaseStyle = "Header"
        GridBaseStyle9.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle9.StyleInfo.Enabled = False
        GridBaseStyle9.StyleInfo.Font.Bold = False
        GridBaseStyle9.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle10.Name = "Header"
        GridBaseStyle10.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle10.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle10.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle10.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle10.StyleInfo.CellType = "Header"
        GridBaseStyle10.StyleInfo.Font.Bold = True
        GridBaseStyle10.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle10.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle11.Name = "Row Header"
        GridBaseStyle11.StyleInfo.BaseStyle = "Header"
        GridBaseStyle11.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle11.StyleInfo.Enabled = True
        GridBaseStyle11.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridBaseStyle12.Name = "Standard"
        GridBaseStyle12.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle12.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle12.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        Me.gridDocs.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle9, GridBaseStyle10, GridBaseStyle11, GridBaseStyle12})
        Me.gridDocs.EnableEdit = False
        Me.gridDocs.ExtendedTextColumns = Nothing
        Me.gridDocs.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridDocs.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridDocs.Location = New System.Drawing.Point(16, 418)
        Me.gridDocs.Name = "gridDocs"
        Me.gridDocs.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridDocs.ResourceKeyForTooltip = Nothing
        Me.gridDocs.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayDotted_Border
        Me.gridDocs.ShowHandCursor = False
        Me.gridDocs.ShowPopUpForText = False
        Me.gridDocs.Size = New System.Drawing.Size(744, 150)
        Me.gridDocs.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridDocs.TabIndex = 26
        GridStyleInfo3.Font.Bold = False
        GridStyleInfo3.Font.Facename = "Tahoma"
        GridStyleInfo3.Font.Italic = False
        GridStyleInfo3.Font.Size = 8.0!
        GridStyleInfo3.Font.Strikeout = False
        GridStyleInfo3.Font.Underline = False
        Me.gridDocs.TableStyle = GridStyleInfo3
        Me.gridDocs.ThemesEnabled = True
        '
        'GridUsuarios
        '
        Me.GridUsuarios.AllowDragSelectedCols = True
        Me.GridUsuarios.AllowResizeToFit = False
        Me.GridUsuarios.AllowSelection = CType(207, Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.GridUsuarios.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridUsuarios.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        GridBaseStyle13.Name = "Column Header"
        GridBaseStyle13.StyleInfo.BaseStyle = "Header"
        GridBaseStyle13.StyleInfo.CellType = "ColumnHeaderCell"
        GridBaseStyle13.StyleInfo.Enabled = False
        GridBaseStyle13.StyleInfo.Font.Bold = False
        GridBaseStyle13.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
        GridBaseStyle14.Name = "Header"
        GridBaseStyle14.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle14.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle14.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle14.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.Solid)
        GridBaseStyle14.StyleInfo.CellType = "Header"
        GridBaseStyle14.StyleInfo.Font.Bold = True
        GridBaseStyle14.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
        GridBaseStyle14.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
        GridBaseStyle15.Name = "Row Header"
        GridBaseStyle15.StyleInfo.BaseStyle = "Header"
        GridBaseStyle15.StyleInfo.CellType = "RowHeaderCell"
        GridBaseStyle15.StyleInfo.Enabled = True
        GridBaseStyle15.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
        GridBaseStyle16.Name = "Standard"
        GridBaseStyle16.StyleInfo.CheckBoxOptions.CheckedValue = "True"
        GridBaseStyle16.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
        GridBaseStyle16.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
        Me.GridUsuarios.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle13, GridBaseStyle14, GridBaseStyle15, GridBaseStyle16})
        Me.GridUsuarios.EnableEdit = False
        Me.GridUsuarios.ExtendedTextColumns = Nothing
        Me.GridUsuarios.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridUsuarios.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridUsuarios.Location = New System.Drawing.Point(576, 16)
        Me.GridUsuarios.Name = "GridUsuarios"
        Me.GridUsuarios.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridUsuarios.ResourceKeyForTooltip = Nothing
        Me.GridUsuarios.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayDotted_Border
        Me.GridUsuarios.ShowHandCursor = False
        Me.GridUsuarios.ShowPopUpForText = False
        Me.GridUsuarios.Size = New System.Drawing.Size(184, 120)
        Me.GridUsuarios.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridUsuarios.TabIndex = 28
        GridStyleInfo4.Font.Bold = False
        GridStyleInfo4.Font.Facename = "Tahoma"
        GridStyleInfo4.Font.Italic = False
        GridStyleInfo4.Font.Size = 8.0!
        GridStyleInfo4.Font.Strikeout = False
        GridStyleInfo4.Font.Underline = False
        Me.GridUsuarios.TableStyle = GridStyleInfo4
        Me.GridUsuarios.ThemesEnabled = True
        '
        'labelAviso
        '
        Me.labelAviso.AllowChangeColor = False
        Me.labelAviso.BackColor = System.Drawing.SystemColors.Window
        Me.labelAviso.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAviso.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAviso.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelAviso.Location = New System.Drawing.Point(16, 92)
        Me.labelAviso.Multiline = True
        Me.labelAviso.Name = "labelAviso"
        Me.labelAviso.ReadOnly = True
        Me.labelAviso.ResourceKeyForTooltip = Nothing
        Me.labelAviso.Size = New System.Drawing.Size(344, 24)
        Me.labelAviso.TabIndex = 277
        Me.labelAviso.TabStop = False
        Me.labelAviso.Text = "Só os arquitectos propietarios poden descargar documentos"
        '
        'ComboBoxTipoPin
        '
        Me.ComboBoxTipoPin.AllowChangeColor = False
        Me.ComboBoxTipoPin.AutoComplete = True
        Me.ComboBoxTipoPin.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxTipoPin.DisplayMember = Nothing
        Me.ComboBoxTipoPin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTipoPin.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxTipoPin.ItemHeight = 13
        Me.ComboBoxTipoPin.Items.AddRange(New Object() {"Safenet", "Tortafen"})
        Me.ComboBoxTipoPin.Location = New System.Drawing.Point(122, 17)
        Me.ComboBoxTipoPin.Name = "ComboBoxTipoPin"
        Me.ComboBoxTipoPin.ResourceKeyForTooltip = Nothing
        Me.ComboBoxTipoPin.Size = New System.Drawing.Size(66, 21)
        Me.ComboBoxTipoPin.TabIndex = 284
        Me.ComboBoxTipoPin.ValueMember = Nothing
        '
        'LabelTipoPeticionToken
        '
        Me.LabelTipoPeticionToken.AllowChangeColor = False
        Me.LabelTipoPeticionToken.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTipoPeticionToken.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTipoPeticionToken.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelTipoPeticionToken.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelTipoPeticionToken.Location = New System.Drawing.Point(18, 20)
        Me.LabelTipoPeticionToken.Multiline = True
        Me.LabelTipoPeticionToken.Name = "LabelTipoPeticionToken"
        Me.LabelTipoPeticionToken.ReadOnly = True
        Me.LabelTipoPeticionToken.ResourceKeyForTooltip = Nothing
        Me.LabelTipoPeticionToken.Size = New System.Drawing.Size(111, 14)
        Me.LabelTipoPeticionToken.TabIndex = 283
        Me.LabelTipoPeticionToken.TabStop = False
        Me.LabelTipoPeticionToken.Text = "Tipo validación token"
        '
        'chkCopyCertToSystem
        '
        Me.chkCopyCertToSystem.AutoSize = True
        Me.chkCopyCertToSystem.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkCopyCertToSystem.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCopyCertToSystem.Location = New System.Drawing.Point(4, 46)
        Me.chkCopyCertToSystem.Name = "chkCopyCertToSystem"
        Me.chkCopyCertToSystem.ResourceKeyForTooltip = Nothing
        Me.chkCopyCertToSystem.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkCopyCertToSystem.Size = New System.Drawing.Size(367, 18)
        Me.chkCopyCertToSystem.TabIndex = 285
        Me.chkCopyCertToSystem.Text = "Mapear certificado token automáticamente al contenedor de Windows"
        Me.chkCopyCertToSystem.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.chkCopyCertToSystem.UseVisualStyleBackColor = True
        '
        'GroupBoxcertificados
        '
        Me.GroupBoxcertificados.AllowChangeColor = True
        Me.GroupBoxcertificados.Controls.Add(Me.LabelMb)
        Me.GroupBoxcertificados.Controls.Add(Me.ComboBoxMb)
        Me.GroupBoxcertificados.Controls.Add(Me.ComboBoxTipoPin)
        Me.GroupBoxcertificados.Controls.Add(Me.LabelMbdesde)
        Me.GroupBoxcertificados.Controls.Add(Me.chkCopyCertToSystem)
        Me.GroupBoxcertificados.Controls.Add(Me.LabelTipoPeticionToken)
        Me.GroupBoxcertificados.enabled = True
        Me.GroupBoxcertificados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxcertificados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxcertificados.Location = New System.Drawing.Point(16, 114)
        Me.GroupBoxcertificados.Name = "GroupBoxcertificados"
        Me.GroupBoxcertificados.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.GroupBoxcertificados.Size = New System.Drawing.Size(410, 70)
        Me.GroupBoxcertificados.TabIndex = 286
        Me.GroupBoxcertificados.TabStop = False
        Me.GroupBoxcertificados.text = "Certificados"
        Me.GroupBoxcertificados.text = "Certificados"
        Me.GroupBoxcertificados.UseLabelTitle = True
        '
        'LabelMb
        '
        Me.LabelMb.AllowChangeColor = False
        Me.LabelMb.BackColor = System.Drawing.SystemColors.Window
        Me.LabelMb.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMb.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMb.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMb.Location = New System.Drawing.Point(374, 20)
        Me.LabelMb.Multiline = True
        Me.LabelMb.Name = "LabelMb"
        Me.LabelMb.ReadOnly = True
        Me.LabelMb.ResourceKeyForTooltip = Nothing
        Me.LabelMb.Size = New System.Drawing.Size(18, 14)
        Me.LabelMb.TabIndex = 300
        Me.LabelMb.TabStop = False
        Me.LabelMb.Text = "Mb."
        '
        'ComboBoxMb
        '
        Me.ComboBoxMb.AllowChangeColor = False
        Me.ComboBoxMb.AutoComplete = True
        Me.ComboBoxMb.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxMb.DisplayMember = Nothing
        Me.ComboBoxMb.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMb.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxMb.ItemHeight = 13
        Me.ComboBoxMb.Items.AddRange(New Object() {"0", "0,5", "1", "1,5", "2", "2,5", "3", "4", "5", "6", "7", "8", "9", "10", "12", "14", "16", "18", "20"})
        Me.ComboBoxMb.Location = New System.Drawing.Point(328, 17)
        Me.ComboBoxMb.Name = "ComboBoxMb"
        Me.ComboBoxMb.ResourceKeyForTooltip = Nothing
        Me.ComboBoxMb.Size = New System.Drawing.Size(43, 21)
        Me.ComboBoxMb.TabIndex = 299
        Me.ComboBoxMb.ValueMember = Nothing
        '
        'LabelMbdesde
        '
        Me.LabelMbdesde.AllowChangeColor = False
        Me.LabelMbdesde.BackColor = System.Drawing.SystemColors.Window
        Me.LabelMbdesde.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMbdesde.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMbdesde.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelMbdesde.Location = New System.Drawing.Point(194, 20)
        Me.LabelMbdesde.Multiline = True
        Me.LabelMbdesde.Name = "LabelMbdesde"
        Me.LabelMbdesde.ReadOnly = True
        Me.LabelMbdesde.ResourceKeyForTooltip = Nothing
        Me.LabelMbdesde.Size = New System.Drawing.Size(138, 14)
        Me.LabelMbdesde.TabIndex = 286
        Me.LabelMbdesde.TabStop = False
        Me.LabelMbdesde.Text = "Usar MTOM transfer desde:"
        '
        'PanelRedondo3
        '
        Me.PanelRedondo3.AllowChangeColor = False
        Me.PanelRedondo3.BackColor = System.Drawing.Color.Transparent
        Me.PanelRedondo3.Controls.Add(Me.buttonGuardarUsuarios)
        Me.PanelRedondo3.Controls.Add(Me.buttonCancelarUsuarios)
        Me.PanelRedondo3.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelRedondo3.Location = New System.Drawing.Point(608, 144)
        Me.PanelRedondo3.Name = "PanelRedondo3"
        Me.PanelRedondo3.Size = New System.Drawing.Size(152, 40)
        Me.PanelRedondo3.TabIndex = 29
        '
        'buttonGuardarUsuarios
        '
        Me.buttonGuardarUsuarios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardarUsuarios.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardarUsuarios.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardarUsuarios.Name = "buttonGuardarUsuarios"
        Me.buttonGuardarUsuarios.ResourceKeyForBgImage = Nothing
        Me.buttonGuardarUsuarios.ResourceKeyForTooltip = Nothing
        Me.buttonGuardarUsuarios.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardarUsuarios.TabIndex = 19
        Me.buttonGuardarUsuarios.Text = "Guardar"
        '
        'buttonCancelarUsuarios
        '
        Me.buttonCancelarUsuarios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelarUsuarios.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelarUsuarios.Location = New System.Drawing.Point(80, 8)
        Me.buttonCancelarUsuarios.Name = "buttonCancelarUsuarios"
        Me.buttonCancelarUsuarios.ResourceKeyForBgImage = Nothing
        Me.buttonCancelarUsuarios.ResourceKeyForTooltip = Nothing
        Me.buttonCancelarUsuarios.Size = New System.Drawing.Size(64, 24)
        Me.buttonCancelarUsuarios.TabIndex = 20
        Me.buttonCancelarUsuarios.Text = "Cancelar"
        '
        'PanelRedondo2
        '
        Me.PanelRedondo2.AllowChangeColor = False
        Me.PanelRedondo2.BackColor = System.Drawing.Color.Transparent
        Me.PanelRedondo2.Controls.Add(Me.buttonDocsGuardar)
        Me.PanelRedondo2.Controls.Add(Me.buttonDocsCancel)
        Me.PanelRedondo2.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelRedondo2.Location = New System.Drawing.Point(600, 576)
        Me.PanelRedondo2.Name = "PanelRedondo2"
        Me.PanelRedondo2.Size = New System.Drawing.Size(152, 40)
        Me.PanelRedondo2.TabIndex = 27
        '
        'buttonDocsGuardar
        '
        Me.buttonDocsGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonDocsGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonDocsGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonDocsGuardar.Name = "buttonDocsGuardar"
        Me.buttonDocsGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonDocsGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonDocsGuardar.Size = New System.Drawing.Size(64, 24)
        Me.buttonDocsGuardar.TabIndex = 19
        Me.buttonDocsGuardar.Text = "Guardar"
        '
        'buttonDocsCancel
        '
        Me.buttonDocsCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonDocsCancel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonDocsCancel.Location = New System.Drawing.Point(80, 8)
        Me.buttonDocsCancel.Name = "buttonDocsCancel"
        Me.buttonDocsCancel.ResourceKeyForBgImage = Nothing
        Me.buttonDocsCancel.ResourceKeyForTooltip = Nothing
        Me.buttonDocsCancel.Size = New System.Drawing.Size(64, 24)
        Me.buttonDocsCancel.TabIndex = 20
        Me.buttonDocsCancel.Text = "Cancelar"
        '
        'PanelRedondo1
        '
        Me.PanelRedondo1.AllowChangeColor = False
        Me.PanelRedondo1.BackColor = System.Drawing.Color.Transparent
        Me.PanelRedondo1.Controls.Add(Me.buttonGuardarAct)
        Me.PanelRedondo1.Controls.Add(Me.buttonCancelarAct)
        Me.PanelRedondo1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelRedondo1.Location = New System.Drawing.Point(600, 372)
        Me.PanelRedondo1.Name = "PanelRedondo1"
        Me.PanelRedondo1.Size = New System.Drawing.Size(152, 40)
        Me.PanelRedondo1.TabIndex = 25
        '
        'buttonGuardarAct
        '
        Me.buttonGuardarAct.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardarAct.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardarAct.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardarAct.Name = "buttonGuardarAct"
        Me.buttonGuardarAct.ResourceKeyForBgImage = Nothing
        Me.buttonGuardarAct.ResourceKeyForTooltip = Nothing
        Me.buttonGuardarAct.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardarAct.TabIndex = 19
        Me.buttonGuardarAct.Text = "Guardar"
        '
        'buttonCancelarAct
        '
        Me.buttonCancelarAct.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelarAct.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelarAct.Location = New System.Drawing.Point(80, 8)
        Me.buttonCancelarAct.Name = "buttonCancelarAct"
        Me.buttonCancelarAct.ResourceKeyForBgImage = Nothing
        Me.buttonCancelarAct.ResourceKeyForTooltip = Nothing
        Me.buttonCancelarAct.Size = New System.Drawing.Size(64, 24)
        Me.buttonCancelarAct.TabIndex = 20
        Me.buttonCancelarAct.Text = "Cancelar"
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(432, 131)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(136, 40)
        Me.panelBotones.TabIndex = 23
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(56, 24)
        Me.buttonGuardar.TabIndex = 19
        Me.buttonGuardar.Text = "Guardar"
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(72, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(56, 24)
        Me.buttonCancelar.TabIndex = 20
        Me.buttonCancelar.Text = "Cancelar"
        '
        'txtpathDatos
        '
        Me.txtpathDatos.AllowChangeColor = False
        Me.txtpathDatos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.txtpathDatos.DecimalNumber = 0
        Me.txtpathDatos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.txtpathDatos.Location = New System.Drawing.Point(102, 197)
        Me.txtpathDatos.MaxLength = 255
        Me.txtpathDatos.Name = "txtpathDatos"
        Me.txtpathDatos.NumberOfDecimalDigits = 0
        Me.txtpathDatos.ResourceKeyForTooltip = Nothing
        Me.txtpathDatos.Size = New System.Drawing.Size(388, 24)
        Me.txtpathDatos.StoreDecimalNumber = False
        Me.txtpathDatos.TabIndex = 287
        '
        'labelRutaTorneRa
        '
        Me.labelRutaTorneRa.AllowChangeColor = False
        Me.labelRutaTorneRa.BackColor = System.Drawing.SystemColors.Window
        Me.labelRutaTorneRa.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelRutaTorneRa.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelRutaTorneRa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelRutaTorneRa.Location = New System.Drawing.Point(20, 198)
        Me.labelRutaTorneRa.Multiline = True
        Me.labelRutaTorneRa.Name = "labelRutaTorneRa"
        Me.labelRutaTorneRa.ReadOnly = True
        Me.labelRutaTorneRa.ResourceKeyForTooltip = Nothing
        Me.labelRutaTorneRa.Size = New System.Drawing.Size(76, 14)
        Me.labelRutaTorneRa.TabIndex = 288
        Me.labelRutaTorneRa.TabStop = False
        Me.labelRutaTorneRa.Text = "Ubicación Datos"
        '
        'buttonPath
        '
        Me.buttonPath.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonPath.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonPath.Location = New System.Drawing.Point(491, 198)
        Me.buttonPath.Name = "buttonPath"
        Me.buttonPath.ResourceKeyForBgImage = Nothing
        Me.buttonPath.ResourceKeyForTooltip = Nothing
        Me.buttonPath.Size = New System.Drawing.Size(24, 24)
        Me.buttonPath.TabIndex = 289
        Me.buttonPath.Text = "..."
        '
        'ButtonGuardarPath
        '
        Me.ButtonGuardarPath.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonGuardarPath.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonGuardarPath.Location = New System.Drawing.Point(516, 198)
        Me.ButtonGuardarPath.Name = "ButtonGuardarPath"
        Me.ButtonGuardarPath.ResourceKeyForBgImage = Nothing
        Me.ButtonGuardarPath.ResourceKeyForTooltip = Nothing
        Me.ButtonGuardarPath.Size = New System.Drawing.Size(52, 24)
        Me.ButtonGuardarPath.TabIndex = 290
        Me.ButtonGuardarPath.Text = "Guardar"
        '
        'FormArqAutorizados
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(808, 798)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButtonGuardarPath)
        Me.Controls.Add(Me.buttonPath)
        Me.Controls.Add(Me.labelRutaTorneRa)
        Me.Controls.Add(Me.txtpathDatos)
        Me.Controls.Add(Me.GroupBoxcertificados)
        Me.Controls.Add(Me.labelAviso)
        Me.Controls.Add(Me.PanelRedondo3)
        Me.Controls.Add(Me.PanelRedondo2)
        Me.Controls.Add(Me.PanelRedondo1)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GridUsuarios)
        Me.Controls.Add(Me.gridDocs)
        Me.Controls.Add(Me.gridActExp)
        Me.Controls.Add(Me.GridArqAutorizados)
        Me.Name = "FormArqAutorizados"
        Me.Text = "ArqAutorizados"
        Me.Controls.SetChildIndex(Me.GridArqAutorizados, 0)
        Me.Controls.SetChildIndex(Me.gridActExp, 0)
        Me.Controls.SetChildIndex(Me.gridDocs, 0)
        Me.Controls.SetChildIndex(Me.GridUsuarios, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.PanelRedondo1, 0)
        Me.Controls.SetChildIndex(Me.PanelRedondo2, 0)
        Me.Controls.SetChildIndex(Me.PanelRedondo3, 0)
        Me.Controls.SetChildIndex(Me.labelAviso, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxcertificados, 0)
        Me.Controls.SetChildIndex(Me.txtpathDatos, 0)
        Me.Controls.SetChildIndex(Me.labelRutaTorneRa, 0)
        Me.Controls.SetChildIndex(Me.buttonPath, 0)
        Me.Controls.SetChildIndex(Me.ButtonGuardarPath, 0)
        CType(Me.GridArqAutorizados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridActExp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridDocs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridUsuarios, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxcertificados.ResumeLayout(False)
        Me.GroupBoxcertificados.PerformLayout()
        Me.PanelRedondo3.ResumeLayout(False)
        Me.PanelRedondo2.ResumeLayout(False)
        Me.PanelRedondo1.ResumeLayout(False)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
