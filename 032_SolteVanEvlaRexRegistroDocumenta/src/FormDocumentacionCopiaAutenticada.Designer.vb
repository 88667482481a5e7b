<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDocumentacionCopiaAutenticada
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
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
        Me.GridPendientes = New Gui.Forms.WinDataGrid()
        Me.labelPendientes = New Gui.Forms.WinLabel()
        Me.LabelProcesadas = New Gui.Forms.WinLabel()
        Me.GridProcesados = New Gui.Forms.WinDataGrid()
        Me.ButtonBuscar = New Gui.Forms.WinButton()
        Me.dtPickerFechaFinal = New Gui.Forms.WinDateTimePicker()
        Me.labelFechaFinal = New Gui.Forms.WinLabel()
        Me.dtPickerFechaInicial = New Gui.Forms.WinDateTimePicker()
        Me.labelFechaInicial = New Gui.Forms.WinLabel()
        Me.textBoxExpediente = New Gui.Forms.WinTextBox()
        Me.labelExp = New Gui.Forms.WinLabel()
        Me.labelCol = New Gui.Forms.WinLabel()
        Me.textboxCol = New Gui.Forms.WinTextBox()
        Me.panelBotones = New PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.cboUsuarios = New Gui.Forms.WinComboBox()
        Me.cboUsuariosProcesados = New Gui.Forms.WinComboBox()
        CType(Me.GridPendientes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GridProcesados, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'GridPendientes
        '
        Me.GridPendientes.AllowDragSelectedCols = True
        Me.GridPendientes.AllowResizeToFit = False
        Me.GridPendientes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridPendientes.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridPendientes.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridPendientes.ExtendedTextColumns = Nothing
        Me.GridPendientes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridPendientes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridPendientes.Location = New System.Drawing.Point(10, 44)
        Me.GridPendientes.Name = "GridPendientes"
        Me.GridPendientes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridPendientes.ResourceKeyForTooltip = Nothing
        Me.GridPendientes.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFocus
        Me.GridPendientes.ShowHandCursor = False
        Me.GridPendientes.ShowPopUpForText = False
        Me.GridPendientes.Size = New System.Drawing.Size(1183, 296)
        Me.GridPendientes.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridPendientes.TabIndex = 229
        GridStyleInfo1.Font.Bold = False
        GridStyleInfo1.Font.Facename = "Tahoma"
        GridStyleInfo1.Font.Italic = False
        GridStyleInfo1.Font.Size = 8.0!
        GridStyleInfo1.Font.Strikeout = False
        GridStyleInfo1.Font.Underline = False
        Me.GridPendientes.TableStyle = GridStyleInfo1
        Me.GridPendientes.ThemesEnabled = True
        '
        'labelPendientes
        '
        Me.labelPendientes.AllowChangeColor = False
        Me.labelPendientes.BackColor = System.Drawing.SystemColors.Window
        Me.labelPendientes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPendientes.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPendientes.Location = New System.Drawing.Point(10, 13)
        Me.labelPendientes.Multiline = True
        Me.labelPendientes.Name = "labelPendientes"
        Me.labelPendientes.ReadOnly = True
        Me.labelPendientes.ResourceKeyForTooltip = Nothing
        Me.labelPendientes.Size = New System.Drawing.Size(80, 20)
        Me.labelPendientes.TabIndex = 230
        Me.labelPendientes.TabStop = False
        Me.labelPendientes.Text = "Pendientes"
        '
        'LabelProcesadas
        '
        Me.LabelProcesadas.AllowChangeColor = False
        Me.LabelProcesadas.BackColor = System.Drawing.SystemColors.Window
        Me.LabelProcesadas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelProcesadas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelProcesadas.Location = New System.Drawing.Point(10, 383)
        Me.LabelProcesadas.Multiline = True
        Me.LabelProcesadas.Name = "LabelProcesadas"
        Me.LabelProcesadas.ReadOnly = True
        Me.LabelProcesadas.ResourceKeyForTooltip = Nothing
        Me.LabelProcesadas.Size = New System.Drawing.Size(78, 20)
        Me.LabelProcesadas.TabIndex = 231
        Me.LabelProcesadas.TabStop = False
        Me.LabelProcesadas.Text = "Procesadas"
        '
        'GridProcesados
        '
        Me.GridProcesados.AllowDragSelectedCols = True
        Me.GridProcesados.AllowResizeToFit = False
        Me.GridProcesados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.GridProcesados.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GridProcesados.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridProcesados.ExtendedTextColumns = Nothing
        Me.GridProcesados.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.GridProcesados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.GridProcesados.Location = New System.Drawing.Point(10, 416)
        Me.GridProcesados.Name = "GridProcesados"
        Me.GridProcesados.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.GridProcesados.ResourceKeyForTooltip = Nothing
        Me.GridProcesados.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.HideFocus
        Me.GridProcesados.ShowHandCursor = False
        Me.GridProcesados.ShowPopUpForText = False
        Me.GridProcesados.Size = New System.Drawing.Size(1183, 186)
        Me.GridProcesados.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.GridProcesados.TabIndex = 232
        GridStyleInfo2.Font.Bold = False
        GridStyleInfo2.Font.Facename = "Tahoma"
        GridStyleInfo2.Font.Italic = False
        GridStyleInfo2.Font.Size = 8.0!
        GridStyleInfo2.Font.Strikeout = False
        GridStyleInfo2.Font.Underline = False
        Me.GridProcesados.TableStyle = GridStyleInfo2
        Me.GridProcesados.ThemesEnabled = True
        '
        'ButtonBuscar
        '
        Me.ButtonBuscar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonBuscar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonBuscar.Location = New System.Drawing.Point(816, 380)
        Me.ButtonBuscar.Name = "ButtonBuscar"
        Me.ButtonBuscar.ResourceKeyForBgImage = Nothing
        Me.ButtonBuscar.ResourceKeyForTooltip = Nothing
        Me.ButtonBuscar.Size = New System.Drawing.Size(71, 24)
        Me.ButtonBuscar.TabIndex = 233
        Me.ButtonBuscar.Text = "Buscar"
        '
        'dtPickerFechaFinal
        '
        Me.dtPickerFechaFinal.AllowChangeColor = False
        Me.dtPickerFechaFinal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaFinal.CurrentEditionMode = Gui.EditionModes.None
        Me.dtPickerFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaFinal.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaFinal.Location = New System.Drawing.Point(690, 380)
        Me.dtPickerFechaFinal.Name = "dtPickerFechaFinal"
        Me.dtPickerFechaFinal.ShowCheckBox = True
        Me.dtPickerFechaFinal.Size = New System.Drawing.Size(109, 24)
        Me.dtPickerFechaFinal.TabIndex = 235
        '
        'labelFechaFinal
        '
        Me.labelFechaFinal.AllowChangeColor = False
        Me.labelFechaFinal.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaFinal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaFinal.Location = New System.Drawing.Point(641, 381)
        Me.labelFechaFinal.Multiline = True
        Me.labelFechaFinal.Name = "labelFechaFinal"
        Me.labelFechaFinal.ReadOnly = True
        Me.labelFechaFinal.ResourceKeyForTooltip = Nothing
        Me.labelFechaFinal.Size = New System.Drawing.Size(54, 17)
        Me.labelFechaFinal.TabIndex = 237
        Me.labelFechaFinal.TabStop = False
        Me.labelFechaFinal.Text = "D.Final:"
        '
        'dtPickerFechaInicial
        '
        Me.dtPickerFechaInicial.AllowChangeColor = False
        Me.dtPickerFechaInicial.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaInicial.CurrentEditionMode = Gui.EditionModes.None
        Me.dtPickerFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaInicial.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaInicial.Location = New System.Drawing.Point(525, 380)
        Me.dtPickerFechaInicial.Name = "dtPickerFechaInicial"
        Me.dtPickerFechaInicial.ShowCheckBox = True
        Me.dtPickerFechaInicial.Size = New System.Drawing.Size(110, 24)
        Me.dtPickerFechaInicial.TabIndex = 234
        '
        'labelFechaInicial
        '
        Me.labelFechaInicial.AllowChangeColor = False
        Me.labelFechaInicial.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaInicial.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaInicial.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaInicial.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaInicial.Location = New System.Drawing.Point(464, 381)
        Me.labelFechaInicial.Multiline = True
        Me.labelFechaInicial.Name = "labelFechaInicial"
        Me.labelFechaInicial.ReadOnly = True
        Me.labelFechaInicial.ResourceKeyForTooltip = Nothing
        Me.labelFechaInicial.Size = New System.Drawing.Size(72, 16)
        Me.labelFechaInicial.TabIndex = 236
        Me.labelFechaInicial.TabStop = False
        Me.labelFechaInicial.Text = "D. Inicial:"
        '
        'textBoxExpediente
        '
        Me.textBoxExpediente.AllowChangeColor = False
        Me.textBoxExpediente.CurrentEditionMode = Gui.EditionModes.None
        Me.textBoxExpediente.DecimalNumber = CType(0, Double)
        Me.textBoxExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxExpediente.Location = New System.Drawing.Point(283, 380)
        Me.textBoxExpediente.MaxLength = 12
        Me.textBoxExpediente.Name = "textBoxExpediente"
        Me.textBoxExpediente.NumberOfDecimalDigits = 2
        Me.textBoxExpediente.ResourceKeyForTooltip = Nothing
        Me.textBoxExpediente.Size = New System.Drawing.Size(85, 24)
        Me.textBoxExpediente.StoreDecimalNumber = False
        Me.textBoxExpediente.TabIndex = 238
        '
        'labelExp
        '
        Me.labelExp.AllowChangeColor = False
        Me.labelExp.BackColor = System.Drawing.SystemColors.Window
        Me.labelExp.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExp.Location = New System.Drawing.Point(224, 381)
        Me.labelExp.Multiline = True
        Me.labelExp.Name = "labelExp"
        Me.labelExp.ReadOnly = True
        Me.labelExp.ResourceKeyForTooltip = Nothing
        Me.labelExp.Size = New System.Drawing.Size(62, 16)
        Me.labelExp.TabIndex = 239
        Me.labelExp.TabStop = False
        Me.labelExp.Text = "Cod. Exp."
        '
        'labelCol
        '
        Me.labelCol.AllowChangeColor = False
        Me.labelCol.BackColor = System.Drawing.SystemColors.Window
        Me.labelCol.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCol.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCol.Location = New System.Drawing.Point(374, 381)
        Me.labelCol.Multiline = True
        Me.labelCol.Name = "labelCol"
        Me.labelCol.ReadOnly = True
        Me.labelCol.ResourceKeyForTooltip = Nothing
        Me.labelCol.Size = New System.Drawing.Size(39, 16)
        Me.labelCol.TabIndex = 241
        Me.labelCol.TabStop = False
        Me.labelCol.Text = "Col."
        '
        'textboxCol
        '
        Me.textboxCol.AllowChangeColor = False
        Me.textboxCol.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxCol.DecimalNumber = CType(0, Double)
        Me.textboxCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxCol.Location = New System.Drawing.Point(406, 380)
        Me.textboxCol.MaxLength = 5
        Me.textboxCol.Name = "textboxCol"
        Me.textboxCol.NumberOfDecimalDigits = 2
        Me.textboxCol.ResourceKeyForTooltip = Nothing
        Me.textboxCol.Size = New System.Drawing.Size(52, 24)
        Me.textboxCol.StoreDecimalNumber = False
        Me.textboxCol.TabIndex = 240
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(929, 348)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(102, 38)
        Me.panelBotones.TabIndex = 242
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(8, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(86, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'cboUsuarios
        '
        Me.cboUsuarios.AllowChangeColor = False
        Me.cboUsuarios.AutoComplete = False
        Me.cboUsuarios.CurrentEditionMode = Gui.EditionModes.None
        Me.cboUsuarios.DisplayMember = Nothing
        Me.cboUsuarios.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUsuarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cboUsuarios.Location = New System.Drawing.Point(94, 10)
        Me.cboUsuarios.Name = "cboUsuarios"
        Me.cboUsuarios.ResourceKeyForTooltip = Nothing
        Me.cboUsuarios.Size = New System.Drawing.Size(113, 24)
        Me.cboUsuarios.TabIndex = 243
        Me.cboUsuarios.TextoPrimerElemento = ""
        Me.cboUsuarios.ValueMember = Nothing
        '
        'cboUsuariosProcesados
        '
        Me.cboUsuariosProcesados.AllowChangeColor = False
        Me.cboUsuariosProcesados.AutoComplete = False
        Me.cboUsuariosProcesados.CurrentEditionMode = Gui.EditionModes.None
        Me.cboUsuariosProcesados.DisplayMember = Nothing
        Me.cboUsuariosProcesados.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboUsuariosProcesados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.cboUsuariosProcesados.Location = New System.Drawing.Point(94, 380)
        Me.cboUsuariosProcesados.Name = "cboUsuariosProcesados"
        Me.cboUsuariosProcesados.ResourceKeyForTooltip = Nothing
        Me.cboUsuariosProcesados.Size = New System.Drawing.Size(113, 24)
        Me.cboUsuariosProcesados.TabIndex = 244
        Me.cboUsuariosProcesados.TextoPrimerElemento = ""
        Me.cboUsuariosProcesados.ValueMember = Nothing
        '
        'FormDocumentacionCopiaAutenticada
        '
        Me.ClientSize = New System.Drawing.Size(1222, 680)
        Me.Controls.Add(Me.cboUsuariosProcesados)
        Me.Controls.Add(Me.cboUsuarios)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.textboxCol)
        Me.Controls.Add(Me.textBoxExpediente)
        Me.Controls.Add(Me.labelCol)
        Me.Controls.Add(Me.labelExp)
        Me.Controls.Add(Me.dtPickerFechaFinal)
        Me.Controls.Add(Me.labelFechaFinal)
        Me.Controls.Add(Me.dtPickerFechaInicial)
        Me.Controls.Add(Me.labelFechaInicial)
        Me.Controls.Add(Me.ButtonBuscar)
        Me.Controls.Add(Me.GridProcesados)
        Me.Controls.Add(Me.LabelProcesadas)
        Me.Controls.Add(Me.labelPendientes)
        Me.Controls.Add(Me.GridPendientes)
        Me.Name = "FormDocumentacionCopiaAutenticada"
        Me.Controls.SetChildIndex(Me.GridPendientes, 0)
        Me.Controls.SetChildIndex(Me.labelPendientes, 0)
        Me.Controls.SetChildIndex(Me.LabelProcesadas, 0)
        Me.Controls.SetChildIndex(Me.GridProcesados, 0)
        Me.Controls.SetChildIndex(Me.ButtonBuscar, 0)
        Me.Controls.SetChildIndex(Me.labelFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.dtPickerFechaInicial, 0)
        Me.Controls.SetChildIndex(Me.labelFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.dtPickerFechaFinal, 0)
        Me.Controls.SetChildIndex(Me.labelExp, 0)
        Me.Controls.SetChildIndex(Me.labelCol, 0)
        Me.Controls.SetChildIndex(Me.textBoxExpediente, 0)
        Me.Controls.SetChildIndex(Me.textboxCol, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.cboUsuarios, 0)
        Me.Controls.SetChildIndex(Me.cboUsuariosProcesados, 0)
        CType(Me.GridPendientes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GridProcesados, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GridPendientes As Gui.Forms.WinDataGrid
    Friend WithEvents labelPendientes As Gui.Forms.WinLabel
    Friend WithEvents LabelProcesadas As Gui.Forms.WinLabel
    Friend WithEvents GridProcesados As Gui.Forms.WinDataGrid
    Public WithEvents ButtonBuscar As Gui.Forms.WinButton
    Friend WithEvents dtPickerFechaFinal As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaFinal As Gui.Forms.WinLabel
    Public WithEvents dtPickerFechaInicial As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaInicial As Gui.Forms.WinLabel
    Public WithEvents textBoxExpediente As Gui.Forms.WinTextBox
    Friend WithEvents labelExp As Gui.Forms.WinLabel
    Friend WithEvents labelCol As Gui.Forms.WinLabel
    Public WithEvents textboxCol As Gui.Forms.WinTextBox
    Friend WithEvents panelBotones As PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents cboUsuarios As Gui.Forms.WinComboBox
    Friend WithEvents cboUsuariosProcesados As Gui.Forms.WinComboBox
End Class
