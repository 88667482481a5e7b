Partial Class FormGeneracionCSB
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents panelBotones As Gui.Forms.WinRoundPanel
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonAceptar As Gui.Forms.WinButton
    Friend WithEvents labelCuenta As Gui.Forms.WinLabel
    Friend WithEvents labelFecha As Gui.Forms.WinLabel
    Friend WithEvents textBoxOficina As Gui.Forms.WinTextBox
    Friend WithEvents textBoxEntidad As Gui.Forms.WinTextBox
    Friend WithEvents TextBoxDC As Gui.Forms.WinTextBox
    Friend WithEvents textBoxCuenta As Gui.Forms.WinTextBox
    Friend WithEvents dtFecha As Gui.Forms.WinDateTimePicker
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.panelBotones = New Gui.Forms.WinRoundPanel
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.textBoxOficina = New Gui.Forms.WinTextBox
        Me.textBoxEntidad = New Gui.Forms.WinTextBox
        Me.labelCuenta = New Gui.Forms.WinLabel
        Me.TextBoxDC = New Gui.Forms.WinTextBox
        Me.textBoxCuenta = New Gui.Forms.WinTextBox
        Me.labelFecha = New Gui.Forms.WinLabel
        Me.dtFecha = New Gui.Forms.WinDateTimePicker
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelBotones
        '
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(240, 80)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 35)
        Me.panelBotones.TabIndex = 262
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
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
        'textBoxOficina
        '
        Me.textBoxOficina.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBoxOficina.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxOficina.DecimalNumber = 0.0R
        Me.textBoxOficina.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxOficina.Location = New System.Drawing.Point(224, 40)
        Me.textBoxOficina.MaxLength = 4
        Me.textBoxOficina.Name = "textBoxOficina"
        Me.textBoxOficina.NumberOfDecimalDigits = 2
        Me.textBoxOficina.ResourceKeyForTooltip = Nothing
        Me.textBoxOficina.Size = New System.Drawing.Size(40, 24)
        Me.textBoxOficina.StoreDecimalNumber = False
        Me.textBoxOficina.TabIndex = 263
        Me.textBoxOficina.Text = ""
        '
        'textBoxEntidad
        '
        Me.textBoxEntidad.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBoxEntidad.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxEntidad.DecimalNumber = 0.0R
        Me.textBoxEntidad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxEntidad.Location = New System.Drawing.Point(176, 40)
        Me.textBoxEntidad.MaxLength = 4
        Me.textBoxEntidad.Name = "textBoxEntidad"
        Me.textBoxEntidad.NumberOfDecimalDigits = 2
        Me.textBoxEntidad.ResourceKeyForTooltip = Nothing
        Me.textBoxEntidad.Size = New System.Drawing.Size(40, 24)
        Me.textBoxEntidad.StoreDecimalNumber = False
        Me.textBoxEntidad.TabIndex = 264
        Me.textBoxEntidad.Text = ""
        '
        'labelCuenta
        '
        Me.labelCuenta.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelCuenta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCuenta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCuenta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCuenta.Location = New System.Drawing.Point(8, 40)
        Me.labelCuenta.Multiline = True
        Me.labelCuenta.Name = "labelCuenta"
        Me.labelCuenta.ReadOnly = True
        Me.labelCuenta.ResourceKeyForTooltip = Nothing
        Me.labelCuenta.Size = New System.Drawing.Size(168, 25)
        Me.labelCuenta.TabIndex = 267
        Me.labelCuenta.TabStop = False
        Me.labelCuenta.Text = "Cuenta para Transferencias"
        '
        'TextBoxDC
        '
        Me.TextBoxDC.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TextBoxDC.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxDC.DecimalNumber = 0.0R
        Me.TextBoxDC.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxDC.Location = New System.Drawing.Point(272, 40)
        Me.TextBoxDC.MaxLength = 2
        Me.TextBoxDC.Name = "TextBoxDC"
        Me.TextBoxDC.NumberOfDecimalDigits = 2
        Me.TextBoxDC.ResourceKeyForTooltip = Nothing
        Me.TextBoxDC.Size = New System.Drawing.Size(32, 24)
        Me.TextBoxDC.StoreDecimalNumber = False
        Me.TextBoxDC.TabIndex = 268
        Me.TextBoxDC.Text = ""
        '
        'textBoxCuenta
        '
        Me.textBoxCuenta.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.textBoxCuenta.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxCuenta.DecimalNumber = 0.0R
        Me.textBoxCuenta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxCuenta.Location = New System.Drawing.Point(312, 40)
        Me.textBoxCuenta.MaxLength = 15
        Me.textBoxCuenta.Name = "textBoxCuenta"
        Me.textBoxCuenta.NumberOfDecimalDigits = 2
        Me.textBoxCuenta.ResourceKeyForTooltip = Nothing
        Me.textBoxCuenta.Size = New System.Drawing.Size(112, 24)
        Me.textBoxCuenta.StoreDecimalNumber = False
        Me.textBoxCuenta.TabIndex = 269
        Me.textBoxCuenta.Text = ""
        '
        'labelFecha
        '
        Me.labelFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFecha.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFecha.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFecha.Location = New System.Drawing.Point(120, 8)
        Me.labelFecha.Multiline = True
        Me.labelFecha.Name = "labelFecha"
        Me.labelFecha.ReadOnly = True
        Me.labelFecha.ResourceKeyForTooltip = Nothing
        Me.labelFecha.Size = New System.Drawing.Size(56, 25)
        Me.labelFecha.TabIndex = 271
        Me.labelFecha.TabStop = False
        Me.labelFecha.Text = "Fecha"
        '
        'dtFecha
        '
        Me.dtFecha.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.dtFecha.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.dtFecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFecha.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFecha.Location = New System.Drawing.Point(176, 8)
        Me.dtFecha.Name = "dtFecha"
        Me.dtFecha.Size = New System.Drawing.Size(96, 24)
        Me.dtFecha.TabIndex = 278
        Me.dtFecha.Value = New Date(2003, 9, 12, 12, 2, 37, 781)
        '
        'FormGeneracionCSB
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(458, 128)
        Me.Controls.Add(Me.dtFecha)
        Me.Controls.Add(Me.labelFecha)
        Me.Controls.Add(Me.textBoxCuenta)
        Me.Controls.Add(Me.TextBoxDC)
        Me.Controls.Add(Me.labelCuenta)
        Me.Controls.Add(Me.textBoxEntidad)
        Me.Controls.Add(Me.textBoxOficina)
        Me.Controls.Add(Me.panelBotones)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormGeneracionCSB"
        Me.Text = "Generar CSB"
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.textBoxOficina, 0)
        Me.Controls.SetChildIndex(Me.textBoxEntidad, 0)
        Me.Controls.SetChildIndex(Me.labelCuenta, 0)
        Me.Controls.SetChildIndex(Me.TextBoxDC, 0)
        Me.Controls.SetChildIndex(Me.textBoxCuenta, 0)
        Me.Controls.SetChildIndex(Me.labelFecha, 0)
        Me.Controls.SetChildIndex(Me.dtFecha, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
