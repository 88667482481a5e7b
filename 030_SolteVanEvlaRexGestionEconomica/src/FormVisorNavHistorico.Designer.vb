Partial Class FormVisorNavHistorico

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

#Region " WinControls "
    Friend WithEvents WinWebBrowser As Gui.Forms.WinWebBrowser
    Friend WithEvents gridHistorico As Gui.Forms.WinDataGrid
    Friend WithEvents textboxNumLiquidacion As Gui.Forms.WinTextBox
    Friend WithEvents labelEntidad As Gui.Forms.WinLabel
    Friend WithEvents textboxColegiado As Gui.Forms.WinTextBox
    Friend WithEvents dtFechaInicial As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents LabelLiquidacionNum As Gui.Forms.WinLabel
    Friend WithEvents labelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents dtFechaFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelregistros As Gui.Forms.WinLabel
    Friend WithEvents textboxregistros As Gui.Forms.WinTextBox
    Friend WithEvents combotipo As Gui.Forms.WinComboBox
    Friend WithEvents labeltipo As Gui.Forms.WinLabel
    Friend WithEvents textboxExpediente As Gui.Forms.WinTextBox
    Friend WithEvents textboxDocumento As Gui.Forms.WinTextBox
    Friend WithEvents labelExp As Gui.Forms.WinLabel
