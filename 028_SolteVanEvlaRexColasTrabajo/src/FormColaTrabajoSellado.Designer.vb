<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormColaTrabajoSellado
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
    Private components As System.ComponentModel.IContainer

    'Required by the Windows Form Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Public WithEvents GridColaSellado As Gui.Forms.WinDataGrid
    Friend WithEvents comboEstadoDocumentoInsertar As Gui.Forms.WinComboBox
    Friend WithEvents labelEstadoDocumentoInsertar As Gui.Forms.WinLabel
    Friend WithEvents comboProcesos As Gui.Forms.WinComboBox
    Friend WithEvents labelProcesos As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents LabelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents WinDateTimePickerFechaEntradaII As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinDateTimePickerFechaEntradaI As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelEstadoDocumentoInsertarII As Gui.Forms.WinLabel
    Friend WithEvents comboEstadoDocumentoInsertarII As Gui.Forms.WinComboBox
    Public WithEvents TextoBoxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents Labelnumeroregistros As Gui.Forms.WinLabel
    Friend WithEvents WinLabelFechaEntrada As Gui.Forms.WinLabel
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.GridColaSellado = New Gui.Forms.WinDataGrid
        Me.comboProcesos = New Gui.Forms.WinComboBox
        Me.comboEstadoDocumentoInsertar = New Gui.Forms.WinComboBox
        Me.labelProcesos = New Gui.Forms.WinLabel
        Me.labelEstadoDocumentoInsertar = New Gui.Forms.WinLabel
        Me.LabelFechaFinal = New Gui.Forms.WinLabel
        Me.LabelFechaInicial = New Gui.Forms.WinLabel
        Me.WinDateTimePickerFechaEntradaII = New Gui.Forms.WinDateTimePicker
        Me.WinDateTimePickerFechaEntradaI = New Gui.Forms.WinDateTimePicker
        Me.labelEstadoDocumentoInsertarII = New Gui.Forms.WinLabel
        Me.comboEstadoDocumentoInsertarII = New Gui.Forms.WinComboBox
        Me.TextoBoxRegistros = New Gui.Forms.WinTextBox
        Me.Labelnumeroregistros = New Gui.Forms.WinLabel
        Me.WinLabelFechaEntrada = New Gui.Forms.WinLabel
        CType(Me.GridColaSellado, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridColaSellado
        '
        Me.GridColaSellado.AllowDragSelectedCols = True
        Me.GridColaSellado.AllowResizeToFit = False
        Me.GridColaSellado.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridColaSellado.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridColaSellado.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaSellado.EnableAddNew = False
        Me.GridColaSellado.EnableEdit = False
        Me.GridColaSellado.EnableRemove = False
        Me.GridColaSellado.ExtendedTextColumns = Nothing
        Me.GridColaSellado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridColaSellado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridColaSellado.Location = New System.Drawing.Point(8, 48)
        Me.GridColaSellado.Name = "GridColaSellado"
        Me.GridColaSellado.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridColaSellado.ResourceKeyForTooltip = Nothing
        Me.GridColaSellado.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridColaSellado.ShowHandCursor = False
        Me.GridColaSellado.ShowPopUpForText = False
        Me.GridColaSellado.Size = New System.Drawing.Size(776, 322)
        Me.GridColaSellado.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridColaSellado.TabIndex = 1
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridColaSellado.TableStyle = GridStyleInfo1
        Me.GridColaSellado.ThemesEnabled = True
        '
        'comboProcesos
        '
        Me.comboProcesos.AllowChangeColor = False
        Me.comboProcesos.AutoComplete = True
        Me.comboProcesos.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboProcesos.DisplayMember = Nothing
        Me.comboProcesos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboProcesos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboProcesos.Location = New System.Drawing.Point(896, 16)
        Me.comboProcesos.Name = "comboProcesos"
        Me.comboProcesos.ResourceKeyForTooltip = Nothing
        Me.comboProcesos.Size = New System.Drawing.Size(144, 24)
        Me.comboProcesos.TabIndex = 4
        Me.comboProcesos.ValueMember = Nothing
        Me.comboProcesos.Visible = False
        '
        'comboEstadoDocumentoInsertar
        '
        Me.comboEstadoDocumentoInsertar.AllowChangeColor = False
        Me.comboEstadoDocumentoInsertar.AutoComplete = True
        Me.comboEstadoDocumentoInsertar.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstadoDocumentoInsertar.DisplayMember = Nothing
        Me.comboEstadoDocumentoInsertar.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstadoDocumentoInsertar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEstadoDocumentoInsertar.Location = New System.Drawing.Point(896, 40)
        Me.comboEstadoDocumentoInsertar.Name = "comboEstadoDocumentoInsertar"
        Me.comboEstadoDocumentoInsertar.ResourceKeyForTooltip = Nothing
        Me.comboEstadoDocumentoInsertar.Size = New System.Drawing.Size(144, 24)
        Me.comboEstadoDocumentoInsertar.TabIndex = 5
        Me.comboEstadoDocumentoInsertar.ValueMember = Nothing
        Me.comboEstadoDocumentoInsertar.Visible = False
        '
        'labelProcesos
        '
        Me.labelProcesos.AllowChangeColor = False
        Me.labelProcesos.BackColor = System.Drawing.SystemColors.Window
        Me.labelProcesos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProcesos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProcesos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProcesos.Location = New System.Drawing.Point(792, 16)
        Me.labelProcesos.Multiline = True
        Me.labelProcesos.Name = "labelProcesos"
        Me.labelProcesos.ReadOnly = True
        Me.labelProcesos.ResourceKeyForTooltip = Nothing
        Me.labelProcesos.Size = New System.Drawing.Size(64, 24)
        Me.labelProcesos.TabIndex = 247
        Me.labelProcesos.TabStop = False
        Me.labelProcesos.Text = "Procesos"
        Me.labelProcesos.Visible = False
        '
        'labelEstadoDocumentoInsertar
        '
        Me.labelEstadoDocumentoInsertar.AllowChangeColor = False
        Me.labelEstadoDocumentoInsertar.BackColor = System.Drawing.SystemColors.Window
        Me.labelEstadoDocumentoInsertar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstadoDocumentoInsertar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstadoDocumentoInsertar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstadoDocumentoInsertar.Location = New System.Drawing.Point(792, 40)
        Me.labelEstadoDocumentoInsertar.Multiline = True
        Me.labelEstadoDocumentoInsertar.Name = "labelEstadoDocumentoInsertar"
        Me.labelEstadoDocumentoInsertar.ReadOnly = True
        Me.labelEstadoDocumentoInsertar.ResourceKeyForTooltip = Nothing
        Me.labelEstadoDocumentoInsertar.Size = New System.Drawing.Size(112, 24)
        Me.labelEstadoDocumentoInsertar.TabIndex = 248
        Me.labelEstadoDocumentoInsertar.TabStop = False
        Me.labelEstadoDocumentoInsertar.Text = "Estado a insertar:"
        Me.labelEstadoDocumentoInsertar.Visible = False
        '
        'LabelFechaFinal
        '
        Me.LabelFechaFinal.AllowChangeColor = False
        Me.LabelFechaFinal.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaFinal.Location = New System.Drawing.Point(384, 16)
        Me.LabelFechaFinal.Multiline = True
        Me.LabelFechaFinal.Name = "LabelFechaFinal"
        Me.LabelFechaFinal.ReadOnly = True
        Me.LabelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.LabelFechaFinal.Size = New System.Drawing.Size(56, 20)
        Me.LabelFechaFinal.TabIndex = 252
        Me.LabelFechaFinal.TabStop = False
        Me.LabelFechaFinal.Text = "D. Final"
        Me.LabelFechaFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelFechaInicial
        '
        Me.LabelFechaInicial.AllowChangeColor = False
        Me.LabelFechaInicial.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFechaInicial.Location = New System.Drawing.Point(200, 16)
        Me.LabelFechaInicial.Multiline = True
        Me.LabelFechaInicial.Name = "LabelFechaInicial"
        Me.LabelFechaInicial.ReadOnly = True
        Me.LabelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.LabelFechaInicial.Size = New System.Drawing.Size(64, 20)
        Me.LabelFechaInicial.TabIndex = 251
        Me.LabelFechaInicial.TabStop = False
        Me.LabelFechaInicial.Text = "D. Inicial"
        Me.LabelFechaInicial.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinDateTimePickerFechaEntradaII
        '
        Me.WinDateTimePickerFechaEntradaII.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaII.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaII.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaII.Location = New System.Drawing.Point(440, 16)
        Me.WinDateTimePickerFechaEntradaII.Name = "WinDateTimePickerFechaEntradaII"
        Me.WinDateTimePickerFechaEntradaII.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaII.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaII.TabIndex = 250
        '
        'WinDateTimePickerFechaEntradaI
        '
        Me.WinDateTimePickerFechaEntradaI.AllowChangeColor = False
        Me.WinDateTimePickerFechaEntradaI.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerFechaEntradaI.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerFechaEntradaI.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerFechaEntradaI.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerFechaEntradaI.Location = New System.Drawing.Point(264, 16)
        Me.WinDateTimePickerFechaEntradaI.Name = "WinDateTimePickerFechaEntradaI"
        Me.WinDateTimePickerFechaEntradaI.ShowCheckBox = True
        Me.WinDateTimePickerFechaEntradaI.Size = New System.Drawing.Size(112, 24)
        Me.WinDateTimePickerFechaEntradaI.TabIndex = 249
        '
        'labelEstadoDocumentoInsertarII
        '
        Me.labelEstadoDocumentoInsertarII.AllowChangeColor = False
        Me.labelEstadoDocumentoInsertarII.BackColor = System.Drawing.SystemColors.Window
        Me.labelEstadoDocumentoInsertarII.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstadoDocumentoInsertarII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstadoDocumentoInsertarII.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstadoDocumentoInsertarII.Location = New System.Drawing.Point(792, 64)
        Me.labelEstadoDocumentoInsertarII.Multiline = True
        Me.labelEstadoDocumentoInsertarII.Name = "labelEstadoDocumentoInsertarII"
        Me.labelEstadoDocumentoInsertarII.ReadOnly = True
        Me.labelEstadoDocumentoInsertarII.ResourceKeyForTooltip = Nothing
        Me.labelEstadoDocumentoInsertarII.Size = New System.Drawing.Size(112, 24)
        Me.labelEstadoDocumentoInsertarII.TabIndex = 254
        Me.labelEstadoDocumentoInsertarII.TabStop = False
        Me.labelEstadoDocumentoInsertarII.Text = "Estado a insertar:"
        Me.labelEstadoDocumentoInsertarII.Visible = False
        '
        'comboEstadoDocumentoInsertarII
        '
        Me.comboEstadoDocumentoInsertarII.AllowChangeColor = False
        Me.comboEstadoDocumentoInsertarII.AutoComplete = True
        Me.comboEstadoDocumentoInsertarII.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstadoDocumentoInsertarII.DisplayMember = Nothing
        Me.comboEstadoDocumentoInsertarII.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstadoDocumentoInsertarII.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEstadoDocumentoInsertarII.Location = New System.Drawing.Point(896, 64)
        Me.comboEstadoDocumentoInsertarII.Name = "comboEstadoDocumentoInsertarII"
        Me.comboEstadoDocumentoInsertarII.ResourceKeyForTooltip = Nothing
        Me.comboEstadoDocumentoInsertarII.Size = New System.Drawing.Size(144, 24)
        Me.comboEstadoDocumentoInsertarII.TabIndex = 253
        Me.comboEstadoDocumentoInsertarII.ValueMember = Nothing
        Me.comboEstadoDocumentoInsertarII.Visible = False
        '
        'TextoBoxRegistros
        '
        Me.TextoBoxRegistros.AllowChangeColor = False
        Me.TextoBoxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextoBoxRegistros.DecimalNumber = CType(0, Double)
        Me.TextoBoxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxRegistros.Location = New System.Drawing.Point(728, 16)
        Me.TextoBoxRegistros.MaxLength = 250
        Me.TextoBoxRegistros.Name = "TextoBoxRegistros"
        Me.TextoBoxRegistros.NumberOfDecimalDigits = 2
        Me.TextoBoxRegistros.ResourceKeyForTooltip = Nothing
        Me.TextoBoxRegistros.Size = New System.Drawing.Size(56, 24)
        Me.TextoBoxRegistros.StoreDecimalNumber = False
        Me.TextoBoxRegistros.TabIndex = 256
        '
        'Labelnumeroregistros
        '
        Me.Labelnumeroregistros.AllowChangeColor = False
        Me.Labelnumeroregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelnumeroregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelnumeroregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelnumeroregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelnumeroregistros.Location = New System.Drawing.Point(584, 16)
        Me.Labelnumeroregistros.Multiline = True
        Me.Labelnumeroregistros.Name = "Labelnumeroregistros"
        Me.Labelnumeroregistros.ReadOnly = True
        Me.Labelnumeroregistros.ResourceKeyForTooltip = Nothing
        Me.Labelnumeroregistros.Size = New System.Drawing.Size(144, 20)
        Me.Labelnumeroregistros.TabIndex = 255
        Me.Labelnumeroregistros.TabStop = False
        Me.Labelnumeroregistros.Text = "Registros encontrados:"
        Me.Labelnumeroregistros.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'WinLabelFechaEntrada
        '
        Me.WinLabelFechaEntrada.AllowChangeColor = False
        Me.WinLabelFechaEntrada.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelFechaEntrada.Location = New System.Drawing.Point(8, 16)
        Me.WinLabelFechaEntrada.Multiline = True
        Me.WinLabelFechaEntrada.Name = "WinLabelFechaEntrada"
        Me.WinLabelFechaEntrada.ReadOnly = True
        Me.WinLabelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.WinLabelFechaEntrada.Size = New System.Drawing.Size(192, 20)
        Me.WinLabelFechaEntrada.TabIndex = 284
        Me.WinLabelFechaEntrada.TabStop = False
        Me.WinLabelFechaEntrada.Text = "Documentos con Entrada entre"
        '
        'FormColaTrabajoSellado
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1080, 414)
        Me.ControlBox = False
        Me.Controls.Add(Me.comboEstadoDocumentoInsertar)
        Me.Controls.Add(Me.comboEstadoDocumentoInsertarII)
        Me.Controls.Add(Me.WinLabelFechaEntrada)
        Me.Controls.Add(Me.TextoBoxRegistros)
        Me.Controls.Add(Me.Labelnumeroregistros)
        Me.Controls.Add(Me.labelEstadoDocumentoInsertarII)
        Me.Controls.Add(Me.LabelFechaFinal)
        Me.Controls.Add(Me.LabelFechaInicial)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaII)
        Me.Controls.Add(Me.WinDateTimePickerFechaEntradaI)
        Me.Controls.Add(Me.labelEstadoDocumentoInsertar)
        Me.Controls.Add(Me.labelProcesos)
        Me.Controls.Add(Me.comboProcesos)
        Me.Controls.Add(Me.GridColaSellado)
        Me.Name = "FormColaTrabajoSellado"
        Me.Text = "Cola Sellado"
        Me.Controls.SetChildIndex(Me.GridColaSellado, 0)
        Me.Controls.SetChildIndex(Me.comboProcesos, 0)
        Me.Controls.SetChildIndex(Me.labelProcesos, 0)
        Me.Controls.SetChildIndex(Me.labelEstadoDocumentoInsertar, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaI, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerFechaEntradaII, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.LabelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.labelEstadoDocumentoInsertarII, 0)
        Me.Controls.SetChildIndex(Me.Labelnumeroregistros, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxRegistros, 0)
        Me.Controls.SetChildIndex(Me.WinLabelFechaEntrada, 0)
        Me.Controls.SetChildIndex(Me.comboEstadoDocumentoInsertarII, 0)
        Me.Controls.SetChildIndex(Me.comboEstadoDocumentoInsertar, 0)
        CType(Me.GridColaSellado, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
