<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormGestionCertificadosRenovacion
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
        Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.WinLabelCertificados = New Gui.Forms.WinLabel()
        Me.textboxregistrosrev = New Gui.Forms.WinTextBox()
        Me.Labelregistrosrev = New Gui.Forms.WinLabel()
        Me.textboxRegistros = New Gui.Forms.WinTextBox()
        Me.Labelregistros = New Gui.Forms.WinLabel()
        Me.WinDataGridCertificadosRenovacion = New Gui.Forms.WinDataGrid()
        Me.LabelColegiado = New Gui.Forms.WinLabel()
        Me.textboxColegiado = New Gui.Forms.WinTextBox()
        Me.WinDataGridCertificados = New Gui.Forms.WinDataGrid()
        Me.WinDateTimePickerAlta = New Gui.Forms.WinDateTimePicker()
        Me.WinLabelRenovados = New Gui.Forms.WinLabel()
        Me.Labelcarpeta = New Gui.Forms.WinLabel()
        Me.TextBoxDias = New Gui.Forms.WinTextBox()
        Me.WinLabelDias = New Gui.Forms.WinLabel()
        Me.CheckBoxsolovisados = New Gui.Forms.WinCheckBox()
        CType(Me.WinDataGridCertificadosRenovacion, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinDataGridCertificados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinLabelCertificados
        '
        Me.WinLabelCertificados.AllowChangeColor = False
        Me.WinLabelCertificados.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCertificados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCertificados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCertificados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCertificados.Location = New System.Drawing.Point(12, 38)
        Me.WinLabelCertificados.Multiline = True
        Me.WinLabelCertificados.Name = "WinLabelCertificados"
        Me.WinLabelCertificados.ReadOnly = True
        Me.WinLabelCertificados.ResourceKeyForTooltip = Nothing
        Me.WinLabelCertificados.Size = New System.Drawing.Size(626, 16)
        Me.WinLabelCertificados.TabIndex = 44
        Me.WinLabelCertificados.TabStop = False
        Me.WinLabelCertificados.Text = "Datos Certificados"
        '
        'textboxregistrosrev
        '
        Me.textboxregistrosrev.AllowChangeColor = False
        Me.textboxregistrosrev.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxregistrosrev.DecimalNumber = 0R
        Me.textboxregistrosrev.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxregistrosrev.Location = New System.Drawing.Point(1214, 586)
        Me.textboxregistrosrev.MaxLength = 250
        Me.textboxregistrosrev.Name = "textboxregistrosrev"
        Me.textboxregistrosrev.NumberOfDecimalDigits = 2
        Me.textboxregistrosrev.ResourceKeyForTooltip = Nothing
        Me.textboxregistrosrev.Size = New System.Drawing.Size(48, 24)
        Me.textboxregistrosrev.StoreDecimalNumber = False
        Me.textboxregistrosrev.TabIndex = 42
        '
        'Labelregistrosrev
        '
        Me.Labelregistrosrev.AllowChangeColor = False
        Me.Labelregistrosrev.BackColor = System.Drawing.SystemColors.Window
        Me.Labelregistrosrev.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelregistrosrev.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelregistrosrev.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelregistrosrev.Location = New System.Drawing.Point(1086, 586)
        Me.Labelregistrosrev.Multiline = True
        Me.Labelregistrosrev.Name = "Labelregistrosrev"
        Me.Labelregistrosrev.ReadOnly = True
        Me.Labelregistrosrev.ResourceKeyForTooltip = Nothing
        Me.Labelregistrosrev.Size = New System.Drawing.Size(128, 20)
        Me.Labelregistrosrev.TabIndex = 41
        Me.Labelregistrosrev.TabStop = False
        Me.Labelregistrosrev.Text = "Registros atopados:"
        '
        'textboxRegistros
        '
        Me.textboxRegistros.AllowChangeColor = False
        Me.textboxRegistros.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxRegistros.DecimalNumber = 0R
        Me.textboxRegistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxRegistros.Location = New System.Drawing.Point(1214, 38)
        Me.textboxRegistros.MaxLength = 250
        Me.textboxRegistros.Name = "textboxRegistros"
        Me.textboxRegistros.NumberOfDecimalDigits = 2
        Me.textboxRegistros.ResourceKeyForTooltip = Nothing
        Me.textboxRegistros.Size = New System.Drawing.Size(48, 24)
        Me.textboxRegistros.StoreDecimalNumber = False
        Me.textboxRegistros.TabIndex = 40
        '
        'Labelregistros
        '
        Me.Labelregistros.AllowChangeColor = False
        Me.Labelregistros.BackColor = System.Drawing.SystemColors.Window
        Me.Labelregistros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelregistros.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelregistros.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelregistros.Location = New System.Drawing.Point(1086, 38)
        Me.Labelregistros.Multiline = True
        Me.Labelregistros.Name = "Labelregistros"
        Me.Labelregistros.ReadOnly = True
        Me.Labelregistros.ResourceKeyForTooltip = Nothing
        Me.Labelregistros.Size = New System.Drawing.Size(128, 20)
        Me.Labelregistros.TabIndex = 39
        Me.Labelregistros.TabStop = False
        Me.Labelregistros.Text = "Registros atopados:"
        '
        'WinDataGridCertificadosRenovacion
        '
        Me.WinDataGridCertificadosRenovacion.AllowDragSelectedCols = True
        Me.WinDataGridCertificadosRenovacion.AllowResizeToFit = False
        Me.WinDataGridCertificadosRenovacion.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridCertificadosRenovacion.BackColor = System.Drawing.Color.White
        Me.WinDataGridCertificadosRenovacion.ExtendedTextColumns = Nothing
        Me.WinDataGridCertificadosRenovacion.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridCertificadosRenovacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridCertificadosRenovacion.Location = New System.Drawing.Point(12, 613)
        Me.WinDataGridCertificadosRenovacion.Name = "WinDataGridCertificadosRenovacion"
        Me.WinDataGridCertificadosRenovacion.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridCertificadosRenovacion.Properties.DisplayHorzLines = False
        Me.WinDataGridCertificadosRenovacion.Properties.DisplayVertLines = False
        Me.WinDataGridCertificadosRenovacion.ResourceKeyForTooltip = Nothing
        Me.WinDataGridCertificadosRenovacion.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideColHeader
        Me.WinDataGridCertificadosRenovacion.ShowHandCursor = False
        Me.WinDataGridCertificadosRenovacion.ShowPopUpForText = False
        Me.WinDataGridCertificadosRenovacion.Size = New System.Drawing.Size(1305, 375)
        Me.WinDataGridCertificadosRenovacion.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.SingleClick
        Me.WinDataGridCertificadosRenovacion.TabIndex = 43
        GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.WinDataGridCertificadosRenovacion.TableStyle = GridStyleInfo1
        Me.WinDataGridCertificadosRenovacion.ThemesEnabled = True
        '
        'LabelColegiado
        '
        Me.LabelColegiado.AllowChangeColor = False
        Me.LabelColegiado.BackColor = System.Drawing.SystemColors.Window
        Me.LabelColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColegiado.Location = New System.Drawing.Point(300, 10)
        Me.LabelColegiado.Multiline = True
        Me.LabelColegiado.Name = "LabelColegiado"
        Me.LabelColegiado.ReadOnly = True
        Me.LabelColegiado.ResourceKeyForTooltip = Nothing
        Me.LabelColegiado.Size = New System.Drawing.Size(141, 20)
        Me.LabelColegiado.TabIndex = 38
        Me.LabelColegiado.TabStop = False
        Me.LabelColegiado.Text = "Último certificado Col."
        '
        'textboxColegiado
        '
        Me.textboxColegiado.AllowChangeColor = False
        Me.textboxColegiado.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxColegiado.DecimalNumber = 0R
        Me.textboxColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxColegiado.Location = New System.Drawing.Point(433, 10)
        Me.textboxColegiado.MaxLength = 12
        Me.textboxColegiado.Name = "textboxColegiado"
        Me.textboxColegiado.NumberOfDecimalDigits = 0
        Me.textboxColegiado.ResourceKeyForTooltip = Nothing
        Me.textboxColegiado.Size = New System.Drawing.Size(59, 24)
        Me.textboxColegiado.StoreDecimalNumber = False
        Me.textboxColegiado.TabIndex = 36
        '
        'WinDataGridCertificados
        '
        Me.WinDataGridCertificados.AllowDragSelectedCols = True
        Me.WinDataGridCertificados.AllowResizeToFit = False
        Me.WinDataGridCertificados.AllowSelection = CType((((((Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Row Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Column) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Table) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Cell) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.Keyboard) _
            Or Syncfusion.Windows.Forms.Grid.GridSelectionFlags.AlphaBlend), Syncfusion.Windows.Forms.Grid.GridSelectionFlags)
        Me.WinDataGridCertificados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridCertificados.BackColor = System.Drawing.Color.White
        Me.WinDataGridCertificados.ExtendedTextColumns = Nothing
        Me.WinDataGridCertificados.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridCertificados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.WinDataGridCertificados.Location = New System.Drawing.Point(12, 64)
        Me.WinDataGridCertificados.Name = "WinDataGridCertificados"
        Me.WinDataGridCertificados.Properties.BackgroundColor = System.Drawing.Color.White
        Me.WinDataGridCertificados.Properties.DisplayHorzLines = False
        Me.WinDataGridCertificados.Properties.DisplayVertLines = False
        Me.WinDataGridCertificados.ResourceKeyForTooltip = Nothing
        Me.WinDataGridCertificados.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideColHeader
        Me.WinDataGridCertificados.ShowHandCursor = False
        Me.WinDataGridCertificados.ShowPopUpForText = False
        Me.WinDataGridCertificados.Size = New System.Drawing.Size(1305, 508)
        Me.WinDataGridCertificados.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGridCertificados.TabIndex = 37
        GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
        GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.WinDataGridCertificados.TableStyle = GridStyleInfo2
        Me.WinDataGridCertificados.ThemesEnabled = True
        '
        'WinDateTimePickerAlta
        '
        Me.WinDateTimePickerAlta.AllowChangeColor = False
        Me.WinDateTimePickerAlta.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerAlta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerAlta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerAlta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerAlta.Location = New System.Drawing.Point(118, 583)
        Me.WinDateTimePickerAlta.Name = "WinDateTimePickerAlta"
        Me.WinDateTimePickerAlta.Size = New System.Drawing.Size(105, 24)
        Me.WinDateTimePickerAlta.TabIndex = 45
        '
        'WinLabelRenovados
        '
        Me.WinLabelRenovados.AllowChangeColor = False
        Me.WinLabelRenovados.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelRenovados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelRenovados.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelRenovados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelRenovados.Location = New System.Drawing.Point(12, 583)
        Me.WinLabelRenovados.Multiline = True
        Me.WinLabelRenovados.Name = "WinLabelRenovados"
        Me.WinLabelRenovados.ReadOnly = True
        Me.WinLabelRenovados.ResourceKeyForTooltip = Nothing
        Me.WinLabelRenovados.Size = New System.Drawing.Size(109, 24)
        Me.WinLabelRenovados.TabIndex = 46
        Me.WinLabelRenovados.TabStop = False
        Me.WinLabelRenovados.Text = "Alta Renovación:"
        '
        'Labelcarpeta
        '
        Me.Labelcarpeta.AllowChangeColor = False
        Me.Labelcarpeta.BackColor = System.Drawing.SystemColors.Window
        Me.Labelcarpeta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labelcarpeta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labelcarpeta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Labelcarpeta.Location = New System.Drawing.Point(512, 10)
        Me.Labelcarpeta.Multiline = True
        Me.Labelcarpeta.Name = "Labelcarpeta"
        Me.Labelcarpeta.ReadOnly = True
        Me.Labelcarpeta.ResourceKeyForTooltip = Nothing
        Me.Labelcarpeta.Size = New System.Drawing.Size(750, 20)
        Me.Labelcarpeta.TabIndex = 47
        Me.Labelcarpeta.TabStop = False
        Me.Labelcarpeta.Text = "Carpeta"
        '
        'TextBoxDias
        '
        Me.TextBoxDias.AllowChangeColor = False
        Me.TextBoxDias.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxDias.DecimalNumber = 0R
        Me.TextBoxDias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxDias.Location = New System.Drawing.Point(48, 7)
        Me.TextBoxDias.MaxLength = 12
        Me.TextBoxDias.Name = "TextBoxDias"
        Me.TextBoxDias.NumberOfDecimalDigits = 0
        Me.TextBoxDias.ResourceKeyForTooltip = Nothing
        Me.TextBoxDias.Size = New System.Drawing.Size(46, 24)
        Me.TextBoxDias.StoreDecimalNumber = False
        Me.TextBoxDias.TabIndex = 48
        Me.TextBoxDias.Text = "17"
        '
        'WinLabelDias
        '
        Me.WinLabelDias.AllowChangeColor = False
        Me.WinLabelDias.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelDias.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDias.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelDias.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDias.Location = New System.Drawing.Point(14, 7)
        Me.WinLabelDias.Multiline = True
        Me.WinLabelDias.Name = "WinLabelDias"
        Me.WinLabelDias.ReadOnly = True
        Me.WinLabelDias.ResourceKeyForTooltip = Nothing
        Me.WinLabelDias.Size = New System.Drawing.Size(41, 24)
        Me.WinLabelDias.TabIndex = 49
        Me.WinLabelDias.TabStop = False
        Me.WinLabelDias.Text = "Dias:"
        '
        'CheckBoxsolovisados
        '
        Me.CheckBoxsolovisados.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxsolovisados.Checked = True
        Me.CheckBoxsolovisados.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxsolovisados.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxsolovisados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxsolovisados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxsolovisados.Location = New System.Drawing.Point(110, 8)
        Me.CheckBoxsolovisados.Name = "CheckBoxsolovisados"
        Me.CheckBoxsolovisados.ResourceKeyForTooltip = Nothing
        Me.CheckBoxsolovisados.Size = New System.Drawing.Size(183, 20)
        Me.CheckBoxsolovisados.TabIndex = 50
        Me.CheckBoxsolovisados.Text = "Solo visando en ultimo año"
        '
        'FormGestionCertificadosRenovacion
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1368, 1011)
        Me.Controls.Add(Me.textboxColegiado)
        Me.Controls.Add(Me.CheckBoxsolovisados)
        Me.Controls.Add(Me.TextBoxDias)
        Me.Controls.Add(Me.WinLabelDias)
        Me.Controls.Add(Me.Labelcarpeta)
        Me.Controls.Add(Me.WinDateTimePickerAlta)
        Me.Controls.Add(Me.WinLabelRenovados)
        Me.Controls.Add(Me.WinLabelCertificados)
        Me.Controls.Add(Me.textboxregistrosrev)
        Me.Controls.Add(Me.Labelregistrosrev)
        Me.Controls.Add(Me.textboxRegistros)
        Me.Controls.Add(Me.Labelregistros)
        Me.Controls.Add(Me.WinDataGridCertificadosRenovacion)
        Me.Controls.Add(Me.LabelColegiado)
        Me.Controls.Add(Me.WinDataGridCertificados)
        Me.Name = "FormGestionCertificadosRenovacion"
        Me.Text = "FormGestionCertificadosRenovacion"
        Me.Controls.SetChildIndex(Me.WinDataGridCertificados, 0)
        Me.Controls.SetChildIndex(Me.LabelColegiado, 0)
        Me.Controls.SetChildIndex(Me.WinDataGridCertificadosRenovacion, 0)
        Me.Controls.SetChildIndex(Me.Labelregistros, 0)
        Me.Controls.SetChildIndex(Me.textboxRegistros, 0)
        Me.Controls.SetChildIndex(Me.Labelregistrosrev, 0)
        Me.Controls.SetChildIndex(Me.textboxregistrosrev, 0)
        Me.Controls.SetChildIndex(Me.WinLabelCertificados, 0)
        Me.Controls.SetChildIndex(Me.WinLabelRenovados, 0)
        Me.Controls.SetChildIndex(Me.WinDateTimePickerAlta, 0)
        Me.Controls.SetChildIndex(Me.Labelcarpeta, 0)
        Me.Controls.SetChildIndex(Me.WinLabelDias, 0)
        Me.Controls.SetChildIndex(Me.TextBoxDias, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxsolovisados, 0)
        Me.Controls.SetChildIndex(Me.textboxColegiado, 0)
        CType(Me.WinDataGridCertificadosRenovacion, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinDataGridCertificados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents WinLabelCertificados As Gui.Forms.WinLabel
    Public WithEvents textboxregistrosrev As Gui.Forms.WinTextBox
    Friend WithEvents Labelregistrosrev As Gui.Forms.WinLabel
    Public WithEvents textboxRegistros As Gui.Forms.WinTextBox
    Friend WithEvents Labelregistros As Gui.Forms.WinLabel
    Friend WithEvents WinDataGridCertificadosRenovacion As Gui.Forms.WinDataGrid
    Friend WithEvents LabelColegiado As Gui.Forms.WinLabel
    Friend WithEvents textboxColegiado As Gui.Forms.WinTextBox
    Friend WithEvents WinDataGridCertificados As Gui.Forms.WinDataGrid
    Friend WithEvents WinDateTimePickerAlta As Gui.Forms.WinDateTimePicker
    Friend WithEvents WinLabelRenovados As Gui.Forms.WinLabel
    Friend WithEvents Labelcarpeta As Gui.Forms.WinLabel
    Friend WithEvents TextBoxDias As Gui.Forms.WinTextBox
    Friend WithEvents WinLabelDias As Gui.Forms.WinLabel
    Friend WithEvents CheckBoxsolovisados As Gui.Forms.WinCheckBox


End Class