#End Region

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.gridHistorico = New Gui.Forms.WinDataGrid
        Me.textboxNumLiquidacion = New Gui.Forms.WinTextBox
        Me.labelEntidad = New Gui.Forms.WinLabel
        Me.textboxColegiado = New Gui.Forms.WinTextBox
        Me.dtFechaInicial = New Gui.Forms.WinDateTimePicker
        Me.labelFechaInicial = New Gui.Forms.WinLabel
        Me.LabelLiquidacionNum = New Gui.Forms.WinLabel
        Me.labelFechaFinal = New Gui.Forms.WinLabel
        Me.dtFechaFinal = New Gui.Forms.WinDateTimePicker
        Me.labelregistros = New Gui.Forms.WinLabel
        Me.textboxregistros = New Gui.Forms.WinTextBox
        Me.combotipo = New Gui.Forms.WinComboBox
        Me.labeltipo = New Gui.Forms.WinLabel
        Me.textboxExpediente = New Gui.Forms.WinTextBox
        Me.textboxDocumento = New Gui.Forms.WinTextBox
        Me.labelExp = New Gui.Forms.WinLabel
        CType(Me.gridHistorico, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridHistorico
        '
        Me.gridHistorico.AllowDragSelectedCols = True
        Me.gridHistorico.AllowResizeToFit = False
        Me.gridHistorico.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.gridHistorico.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.gridHistorico.BackColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorico.ExtendedTextColumns = Nothing
        Me.gridHistorico.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.gridHistorico.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridHistorico.Location = New System.Drawing.Point(16, 136)
        Me.gridHistorico.Name = "gridHistorico"
        Me.gridHistorico.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(244, Byte), Integer), CType(CType(245, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.gridHistorico.ResourceKeyForTooltip = Nothing
        Me.gridHistorico.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.gridHistorico.ShowHandCursor = False
        Me.gridHistorico.ShowPopUpForText = False
        Me.gridHistorico.Size = New System.Drawing.Size(680, 456)
        Me.gridHistorico.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.gridHistorico.TabIndex = 285
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.gridHistorico.TableStyle = GridStyleInfo1
        Me.gridHistorico.ThemesEnabled = True
        '
        'textboxNumLiquidacion
        '
        Me.textboxNumLiquidacion.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxNumLiquidacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumLiquidacion.DecimalNumber = 0
        Me.textboxNumLiquidacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumLiquidacion.Location = New System.Drawing.Point(104, 32)
        Me.textboxNumLiquidacion.Name = "textboxNumLiquidacion"
        Me.textboxNumLiquidacion.NumberOfDecimalDigits = 2
        Me.textboxNumLiquidacion.ResourceKeyForTooltip = Nothing
        Me.textboxNumLiquidacion.Size = New System.Drawing.Size(112, 24)
        Me.textboxNumLiquidacion.StoreDecimalNumber = False
        Me.textboxNumLiquidacion.TabIndex = 290
        Me.textboxNumLiquidacion.Text = ""
        '
        'labelEntidad
        '
        Me.labelEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelEntidad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEntidad.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEntidad.Location = New System.Drawing.Point(32, 56)
        Me.labelEntidad.Multiline = True
        Me.labelEntidad.Name = "labelEntidad"
        Me.labelEntidad.ReadOnly = True
        Me.labelEntidad.ResourceKeyForTooltip = Nothing
        Me.labelEntidad.Size = New System.Drawing.Size(64, 24)
        Me.labelEntidad.TabIndex = 296
        Me.labelEntidad.TabStop = False
        Me.labelEntidad.Text = "Colegiado"
        '
        'textboxColegiado
        '
        Me.textboxColegiado.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxColegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxColegiado.DecimalNumber = 0
        Me.textboxColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegiado.Location = New System.Drawing.Point(104, 56)
        Me.textboxColegiado.Name = "textboxColegiado"
        Me.textboxColegiado.NumberOfDecimalDigits = 2
        Me.textboxColegiado.ResourceKeyForTooltip = Nothing
        Me.textboxColegiado.Size = New System.Drawing.Size(112, 24)
        Me.textboxColegiado.StoreDecimalNumber = False
        Me.textboxColegiado.TabIndex = 291
        Me.textboxColegiado.Text = ""
        '
        'dtFechaInicial
        '
        Me.dtFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaInicial.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaInicial.Location = New System.Drawing.Point(104, 80)
        Me.dtFechaInicial.Name = "dtFechaInicial"
        Me.dtFechaInicial.ShowCheckBox = True
        Me.dtFechaInicial.Size = New System.Drawing.Size(112, 24)
        Me.dtFechaInicial.TabIndex = 292
        Me.dtFechaInicial.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelFechaInicial
        '
        Me.labelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaInicial.Location = New System.Drawing.Point(40, 80)
        Me.labelFechaInicial.Multiline = True
        Me.labelFechaInicial.Name = "labelFechaInicial"
        Me.labelFechaInicial.ReadOnly = True
        Me.labelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicial.Size = New System.Drawing.Size(64, 24)
        Me.labelFechaInicial.TabIndex = 294
        Me.labelFechaInicial.TabStop = False
        Me.labelFechaInicial.Text = "F. Inicial:"
        '
        'LabelLiquidacionNum
        '
        Me.LabelLiquidacionNum.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelLiquidacionNum.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelLiquidacionNum.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelLiquidacionNum.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelLiquidacionNum.Location = New System.Drawing.Point(16, 32)
        Me.LabelLiquidacionNum.Multiline = True
        Me.LabelLiquidacionNum.Name = "LabelLiquidacionNum"
        Me.LabelLiquidacionNum.ReadOnly = True
        Me.LabelLiquidacionNum.ResourceKeyForTooltip = Nothing
        Me.LabelLiquidacionNum.Size = New System.Drawing.Size(88, 24)
        Me.LabelLiquidacionNum.TabIndex = 297
        Me.LabelLiquidacionNum.TabStop = False
        Me.LabelLiquidacionNum.Text = "Doc. Navision"
        '
        'labelFechaFinal
        '
        Me.labelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaFinal.Location = New System.Drawing.Point(40, 104)
        Me.labelFechaFinal.Multiline = True
        Me.labelFechaFinal.Name = "labelFechaFinal"
        Me.labelFechaFinal.ReadOnly = True
        Me.labelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.labelFechaFinal.Size = New System.Drawing.Size(64, 24)
        Me.labelFechaFinal.TabIndex = 295
        Me.labelFechaFinal.TabStop = False
        Me.labelFechaFinal.Text = "F. Final:"
        '
        'dtFechaFinal
        '
        Me.dtFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaFinal.Location = New System.Drawing.Point(104, 104)
        Me.dtFechaFinal.Name = "dtFechaFinal"
        Me.dtFechaFinal.ShowCheckBox = True
        Me.dtFechaFinal.Size = New System.Drawing.Size(112, 24)
        Me.dtFechaFinal.TabIndex = 293
        Me.dtFechaFinal.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelregistros
        '
        Me.labelregistros.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelregistros.Location = New System.Drawing.Point(496, 104)
        Me.labelregistros.Multiline = True
        Me.labelregistros.Name = "labelregistros"
        Me.labelregistros.ReadOnly = True
        Me.labelregistros.ResourceKeyForTooltip = Nothing
        Me.labelregistros.Size = New System.Drawing.Size(144, 24)
        Me.labelregistros.TabIndex = 299
        Me.labelregistros.TabStop = False
        Me.labelregistros.Text = "Registros encontrados"
        '
        'textboxregistros
        '
        Me.textboxregistros.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxregistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxregistros.DecimalNumber = 0
        Me.textboxregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxregistros.Location = New System.Drawing.Point(640, 104)
        Me.textboxregistros.Name = "textboxregistros"
        Me.textboxregistros.NumberOfDecimalDigits = 2
        Me.textboxregistros.ResourceKeyForTooltip = Nothing
        Me.textboxregistros.Size = New System.Drawing.Size(56, 24)
        Me.textboxregistros.StoreDecimalNumber = False
        Me.textboxregistros.TabIndex = 298
        Me.textboxregistros.Text = ""
        '
        'combotipo
        '
        Me.combotipo.AutoComplete = True
        Me.combotipo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.combotipo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.combotipo.DisplayMember = Nothing
        Me.combotipo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.combotipo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.combotipo.Items.AddRange(New Object() {"Liq.", "Min.", "Fact.", "Dom.", "Dom. Pend."})
        Me.combotipo.Location = New System.Drawing.Point(344, 8)
        Me.combotipo.Name = "combotipo"
        Me.combotipo.ResourceKeyForTooltip = Nothing
        Me.combotipo.Size = New System.Drawing.Size(128, 24)
        Me.combotipo.TabIndex = 300
        Me.combotipo.ValueMember = Nothing
        '
        'labeltipo
        '
        Me.labeltipo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labeltipo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labeltipo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labeltipo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labeltipo.Location = New System.Drawing.Point(232, 8)
        Me.labeltipo.Multiline = True
        Me.labeltipo.Name = "labeltipo"
        Me.labeltipo.ReadOnly = True
        Me.labeltipo.ResourceKeyForTooltip = Nothing
        Me.labeltipo.Size = New System.Drawing.Size(112, 24)
        Me.labeltipo.TabIndex = 301
        Me.labeltipo.TabStop = False
        Me.labeltipo.Text = "Tipo doc. Navision"
        '
        'textboxExpediente
        '
        Me.textboxExpediente.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxExpediente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxExpediente.DecimalNumber = 0
        Me.textboxExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxExpediente.Location = New System.Drawing.Point(104, 8)
        Me.textboxExpediente.MaxLength = 8
        Me.textboxExpediente.Name = "textboxExpediente"
        Me.textboxExpediente.NumberOfDecimalDigits = 2
        Me.textboxExpediente.ResourceKeyForTooltip = Nothing
        Me.textboxExpediente.Size = New System.Drawing.Size(72, 24)
        Me.textboxExpediente.StoreDecimalNumber = False
        Me.textboxExpediente.TabIndex = 305
        Me.textboxExpediente.Text = ""
        '
        'textboxDocumento
        '
        Me.textboxDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textboxDocumento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxDocumento.DecimalNumber = 0
        Me.textboxDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxDocumento.Location = New System.Drawing.Point(176, 8)
        Me.textboxDocumento.MaxLength = 3
        Me.textboxDocumento.Name = "textboxDocumento"
        Me.textboxDocumento.NumberOfDecimalDigits = 0
        Me.textboxDocumento.ResourceKeyForTooltip = Nothing
        Me.textboxDocumento.Size = New System.Drawing.Size(40, 24)
        Me.textboxDocumento.StoreDecimalNumber = False
        Me.textboxDocumento.TabIndex = 306
        Me.textboxDocumento.Text = ""
        '
        'labelExp
        '
        Me.labelExp.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelExp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExp.Location = New System.Drawing.Point(16, 8)
        Me.labelExp.Multiline = True
        Me.labelExp.Name = "labelExp"
        Me.labelExp.ReadOnly = True
        Me.labelExp.ResourceKeyForTooltip = Nothing
        Me.labelExp.Size = New System.Drawing.Size(88, 24)
        Me.labelExp.TabIndex = 307
        Me.labelExp.TabStop = False
        Me.labelExp.Text = "Cod.Exp.,Doc."
        '
        'FormVisorNavHistorico
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(864, 622)
        Me.Controls.Add(Me.labelExp)
        Me.Controls.Add(Me.textboxExpediente)
        Me.Controls.Add(Me.textboxDocumento)
        Me.Controls.Add(Me.labeltipo)
        Me.Controls.Add(Me.labelregistros)
        Me.Controls.Add(Me.textboxregistros)
        Me.Controls.Add(Me.textboxNumLiquidacion)
        Me.Controls.Add(Me.labelEntidad)
        Me.Controls.Add(Me.textboxColegiado)
        Me.Controls.Add(Me.dtFechaInicial)
        Me.Controls.Add(Me.labelFechaInicial)
        Me.Controls.Add(Me.LabelLiquidacionNum)
        Me.Controls.Add(Me.labelFechaFinal)
        Me.Controls.Add(Me.dtFechaFinal)
        Me.Controls.Add(Me.combotipo)
        Me.Controls.Add(Me.gridHistorico)
        Me.Name = "FormVisorNavHistorico"
        CType(Me.gridHistorico, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
