Partial Class FormLibroDeOrdenes
    Inherits Gui.Forms.WinForm

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    Friend WithEvents LabelCoordinadorSS As Gui.Forms.WinLabel
    Friend WithEvents TextBoxCoordinadorSS As Gui.Forms.WinTextBox
    Friend WithEvents LabelFLicencia As Gui.Forms.WinLabel
    Friend WithEvents DateTimePickerFLicencia As Gui.Forms.WinDateTimePicker
    Friend WithEvents DateTimePickerFFinalizacion As Gui.Forms.WinDateTimePicker
    Friend WithEvents LabelFFinalizacion As Gui.Forms.WinLabel
    Friend WithEvents WinButtonGuardar As Gui.Forms.WinButton
    Friend WithEvents WinButtonCancelar As Gui.Forms.WinButton
    Friend WithEvents WinRoundPanel1 As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents TextboxCodigoExpediente As Gui.Forms.WinTextBox
    Friend WithEvents LabelFExpedicion As Gui.Forms.WinLabel
    Friend WithEvents LabelFInicio As Gui.Forms.WinLabel
    Friend WithEvents LabelAparejador As Gui.Forms.WinLabel
    Friend WithEvents TextBoxAparejador As Gui.Forms.WinTextBox
    Friend WithEvents LabelConstructor As Gui.Forms.WinLabel
    Friend WithEvents LabelArquitecto As Gui.Forms.WinLabel
    Friend WithEvents LabelPropietario As Gui.Forms.WinLabel
    Friend WithEvents DateTimePickerFExpedicion As Gui.Forms.WinDateTimePicker
    Friend WithEvents DateTimePickerFInicio As Gui.Forms.WinDateTimePicker
    Friend WithEvents PrintPreviewDialogLOrdenes As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents LabelCodigoExpediente As Gui.Forms.WinLabel
    Friend WithEvents LabelTitulo As Gui.Forms.WinLabel
    Friend WithEvents LabelNumero As Gui.Forms.WinLabel
    Friend WithEvents TextBoxTitulo As Gui.Forms.WinTextBox
    Friend WithEvents TextBoxNumero As Gui.Forms.WinTextBox
    Friend WithEvents TextBoxConstructor As Gui.Forms.WinTextBox
    Friend WithEvents TextBoxArquitecto As Gui.Forms.WinTextBox
    Friend WithEvents TextBoxPropietario As Gui.Forms.WinTextBox
    Friend WithEvents PrintPreviewDialogLibroOrdenes As System.Windows.Forms.PrintPreviewDialog
    Protected Friend WithEvents RecordNavigationControlLOrdenes As Syncfusion.Windows.Forms.RecordNavigationControl
    Friend WithEvents WinLabelSituacionDato As Gui.Forms.WinLabel
    Friend WithEvents WinLabelSituacion As Gui.Forms.WinLabel
    Friend WithEvents checkBoxImpreso As Gui.Forms.WinCheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormLibroDeOrdenes))
        Me.LabelTitulo = New Gui.Forms.WinLabel
        Me.TextBoxTitulo = New Gui.Forms.WinTextBox
        Me.LabelFExpedicion = New Gui.Forms.WinLabel
        Me.LabelFInicio = New Gui.Forms.WinLabel
        Me.LabelNumero = New Gui.Forms.WinLabel
        Me.TextBoxNumero = New Gui.Forms.WinTextBox
        Me.LabelAparejador = New Gui.Forms.WinLabel
        Me.TextBoxAparejador = New Gui.Forms.WinTextBox
        Me.LabelConstructor = New Gui.Forms.WinLabel
        Me.TextBoxConstructor = New Gui.Forms.WinTextBox
        Me.LabelArquitecto = New Gui.Forms.WinLabel
        Me.TextBoxArquitecto = New Gui.Forms.WinTextBox
        Me.LabelPropietario = New Gui.Forms.WinLabel
        Me.WinButtonGuardar = New Gui.Forms.WinButton
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.DateTimePickerFExpedicion = New Gui.Forms.WinDateTimePicker
        Me.DateTimePickerFInicio = New Gui.Forms.WinDateTimePicker
        Me.RecordNavigationControlLOrdenes = New Syncfusion.Windows.Forms.RecordNavigationControl
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.TextboxCodigoExpediente = New Gui.Forms.WinTextBox
        Me.LabelCodigoExpediente = New Gui.Forms.WinLabel
        Me.TextBoxPropietario = New Gui.Forms.WinTextBox
        Me.PrintPreviewDialogLibroOrdenes = New System.Windows.Forms.PrintPreviewDialog
        Me.WinLabelSituacionDato = New Gui.Forms.WinLabel
        Me.WinLabelSituacion = New Gui.Forms.WinLabel
        Me.checkBoxImpreso = New Gui.Forms.WinCheckBox
        Me.LabelCoordinadorSS = New Gui.Forms.WinLabel
        Me.TextBoxCoordinadorSS = New Gui.Forms.WinTextBox
        Me.LabelFLicencia = New Gui.Forms.WinLabel
        Me.DateTimePickerFLicencia = New Gui.Forms.WinDateTimePicker
        Me.DateTimePickerFFinalizacion = New Gui.Forms.WinDateTimePicker
        Me.LabelFFinalizacion = New Gui.Forms.WinLabel
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LabelTitulo
        '
        Me.LabelTitulo.AllowChangeColor = False
        Me.LabelTitulo.BackColor = System.Drawing.SystemColors.Window
        Me.LabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelTitulo.Location = New System.Drawing.Point(16, 56)
        Me.LabelTitulo.Multiline = True
        Me.LabelTitulo.Name = "LabelTitulo"
        Me.LabelTitulo.ReadOnly = True
        Me.LabelTitulo.ResourceKeyForTooltip = Nothing
        Me.LabelTitulo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelTitulo.Size = New System.Drawing.Size(64, 21)
        Me.LabelTitulo.TabIndex = 4
        Me.LabelTitulo.TabStop = False
        Me.LabelTitulo.Text = "Obra:"
        '
        'TextBoxTitulo
        '
        Me.TextBoxTitulo.AllowChangeColor = False
        Me.TextBoxTitulo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxTitulo.DecimalNumber = 0
        Me.TextBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxTitulo.Location = New System.Drawing.Point(88, 56)
        Me.TextBoxTitulo.MaxLength = 250
        Me.TextBoxTitulo.Name = "TextBoxTitulo"
        Me.TextBoxTitulo.NumberOfDecimalDigits = 2
        Me.TextBoxTitulo.ResourceKeyForTooltip = Nothing
        Me.TextBoxTitulo.Size = New System.Drawing.Size(512, 24)
        Me.TextBoxTitulo.StoreDecimalNumber = False
        Me.TextBoxTitulo.TabIndex = 5
        '
        'LabelFExpedicion
        '
        Me.LabelFExpedicion.AllowChangeColor = False
        Me.LabelFExpedicion.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFExpedicion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFExpedicion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFExpedicion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFExpedicion.Location = New System.Drawing.Point(16, 136)
        Me.LabelFExpedicion.Multiline = True
        Me.LabelFExpedicion.Name = "LabelFExpedicion"
        Me.LabelFExpedicion.ReadOnly = True
        Me.LabelFExpedicion.ResourceKeyForTooltip = Nothing
        Me.LabelFExpedicion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFExpedicion.Size = New System.Drawing.Size(116, 21)
        Me.LabelFExpedicion.TabIndex = 6
        Me.LabelFExpedicion.TabStop = False
        Me.LabelFExpedicion.Text = "Fecha Expedición:"
        '
        'LabelFInicio
        '
        Me.LabelFInicio.AllowChangeColor = False
        Me.LabelFInicio.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFInicio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFInicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFInicio.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFInicio.Location = New System.Drawing.Point(368, 136)
        Me.LabelFInicio.Multiline = True
        Me.LabelFInicio.Name = "LabelFInicio"
        Me.LabelFInicio.ReadOnly = True
        Me.LabelFInicio.ResourceKeyForTooltip = Nothing
        Me.LabelFInicio.Size = New System.Drawing.Size(112, 21)
        Me.LabelFInicio.TabIndex = 8
        Me.LabelFInicio.TabStop = False
        Me.LabelFInicio.Text = "Fecha Inicio Obra:"
        '
        'LabelNumero
        '
        Me.LabelNumero.AllowChangeColor = False
        Me.LabelNumero.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumero.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelNumero.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelNumero.Location = New System.Drawing.Point(336, 24)
        Me.LabelNumero.Multiline = True
        Me.LabelNumero.Name = "LabelNumero"
        Me.LabelNumero.ReadOnly = True
        Me.LabelNumero.ResourceKeyForTooltip = Nothing
        Me.LabelNumero.Size = New System.Drawing.Size(208, 21)
        Me.LabelNumero.TabIndex = 2
        Me.LabelNumero.TabStop = False
        Me.LabelNumero.Text = "Libro Orden y Asistencias Nº:"
        '
        'TextBoxNumero
        '
        Me.TextBoxNumero.AllowChangeColor = False
        Me.TextBoxNumero.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxNumero.DecimalNumber = 0
        Me.TextBoxNumero.Enabled = False
        Me.TextBoxNumero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxNumero.Location = New System.Drawing.Point(544, 24)
        Me.TextBoxNumero.Name = "TextBoxNumero"
        Me.TextBoxNumero.NumberOfDecimalDigits = 2
        Me.TextBoxNumero.ResourceKeyForTooltip = Nothing
        Me.TextBoxNumero.Size = New System.Drawing.Size(56, 24)
        Me.TextBoxNumero.StoreDecimalNumber = False
        Me.TextBoxNumero.TabIndex = 3
        '
        'LabelAparejador
        '
        Me.LabelAparejador.AllowChangeColor = False
        Me.LabelAparejador.BackColor = System.Drawing.SystemColors.Window
        Me.LabelAparejador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelAparejador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelAparejador.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelAparejador.Location = New System.Drawing.Point(16, 184)
        Me.LabelAparejador.Multiline = True
        Me.LabelAparejador.Name = "LabelAparejador"
        Me.LabelAparejador.ReadOnly = True
        Me.LabelAparejador.ResourceKeyForTooltip = Nothing
        Me.LabelAparejador.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelAparejador.Size = New System.Drawing.Size(114, 21)
        Me.LabelAparejador.TabIndex = 10
        Me.LabelAparejador.TabStop = False
        Me.LabelAparejador.Text = "Aparejador:"
        '
        'TextBoxAparejador
        '
        Me.TextBoxAparejador.AllowChangeColor = False
        Me.TextBoxAparejador.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxAparejador.DecimalNumber = 0
        Me.TextBoxAparejador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxAparejador.Location = New System.Drawing.Point(136, 184)
        Me.TextBoxAparejador.MaxLength = 250
        Me.TextBoxAparejador.Name = "TextBoxAparejador"
        Me.TextBoxAparejador.NumberOfDecimalDigits = 2
        Me.TextBoxAparejador.ResourceKeyForTooltip = Nothing
        Me.TextBoxAparejador.Size = New System.Drawing.Size(464, 24)
        Me.TextBoxAparejador.StoreDecimalNumber = False
        Me.TextBoxAparejador.TabIndex = 11
        '
        'LabelConstructor
        '
        Me.LabelConstructor.AllowChangeColor = False
        Me.LabelConstructor.BackColor = System.Drawing.SystemColors.Window
        Me.LabelConstructor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelConstructor.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelConstructor.Location = New System.Drawing.Point(16, 208)
        Me.LabelConstructor.Multiline = True
        Me.LabelConstructor.Name = "LabelConstructor"
        Me.LabelConstructor.ReadOnly = True
        Me.LabelConstructor.ResourceKeyForTooltip = Nothing
        Me.LabelConstructor.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelConstructor.Size = New System.Drawing.Size(114, 21)
        Me.LabelConstructor.TabIndex = 12
        Me.LabelConstructor.TabStop = False
        Me.LabelConstructor.Text = "Constructor:"
        '
        'TextBoxConstructor
        '
        Me.TextBoxConstructor.AllowChangeColor = False
        Me.TextBoxConstructor.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxConstructor.DecimalNumber = 0
        Me.TextBoxConstructor.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxConstructor.Location = New System.Drawing.Point(136, 208)
        Me.TextBoxConstructor.MaxLength = 250
        Me.TextBoxConstructor.Name = "TextBoxConstructor"
        Me.TextBoxConstructor.NumberOfDecimalDigits = 2
        Me.TextBoxConstructor.ResourceKeyForTooltip = Nothing
        Me.TextBoxConstructor.Size = New System.Drawing.Size(464, 24)
        Me.TextBoxConstructor.StoreDecimalNumber = False
        Me.TextBoxConstructor.TabIndex = 13
        '
        'LabelArquitecto
        '
        Me.LabelArquitecto.AllowChangeColor = False
        Me.LabelArquitecto.BackColor = System.Drawing.SystemColors.Window
        Me.LabelArquitecto.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelArquitecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelArquitecto.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelArquitecto.Location = New System.Drawing.Point(16, 232)
        Me.LabelArquitecto.Multiline = True
        Me.LabelArquitecto.Name = "LabelArquitecto"
        Me.LabelArquitecto.ReadOnly = True
        Me.LabelArquitecto.ResourceKeyForTooltip = Nothing
        Me.LabelArquitecto.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelArquitecto.Size = New System.Drawing.Size(72, 21)
        Me.LabelArquitecto.TabIndex = 14
        Me.LabelArquitecto.TabStop = False
        Me.LabelArquitecto.Text = "Arquitecto:"
        '
        'TextBoxArquitecto
        '
        Me.TextBoxArquitecto.AllowChangeColor = False
        Me.TextBoxArquitecto.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxArquitecto.DecimalNumber = 0
        Me.TextBoxArquitecto.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxArquitecto.Location = New System.Drawing.Point(136, 232)
        Me.TextBoxArquitecto.MaxLength = 250
        Me.TextBoxArquitecto.Name = "TextBoxArquitecto"
        Me.TextBoxArquitecto.NumberOfDecimalDigits = 2
        Me.TextBoxArquitecto.ResourceKeyForTooltip = Nothing
        Me.TextBoxArquitecto.Size = New System.Drawing.Size(464, 24)
        Me.TextBoxArquitecto.StoreDecimalNumber = False
        Me.TextBoxArquitecto.TabIndex = 15
        '
        'LabelPropietario
        '
        Me.LabelPropietario.AllowChangeColor = False
        Me.LabelPropietario.BackColor = System.Drawing.SystemColors.Window
        Me.LabelPropietario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPropietario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPropietario.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelPropietario.Location = New System.Drawing.Point(16, 256)
        Me.LabelPropietario.Multiline = True
        Me.LabelPropietario.Name = "LabelPropietario"
        Me.LabelPropietario.ReadOnly = True
        Me.LabelPropietario.ResourceKeyForTooltip = Nothing
        Me.LabelPropietario.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelPropietario.Size = New System.Drawing.Size(80, 21)
        Me.LabelPropietario.TabIndex = 16
        Me.LabelPropietario.TabStop = False
        Me.LabelPropietario.Text = "Propietario:"
        '
        'WinButtonGuardar
        '
        Me.WinButtonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonGuardar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinButtonGuardar.Location = New System.Drawing.Point(288, 344)
        Me.WinButtonGuardar.Name = "WinButtonGuardar"
        Me.WinButtonGuardar.ResourceKeyForBgImage = Nothing
        Me.WinButtonGuardar.ResourceKeyForTooltip = Nothing
        Me.WinButtonGuardar.Size = New System.Drawing.Size(144, 20)
        Me.WinButtonGuardar.TabIndex = 19
        Me.WinButtonGuardar.Text = "Guardar"
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(464, 344)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(136, 20)
        Me.WinButtonCancelar.TabIndex = 20
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'DateTimePickerFExpedicion
        '
        Me.DateTimePickerFExpedicion.AllowChangeColor = False
        Me.DateTimePickerFExpedicion.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.DateTimePickerFExpedicion.CurrentEditionMode = Gui.EditionModes.None
        Me.DateTimePickerFExpedicion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFExpedicion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFExpedicion.Location = New System.Drawing.Point(136, 136)
        Me.DateTimePickerFExpedicion.Name = "DateTimePickerFExpedicion"
        Me.DateTimePickerFExpedicion.ShowCheckBox = True
        Me.DateTimePickerFExpedicion.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFExpedicion.TabIndex = 7
        '
        'DateTimePickerFInicio
        '
        Me.DateTimePickerFInicio.AllowChangeColor = False
        Me.DateTimePickerFInicio.BackColor = System.Drawing.Color.FromArgb(CType(255, Byte), CType(255, Byte), CType(255, Byte))
        Me.DateTimePickerFInicio.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.DateTimePickerFInicio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFInicio.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFInicio.Location = New System.Drawing.Point(488, 136)
        Me.DateTimePickerFInicio.Name = "DateTimePickerFInicio"
        Me.DateTimePickerFInicio.ShowCheckBox = True
        Me.DateTimePickerFInicio.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFInicio.TabIndex = 9
        '
        'RecordNavigationControlLOrdenes
        '
        Me.RecordNavigationControlLOrdenes.AllowAddNew = False
        Me.RecordNavigationControlLOrdenes.BackColor = System.Drawing.Color.FromArgb(CType(162, Byte), CType(183, Byte), CType(201, Byte))
        Me.RecordNavigationControlLOrdenes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RecordNavigationControlLOrdenes.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RecordNavigationControlLOrdenes.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.RecordNavigationControlLOrdenes.Location = New System.Drawing.Point(39, 4)
        Me.RecordNavigationControlLOrdenes.MaxRecord = 1000
        Me.RecordNavigationControlLOrdenes.Name = "RecordNavigationControlLOrdenes"
        Me.RecordNavigationControlLOrdenes.NavigationBarBackColor = System.Drawing.Color.FromArgb(CType(162, Byte), CType(183, Byte), CType(201, Byte))
        Me.RecordNavigationControlLOrdenes.Size = New System.Drawing.Size(230, 17)
        Me.RecordNavigationControlLOrdenes.SplitBars = Syncfusion.Windows.Forms.DynamicSplitBars.None
        Me.RecordNavigationControlLOrdenes.TabIndex = 18
        Me.RecordNavigationControlLOrdenes.Text = "Entrada"
        Me.RecordNavigationControlLOrdenes.ThemesEnabled = True
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.RecordNavigationControlLOrdenes)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(288, 312)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(312, 25)
        Me.WinRoundPanel1.TabIndex = 20
        '
        'TextboxCodigoExpediente
        '
        Me.TextboxCodigoExpediente.AllowChangeColor = False
        Me.TextboxCodigoExpediente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextboxCodigoExpediente.DecimalNumber = 0
        Me.TextboxCodigoExpediente.Enabled = False
        Me.TextboxCodigoExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextboxCodigoExpediente.Location = New System.Drawing.Point(88, 24)
        Me.TextboxCodigoExpediente.Name = "TextboxCodigoExpediente"
        Me.TextboxCodigoExpediente.NumberOfDecimalDigits = 2
        Me.TextboxCodigoExpediente.ResourceKeyForTooltip = Nothing
        Me.TextboxCodigoExpediente.Size = New System.Drawing.Size(88, 24)
        Me.TextboxCodigoExpediente.StoreDecimalNumber = False
        Me.TextboxCodigoExpediente.TabIndex = 1
        '
        'LabelCodigoExpediente
        '
        Me.LabelCodigoExpediente.AllowChangeColor = False
        Me.LabelCodigoExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.LabelCodigoExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCodigoExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelCodigoExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelCodigoExpediente.Location = New System.Drawing.Point(16, 24)
        Me.LabelCodigoExpediente.Multiline = True
        Me.LabelCodigoExpediente.Name = "LabelCodigoExpediente"
        Me.LabelCodigoExpediente.ReadOnly = True
        Me.LabelCodigoExpediente.ResourceKeyForTooltip = Nothing
        Me.LabelCodigoExpediente.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCodigoExpediente.Size = New System.Drawing.Size(72, 21)
        Me.LabelCodigoExpediente.TabIndex = 0
        Me.LabelCodigoExpediente.TabStop = False
        Me.LabelCodigoExpediente.Text = "Expediente:"
        '
        'TextBoxPropietario
        '
        Me.TextBoxPropietario.AllowChangeColor = False
        Me.TextBoxPropietario.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxPropietario.DecimalNumber = 0
        Me.TextBoxPropietario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxPropietario.Location = New System.Drawing.Point(136, 256)
        Me.TextBoxPropietario.MaxLength = 250
        Me.TextBoxPropietario.Name = "TextBoxPropietario"
        Me.TextBoxPropietario.NumberOfDecimalDigits = 2
        Me.TextBoxPropietario.ResourceKeyForTooltip = Nothing
        Me.TextBoxPropietario.Size = New System.Drawing.Size(464, 24)
        Me.TextBoxPropietario.StoreDecimalNumber = False
        Me.TextBoxPropietario.TabIndex = 17
        '
        'PrintPreviewDialogLibroOrdenes
        '
        Me.PrintPreviewDialogLibroOrdenes.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogLibroOrdenes.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogLibroOrdenes.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogLibroOrdenes.Enabled = True
        Me.PrintPreviewDialogLibroOrdenes.Icon = CType(resources.GetObject("PrintPreviewDialogLibroOrdenes.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialogLibroOrdenes.Name = "PrintPreviewDialogLibroOrdenes"
        Me.PrintPreviewDialogLibroOrdenes.Visible = False
        '
        'WinLabelSituacionDato
        '
        Me.WinLabelSituacionDato.AllowChangeColor = False
        Me.WinLabelSituacionDato.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSituacionDato.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSituacionDato.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSituacionDato.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelSituacionDato.Location = New System.Drawing.Point(88, 88)
        Me.WinLabelSituacionDato.Multiline = True
        Me.WinLabelSituacionDato.Name = "WinLabelSituacionDato"
        Me.WinLabelSituacionDato.ReadOnly = True
        Me.WinLabelSituacionDato.ResourceKeyForTooltip = Nothing
        Me.WinLabelSituacionDato.Size = New System.Drawing.Size(512, 20)
        Me.WinLabelSituacionDato.TabIndex = 40
        Me.WinLabelSituacionDato.TabStop = False
        '
        'WinLabelSituacion
        '
        Me.WinLabelSituacion.AllowChangeColor = False
        Me.WinLabelSituacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSituacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSituacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelSituacion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.WinLabelSituacion.Location = New System.Drawing.Point(16, 88)
        Me.WinLabelSituacion.Multiline = True
        Me.WinLabelSituacion.Name = "WinLabelSituacion"
        Me.WinLabelSituacion.ReadOnly = True
        Me.WinLabelSituacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelSituacion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WinLabelSituacion.Size = New System.Drawing.Size(64, 21)
        Me.WinLabelSituacion.TabIndex = 41
        Me.WinLabelSituacion.TabStop = False
        Me.WinLabelSituacion.Text = "Situación:"
        '
        'checkBoxImpreso
        '
        Me.checkBoxImpreso.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxImpreso.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.checkBoxImpreso.Location = New System.Drawing.Point(136, 312)
        Me.checkBoxImpreso.Name = "checkBoxImpreso"
        Me.checkBoxImpreso.ResourceKeyForTooltip = Nothing
        Me.checkBoxImpreso.Size = New System.Drawing.Size(128, 32)
        Me.checkBoxImpreso.TabIndex = 42
        Me.checkBoxImpreso.Text = "Impreso"
        '
        'LabelCoordinadorSS
        '
        Me.LabelCoordinadorSS.AllowChangeColor = False
        Me.LabelCoordinadorSS.BackColor = System.Drawing.SystemColors.Window
        Me.LabelCoordinadorSS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelCoordinadorSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelCoordinadorSS.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelCoordinadorSS.Location = New System.Drawing.Point(16, 280)
        Me.LabelCoordinadorSS.Multiline = True
        Me.LabelCoordinadorSS.Name = "LabelCoordinadorSS"
        Me.LabelCoordinadorSS.ReadOnly = True
        Me.LabelCoordinadorSS.ResourceKeyForTooltip = Nothing
        Me.LabelCoordinadorSS.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelCoordinadorSS.Size = New System.Drawing.Size(114, 21)
        Me.LabelCoordinadorSS.TabIndex = 43
        Me.LabelCoordinadorSS.TabStop = False
        Me.LabelCoordinadorSS.Text = "Coordinador SS:"
        '
        'TextBoxCoordinadorSS
        '
        Me.TextBoxCoordinadorSS.AllowChangeColor = False
        Me.TextBoxCoordinadorSS.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxCoordinadorSS.DecimalNumber = 0
        Me.TextBoxCoordinadorSS.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxCoordinadorSS.Location = New System.Drawing.Point(136, 280)
        Me.TextBoxCoordinadorSS.MaxLength = 250
        Me.TextBoxCoordinadorSS.Name = "TextBoxCoordinadorSS"
        Me.TextBoxCoordinadorSS.NumberOfDecimalDigits = 2
        Me.TextBoxCoordinadorSS.ResourceKeyForTooltip = Nothing
        Me.TextBoxCoordinadorSS.Size = New System.Drawing.Size(464, 24)
        Me.TextBoxCoordinadorSS.StoreDecimalNumber = False
        Me.TextBoxCoordinadorSS.TabIndex = 44
        '
        'LabelFLicencia
        '
        Me.LabelFLicencia.AllowChangeColor = False
        Me.LabelFLicencia.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFLicencia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFLicencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFLicencia.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFLicencia.Location = New System.Drawing.Point(16, 160)
        Me.LabelFLicencia.Multiline = True
        Me.LabelFLicencia.Name = "LabelFLicencia"
        Me.LabelFLicencia.ReadOnly = True
        Me.LabelFLicencia.ResourceKeyForTooltip = Nothing
        Me.LabelFLicencia.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFLicencia.Size = New System.Drawing.Size(116, 21)
        Me.LabelFLicencia.TabIndex = 45
        Me.LabelFLicencia.TabStop = False
        Me.LabelFLicencia.Text = "Fecha Licencia:"
        '
        'DateTimePickerFLicencia
        '
        Me.DateTimePickerFLicencia.AllowChangeColor = False
        Me.DateTimePickerFLicencia.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.DateTimePickerFLicencia.CurrentEditionMode = Gui.EditionModes.None
        Me.DateTimePickerFLicencia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFLicencia.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFLicencia.Location = New System.Drawing.Point(136, 160)
        Me.DateTimePickerFLicencia.Name = "DateTimePickerFlicencia"
        Me.DateTimePickerFLicencia.ShowCheckBox = True
        Me.DateTimePickerFLicencia.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFLicencia.TabIndex = 46
        '
        'DateTimePickerFFinalizacion
        '
        Me.DateTimePickerFFinalizacion.AllowChangeColor = False
        Me.DateTimePickerFFinalizacion.BackColor = System.Drawing.Color.FromArgb(CType(252, Byte), CType(221, Byte), CType(180, Byte))
        Me.DateTimePickerFFinalizacion.CurrentEditionMode = Gui.EditionModes.None
        Me.DateTimePickerFFinalizacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.DateTimePickerFFinalizacion.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePickerFFinalizacion.Location = New System.Drawing.Point(488, 160)
        Me.DateTimePickerFFinalizacion.Name = "DateTimePickerFFinalizacion"
        Me.DateTimePickerFFinalizacion.ShowCheckBox = True
        Me.DateTimePickerFFinalizacion.Size = New System.Drawing.Size(112, 24)
        Me.DateTimePickerFFinalizacion.TabIndex = 48
        '
        'LabelFFinalizacion
        '
        Me.LabelFFinalizacion.AllowChangeColor = False
        Me.LabelFFinalizacion.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFFinalizacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFFinalizacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFFinalizacion.ForeColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(0, Byte), CType(0, Byte))
        Me.LabelFFinalizacion.Location = New System.Drawing.Point(368, 160)
        Me.LabelFFinalizacion.Multiline = True
        Me.LabelFFinalizacion.Name = "LabelFFinalizacion"
        Me.LabelFFinalizacion.ReadOnly = True
        Me.LabelFFinalizacion.ResourceKeyForTooltip = Nothing
        Me.LabelFFinalizacion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LabelFFinalizacion.Size = New System.Drawing.Size(116, 21)
        Me.LabelFFinalizacion.TabIndex = 47
        Me.LabelFFinalizacion.TabStop = False
        Me.LabelFFinalizacion.Text = "Fecha Finalización:"
        '
        'FormLibroDeOrdenes
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(672, 470)
        Me.Controls.Add(Me.DateTimePickerFFinalizacion)
        Me.Controls.Add(Me.LabelFFinalizacion)
        Me.Controls.Add(Me.DateTimePickerFLicencia)
        Me.Controls.Add(Me.LabelFLicencia)
        Me.Controls.Add(Me.TextBoxCoordinadorSS)
        Me.Controls.Add(Me.LabelCoordinadorSS)
        Me.Controls.Add(Me.checkBoxImpreso)
        Me.Controls.Add(Me.WinLabelSituacion)
        Me.Controls.Add(Me.WinLabelSituacionDato)
        Me.Controls.Add(Me.TextBoxPropietario)
        Me.Controls.Add(Me.TextboxCodigoExpediente)
        Me.Controls.Add(Me.LabelCodigoExpediente)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.DateTimePickerFInicio)
        Me.Controls.Add(Me.DateTimePickerFExpedicion)
        Me.Controls.Add(Me.WinButtonCancelar)
        Me.Controls.Add(Me.WinButtonGuardar)
        Me.Controls.Add(Me.LabelPropietario)
        Me.Controls.Add(Me.TextBoxArquitecto)
        Me.Controls.Add(Me.LabelArquitecto)
        Me.Controls.Add(Me.TextBoxConstructor)
        Me.Controls.Add(Me.LabelConstructor)
        Me.Controls.Add(Me.TextBoxAparejador)
        Me.Controls.Add(Me.LabelAparejador)
        Me.Controls.Add(Me.TextBoxNumero)
        Me.Controls.Add(Me.LabelNumero)
        Me.Controls.Add(Me.LabelFInicio)
        Me.Controls.Add(Me.LabelFExpedicion)
        Me.Controls.Add(Me.TextBoxTitulo)
        Me.Controls.Add(Me.LabelTitulo)
        Me.Name = "FormLibroDeOrdenes"
        Me.Text = "FormLibroDeOrdenes"
        Me.Controls.SetChildIndex(Me.LabelTitulo, 0)
        Me.Controls.SetChildIndex(Me.TextBoxTitulo, 0)
        Me.Controls.SetChildIndex(Me.LabelFExpedicion, 0)
        Me.Controls.SetChildIndex(Me.LabelFInicio, 0)
        Me.Controls.SetChildIndex(Me.LabelNumero, 0)
        Me.Controls.SetChildIndex(Me.TextBoxNumero, 0)
        Me.Controls.SetChildIndex(Me.LabelAparejador, 0)
        Me.Controls.SetChildIndex(Me.TextBoxAparejador, 0)
        Me.Controls.SetChildIndex(Me.LabelConstructor, 0)
        Me.Controls.SetChildIndex(Me.TextBoxConstructor, 0)
        Me.Controls.SetChildIndex(Me.LabelArquitecto, 0)
        Me.Controls.SetChildIndex(Me.TextBoxArquitecto, 0)
        Me.Controls.SetChildIndex(Me.LabelPropietario, 0)
        Me.Controls.SetChildIndex(Me.WinButtonGuardar, 0)
        Me.Controls.SetChildIndex(Me.WinButtonCancelar, 0)
        Me.Controls.SetChildIndex(Me.DateTimePickerFExpedicion, 0)
        Me.Controls.SetChildIndex(Me.DateTimePickerFInicio, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.LabelCodigoExpediente, 0)
        Me.Controls.SetChildIndex(Me.TextboxCodigoExpediente, 0)
        Me.Controls.SetChildIndex(Me.TextBoxPropietario, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacionDato, 0)
        Me.Controls.SetChildIndex(Me.WinLabelSituacion, 0)
        Me.Controls.SetChildIndex(Me.checkBoxImpreso, 0)
        Me.Controls.SetChildIndex(Me.LabelCoordinadorSS, 0)
        Me.Controls.SetChildIndex(Me.TextBoxCoordinadorSS, 0)
        Me.Controls.SetChildIndex(Me.LabelFLicencia, 0)
        Me.Controls.SetChildIndex(Me.DateTimePickerFLicencia, 0)
        Me.Controls.SetChildIndex(Me.LabelFFinalizacion, 0)
        Me.Controls.SetChildIndex(Me.DateTimePickerFFinalizacion, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
