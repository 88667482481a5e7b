<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UCDatosPersona
    Inherits Gui.Forms.WinUserControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.WinGroupBoxDPersonales = New Gui.Forms.WinGroupBox
        Me.WinPictureBoxFirmaCol = New Gui.Forms.WinPictureBox
        Me.WinLabelTipoPersona = New Gui.Forms.WinLabel
        Me.WinLabelSexo = New Gui.Forms.WinLabel
        Me.WinDateTimePickerNacimiento = New Gui.Forms.WinDateTimePicker
        Me.WinLabelValorEdad = New Gui.Forms.WinLabel
        Me.WinLabelEdad = New Gui.Forms.WinLabel
        Me.WinPictureBoxFotoCol = New Gui.Forms.WinPictureBox
        Me.WinTextBoxObservaciones = New Gui.Forms.WinTextBox
        Me.WinLabelObservaciones = New Gui.Forms.WinLabel
        Me.WinTextBoxSApellido = New Gui.Forms.WinTextBox
        Me.WinLabelSApellido = New Gui.Forms.WinLabel
        Me.WinTextBoxPApellido = New Gui.Forms.WinTextBox
        Me.WinTextBoxNombre = New Gui.Forms.WinTextBox
        Me.WinTextBoxNIF = New Gui.Forms.WinTextBox
        Me.WinLabelNacimiento = New Gui.Forms.WinLabel
        Me.WinLabelPApellido = New Gui.Forms.WinLabel
        Me.WinLabelNombre = New Gui.Forms.WinLabel
        Me.WinLabelNIF = New Gui.Forms.WinLabel
        Me.WinRadioButtonMujer = New Gui.Forms.WinRadioButton
        Me.WinRadioButtonHombre = New Gui.Forms.WinRadioButton
        Me.WinCheckBoxEncargante = New Gui.Forms.WinCheckBox
        Me.WinCheckBoxEmpleado = New Gui.Forms.WinCheckBox
        Me.WinCheckBoxArquitecto = New Gui.Forms.WinCheckBox
        Me.WinGroupBoxDPersonales.SuspendLayout()
        CType(Me.WinPictureBoxFirmaCol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinPictureBoxFotoCol, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WinGroupBoxDPersonales
        '
        Me.WinGroupBoxDPersonales.AllowChangeColor = False
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinPictureBoxFirmaCol)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelTipoPersona)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelSexo)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinDateTimePickerNacimiento)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelValorEdad)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelEdad)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinPictureBoxFotoCol)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinTextBoxObservaciones)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelObservaciones)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinTextBoxSApellido)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelSApellido)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinTextBoxPApellido)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinTextBoxNombre)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinTextBoxNIF)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelNacimiento)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelPApellido)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelNombre)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinLabelNIF)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinRadioButtonMujer)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinRadioButtonHombre)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinCheckBoxEncargante)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinCheckBoxEmpleado)
        Me.WinGroupBoxDPersonales.Controls.Add(Me.WinCheckBoxArquitecto)
        Me.WinGroupBoxDPersonales.Dock = System.Windows.Forms.DockStyle.Fill
        Me.WinGroupBoxDPersonales.enabled = True
        Me.WinGroupBoxDPersonales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDPersonales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinGroupBoxDPersonales.Location = New System.Drawing.Point(0, 0)
        Me.WinGroupBoxDPersonales.Name = "WinGroupBoxDPersonales"
        Me.WinGroupBoxDPersonales.Size = New System.Drawing.Size(715, 163)
        Me.WinGroupBoxDPersonales.TabIndex = 3
        Me.WinGroupBoxDPersonales.TabStop = False
        Me.WinGroupBoxDPersonales.text = "Datos Personales "
        Me.WinGroupBoxDPersonales.text = "Datos Personales "
        Me.WinGroupBoxDPersonales.UseLabelTitle = True
        '
        'WinPictureBoxFirmaCol
        '
        Me.WinPictureBoxFirmaCol.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureBoxFirmaCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxFirmaCol.Location = New System.Drawing.Point(555, 100)
        Me.WinPictureBoxFirmaCol.Name = "WinPictureBoxFirmaCol"
        Me.WinPictureBoxFirmaCol.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxFirmaCol.Size = New System.Drawing.Size(150, 55)
        Me.WinPictureBoxFirmaCol.TabIndex = 28
        Me.WinPictureBoxFirmaCol.TabStop = False
        '
        'WinLabelTipoPersona
        '
        Me.WinLabelTipoPersona.AllowChangeColor = False
        Me.WinLabelTipoPersona.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelTipoPersona.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTipoPersona.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTipoPersona.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelTipoPersona.Location = New System.Drawing.Point(425, 15)
        Me.WinLabelTipoPersona.Multiline = True
        Me.WinLabelTipoPersona.Name = "WinLabelTipoPersona"
        Me.WinLabelTipoPersona.ReadOnly = True
        Me.WinLabelTipoPersona.ResourceKeyForTooltip = Nothing
        Me.WinLabelTipoPersona.Size = New System.Drawing.Size(105, 20)
        Me.WinLabelTipoPersona.TabIndex = 27
        Me.WinLabelTipoPersona.TabStop = False
        Me.WinLabelTipoPersona.Text = "Tipo Persona:"
        '
        'WinLabelSexo
        '
        Me.WinLabelSexo.AllowChangeColor = False
        Me.WinLabelSexo.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelSexo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSexo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSexo.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelSexo.Location = New System.Drawing.Point(280, 15)
        Me.WinLabelSexo.Multiline = True
        Me.WinLabelSexo.Name = "WinLabelSexo"
        Me.WinLabelSexo.ReadOnly = True
        Me.WinLabelSexo.ResourceKeyForTooltip = Nothing
        Me.WinLabelSexo.Size = New System.Drawing.Size(85, 20)
        Me.WinLabelSexo.TabIndex = 26
        Me.WinLabelSexo.TabStop = False
        Me.WinLabelSexo.Text = "Sexo:"
        '
        'WinDateTimePickerNacimiento
        '
        Me.WinDateTimePickerNacimiento.AllowChangeColor = False
        Me.WinDateTimePickerNacimiento.BackColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.WinDateTimePickerNacimiento.Checked = False
        Me.WinDateTimePickerNacimiento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinDateTimePickerNacimiento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerNacimiento.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.WinDateTimePickerNacimiento.Location = New System.Drawing.Point(90, 125)
        Me.WinDateTimePickerNacimiento.Name = "WinDateTimePickerNacimiento"
        Me.WinDateTimePickerNacimiento.ShowCheckBox = True
        Me.WinDateTimePickerNacimiento.Size = New System.Drawing.Size(108, 24)
        Me.WinDateTimePickerNacimiento.TabIndex = 4
        '
        'WinLabelValorEdad
        '
        Me.WinLabelValorEdad.AllowChangeColor = False
        Me.WinLabelValorEdad.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelValorEdad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelValorEdad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelValorEdad.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelValorEdad.Location = New System.Drawing.Point(200, 125)
        Me.WinLabelValorEdad.Multiline = True
        Me.WinLabelValorEdad.Name = "WinLabelValorEdad"
        Me.WinLabelValorEdad.ReadOnly = True
        Me.WinLabelValorEdad.ResourceKeyForTooltip = Nothing
        Me.WinLabelValorEdad.Size = New System.Drawing.Size(20, 17)
        Me.WinLabelValorEdad.TabIndex = 25
        Me.WinLabelValorEdad.TabStop = False
        Me.WinLabelValorEdad.Visible = False
        '
        'WinLabelEdad
        '
        Me.WinLabelEdad.AllowChangeColor = False
        Me.WinLabelEdad.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelEdad.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelEdad.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelEdad.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelEdad.Location = New System.Drawing.Point(220, 125)
        Me.WinLabelEdad.Multiline = True
        Me.WinLabelEdad.Name = "WinLabelEdad"
        Me.WinLabelEdad.ReadOnly = True
        Me.WinLabelEdad.ResourceKeyForTooltip = Nothing
        Me.WinLabelEdad.Size = New System.Drawing.Size(35, 17)
        Me.WinLabelEdad.TabIndex = 23
        Me.WinLabelEdad.TabStop = False
        Me.WinLabelEdad.Text = "Años"
        Me.WinLabelEdad.Visible = False
        '
        'WinPictureBoxFotoCol
        '
        Me.WinPictureBoxFotoCol.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureBoxFotoCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxFotoCol.Location = New System.Drawing.Point(595, 15)
        Me.WinPictureBoxFotoCol.Name = "WinPictureBoxFotoCol"
        Me.WinPictureBoxFotoCol.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxFotoCol.Size = New System.Drawing.Size(65, 80)
        Me.WinPictureBoxFotoCol.TabIndex = 22
        Me.WinPictureBoxFotoCol.TabStop = False
        '
        'WinTextBoxObservaciones
        '
        Me.WinTextBoxObservaciones.AllowChangeColor = False
        Me.WinTextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxObservaciones.DecimalNumber = 0.0R
        Me.WinTextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxObservaciones.Location = New System.Drawing.Point(280, 95)
        Me.WinTextBoxObservaciones.MaxLength = 250
        Me.WinTextBoxObservaciones.Multiline = True
        Me.WinTextBoxObservaciones.Name = "WinTextBoxObservaciones"
        Me.WinTextBoxObservaciones.NumberOfDecimalDigits = 2
        Me.WinTextBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxObservaciones.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.WinTextBoxObservaciones.Size = New System.Drawing.Size(260, 58)
        Me.WinTextBoxObservaciones.StoreDecimalNumber = False
        Me.WinTextBoxObservaciones.TabIndex = 9
        '
        'WinLabelObservaciones
        '
        Me.WinLabelObservaciones.AllowChangeColor = False
        Me.WinLabelObservaciones.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelObservaciones.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelObservaciones.Location = New System.Drawing.Point(280, 75)
        Me.WinLabelObservaciones.Multiline = True
        Me.WinLabelObservaciones.Name = "WinLabelObservaciones"
        Me.WinLabelObservaciones.ReadOnly = True
        Me.WinLabelObservaciones.ResourceKeyForTooltip = Nothing
        Me.WinLabelObservaciones.Size = New System.Drawing.Size(120, 20)
        Me.WinLabelObservaciones.TabIndex = 20
        Me.WinLabelObservaciones.TabStop = False
        Me.WinLabelObservaciones.Text = "Observaciones"
        '
        'WinTextBoxSApellido
        '
        Me.WinTextBoxSApellido.AllowChangeColor = False
        Me.WinTextBoxSApellido.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.WinTextBoxSApellido.DecimalNumber = 0.0R
        Me.WinTextBoxSApellido.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxSApellido.Location = New System.Drawing.Point(90, 98)
        Me.WinTextBoxSApellido.MaxLength = 50
        Me.WinTextBoxSApellido.Name = "WinTextBoxSApellido"
        Me.WinTextBoxSApellido.NumberOfDecimalDigits = 2
        Me.WinTextBoxSApellido.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxSApellido.Size = New System.Drawing.Size(160, 24)
        Me.WinTextBoxSApellido.StoreDecimalNumber = False
        Me.WinTextBoxSApellido.TabIndex = 3
        '
        'WinLabelSApellido
        '
        Me.WinLabelSApellido.AllowChangeColor = False
        Me.WinLabelSApellido.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelSApellido.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSApellido.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelSApellido.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelSApellido.Location = New System.Drawing.Point(8, 98)
        Me.WinLabelSApellido.Multiline = True
        Me.WinLabelSApellido.Name = "WinLabelSApellido"
        Me.WinLabelSApellido.ReadOnly = True
        Me.WinLabelSApellido.ResourceKeyForTooltip = Nothing
        Me.WinLabelSApellido.Size = New System.Drawing.Size(72, 24)
        Me.WinLabelSApellido.TabIndex = 6
        Me.WinLabelSApellido.TabStop = False
        Me.WinLabelSApellido.Text = "Apellido 2:"
        '
        'WinTextBoxPApellido
        '
        Me.WinTextBoxPApellido.AllowChangeColor = False
        Me.WinTextBoxPApellido.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxPApellido.DecimalNumber = 0.0R
        Me.WinTextBoxPApellido.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxPApellido.Location = New System.Drawing.Point(90, 72)
        Me.WinTextBoxPApellido.MaxLength = 50
        Me.WinTextBoxPApellido.Name = "WinTextBoxPApellido"
        Me.WinTextBoxPApellido.NumberOfDecimalDigits = 2
        Me.WinTextBoxPApellido.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxPApellido.Size = New System.Drawing.Size(160, 24)
        Me.WinTextBoxPApellido.StoreDecimalNumber = False
        Me.WinTextBoxPApellido.TabIndex = 2
        '
        'WinTextBoxNombre
        '
        Me.WinTextBoxNombre.AllowChangeColor = False
        Me.WinTextBoxNombre.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNombre.DecimalNumber = 0.0R
        Me.WinTextBoxNombre.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNombre.Location = New System.Drawing.Point(90, 46)
        Me.WinTextBoxNombre.MaxLength = 50
        Me.WinTextBoxNombre.Name = "WinTextBoxNombre"
        Me.WinTextBoxNombre.NumberOfDecimalDigits = 2
        Me.WinTextBoxNombre.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNombre.Size = New System.Drawing.Size(160, 24)
        Me.WinTextBoxNombre.StoreDecimalNumber = False
        Me.WinTextBoxNombre.TabIndex = 1
        '
        'WinTextBoxNIF
        '
        Me.WinTextBoxNIF.AllowChangeColor = False
        Me.WinTextBoxNIF.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNIF.DecimalNumber = 0.0R
        Me.WinTextBoxNIF.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNIF.Location = New System.Drawing.Point(90, 20)
        Me.WinTextBoxNIF.MaxLength = 15
        Me.WinTextBoxNIF.Name = "WinTextBoxNIF"
        Me.WinTextBoxNIF.NumberOfDecimalDigits = 2
        Me.WinTextBoxNIF.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNIF.Size = New System.Drawing.Size(160, 24)
        Me.WinTextBoxNIF.StoreDecimalNumber = False
        Me.WinTextBoxNIF.TabIndex = 0
        '
        'WinLabelNacimiento
        '
        Me.WinLabelNacimiento.AllowChangeColor = False
        Me.WinLabelNacimiento.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelNacimiento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNacimiento.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNacimiento.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelNacimiento.Location = New System.Drawing.Point(8, 125)
        Me.WinLabelNacimiento.Multiline = True
        Me.WinLabelNacimiento.Name = "WinLabelNacimiento"
        Me.WinLabelNacimiento.ReadOnly = True
        Me.WinLabelNacimiento.ResourceKeyForTooltip = Nothing
        Me.WinLabelNacimiento.Size = New System.Drawing.Size(75, 24)
        Me.WinLabelNacimiento.TabIndex = 8
        Me.WinLabelNacimiento.TabStop = False
        Me.WinLabelNacimiento.Text = "Nacimiento:"
        '
        'WinLabelPApellido
        '
        Me.WinLabelPApellido.AllowChangeColor = False
        Me.WinLabelPApellido.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelPApellido.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelPApellido.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelPApellido.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelPApellido.Location = New System.Drawing.Point(8, 72)
        Me.WinLabelPApellido.Multiline = True
        Me.WinLabelPApellido.Name = "WinLabelPApellido"
        Me.WinLabelPApellido.ReadOnly = True
        Me.WinLabelPApellido.ResourceKeyForTooltip = Nothing
        Me.WinLabelPApellido.Size = New System.Drawing.Size(77, 24)
        Me.WinLabelPApellido.TabIndex = 4
        Me.WinLabelPApellido.TabStop = False
        Me.WinLabelPApellido.Text = "Apellido 1:"
        '
        'WinLabelNombre
        '
        Me.WinLabelNombre.AllowChangeColor = False
        Me.WinLabelNombre.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelNombre.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNombre.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNombre.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelNombre.Location = New System.Drawing.Point(8, 46)
        Me.WinLabelNombre.Multiline = True
        Me.WinLabelNombre.Name = "WinLabelNombre"
        Me.WinLabelNombre.ReadOnly = True
        Me.WinLabelNombre.ResourceKeyForTooltip = Nothing
        Me.WinLabelNombre.Size = New System.Drawing.Size(67, 24)
        Me.WinLabelNombre.TabIndex = 2
        Me.WinLabelNombre.TabStop = False
        Me.WinLabelNombre.Text = "Nombre:"
        '
        'WinLabelNIF
        '
        Me.WinLabelNIF.AllowChangeColor = False
        Me.WinLabelNIF.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.WinLabelNIF.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNIF.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNIF.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelNIF.Location = New System.Drawing.Point(8, 20)
        Me.WinLabelNIF.Multiline = True
        Me.WinLabelNIF.Name = "WinLabelNIF"
        Me.WinLabelNIF.ReadOnly = True
        Me.WinLabelNIF.ResourceKeyForTooltip = Nothing
        Me.WinLabelNIF.Size = New System.Drawing.Size(72, 24)
        Me.WinLabelNIF.TabIndex = 0
        Me.WinLabelNIF.TabStop = False
        Me.WinLabelNIF.Text = "NIF:"
        '
        'WinRadioButtonMujer
        '
        Me.WinRadioButtonMujer.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioButtonMujer.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinRadioButtonMujer.Location = New System.Drawing.Point(290, 52)
        Me.WinRadioButtonMujer.Name = "WinRadioButtonMujer"
        Me.WinRadioButtonMujer.ResourceKeyForTooltip = Nothing
        Me.WinRadioButtonMujer.Size = New System.Drawing.Size(80, 15)
        Me.WinRadioButtonMujer.TabIndex = 5
        Me.WinRadioButtonMujer.Text = "Mujer"
        '
        'WinRadioButtonHombre
        '
        Me.WinRadioButtonHombre.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinRadioButtonHombre.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinRadioButtonHombre.Location = New System.Drawing.Point(290, 35)
        Me.WinRadioButtonHombre.Name = "WinRadioButtonHombre"
        Me.WinRadioButtonHombre.ResourceKeyForTooltip = Nothing
        Me.WinRadioButtonHombre.Size = New System.Drawing.Size(80, 15)
        Me.WinRadioButtonHombre.TabIndex = 5
        Me.WinRadioButtonHombre.Text = "Hombre"
        '
        'WinCheckBoxEncargante
        '
        Me.WinCheckBoxEncargante.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxEncargante.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinCheckBoxEncargante.Location = New System.Drawing.Point(440, 65)
        Me.WinCheckBoxEncargante.Name = "WinCheckBoxEncargante"
        Me.WinCheckBoxEncargante.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxEncargante.Size = New System.Drawing.Size(80, 16)
        Me.WinCheckBoxEncargante.TabIndex = 8
        Me.WinCheckBoxEncargante.Text = "Encargante"
        '
        'WinCheckBoxEmpleado
        '
        Me.WinCheckBoxEmpleado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxEmpleado.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinCheckBoxEmpleado.Location = New System.Drawing.Point(440, 50)
        Me.WinCheckBoxEmpleado.Name = "WinCheckBoxEmpleado"
        Me.WinCheckBoxEmpleado.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxEmpleado.Size = New System.Drawing.Size(80, 16)
        Me.WinCheckBoxEmpleado.TabIndex = 7
        Me.WinCheckBoxEmpleado.Text = "Empleado"
        '
        'WinCheckBoxArquitecto
        '
        Me.WinCheckBoxArquitecto.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxArquitecto.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinCheckBoxArquitecto.Location = New System.Drawing.Point(440, 35)
        Me.WinCheckBoxArquitecto.Name = "WinCheckBoxArquitecto"
        Me.WinCheckBoxArquitecto.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxArquitecto.Size = New System.Drawing.Size(80, 16)
        Me.WinCheckBoxArquitecto.TabIndex = 6
        Me.WinCheckBoxArquitecto.Text = "Arquitecto"
        '
        'UCDatosPersona
        '
        Me.BackColor = System.Drawing.Color.FromArgb(251, 251, 253)
        Me.Controls.Add(Me.WinGroupBoxDPersonales)
        Me.Name = "UCDatosPersona"
        Me.Size = New System.Drawing.Size(715, 163)
        Me.WinGroupBoxDPersonales.ResumeLayout(False)
        Me.WinGroupBoxDPersonales.PerformLayout()
        CType(Me.WinPictureBoxFirmaCol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinPictureBoxFotoCol, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents WinGroupBoxDPersonales As Gui.Forms.WinGroupBox
    Public WithEvents WinTextBoxObservaciones As Gui.Forms.WinTextBox
    Public WithEvents WinLabelObservaciones As Gui.Forms.WinLabel
    Public WithEvents WinRadioButtonMujer As Gui.Forms.WinRadioButton
    Public WithEvents WinRadioButtonHombre As Gui.Forms.WinRadioButton
    Public WithEvents WinCheckBoxEncargante As Gui.Forms.WinCheckBox
    Public WithEvents WinCheckBoxEmpleado As Gui.Forms.WinCheckBox
    Public WithEvents WinCheckBoxArquitecto As Gui.Forms.WinCheckBox
    Public WithEvents WinTextBoxSApellido As Gui.Forms.WinTextBox
    Public WithEvents WinLabelSApellido As Gui.Forms.WinLabel
    Public WithEvents WinTextBoxPApellido As Gui.Forms.WinTextBox
    Public WithEvents WinTextBoxNombre As Gui.Forms.WinTextBox
    Public WithEvents WinTextBoxNIF As Gui.Forms.WinTextBox
    Public WithEvents WinLabelNacimiento As Gui.Forms.WinLabel
    Public WithEvents WinLabelPApellido As Gui.Forms.WinLabel
    Public WithEvents WinLabelNombre As Gui.Forms.WinLabel
    Public WithEvents WinLabelNIF As Gui.Forms.WinLabel
    Public WithEvents WinPictureBoxFotoCol As Gui.Forms.WinPictureBox
    Public WithEvents WinLabelEdad As Gui.Forms.WinLabel
    Friend WithEvents WinLabelValorEdad As Gui.Forms.WinLabel
    Public WithEvents WinDateTimePickerNacimiento As Gui.Forms.WinDateTimePicker
    Public WithEvents WinLabelSexo As Gui.Forms.WinLabel
    Public WithEvents WinLabelTipoPersona As Gui.Forms.WinLabel
    Public WithEvents WinPictureBoxFirmaCol As Gui.Forms.WinPictureBox
End Class
