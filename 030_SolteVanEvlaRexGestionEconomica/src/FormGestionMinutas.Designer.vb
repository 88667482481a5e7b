Partial Class FormGestionMinutas
    Inherits Gui.Forms.WinForm

#Region " Código generado por el Diseñador de Windows Forms "

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents dtFechaFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents dtFechaInicial As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaInicial As Gui.Forms.WinLabel
    Friend WithEvents checkboxFechas As Gui.Forms.WinCheckBox
    Friend WithEvents comboEstatus As Gui.Forms.WinComboBox
    Friend WithEvents labelEstatus As Gui.Forms.WinLabel
    Friend WithEvents PrintPreviewDialogResumenes As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents textboxNumMinuta As Gui.Forms.WinTextBox
    Friend WithEvents textboxNif As Gui.Forms.WinTextBox
    Friend WithEvents labelColegiado As Gui.Forms.WinLabel
    Friend WithEvents textboxColegiado As Gui.Forms.WinTextBox
    Friend WithEvents LabelMinutaNum As Gui.Forms.WinLabel
    Friend WithEvents labelNif As Gui.Forms.WinLabel
    Friend WithEvents labelFechaFinal As Gui.Forms.WinLabel
    Friend WithEvents checkBoxPendientesLiquidar As Gui.Forms.WinCheckBox
    Friend WithEvents GridResumenes As Gui.Forms.WinDataGrid
    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormGestionMinutas))
        Dim GridBaseStyle1 As New Syncfusion.Windows.Forms.Grid.GridStyleInfo
        Me.labelColegiado = New Gui.Forms.WinLabel
        Me.textboxColegiado = New Gui.Forms.WinTextBox
        Me.checkboxFechas = New Gui.Forms.WinCheckBox
        Me.labelEstatus = New Gui.Forms.WinLabel
        Me.comboEstatus = New Gui.Forms.WinComboBox
        Me.LabelMinutaNum = New Gui.Forms.WinLabel
        Me.textboxNumMinuta = New Gui.Forms.WinTextBox
        Me.labelNif = New Gui.Forms.WinLabel
        Me.textboxNif = New Gui.Forms.WinTextBox
        Me.dtFechaFinal = New Gui.Forms.WinDateTimePicker
        Me.dtFechaInicial = New Gui.Forms.WinDateTimePicker
        Me.labelFechaInicial = New Gui.Forms.WinLabel
        Me.labelFechaFinal = New Gui.Forms.WinLabel
        Me.checkBoxPendientesLiquidar = New Gui.Forms.WinCheckBox
        Me.PrintPreviewDialogResumenes = New System.Windows.Forms.PrintPreviewDialog
        Me.GridResumenes = New Gui.Forms.WinDataGrid
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'labelColegiado
        '
        Me.labelColegiado.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelColegiado.Location = New System.Drawing.Point(16, 64)
        Me.labelColegiado.Multiline = True
        Me.labelColegiado.Name = "labelColegiado"
        Me.labelColegiado.ReadOnly = True
        Me.labelColegiado.ResourceKeyForTooltip = Nothing
        Me.labelColegiado.Size = New System.Drawing.Size(104, 24)
        Me.labelColegiado.TabIndex = 270
        Me.labelColegiado.TabStop = False
        Me.labelColegiado.Text = "Código Col.:"
        '
        'textboxColegiado
        '
        Me.textboxColegiado.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxColegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxColegiado.DecimalNumber = 0
        Me.textboxColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegiado.Location = New System.Drawing.Point(128, 64)
        Me.textboxColegiado.Name = "textboxColegiado"
        Me.textboxColegiado.NumberOfDecimalDigits = 2
        Me.textboxColegiado.ResourceKeyForTooltip = Nothing
        Me.textboxColegiado.Size = New System.Drawing.Size(104, 24)
        Me.textboxColegiado.StoreDecimalNumber = False
        Me.textboxColegiado.TabIndex = 2
        Me.textboxColegiado.Text = ""
        '
        'checkboxFechas
        '
        Me.checkboxFechas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkboxFechas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkboxFechas.Location = New System.Drawing.Point(248, 112)
        Me.checkboxFechas.Name = "checkboxFechas"
        Me.checkboxFechas.ResourceKeyForTooltip = Nothing
        Me.checkboxFechas.Size = New System.Drawing.Size(192, 24)
        Me.checkboxFechas.TabIndex = 7
        Me.checkboxFechas.Text = "Incluír Fechas en el filtro"
        '
        'labelEstatus
        '
        Me.labelEstatus.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelEstatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstatus.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEstatus.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelEstatus.Location = New System.Drawing.Point(16, 88)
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
        Me.comboEstatus.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.comboEstatus.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboEstatus.DisplayMember = Nothing
        Me.comboEstatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboEstatus.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboEstatus.Location = New System.Drawing.Point(128, 88)
        Me.comboEstatus.Name = "comboEstatus"
        Me.comboEstatus.ResourceKeyForTooltip = Nothing
        Me.comboEstatus.Size = New System.Drawing.Size(104, 24)
        Me.comboEstatus.TabIndex = 3
        Me.comboEstatus.ValueMember = Nothing
        '
        'LabelMinutaNum
        '
        Me.LabelMinutaNum.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.LabelMinutaNum.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMinutaNum.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelMinutaNum.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelMinutaNum.Location = New System.Drawing.Point(16, 16)
        Me.LabelMinutaNum.Multiline = True
        Me.LabelMinutaNum.Name = "LabelMinutaNum"
        Me.LabelMinutaNum.ReadOnly = True
        Me.LabelMinutaNum.ResourceKeyForTooltip = Nothing
        Me.LabelMinutaNum.Size = New System.Drawing.Size(112, 24)
        Me.LabelMinutaNum.TabIndex = 261
        Me.LabelMinutaNum.TabStop = False
        Me.LabelMinutaNum.Text = "Minuta Num.:"
        '
        'textboxNumMinuta
        '
        Me.textboxNumMinuta.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxNumMinuta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumMinuta.DecimalNumber = 0
        Me.textboxNumMinuta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumMinuta.Location = New System.Drawing.Point(128, 16)
        Me.textboxNumMinuta.Name = "textboxNumMinuta"
        Me.textboxNumMinuta.NumberOfDecimalDigits = 2
        Me.textboxNumMinuta.ResourceKeyForTooltip = Nothing
        Me.textboxNumMinuta.Size = New System.Drawing.Size(104, 24)
        Me.textboxNumMinuta.StoreDecimalNumber = False
        Me.textboxNumMinuta.TabIndex = 0
        Me.textboxNumMinuta.Text = ""
        '
        'labelNif
        '
        Me.labelNif.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelNif.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelNif.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelNif.Location = New System.Drawing.Point(16, 40)
        Me.labelNif.Multiline = True
        Me.labelNif.Name = "labelNif"
        Me.labelNif.ReadOnly = True
        Me.labelNif.ResourceKeyForTooltip = Nothing
        Me.labelNif.Size = New System.Drawing.Size(104, 24)
        Me.labelNif.TabIndex = 259
        Me.labelNif.TabStop = False
        Me.labelNif.Text = "Nif Encargante:"
        '
        'textboxNif
        '
        Me.textboxNif.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.textboxNif.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNif.DecimalNumber = 0
        Me.textboxNif.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNif.Location = New System.Drawing.Point(128, 40)
        Me.textboxNif.Name = "textboxNif"
        Me.textboxNif.NumberOfDecimalDigits = 2
        Me.textboxNif.ResourceKeyForTooltip = Nothing
        Me.textboxNif.Size = New System.Drawing.Size(104, 24)
        Me.textboxNif.StoreDecimalNumber = False
        Me.textboxNif.TabIndex = 1
        Me.textboxNif.Text = ""
        '
        'dtFechaFinal
        '
        Me.dtFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.dtFechaFinal.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaFinal.Location = New System.Drawing.Point(128, 136)
        Me.dtFechaFinal.Name = "dtFechaFinal"
        Me.dtFechaFinal.Size = New System.Drawing.Size(104, 24)
        Me.dtFechaFinal.TabIndex = 6
        Me.dtFechaFinal.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'dtFechaInicial
        '
        Me.dtFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.dtFechaInicial.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaInicial.Location = New System.Drawing.Point(128, 112)
        Me.dtFechaInicial.Name = "dtFechaInicial"
        Me.dtFechaInicial.Size = New System.Drawing.Size(104, 24)
        Me.dtFechaInicial.TabIndex = 5
        Me.dtFechaInicial.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'labelFechaInicial
        '
        Me.labelFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelFechaInicial.Location = New System.Drawing.Point(16, 112)
        Me.labelFechaInicial.Multiline = True
        Me.labelFechaInicial.Name = "labelFechaInicial"
        Me.labelFechaInicial.ReadOnly = True
        Me.labelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicial.Size = New System.Drawing.Size(88, 24)
        Me.labelFechaInicial.TabIndex = 254
        Me.labelFechaInicial.TabStop = False
        Me.labelFechaInicial.Text = "Fecha Inicial:"
        '
        'labelFechaFinal
        '
        Me.labelFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(251, Byte), CType(251, Byte), CType(253, Byte))
        Me.labelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.labelFechaFinal.Location = New System.Drawing.Point(16, 136)
        Me.labelFechaFinal.Multiline = True
        Me.labelFechaFinal.Name = "labelFechaFinal"
        Me.labelFechaFinal.ReadOnly = True
        Me.labelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.labelFechaFinal.Size = New System.Drawing.Size(104, 24)
        Me.labelFechaFinal.TabIndex = 256
        Me.labelFechaFinal.TabStop = False
        Me.labelFechaFinal.Text = "Fecha Final:"
        '
        'checkBoxPendientesLiquidar
        '
        Me.checkBoxPendientesLiquidar.Checked = True
        Me.checkBoxPendientesLiquidar.CheckState = System.Windows.Forms.CheckState.Checked
        Me.checkBoxPendientesLiquidar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxPendientesLiquidar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxPendientesLiquidar.Location = New System.Drawing.Point(248, 88)
        Me.checkBoxPendientesLiquidar.Name = "checkBoxPendientesLiquidar"
        Me.checkBoxPendientesLiquidar.ResourceKeyForTooltip = Nothing
        Me.checkBoxPendientesLiquidar.Size = New System.Drawing.Size(280, 24)
        Me.checkBoxPendientesLiquidar.TabIndex = 4
        Me.checkBoxPendientesLiquidar.Text = "Pendientes de incluír en liquidación definitiva"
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
        'GridResumenes
        '
        Me.GridResumenes.AllowDragSelectedCols = True
        Me.GridResumenes.AllowResizeToFit = False
        Me.GridResumenes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(64, Byte), CType(250, Byte), CType(188, Byte), CType(108, Byte))
        Me.GridResumenes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GridResumenes.BackColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridResumenes.ExtendedTextColumns = Nothing
        Me.GridResumenes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridResumenes.ForeColor = System.Drawing.SystemColors.Highlight
        Me.GridResumenes.Location = New System.Drawing.Point(16, 168)
        Me.GridResumenes.Name = "GridResumenes"
        Me.GridResumenes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(244, Byte), CType(245, Byte), CType(240, Byte))
        Me.GridResumenes.ResourceKeyForTooltip = Nothing
        Me.GridResumenes.ShowCurrentCellBorderBehavior = CType(4, Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder)
        Me.GridResumenes.ShowHandCursor = False
        Me.GridResumenes.ShowPopUpForText = False
        Me.GridResumenes.Size = New System.Drawing.Size(776, 400)
        Me.GridResumenes.SortBehavior = CType(2, Syncfusion.Windows.Forms.Grid.GridSortBehavior)
        Me.GridResumenes.TabIndex = 8
        GridBaseStyle1.CheckBoxOptions.CheckedValue = "1"
        GridBaseStyle1.CheckBoxOptions.UncheckedValue = "0"
        GridBaseStyle1.Font.Bold = False
        GridBaseStyle1.Font.Facename = "Tahoma"
        GridBaseStyle1.Font.Italic = False
        GridBaseStyle1.Font.Size = 8.0!
        GridBaseStyle1.Font.Strikeout = False
        GridBaseStyle1.Font.Underline = False
        Me.GridResumenes.TableStyle = GridBaseStyle1
        Me.GridResumenes.ThemesEnabled = True
        '
        'FormGestionMinutas
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(872, 590)
        Me.Controls.Add(Me.GridResumenes)
        Me.Controls.Add(Me.labelFechaFinal)
        Me.Controls.Add(Me.checkBoxPendientesLiquidar)
        Me.Controls.Add(Me.LabelMinutaNum)
        Me.Controls.Add(Me.checkboxFechas)
        Me.Controls.Add(Me.textboxNumMinuta)
        Me.Controls.Add(Me.labelNif)
        Me.Controls.Add(Me.textboxNif)
        Me.Controls.Add(Me.comboEstatus)
        Me.Controls.Add(Me.dtFechaFinal)
        Me.Controls.Add(Me.dtFechaInicial)
        Me.Controls.Add(Me.labelFechaInicial)
        Me.Controls.Add(Me.labelColegiado)
        Me.Controls.Add(Me.labelEstatus)
        Me.Controls.Add(Me.textboxColegiado)
        Me.Name = "FormGestionMinutas"
        Me.Text = "Gestión Minutas"
        Me.Controls.SetChildIndex(Me.textboxColegiado, 0)
        Me.Controls.SetChildIndex(Me.labelEstatus, 0)
        Me.Controls.SetChildIndex(Me.labelColegiado, 0)
        Me.Controls.SetChildIndex(Me.labelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.dtFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.dtFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.comboEstatus, 0)
        Me.Controls.SetChildIndex(Me.textboxNif, 0)
        Me.Controls.SetChildIndex(Me.labelNif, 0)
        Me.Controls.SetChildIndex(Me.textboxNumMinuta, 0)
        Me.Controls.SetChildIndex(Me.checkboxFechas, 0)
        Me.Controls.SetChildIndex(Me.LabelMinutaNum, 0)
        Me.Controls.SetChildIndex(Me.checkBoxPendientesLiquidar, 0)
        Me.Controls.SetChildIndex(Me.labelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.GridResumenes, 0)
        CType(Me.GridResumenes, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
