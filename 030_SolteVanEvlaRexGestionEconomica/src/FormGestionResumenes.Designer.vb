Partial Class FormGestionResumenes

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido para el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GridResumenes As Gui.Forms.WinDataGrid
    Friend WithEvents dtFechaFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents dtFechaInicial As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents textboxNumLiquidacion As Gui.Forms.WinTextBox
    Friend WithEvents checkboxFechas As Gui.Forms.WinCheckBox
    Friend WithEvents comboEstatus As Gui.Forms.WinComboBox
    Friend WithEvents textboxColegiado As Gui.Forms.WinTextBox
    Friend WithEvents labelEstatus As Gui.Forms.WinLabel
    Friend WithEvents LabelLiquidacionNum As Gui.Forms.WinLabel
    Friend WithEvents radioCobrar As Gui.Forms.WinRadioButton
    Friend WithEvents radioTransferir As Gui.Forms.WinRadioButton
    Friend WithEvents PrintPreviewDialogResumenes As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents CheckBoxDomiciliado As Gui.Forms.WinCheckBox
    Friend WithEvents CheckBoxNumFactura As Gui.Forms.WinCheckBox


    'Requerido para el Diseñador de Windows Forms
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim WinDataGridGridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormGestionResumenes))
        Me.GridResumenes = New Gui.Forms.WinDataGrid
        Me.checkboxFechas = New Gui.Forms.WinCheckBox
        Me.labelEstatus = New Gui.Forms.WinLabel
        Me.comboEstatus = New Gui.Forms.WinComboBox
        Me.LabelLiquidacionNum = New Gui.Forms.WinLabel
        Me.textboxNumLiquidacion = New Gui.Forms.WinTextBox
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.textboxColegiado = New Gui.Forms.WinTextBox
        Me.dtFechaFinal = New Gui.Forms.WinDateTimePicker
        Me.labelFechaFinal = New Gui.Forms.WinLabel
        Me.dtFechaInicial = New Gui.Forms.WinDateTimePicker
        Me.labelFechaInicial = New Gui.Forms.WinLabel
        Me.radioCobrar = New Gui.Forms.WinRadioButton
        Me.radioTransferir = New Gui.Forms.WinRadioButton
        Me.PrintPreviewDialogResumenes = New System.Windows.Forms.PrintPreviewDialog
        Me.CheckBoxDomiciliado = New Gui.Forms.WinCheckBox
        Me.CheckBoxNumFactura = New Gui.Forms.WinCheckBox
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GridResumenes
        '
        Me.GridResumenes.AllowDragSelectedCols = True
        Me.GridResumenes.AllowResizeToFit = False
        Me.GridResumenes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridResumenes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridResumenes.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridResumenes.ExtendedTextColumns = Nothing
        Me.GridResumenes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridResumenes.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GridResumenes.Location = New System.Drawing.Point(16, 144)
        Me.GridResumenes.Name = "GridResumenes"
        Me.GridResumenes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.GridResumenes.ResourceKeyForTooltip = Nothing
        Me.GridResumenes.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridResumenes.ShowHandCursor = False
        Me.GridResumenes.ShowPopUpForText = False
        Me.GridResumenes.Size = New System.Drawing.Size(728, 400)
        Me.GridResumenes.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridResumenes.TabIndex = 8
        WinDataGridGridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        WinDataGridGridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        WinDataGridGridStyleInfo1.Font.Bold = False
        WinDataGridGridStyleInfo1.Font.Facename = "Tahoma"
        WinDataGridGridStyleInfo1.Font.Italic = False
        WinDataGridGridStyleInfo1.Font.Size = 8.0!
        WinDataGridGridStyleInfo1.Font.Strikeout = False
        WinDataGridGridStyleInfo1.Font.Underline = False
        Me.GridResumenes.TableStyle = WinDataGridGridStyleInfo1
        Me.GridResumenes.ThemesEnabled = True
        '
        'checkboxFechas
        '
        Me.checkboxFechas.Checked = True
        Me.checkboxFechas.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkboxFechas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxFechas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkboxFechas.Location = New System.Drawing.Point(248, 88)
        Me.checkboxFechas.Name = "checkboxFechas"
        Me.checkboxFechas.ResourceKeyForTooltip = Nothing
        Me.checkboxFechas.Size = New System.Drawing.Size(192, 32)
        Me.checkboxFechas.TabIndex = 7
        Me.checkboxFechas.Text = "Incluír Fechas en el filtro"
        '
        'labelEstatus
        '
        Me.labelEstatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEstatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstatus.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEstatus.Location = New System.Drawing.Point(16, 64)
        Me.labelEstatus.Multiline = True
        Me.labelEstatus.Name = "labelEstatus"
        Me.labelEstatus.ReadOnly = True
        Me.labelEstatus.ResourceKeyForTooltip = Nothing
        Me.labelEstatus.Size = New System.Drawing.Size(88, 24)
        Me.labelEstatus.TabIndex = 263
        Me.labelEstatus.TabStop = False
        Me.labelEstatus.Text = "Estatus:"
        '
        'comboEstatus
        '
        Me.comboEstatus.AutoComplete = True
        Me.comboEstatus.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.comboEstatus.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstatus.DisplayMember = Nothing
        Me.comboEstatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstatus.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEstatus.Location = New System.Drawing.Point(136, 64)
        Me.comboEstatus.Name = "comboEstatus"
        Me.comboEstatus.ResourceKeyForTooltip = Nothing
        Me.comboEstatus.Size = New System.Drawing.Size(104, 24)
        Me.comboEstatus.TabIndex = 2
        Me.comboEstatus.ValueMember = Nothing
        '
        'LabelLiquidacionNum
        '
        Me.LabelLiquidacionNum.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelLiquidacionNum.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelLiquidacionNum.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelLiquidacionNum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelLiquidacionNum.Location = New System.Drawing.Point(16, 16)
        Me.LabelLiquidacionNum.Multiline = True
        Me.LabelLiquidacionNum.Name = "LabelLiquidacionNum"
        Me.LabelLiquidacionNum.ReadOnly = True
        Me.LabelLiquidacionNum.ResourceKeyForTooltip = Nothing
        Me.LabelLiquidacionNum.Size = New System.Drawing.Size(112, 24)
        Me.LabelLiquidacionNum.TabIndex = 261
        Me.LabelLiquidacionNum.TabStop = False
        Me.LabelLiquidacionNum.Text = "Liquidacion Num.:"
        '
        'textboxNumLiquidacion
        '
        Me.textboxNumLiquidacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxNumLiquidacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumLiquidacion.DecimalNumber = 0.0R
        Me.textboxNumLiquidacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumLiquidacion.Location = New System.Drawing.Point(136, 16)
        Me.textboxNumLiquidacion.Name = "textboxNumLiquidacion"
        Me.textboxNumLiquidacion.NumberOfDecimalDigits = 2
        Me.textboxNumLiquidacion.ResourceKeyForTooltip = Nothing
        Me.textboxNumLiquidacion.Size = New System.Drawing.Size(104, 24)
        Me.textboxNumLiquidacion.StoreDecimalNumber = False
        Me.textboxNumLiquidacion.TabIndex = 0
        Me.textboxNumLiquidacion.Text = ""
        '
        'labelEntidad
        '
        Me.labelEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEntidad.Location = New System.Drawing.Point(16, 40)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(80, 24)
        Me.labelEntidad.TabIndex = 259
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "Colegiado:"
        '
        'textboxColegiado
        '
        Me.textboxColegiado.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxColegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxColegiado.DecimalNumber = 0.0R
        Me.textboxColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegiado.Location = New System.Drawing.Point(136, 40)
        Me.textboxColegiado.Name = "textboxColegiado"
        Me.textboxColegiado.NumberOfDecimalDigits = 2
        Me.textboxColegiado.ResourceKeyForTooltip = Nothing
        Me.textboxColegiado.Size = New System.Drawing.Size(104, 24)
        Me.textboxColegiado.StoreDecimalNumber = False
        Me.textboxColegiado.TabIndex = 1
        Me.textboxColegiado.Text = ""
        '
        'dtFechaFinal
        '
        Me.dtFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaFinal.Location = New System.Drawing.Point(136, 112)
        Me.dtFechaFinal.Name = "dtFechaFinal"
        Me.dtFechaFinal.Size = New System.Drawing.Size(104, 24)
        Me.dtFechaFinal.TabIndex = 6
        Me.dtFechaFinal.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelFechaFinal
        '
        Me.labelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaFinal.Location = New System.Drawing.Point(16, 112)
        Me.labelFechaFinal.Multiline = True
        Me.labelFechaFinal.Name = "labelFechaFinal"
        Me.labelFechaFinal.ReadOnly = True
        Me.labelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.labelFechaFinal.Size = New System.Drawing.Size(80, 24)
        Me.labelFechaFinal.TabIndex = 256
        Me.labelFechaFinal.TabStop = False
        Me.labelFechaFinal.Text = "Fecha Final:"
        '
        'dtFechaInicial
        '
        Me.dtFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaInicial.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaInicial.Location = New System.Drawing.Point(136, 88)
        Me.dtFechaInicial.Name = "dtFechaInicial"
        Me.dtFechaInicial.Size = New System.Drawing.Size(104, 24)
        Me.dtFechaInicial.TabIndex = 5
        Me.dtFechaInicial.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelFechaInicial
        '
        Me.labelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaInicial.Location = New System.Drawing.Point(16, 88)
        Me.labelFechaInicial.Multiline = True
        Me.labelFechaInicial.Name = "labelFechaInicial"
        Me.labelFechaInicial.ReadOnly = True
        Me.labelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicial.Size = New System.Drawing.Size(88, 24)
        Me.labelFechaInicial.TabIndex = 254
        Me.labelFechaInicial.TabStop = False
        Me.labelFechaInicial.Text = "Fecha Inicial:"
        '
        'radioCobrar
        '
        Me.radioCobrar.Checked = True
        Me.radioCobrar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioCobrar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioCobrar.Location = New System.Drawing.Point(248, 64)
        Me.radioCobrar.Name = "radioCobrar"
        Me.radioCobrar.ResourceKeyForTooltip = Nothing
        Me.radioCobrar.Size = New System.Drawing.Size(72, 16)
        Me.radioCobrar.TabIndex = 3
        Me.radioCobrar.TabStop = True
        Me.radioCobrar.Text = "A cobrar"
        Me.radioCobrar.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.radioCobrar.Visible = False
        '
        'radioTransferir
        '
        Me.radioTransferir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioTransferir.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.radioTransferir.Location = New System.Drawing.Point(328, 64)
        Me.radioTransferir.Name = "radioTransferir"
        Me.radioTransferir.ResourceKeyForTooltip = Nothing
        Me.radioTransferir.Size = New System.Drawing.Size(88, 16)
        Me.radioTransferir.TabIndex = 4
        Me.radioTransferir.Text = "A pagar"
        Me.radioTransferir.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.radioTransferir.Visible = False
        '
        'PrintPreviewDialogResumenes
        '
        Me.PrintPreviewDialogResumenes.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogResumenes.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogResumenes.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogResumenes.Enabled = True
        ' The form's .resx is not among the sources: without it the dialog keeps the default icon.
        Try
            Me.PrintPreviewDialogResumenes.Icon = CType(resources.GetObject("PrintPreviewDialogResumenes.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.PrintPreviewDialogResumenes.Location = New System.Drawing.Point(110, 60)
        Me.PrintPreviewDialogResumenes.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialogResumenes.Name = "PrintPreviewDialogResumenes"
        Me.PrintPreviewDialogResumenes.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialogResumenes.Visible = False
        '
        'CheckBoxDomiciliado
        '
        Me.CheckBoxDomiciliado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxDomiciliado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxDomiciliado.Location = New System.Drawing.Point(432, 64)
        Me.CheckBoxDomiciliado.Name = "CheckBoxDomiciliado"
        Me.CheckBoxDomiciliado.ResourceKeyForTooltip = Nothing
        Me.CheckBoxDomiciliado.Size = New System.Drawing.Size(112, 16)
        Me.CheckBoxDomiciliado.TabIndex = 264
        Me.CheckBoxDomiciliado.Text = "Domiciliados"
        '
        'CheckBoxNumFactura
        '
        Me.CheckBoxNumFactura.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxNumFactura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxNumFactura.Location = New System.Drawing.Point(248, 16)
        Me.CheckBoxNumFactura.Name = "CheckBoxNumFactura"
        Me.CheckBoxNumFactura.ResourceKeyForTooltip = Nothing
        Me.CheckBoxNumFactura.Size = New System.Drawing.Size(192, 16)
        Me.CheckBoxNumFactura.TabIndex = 265
        Me.CheckBoxNumFactura.Text = "Buscar por número de factura"
        Me.CheckBoxNumFactura.Visible = False
        '
        'FormGestionResumenes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(872, 574)
        Me.Controls.Add(Me.CheckBoxNumFactura)
        Me.Controls.Add(Me.CheckBoxDomiciliado)
        Me.Controls.Add(Me.GridResumenes)
        Me.Controls.Add(Me.radioTransferir)
        Me.Controls.Add(Me.textboxNumLiquidacion)
        Me.Controls.Add(Me.labelEntidad)
        Me.Controls.Add(Me.textboxColegiado)
        Me.Controls.Add(Me.labelEstatus)
        Me.Controls.Add(Me.dtFechaInicial)
        Me.Controls.Add(Me.comboEstatus)
        Me.Controls.Add(Me.labelFechaInicial)
        Me.Controls.Add(Me.LabelLiquidacionNum)
        Me.Controls.Add(Me.radioCobrar)
        Me.Controls.Add(Me.labelFechaFinal)
        Me.Controls.Add(Me.checkboxFechas)
        Me.Controls.Add(Me.dtFechaFinal)
        Me.Name = "FormGestionResumenes"
        Me.Text = "Gestión Liquidación"
        Me.Controls.SetChildIndex(Me.dtFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.checkboxFechas, 0)
        Me.Controls.SetChildIndex(Me.labelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.radioCobrar, 0)
        Me.Controls.SetChildIndex(Me.LabelLiquidacionNum, 0)
        Me.Controls.SetChildIndex(Me.labelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.comboEstatus, 0)
        Me.Controls.SetChildIndex(Me.dtFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.labelEstatus, 0)
        Me.Controls.SetChildIndex(Me.textboxColegiado, 0)
        Me.Controls.SetChildIndex(Me.labelEntidad, 0)
        Me.Controls.SetChildIndex(Me.textboxNumLiquidacion, 0)
        Me.Controls.SetChildIndex(Me.radioTransferir, 0)
        Me.Controls.SetChildIndex(Me.GridResumenes, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxDomiciliado, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxNumFactura, 0)
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
