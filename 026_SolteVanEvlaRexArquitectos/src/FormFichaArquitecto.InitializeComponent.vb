Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.InformesEImpresion

Imports SolteVan.EvlaRex.GestionEconomica


Imports System.ComponentModel
Imports Generic.DataManager.Client
Imports Generic.DataManager

Imports Generic.Resources
Imports Generic.ServiceComponents

Imports Gui.Forms
Imports Gui

Imports Syncfusion.Grid


Partial Public Class FormFichaArquitecto
    Inherits Gui.Forms.WinForm

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SolteVan.EvlaRex.Arquitectos.FormFichaArquitecto))
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.WinButtonCancelar = New Gui.Forms.WinButton
        Me.WinButtonAceptar = New Gui.Forms.WinButton
        Me.UcDirecciones1 = New SolteVan.EvlaRex.UCDirecciones
        Me.UcDatosPersona1 = New SolteVan.EvlaRex.Entidades.UCDatosPersona
        Me.WinGroupBoxDColegiales = New Gui.Forms.WinGroupBox
        Me.labelSuspendido = New Gui.Forms.WinLabel
        Me.winComboBoxEstatusPagos = New Gui.Forms.WinComboBox
        Me.WinDateTimePickerAlta = New Gui.Forms.WinDateTimePicker
        Me.WinComboBoxBajas = New Gui.Forms.WinComboBox
        Me.WinCheckBoxHabilitado = New Gui.Forms.WinCheckBox
        Me.WinCheckBoxExtranjero = New Gui.Forms.WinCheckBox
        Me.WinComboBoxSituacion = New Gui.Forms.WinComboBox
        Me.WinLabelSituacion = New Gui.Forms.WinLabel
        Me.WinComboBoxGesCobro = New Gui.Forms.WinComboBox
        Me.WinLabelGestionCobro = New Gui.Forms.WinLabel
        Me.WinTextBoxCodOrigen = New Gui.Forms.WinTextBox
        Me.WinLabelCodOrigen = New Gui.Forms.WinLabel
        Me.WinComboBoxDelegacion = New Gui.Forms.WinComboBox
        Me.WinComboBoxEstado = New Gui.Forms.WinComboBox
        Me.WinLabelDelegacion = New Gui.Forms.WinLabel
        Me.WinLabelEstado = New Gui.Forms.WinLabel
        Me.WinLabelAlta = New Gui.Forms.WinLabel
        Me.WinComboBoxColOrigen = New Gui.Forms.WinComboBox
        Me.WinLabelColOrigen = New Gui.Forms.WinLabel
        Me.WinTextBoxNumConSup = New Gui.Forms.WinTextBox
        Me.WinLabelNumConSuperior = New Gui.Forms.WinLabel
        Me.WinComboBoxTipoColegiado = New Gui.Forms.WinComboBox
        Me.WinLabelTipColegiado = New Gui.Forms.WinLabel
        Me.WinTextBoxNumColegiado = New Gui.Forms.WinTextBox
        Me.WinLabelNumColegiado = New Gui.Forms.WinLabel
        Me.textNumColActual = New Gui.Forms.WinTextBox
        Me.UcDatosOrganismo1 = New SolteVan.EvlaRex.Entidades.UCDatosOrganismo
        Me.TablesManager1 = New Generic.DataManager.Client.TablesManager(Me.components)
        Me.WinLabelNColAnteriores = New Gui.Forms.WinLabel
        Me.PrintPreviewDialogArquitecto = New System.Windows.Forms.PrintPreviewDialog
        Me.textNumCol = New Gui.Forms.WinTextBox
        Me.WinLabelColActual = New Gui.Forms.WinLabel
        Me.WinRoundPanel1.SuspendLayout()
        Me.WinGroupBoxDColegiales.SuspendLayout()
        Me.SuspendLayout()
        '
        'WinRoundPanel1
        '
        Me.WinRoundPanel1.AllowChangeColor = False
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonCancelar)
        Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(555, 547)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(168, 40)
        Me.WinRoundPanel1.TabIndex = 6
        '
        'WinButtonCancelar
        '
        Me.WinButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonCancelar.Location = New System.Drawing.Point(90, 8)
        Me.WinButtonCancelar.Name = "WinButtonCancelar"
        Me.WinButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.WinButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.WinButtonCancelar.Size = New System.Drawing.Size(70, 24)
        Me.WinButtonCancelar.TabIndex = 2
        Me.WinButtonCancelar.Text = "Cancelar"
        '
        'WinButtonAceptar
        '
        Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.WinButtonAceptar.Name = "WinButtonAceptar"
        Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
        Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
        Me.WinButtonAceptar.Size = New System.Drawing.Size(75, 24)
        Me.WinButtonAceptar.TabIndex = 1
        Me.WinButtonAceptar.Text = "Aceptar"
        '
        'UcDirecciones1
        '
        Me.UcDirecciones1.AllowChangeColor = False
        Me.UcDirecciones1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDirecciones1.Location = New System.Drawing.Point(10, 354)
        Me.UcDirecciones1.Name = "UcDirecciones1"
        Me.UcDirecciones1.Size = New System.Drawing.Size(715, 184)
        Me.UcDirecciones1.TabIndex = 7
        '
        'UcDatosPersona1
        '
        Me.UcDatosPersona1.AllowChangeColor = False
        Me.UcDatosPersona1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDatosPersona1.Location = New System.Drawing.Point(10, 8)
        Me.UcDatosPersona1.Name = "UcDatosPersona1"
        Me.UcDatosPersona1.Size = New System.Drawing.Size(715, 159)
        Me.UcDatosPersona1.TabIndex = 0
        '
        'WinGroupBoxDColegiales
        '
        Me.WinGroupBoxDColegiales.AllowChangeColor = False
        Me.WinGroupBoxDColegiales.Controls.Add(Me.labelSuspendido)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.winComboBoxEstatusPagos)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinDateTimePickerAlta)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinComboBoxBajas)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinCheckBoxHabilitado)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinCheckBoxExtranjero)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinComboBoxSituacion)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelSituacion)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinComboBoxGesCobro)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelGestionCobro)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinTextBoxCodOrigen)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelCodOrigen)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinComboBoxDelegacion)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinComboBoxEstado)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelDelegacion)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelEstado)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelAlta)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinComboBoxColOrigen)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelColOrigen)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinTextBoxNumConSup)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelNumConSuperior)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinComboBoxTipoColegiado)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelTipColegiado)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinTextBoxNumColegiado)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.WinLabelNumColegiado)
        Me.WinGroupBoxDColegiales.Controls.Add(Me.textNumColActual)
        Me.WinGroupBoxDColegiales.enabled = True
        Me.WinGroupBoxDColegiales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxDColegiales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinGroupBoxDColegiales.Location = New System.Drawing.Point(10, 172)
        Me.WinGroupBoxDColegiales.Name = "WinGroupBoxDColegiales"
        Me.WinGroupBoxDColegiales.Size = New System.Drawing.Size(715, 176)
        Me.WinGroupBoxDColegiales.TabIndex = 9
        Me.WinGroupBoxDColegiales.TabStop = False
        Me.WinGroupBoxDColegiales.text = "Datos Colegiales "
        Me.WinGroupBoxDColegiales.text = "Datos Colegiales "
        Me.WinGroupBoxDColegiales.UseLabelTitle = True
        '
        'labelSuspendido
        '
        Me.labelSuspendido.AllowChangeColor = False
        Me.labelSuspendido.BackColor = System.Drawing.SystemColors.Window
        Me.labelSuspendido.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelSuspendido.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelSuspendido.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelSuspendido.Location = New System.Drawing.Point(310, 145)
        Me.labelSuspendido.Multiline = True
        Me.labelSuspendido.Name = "labelSuspendido"
        Me.labelSuspendido.ReadOnly = True
        Me.labelSuspendido.ResourceKeyForTooltip = Nothing
        Me.labelSuspendido.Size = New System.Drawing.Size(385, 24)
        Me.labelSuspendido.TabIndex = 28
        Me.labelSuspendido.TabStop = False
        '
        'winComboBoxEstatusPagos
        '
        Me.winComboBoxEstatusPagos.AllowChangeColor = False
        Me.winComboBoxEstatusPagos.AutoComplete = False
        Me.winComboBoxEstatusPagos.CurrentEditionMode = Gui.EditionModes.None
        Me.winComboBoxEstatusPagos.DisplayMember = Nothing
        Me.winComboBoxEstatusPagos.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.winComboBoxEstatusPagos.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.winComboBoxEstatusPagos.Location = New System.Drawing.Point(690, 145)
        Me.winComboBoxEstatusPagos.Name = "winComboBoxEstatusPagos"
        Me.winComboBoxEstatusPagos.ResourceKeyForTooltip = Nothing
        Me.winComboBoxEstatusPagos.Size = New System.Drawing.Size(5, 24)
        Me.winComboBoxEstatusPagos.TabIndex = 25
        Me.winComboBoxEstatusPagos.ValueMember = Nothing
        Me.winComboBoxEstatusPagos.Visible = False
        '
        'WinDateTimePickerAlta
        '
        Me.WinDateTimePickerAlta.AllowChangeColor = False
        Me.WinDateTimePickerAlta.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WinDateTimePickerAlta.CurrentEditionMode = Gui.EditionModes.None
        Me.WinDateTimePickerAlta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinDateTimePickerAlta.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.WinDateTimePickerAlta.Location = New System.Drawing.Point(132, 72)
        Me.WinDateTimePickerAlta.Name = "WinDateTimePickerAlta"
        Me.WinDateTimePickerAlta.Size = New System.Drawing.Size(168, 24)
        Me.WinDateTimePickerAlta.TabIndex = 3
        '
        'WinComboBoxBajas
        '
        Me.WinComboBoxBajas.AllowChangeColor = False
        Me.WinComboBoxBajas.AutoComplete = False
        Me.WinComboBoxBajas.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboBoxBajas.DisplayMember = Nothing
        Me.WinComboBoxBajas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxBajas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxBajas.Location = New System.Drawing.Point(660, 95)
        Me.WinComboBoxBajas.Name = "WinComboBoxBajas"
        Me.WinComboBoxBajas.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxBajas.Size = New System.Drawing.Size(35, 24)
        Me.WinComboBoxBajas.TabIndex = 13
        Me.WinComboBoxBajas.ValueMember = Nothing
        '
        'WinCheckBoxHabilitado
        '
        Me.WinCheckBoxHabilitado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxHabilitado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxHabilitado.Location = New System.Drawing.Point(415, 21)
        Me.WinCheckBoxHabilitado.Name = "WinCheckBoxHabilitado"
        Me.WinCheckBoxHabilitado.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxHabilitado.Size = New System.Drawing.Size(280, 16)
        Me.WinCheckBoxHabilitado.TabIndex = 8
        Me.WinCheckBoxHabilitado.Text = "Colegiado de otro COA habilitado en Galicia"
        '
        'WinCheckBoxExtranjero
        '
        Me.WinCheckBoxExtranjero.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxExtranjero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxExtranjero.Location = New System.Drawing.Point(310, 22)
        Me.WinCheckBoxExtranjero.Name = "WinCheckBoxExtranjero"
        Me.WinCheckBoxExtranjero.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxExtranjero.Size = New System.Drawing.Size(96, 16)
        Me.WinCheckBoxExtranjero.TabIndex = 7
        Me.WinCheckBoxExtranjero.Text = " Extranjero"
        '
        'WinComboBoxSituacion
        '
        Me.WinComboBoxSituacion.AllowChangeColor = False
        Me.WinComboBoxSituacion.AutoComplete = False
        Me.WinComboBoxSituacion.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinComboBoxSituacion.DisplayMember = Nothing
        Me.WinComboBoxSituacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxSituacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxSituacion.Location = New System.Drawing.Point(415, 69)
        Me.WinComboBoxSituacion.Name = "WinComboBoxSituacion"
        Me.WinComboBoxSituacion.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxSituacion.Size = New System.Drawing.Size(140, 24)
        Me.WinComboBoxSituacion.TabIndex = 10
        Me.WinComboBoxSituacion.ValueMember = Nothing
        '
        'WinLabelSituacion
        '
        Me.WinLabelSituacion.AllowChangeColor = False
        Me.WinLabelSituacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelSituacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelSituacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelSituacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelSituacion.Location = New System.Drawing.Point(310, 69)
        Me.WinLabelSituacion.Multiline = True
        Me.WinLabelSituacion.Name = "WinLabelSituacion"
        Me.WinLabelSituacion.ReadOnly = True
        Me.WinLabelSituacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelSituacion.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal
        Me.WinLabelSituacion.Size = New System.Drawing.Size(94, 24)
        Me.WinLabelSituacion.TabIndex = 19
        Me.WinLabelSituacion.TabStop = False
        Me.WinLabelSituacion.Text = "Est. Laboral:"
        '
        'WinComboBoxGesCobro
        '
        Me.WinComboBoxGesCobro.AllowChangeColor = False
        Me.WinComboBoxGesCobro.AutoComplete = False
        Me.WinComboBoxGesCobro.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinComboBoxGesCobro.DisplayMember = Nothing
        Me.WinComboBoxGesCobro.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxGesCobro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxGesCobro.Location = New System.Drawing.Point(415, 43)
        Me.WinComboBoxGesCobro.Name = "WinComboBoxGesCobro"
        Me.WinComboBoxGesCobro.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxGesCobro.Size = New System.Drawing.Size(140, 24)
        Me.WinComboBoxGesCobro.TabIndex = 9
        Me.WinComboBoxGesCobro.ValueMember = Nothing
        '
        'WinLabelGestionCobro
        '
        Me.WinLabelGestionCobro.AllowChangeColor = False
        Me.WinLabelGestionCobro.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelGestionCobro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelGestionCobro.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelGestionCobro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelGestionCobro.Location = New System.Drawing.Point(310, 43)
        Me.WinLabelGestionCobro.Multiline = True
        Me.WinLabelGestionCobro.Name = "WinLabelGestionCobro"
        Me.WinLabelGestionCobro.ReadOnly = True
        Me.WinLabelGestionCobro.ResourceKeyForTooltip = Nothing
        Me.WinLabelGestionCobro.Size = New System.Drawing.Size(80, 24)
        Me.WinLabelGestionCobro.TabIndex = 17
        Me.WinLabelGestionCobro.TabStop = False
        Me.WinLabelGestionCobro.Text = "Ges. Cobro:"
        '
        'WinTextBoxCodOrigen
        '
        Me.WinTextBoxCodOrigen.AllowChangeColor = False
        Me.WinTextBoxCodOrigen.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxCodOrigen.DecimalNumber = 0.0R
        Me.WinTextBoxCodOrigen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxCodOrigen.Location = New System.Drawing.Point(132, 144)
        Me.WinTextBoxCodOrigen.Name = "WinTextBoxCodOrigen"
        Me.WinTextBoxCodOrigen.NumberOfDecimalDigits = 2
        Me.WinTextBoxCodOrigen.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxCodOrigen.Size = New System.Drawing.Size(168, 24)
        Me.WinTextBoxCodOrigen.StoreDecimalNumber = False
        Me.WinTextBoxCodOrigen.TabIndex = 6
        '
        'WinLabelCodOrigen
        '
        Me.WinLabelCodOrigen.AllowChangeColor = False
        Me.WinLabelCodOrigen.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelCodOrigen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelCodOrigen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelCodOrigen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelCodOrigen.Location = New System.Drawing.Point(8, 144)
        Me.WinLabelCodOrigen.Multiline = True
        Me.WinLabelCodOrigen.Name = "WinLabelCodOrigen"
        Me.WinLabelCodOrigen.ReadOnly = True
        Me.WinLabelCodOrigen.ResourceKeyForTooltip = Nothing
        Me.WinLabelCodOrigen.Size = New System.Drawing.Size(88, 24)
        Me.WinLabelCodOrigen.TabIndex = 15
        Me.WinLabelCodOrigen.TabStop = False
        Me.WinLabelCodOrigen.Text = "Cod. Origen"
        '
        'WinComboBoxDelegacion
        '
        Me.WinComboBoxDelegacion.AllowChangeColor = False
        Me.WinComboBoxDelegacion.AutoComplete = False
        Me.WinComboBoxDelegacion.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinComboBoxDelegacion.DisplayMember = Nothing
        Me.WinComboBoxDelegacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxDelegacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxDelegacion.Location = New System.Drawing.Point(415, 119)
        Me.WinComboBoxDelegacion.Name = "WinComboBoxDelegacion"
        Me.WinComboBoxDelegacion.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxDelegacion.Size = New System.Drawing.Size(280, 24)
        Me.WinComboBoxDelegacion.TabIndex = 12
        Me.WinComboBoxDelegacion.ValueMember = Nothing
        '
        'WinComboBoxEstado
        '
        Me.WinComboBoxEstado.AllowChangeColor = False
        Me.WinComboBoxEstado.AutoComplete = False
        Me.WinComboBoxEstado.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinComboBoxEstado.DisplayMember = Nothing
        Me.WinComboBoxEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxEstado.Location = New System.Drawing.Point(415, 95)
        Me.WinComboBoxEstado.Name = "WinComboBoxEstado"
        Me.WinComboBoxEstado.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxEstado.Size = New System.Drawing.Size(245, 24)
        Me.WinComboBoxEstado.TabIndex = 11
        Me.WinComboBoxEstado.ValueMember = Nothing
        '
        'WinLabelDelegacion
        '
        Me.WinLabelDelegacion.AllowChangeColor = False
        Me.WinLabelDelegacion.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelDelegacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelDelegacion.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelDelegacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelDelegacion.Location = New System.Drawing.Point(310, 119)
        Me.WinLabelDelegacion.Multiline = True
        Me.WinLabelDelegacion.Name = "WinLabelDelegacion"
        Me.WinLabelDelegacion.ReadOnly = True
        Me.WinLabelDelegacion.ResourceKeyForTooltip = Nothing
        Me.WinLabelDelegacion.Size = New System.Drawing.Size(74, 24)
        Me.WinLabelDelegacion.TabIndex = 13
        Me.WinLabelDelegacion.TabStop = False
        Me.WinLabelDelegacion.Text = "Delegacion:"
        '
        'WinLabelEstado
        '
        Me.WinLabelEstado.AllowChangeColor = False
        Me.WinLabelEstado.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelEstado.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelEstado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelEstado.Location = New System.Drawing.Point(310, 95)
        Me.WinLabelEstado.Multiline = True
        Me.WinLabelEstado.Name = "WinLabelEstado"
        Me.WinLabelEstado.ReadOnly = True
        Me.WinLabelEstado.ResourceKeyForTooltip = Nothing
        Me.WinLabelEstado.Size = New System.Drawing.Size(94, 24)
        Me.WinLabelEstado.TabIndex = 11
        Me.WinLabelEstado.TabStop = False
        Me.WinLabelEstado.Text = "Est. Colegial:"
        '
        'WinLabelAlta
        '
        Me.WinLabelAlta.AllowChangeColor = False
        Me.WinLabelAlta.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAlta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAlta.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelAlta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelAlta.Location = New System.Drawing.Point(8, 72)
        Me.WinLabelAlta.Multiline = True
        Me.WinLabelAlta.Name = "WinLabelAlta"
        Me.WinLabelAlta.ReadOnly = True
        Me.WinLabelAlta.ResourceKeyForTooltip = Nothing
        Me.WinLabelAlta.Size = New System.Drawing.Size(122, 24)
        Me.WinLabelAlta.TabIndex = 8
        Me.WinLabelAlta.TabStop = False
        Me.WinLabelAlta.Text = "Alta:"
        '
        'WinComboBoxColOrigen
        '
        Me.WinComboBoxColOrigen.AllowChangeColor = False
        Me.WinComboBoxColOrigen.AutoComplete = False
        Me.WinComboBoxColOrigen.CurrentEditionMode = Gui.EditionModes.None
        Me.WinComboBoxColOrigen.DisplayMember = Nothing
        Me.WinComboBoxColOrigen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxColOrigen.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxColOrigen.Location = New System.Drawing.Point(132, 119)
        Me.WinComboBoxColOrigen.Name = "WinComboBoxColOrigen"
        Me.WinComboBoxColOrigen.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxColOrigen.Size = New System.Drawing.Size(168, 24)
        Me.WinComboBoxColOrigen.TabIndex = 5
        Me.WinComboBoxColOrigen.ValueMember = Nothing
        '
        'WinLabelColOrigen
        '
        Me.WinLabelColOrigen.AllowChangeColor = False
        Me.WinLabelColOrigen.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelColOrigen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelColOrigen.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelColOrigen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelColOrigen.Location = New System.Drawing.Point(8, 119)
        Me.WinLabelColOrigen.Multiline = True
        Me.WinLabelColOrigen.Name = "WinLabelColOrigen"
        Me.WinLabelColOrigen.ReadOnly = True
        Me.WinLabelColOrigen.ResourceKeyForTooltip = Nothing
        Me.WinLabelColOrigen.Size = New System.Drawing.Size(75, 24)
        Me.WinLabelColOrigen.TabIndex = 6
        Me.WinLabelColOrigen.TabStop = False
        Me.WinLabelColOrigen.Text = "Col. Origen:"
        '
        'WinTextBoxNumConSup
        '
        Me.WinTextBoxNumConSup.AllowChangeColor = False
        Me.WinTextBoxNumConSup.CurrentEditionMode = Gui.EditionModes.None
        Me.WinTextBoxNumConSup.DecimalNumber = 0.0R
        Me.WinTextBoxNumConSup.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNumConSup.Location = New System.Drawing.Point(132, 95)
        Me.WinTextBoxNumConSup.Name = "WinTextBoxNumConSup"
        Me.WinTextBoxNumConSup.NumberOfDecimalDigits = 2
        Me.WinTextBoxNumConSup.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNumConSup.Size = New System.Drawing.Size(168, 24)
        Me.WinTextBoxNumConSup.StoreDecimalNumber = False
        Me.WinTextBoxNumConSup.TabIndex = 4
        '
        'WinLabelNumConSuperior
        '
        Me.WinLabelNumConSuperior.AllowChangeColor = False
        Me.WinLabelNumConSuperior.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelNumConSuperior.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNumConSuperior.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNumConSuperior.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNumConSuperior.Location = New System.Drawing.Point(8, 95)
        Me.WinLabelNumConSuperior.Multiline = True
        Me.WinLabelNumConSuperior.Name = "WinLabelNumConSuperior"
        Me.WinLabelNumConSuperior.ReadOnly = True
        Me.WinLabelNumConSuperior.ResourceKeyForTooltip = Nothing
        Me.WinLabelNumConSuperior.Size = New System.Drawing.Size(87, 24)
        Me.WinLabelNumConSuperior.TabIndex = 4
        Me.WinLabelNumConSuperior.TabStop = False
        Me.WinLabelNumConSuperior.Text = "Nº Con. Sup.:"
        '
        'WinComboBoxTipoColegiado
        '
        Me.WinComboBoxTipoColegiado.AllowChangeColor = False
        Me.WinComboBoxTipoColegiado.AutoComplete = False
        Me.WinComboBoxTipoColegiado.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinComboBoxTipoColegiado.DisplayMember = Nothing
        Me.WinComboBoxTipoColegiado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.WinComboBoxTipoColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinComboBoxTipoColegiado.Location = New System.Drawing.Point(132, 43)
        Me.WinComboBoxTipoColegiado.Name = "WinComboBoxTipoColegiado"
        Me.WinComboBoxTipoColegiado.ResourceKeyForTooltip = Nothing
        Me.WinComboBoxTipoColegiado.Size = New System.Drawing.Size(168, 24)
        Me.WinComboBoxTipoColegiado.TabIndex = 2
        Me.WinComboBoxTipoColegiado.ValueMember = Nothing
        '
        'WinLabelTipColegiado
        '
        Me.WinLabelTipColegiado.AllowChangeColor = False
        Me.WinLabelTipColegiado.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelTipColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTipColegiado.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelTipColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTipColegiado.Location = New System.Drawing.Point(8, 43)
        Me.WinLabelTipColegiado.Multiline = True
        Me.WinLabelTipColegiado.Name = "WinLabelTipColegiado"
        Me.WinLabelTipColegiado.ReadOnly = True
        Me.WinLabelTipColegiado.ResourceKeyForTooltip = Nothing
        Me.WinLabelTipColegiado.Size = New System.Drawing.Size(97, 24)
        Me.WinLabelTipColegiado.TabIndex = 2
        Me.WinLabelTipColegiado.TabStop = False
        Me.WinLabelTipColegiado.Text = "Tipo Colegiado:"
        '
        'WinTextBoxNumColegiado
        '
        Me.WinTextBoxNumColegiado.AllowChangeColor = False
        Me.WinTextBoxNumColegiado.CurrentEditionMode = Gui.EditionModes.Mandatory
        Me.WinTextBoxNumColegiado.DecimalNumber = 0.0R
        Me.WinTextBoxNumColegiado.Enabled = False
        Me.WinTextBoxNumColegiado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinTextBoxNumColegiado.Location = New System.Drawing.Point(132, 19)
        Me.WinTextBoxNumColegiado.Name = "WinTextBoxNumColegiado"
        Me.WinTextBoxNumColegiado.NumberOfDecimalDigits = 2
        Me.WinTextBoxNumColegiado.ResourceKeyForTooltip = Nothing
        Me.WinTextBoxNumColegiado.Size = New System.Drawing.Size(68, 24)
        Me.WinTextBoxNumColegiado.StoreDecimalNumber = False
        Me.WinTextBoxNumColegiado.TabIndex = 1
        '
        'WinLabelNumColegiado
        '
        Me.WinLabelNumColegiado.AllowChangeColor = False
        Me.WinLabelNumColegiado.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelNumColegiado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNumColegiado.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelNumColegiado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNumColegiado.Location = New System.Drawing.Point(8, 19)
        Me.WinLabelNumColegiado.Multiline = True
        Me.WinLabelNumColegiado.Name = "WinLabelNumColegiado"
        Me.WinLabelNumColegiado.ReadOnly = True
        Me.WinLabelNumColegiado.ResourceKeyForTooltip = Nothing
        Me.WinLabelNumColegiado.Size = New System.Drawing.Size(87, 24)
        Me.WinLabelNumColegiado.TabIndex = 0
        Me.WinLabelNumColegiado.TabStop = False
        Me.WinLabelNumColegiado.Text = "Nº Colegiado:"
        '
        'textNumColActual
        '
        Me.textNumColActual.AllowChangeColor = False
        Me.textNumColActual.CurrentEditionMode = Gui.EditionModes.None
        Me.textNumColActual.DecimalNumber = 0.0R
        Me.textNumColActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textNumColActual.Location = New System.Drawing.Point(200, 19)
        Me.textNumColActual.Name = "textNumColActual"
        Me.textNumColActual.NumberOfDecimalDigits = 2
        Me.textNumColActual.ResourceKeyForTooltip = Nothing
        Me.textNumColActual.Size = New System.Drawing.Size(65, 24)
        Me.textNumColActual.StoreDecimalNumber = False
        Me.textNumColActual.TabIndex = 14
        '
        'UcDatosOrganismo1
        '
        Me.UcDatosOrganismo1.AllowChangeColor = False
        Me.UcDatosOrganismo1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcDatosOrganismo1.Location = New System.Drawing.Point(10, 8)
        Me.UcDatosOrganismo1.Name = "UcDatosOrganismo1"
        Me.UcDatosOrganismo1.Size = New System.Drawing.Size(715, 136)
        Me.UcDatosOrganismo1.TabIndex = 10
        '
        'TablesManager1
        '
        Me.TablesManager1.AuditDBValues = Nothing
        Me.TablesManager1.CheckEndDate = False
        Me.TablesManager1.DeleteRowDelegate = Nothing
        Me.TablesManager1.HasLogicDelete = False
        Me.TablesManager1.Height = 0
        Me.TablesManager1.LogicDeleteFilter = Nothing
        Me.TablesManager1.MasterTables = Nothing
        Me.TablesManager1.ResourceKeyForDateCheckError = Nothing
        Me.TablesManager1.ResourceKeyForTitle = Nothing
        Me.TablesManager1.RestoreRowDelegate = Nothing
        Me.TablesManager1.Width = 0
        '
        'WinLabelNColAnteriores
        '
        Me.WinLabelNColAnteriores.AllowChangeColor = False
        Me.WinLabelNColAnteriores.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelNColAnteriores.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelNColAnteriores.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelNColAnteriores.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelNColAnteriores.Location = New System.Drawing.Point(10, 550)
        Me.WinLabelNColAnteriores.Multiline = True
        Me.WinLabelNColAnteriores.Name = "WinLabelNColAnteriores"
        Me.WinLabelNColAnteriores.ReadOnly = True
        Me.WinLabelNColAnteriores.ResourceKeyForTooltip = Nothing
        Me.WinLabelNColAnteriores.Size = New System.Drawing.Size(120, 20)
        Me.WinLabelNColAnteriores.TabIndex = 11
        Me.WinLabelNColAnteriores.TabStop = False
        Me.WinLabelNColAnteriores.Text = "Nº Col. Anteriores:"
        '
        'PrintPreviewDialogArquitecto
        '
        Me.PrintPreviewDialogArquitecto.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogArquitecto.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogArquitecto.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogArquitecto.Enabled = True
        ' The form's .resx is not among the sources: without it the dialog keeps the default icon.
        Try
            Me.PrintPreviewDialogArquitecto.Icon = CType(resources.GetObject("PrintPreviewDialogArquitecto.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.PrintPreviewDialogArquitecto.Name = "PrintPreviewDialogArquitecto"
        Me.PrintPreviewDialogArquitecto.Visible = False
        '
        'textNumCol
        '
        Me.textNumCol.AllowChangeColor = False
        Me.textNumCol.CurrentEditionMode = Gui.EditionModes.None
        Me.textNumCol.DecimalNumber = 0.0R
        Me.textNumCol.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textNumCol.Location = New System.Drawing.Point(130, 550)
        Me.textNumCol.Name = "textNumCol"
        Me.textNumCol.NumberOfDecimalDigits = 2
        Me.textNumCol.ResourceKeyForTooltip = Nothing
        Me.textNumCol.Size = New System.Drawing.Size(170, 24)
        Me.textNumCol.StoreDecimalNumber = False
        Me.textNumCol.TabIndex = 12
        '
        'WinLabelColActual
        '
        Me.WinLabelColActual.AllowChangeColor = False
        Me.WinLabelColActual.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelColActual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelColActual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelColActual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelColActual.Location = New System.Drawing.Point(335, 550)
        Me.WinLabelColActual.Multiline = True
        Me.WinLabelColActual.Name = "WinLabelColActual"
        Me.WinLabelColActual.ReadOnly = True
        Me.WinLabelColActual.ResourceKeyForTooltip = Nothing
        Me.WinLabelColActual.Size = New System.Drawing.Size(95, 20)
        Me.WinLabelColActual.TabIndex = 13
        Me.WinLabelColActual.TabStop = False
        Me.WinLabelColActual.Text = "Nº Col. Actual:"
        Me.WinLabelColActual.Visible = False
        '
        'FormFichaArquitecto
        '
        Me.AcceptButton = Me.WinButtonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(739, 691)
        Me.Controls.Add(Me.WinLabelColActual)
        Me.Controls.Add(Me.textNumCol)
        Me.Controls.Add(Me.WinLabelNColAnteriores)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.UcDirecciones1)
        Me.Controls.Add(Me.UcDatosPersona1)
        Me.Controls.Add(Me.WinGroupBoxDColegiales)
        Me.Controls.Add(Me.UcDatosOrganismo1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FormFichaArquitecto"
        Me.Controls.SetChildIndex(Me.UcDatosOrganismo1, 0)
        Me.Controls.SetChildIndex(Me.WinGroupBoxDColegiales, 0)
        Me.Controls.SetChildIndex(Me.UcDatosPersona1, 0)
        Me.Controls.SetChildIndex(Me.UcDirecciones1, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.Controls.SetChildIndex(Me.WinLabelNColAnteriores, 0)
        Me.Controls.SetChildIndex(Me.textNumCol, 0)
        Me.Controls.SetChildIndex(Me.WinLabelColActual, 0)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.WinGroupBoxDColegiales.ResumeLayout(False)
        Me.WinGroupBoxDColegiales.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
