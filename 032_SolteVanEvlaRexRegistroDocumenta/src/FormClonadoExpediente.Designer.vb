Partial Class FormClonadoExpediente
    Inherits Gui.Forms.WinForm

    'Reemplaza a Dispose del formulario para limpiar la lista de componentes.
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

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinRoundPanel1 = New PanelRedondo
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonGuardar = New Gui.Forms.WinButton
        Me.labelTitulo = New Gui.Forms.WinLabel
        Me.dtPickerFechaEntrada = New Gui.Forms.WinDateTimePicker
        Me.labelFechaEntrada = New Gui.Forms.WinLabel
        Me.TextBoxTitulo = New Gui.Forms.WinTextBox
        Me.TextBoxCodigo = New Gui.Forms.WinTextBox
        Me.LabelCodigo = New Gui.Forms.WinLabel
        Me.checkedListDocumentos = New System.Windows.Forms.CheckedListBox
        Me.LabelDocumentos = New Gui.Forms.WinLabel
        Me.checkSuperficies = New Gui.Forms.WinCheckBox
        Me.textBoxCodigoArchivo = New Gui.Forms.WinTextBox
        Me.labelCodigoArchivo = New Gui.Forms.WinLabel
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonGuardar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(400, 232)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(152, 40)
        Me.WinRoundPanel1.TabIndex = 9
        '
        'buttonCancelar
        '
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(80, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(64, 24)
        Me.buttonCancelar.TabIndex = 4
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(64, 24)
        Me.buttonGuardar.TabIndex = 3
        Me.buttonGuardar.Text = "Aceptar"
        '
        'labelTitulo
        '
        Me.labelTitulo.AllowChangeColor = False
        Me.labelTitulo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTitulo.Location = New System.Drawing.Point(16, 40)
        Me.labelTitulo.Multiline = True
        Me.labelTitulo.Name = "labelTitulo"
        Me.labelTitulo.ReadOnly = True
        Me.labelTitulo.ResourceKeyForTooltip = Nothing
        Me.labelTitulo.Size = New System.Drawing.Size(48, 17)
        Me.labelTitulo.TabIndex = 22
        Me.labelTitulo.TabStop = False
        Me.labelTitulo.Text = "Título:"
        '
        'dtPickerFechaEntrada
        '
        Me.dtPickerFechaEntrada.AllowChangeColor = False
        Me.dtPickerFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtPickerFechaEntrada.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.dtPickerFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaEntrada.Location = New System.Drawing.Point(392, 8)
        Me.dtPickerFechaEntrada.Name = "dtPickerFechaEntrada"
        Me.dtPickerFechaEntrada.Size = New System.Drawing.Size(96, 24)
        Me.dtPickerFechaEntrada.TabIndex = 2
        '
        'labelFechaEntrada
        '
        Me.labelFechaEntrada.AllowChangeColor = False
        Me.labelFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaEntrada.Location = New System.Drawing.Point(312, 8)
        Me.labelFechaEntrada.Multiline = True
        Me.labelFechaEntrada.Name = "labelFechaEntrada"
        Me.labelFechaEntrada.ReadOnly = True
        Me.labelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.labelFechaEntrada.Size = New System.Drawing.Size(80, 24)
        Me.labelFechaEntrada.TabIndex = 24
        Me.labelFechaEntrada.TabStop = False
        Me.labelFechaEntrada.Text = "F.  Entrada:"
        '
        'TextBoxTitulo
        '
        Me.TextBoxTitulo.AllowChangeColor = False
        Me.TextBoxTitulo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxTitulo.DecimalNumber = CType(0, Long)
        Me.TextBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxTitulo.Location = New System.Drawing.Point(64, 40)
        Me.TextBoxTitulo.Name = "TextBoxTitulo"
        Me.TextBoxTitulo.NumberOfDecimalDigits = 2
        Me.TextBoxTitulo.ResourceKeyForTooltip = Nothing
        Me.TextBoxTitulo.Size = New System.Drawing.Size(488, 24)
        Me.TextBoxTitulo.StoreDecimalNumber = False
        Me.TextBoxTitulo.TabIndex = 1
        Me.TextBoxTitulo.Text = ""
        '
        'TextBoxCodigo
        '
        Me.TextBoxCodigo.AllowChangeColor = False
        Me.TextBoxCodigo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxCodigo.DecimalNumber = CType(0, Long)
        Me.TextBoxCodigo.Enabled = False
        Me.TextBoxCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxCodigo.Location = New System.Drawing.Point(64, 8)
        Me.TextBoxCodigo.MaxLength = 50
        Me.TextBoxCodigo.Name = "TextBoxCodigo"
        Me.TextBoxCodigo.NumberOfDecimalDigits = 2
        Me.TextBoxCodigo.ResourceKeyForTooltip = Nothing
        Me.TextBoxCodigo.Size = New System.Drawing.Size(70, 24)
        Me.TextBoxCodigo.StoreDecimalNumber = False
        Me.TextBoxCodigo.TabIndex = 0
        Me.TextBoxCodigo.Text = ""
        '
        'LabelCodigo
        '
        Me.LabelCodigo.AllowChangeColor = False
        Me.LabelCodigo.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelCodigo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelCodigo.Location = New System.Drawing.Point(16, 8)
        Me.LabelCodigo.Multiline = True
        Me.LabelCodigo.Name = "LabelCodigo"
        Me.LabelCodigo.ReadOnly = True
        Me.LabelCodigo.ResourceKeyForTooltip = Nothing
        Me.LabelCodigo.Size = New System.Drawing.Size(35, 24)
        Me.LabelCodigo.TabIndex = 25
        Me.LabelCodigo.TabStop = False
        Me.LabelCodigo.Text = "Cod:"
        '
        'checkedListDocumentos
        '
        Me.checkedListDocumentos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkedListDocumentos.CheckOnClick = True
        Me.checkedListDocumentos.Location = New System.Drawing.Point(16, 96)
        Me.checkedListDocumentos.Name = "checkedListDocumentos"
        Me.checkedListDocumentos.Size = New System.Drawing.Size(538, 124)
        Me.checkedListDocumentos.TabIndex = 27
        '
        'LabelDocumentos
        '
        Me.LabelDocumentos.AllowChangeColor = False
        Me.LabelDocumentos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.LabelDocumentos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelDocumentos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelDocumentos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelDocumentos.Location = New System.Drawing.Point(16, 72)
        Me.LabelDocumentos.Multiline = True
        Me.LabelDocumentos.Name = "LabelDocumentos"
        Me.LabelDocumentos.ReadOnly = True
        Me.LabelDocumentos.ResourceKeyForTooltip = Nothing
        Me.LabelDocumentos.Size = New System.Drawing.Size(88, 17)
        Me.LabelDocumentos.TabIndex = 28
        Me.LabelDocumentos.TabStop = False
        Me.LabelDocumentos.Text = "Documentos"
        '
        'checkSuperficies
        '
        Me.checkSuperficies.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.checkSuperficies.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSuperficies.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkSuperficies.Location = New System.Drawing.Point(248, 240)
        Me.checkSuperficies.Name = "checkSuperficies"
        Me.checkSuperficies.ResourceKeyForTooltip = Nothing
        Me.checkSuperficies.Size = New System.Drawing.Size(128, 24)
        Me.checkSuperficies.TabIndex = 29
        Me.checkSuperficies.Text = "Clonar Superficies"
        '
        'textBoxCodigoArchivo
        '
        Me.textBoxCodigoArchivo.AllowChangeColor = False
        Me.textBoxCodigoArchivo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxCodigoArchivo.DecimalNumber = CType(0, Long)
        Me.textBoxCodigoArchivo.Enabled = False
        Me.textBoxCodigoArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxCodigoArchivo.Location = New System.Drawing.Point(232, 8)
        Me.textBoxCodigoArchivo.MaxLength = 50
        Me.textBoxCodigoArchivo.Name = "textBoxCodigoArchivo"
        Me.textBoxCodigoArchivo.NumberOfDecimalDigits = 2
        Me.textBoxCodigoArchivo.ResourceKeyForTooltip = Nothing
        Me.textBoxCodigoArchivo.Size = New System.Drawing.Size(72, 24)
        Me.textBoxCodigoArchivo.StoreDecimalNumber = False
        Me.textBoxCodigoArchivo.TabIndex = 30
        Me.textBoxCodigoArchivo.Text = ""
        '
        'labelCodigoArchivo
        '
        Me.labelCodigoArchivo.AllowChangeColor = False
        Me.labelCodigoArchivo.BackColor = System.Drawing.SystemColors.Window
        Me.labelCodigoArchivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCodigoArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCodigoArchivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCodigoArchivo.Location = New System.Drawing.Point(144, 8)
        Me.labelCodigoArchivo.Multiline = True
        Me.labelCodigoArchivo.Name = "labelCodigoArchivo"
        Me.labelCodigoArchivo.ReadOnly = True
        Me.labelCodigoArchivo.ResourceKeyForTooltip = Nothing
        Me.labelCodigoArchivo.Size = New System.Drawing.Size(88, 24)
        Me.labelCodigoArchivo.TabIndex = 31
        Me.labelCodigoArchivo.TabStop = False
        Me.labelCodigoArchivo.Text = "Cod. Archivo :"
        '
        'FormClonadoExpediente
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(570, 280)
        Me.Controls.Add(Me.textBoxCodigoArchivo)
        Me.Controls.Add(Me.labelCodigoArchivo)
        Me.Controls.Add(Me.checkSuperficies)
        Me.Controls.Add(Me.LabelDocumentos)
        Me.Controls.Add(Me.checkedListDocumentos)
        Me.Controls.Add(Me.TextBoxCodigo)
        Me.Controls.Add(Me.LabelCodigo)
        Me.Controls.Add(Me.dtPickerFechaEntrada)
        Me.Controls.Add(Me.TextBoxTitulo)
        Me.Controls.Add(Me.labelFechaEntrada)
        Me.Controls.Add(Me.labelTitulo)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormClonadoExpediente"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Clonar Expediente"
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.labelTitulo, 0)
        Me.Controls.SetChildIndex(Me.labelFechaEntrada, 0)
        Me.Controls.SetChildIndex(Me.TextBoxTitulo, 0)
        Me.Controls.SetChildIndex(Me.dtPickerFechaEntrada, 0)
        Me.Controls.SetChildIndex(Me.LabelCodigo, 0)
        Me.Controls.SetChildIndex(Me.TextBoxCodigo, 0)
        Me.Controls.SetChildIndex(Me.checkedListDocumentos, 0)
        Me.Controls.SetChildIndex(Me.LabelDocumentos, 0)
        Me.Controls.SetChildIndex(Me.checkSuperficies, 0)
        Me.Controls.SetChildIndex(Me.labelCodigoArchivo, 0)
        Me.Controls.SetChildIndex(Me.textBoxCodigoArchivo, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents WinRoundPanel1 As PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As Gui.Forms.WinButton
    Friend WithEvents labelTitulo As Gui.Forms.WinLabel
    Friend WithEvents dtPickerFechaEntrada As Gui.Forms.WinDateTimePicker
    Friend WithEvents labelFechaEntrada As Gui.Forms.WinLabel
    Protected Friend WithEvents TextBoxCodigo As Gui.Forms.WinTextBox
    Friend WithEvents LabelCodigo As Gui.Forms.WinLabel
    Public WithEvents TextBoxTitulo As Gui.Forms.WinTextBox
    Friend WithEvents checkedListDocumentos As System.Windows.Forms.CheckedListBox
    Friend WithEvents LabelDocumentos As Gui.Forms.WinLabel
    Friend WithEvents checkSuperficies As Gui.Forms.WinCheckBox
    Protected Friend WithEvents textBoxCodigoArchivo As Gui.Forms.WinTextBox
    Friend WithEvents labelCodigoArchivo As Gui.Forms.WinLabel

End Class
