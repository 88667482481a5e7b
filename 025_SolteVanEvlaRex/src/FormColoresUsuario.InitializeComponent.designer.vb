Partial Public Class FormColoresUsuario
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys

    '''<summary>
    '''Método necesario para admitir el Diseñador. No se puede modificar
    '''el contenido de este método con el editor de código.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.panelBotones = New PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonAceptar = New Gui.Forms.WinButton()
        Me.labelLabel = New Gui.Forms.WinLabel()
        Me.labeltextboxMandatory = New Gui.Forms.WinLabel()
        Me.labeltextboxNotMandatory = New Gui.Forms.WinLabel()
        Me.labelForm = New Gui.Forms.WinLabel()
        Me.labelPanelIzquierda = New Gui.Forms.WinLabel()
        Me.labelMenuFondo = New Gui.Forms.WinLabel()
        Me.labelMenuContextual = New Gui.Forms.WinLabel()
        Me.labelMenuContextualBordes = New Gui.Forms.WinLabel()
        Me.labelTextboxView = New Gui.Forms.WinLabel()
        Me.ColorDialog = New System.Windows.Forms.ColorDialog()
        Me.labelColorlabel = New Gui.Forms.WinLabel()
        Me.ButtonColorlabel = New Gui.Forms.WinButton()
        Me.buttonColorTextboxView = New Gui.Forms.WinButton()
        Me.labelColorTextboxView = New Gui.Forms.WinLabel()
        Me.buttonColorTextboxMan = New Gui.Forms.WinButton()
        Me.labelColorTextboxMan = New Gui.Forms.WinLabel()
        Me.buttonColorTextboxNotMan = New Gui.Forms.WinButton()
        Me.labelColorTextboxNotMan = New Gui.Forms.WinLabel()
        Me.buttonColorPanelIzq = New Gui.Forms.WinButton()
        Me.labelColorPanelIzq = New Gui.Forms.WinLabel()
        Me.buttonColorMenuContext = New Gui.Forms.WinButton()
        Me.labelColorMenuContext = New Gui.Forms.WinLabel()
        Me.buttonColorLabelMenuContext = New Gui.Forms.WinButton()
        Me.buttonColorMenuContextBordes = New Gui.Forms.WinButton()
        Me.labelColorMenuContextBordes = New Gui.Forms.WinLabel()
        Me.buttonColorPanelesBordes = New Gui.Forms.WinButton()
        Me.labelColorPanelesBordes = New Gui.Forms.WinLabel()
        Me.LabelPanelesBordes = New Gui.Forms.WinLabel()
        Me.ButtonColorForm = New Gui.Forms.WinButton()
        Me.labelColorForm = New Gui.Forms.WinLabel()
        Me.buttonValoresIniciales = New Gui.Forms.WinButton()
        Me.buttonColorPanelRedondo = New Gui.Forms.WinButton()
        Me.labelColorPanelRedondo = New Gui.Forms.WinLabel()
        Me.labelPanelRedondo = New Gui.Forms.WinLabel()
        Me.buttonColorTituloGroupBox = New Gui.Forms.WinButton()
        Me.labelColorTituloGroupBox = New Gui.Forms.WinLabel()
        Me.labelTituloGroupBox = New Gui.Forms.WinLabel()
        Me.buttonColorPanelToolbar = New Gui.Forms.WinButton()
        Me.labelColorPanelToolbar = New Gui.Forms.WinLabel()
        Me.labelPanelToolbar = New Gui.Forms.WinLabel()
        Me.buttonColorPanelPestanas = New Gui.Forms.WinButton()
        Me.LabelColorPanelPestanas = New Gui.Forms.WinLabel()
        Me.LabelPanelPestanas = New Gui.Forms.WinLabel()
        Me.buttonColorPanelSeparador = New Gui.Forms.WinButton()
        Me.LabelColorPanelSeparador = New Gui.Forms.WinLabel()
        Me.LabelPanelSeparador = New Gui.Forms.WinLabel()
        Me.buttonColorProgressBar = New Gui.Forms.WinButton()
        Me.labelColorProgressBar = New Gui.Forms.WinLabel()
        Me.labelProgressBar = New Gui.Forms.WinLabel()
        Me.labelColorLabelMenuContext = New Gui.Forms.WinLabel()
        Me.buttonColorPanelSeparadorToolbarSolap = New Gui.Forms.WinButton()
        Me.LabelColorPanelSeparadorToolbarSolapas = New Gui.Forms.WinLabel()
        Me.LabelPanelSeparadorToolbarSolapas = New Gui.Forms.WinLabel()
        Me.buttonColorPanelExplorador = New Gui.Forms.WinButton()
        Me.LabelColorPanelExplorador = New Gui.Forms.WinLabel()
        Me.LabelPanelExplorador = New Gui.Forms.WinLabel()
        Me.buttonColorMenu = New Gui.Forms.WinButton()
        Me.labelColorMenu = New Gui.Forms.WinLabel()
        Me.labelMenu = New Gui.Forms.WinLabel()
        Me.buttonColorPanelIzquierdaDegradado = New Gui.Forms.WinButton()
        Me.labelColorPanelIzquierdaDegradado = New Gui.Forms.WinLabel()
        Me.labelPanelIzquierdaDegradado = New Gui.Forms.WinLabel()
        Me.panelBotones.SuspendLayout()
        Me.SuspendLayout()
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonAceptar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(168, 752)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(168, 36)
        Me.panelBotones.TabIndex = 263
        '
        'buttonCancelar
        '
        Me.buttonCancelar.CausesValidation = False
        Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(73, 24)
        Me.buttonCancelar.TabIndex = 2
        Me.buttonCancelar.Text = "CANCELAR"
        '
        'buttonAceptar
        '
        Me.buttonAceptar.CausesValidation = False
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonAceptar.Location = New System.Drawing.Point(9, 7)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(73, 24)
        Me.buttonAceptar.TabIndex = 1
        Me.buttonAceptar.Text = "ACEPTAR"
        '
        'labelLabel
        '
        Me.labelLabel.AllowChangeColor = False
        Me.labelLabel.BackColor = System.Drawing.SystemColors.Control
        Me.labelLabel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelLabel.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelLabel.Location = New System.Drawing.Point(16, 424)
        Me.labelLabel.Multiline = True
        Me.labelLabel.Name = "labelLabel"
        Me.labelLabel.ReadOnly = True
        Me.labelLabel.ResourceKeyForTooltip = Nothing
        Me.labelLabel.Size = New System.Drawing.Size(176, 20)
        Me.labelLabel.TabIndex = 264
        Me.labelLabel.TabStop = False
        Me.labelLabel.Text = "label"
        '
        'labeltextboxMandatory
        '
        Me.labeltextboxMandatory.AllowChangeColor = False
        Me.labeltextboxMandatory.BackColor = System.Drawing.SystemColors.Control
        Me.labeltextboxMandatory.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labeltextboxMandatory.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labeltextboxMandatory.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labeltextboxMandatory.Location = New System.Drawing.Point(16, 488)
        Me.labeltextboxMandatory.Multiline = True
        Me.labeltextboxMandatory.Name = "labeltextboxMandatory"
        Me.labeltextboxMandatory.ReadOnly = True
        Me.labeltextboxMandatory.ResourceKeyForTooltip = Nothing
        Me.labeltextboxMandatory.Size = New System.Drawing.Size(176, 20)
        Me.labeltextboxMandatory.TabIndex = 265
        Me.labeltextboxMandatory.TabStop = False
        Me.labeltextboxMandatory.Text = "Textbox obligatorio"
        '
        'labeltextboxNotMandatory
        '
        Me.labeltextboxNotMandatory.AllowChangeColor = False
        Me.labeltextboxNotMandatory.BackColor = System.Drawing.SystemColors.Control
        Me.labeltextboxNotMandatory.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labeltextboxNotMandatory.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labeltextboxNotMandatory.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labeltextboxNotMandatory.Location = New System.Drawing.Point(16, 520)
        Me.labeltextboxNotMandatory.Multiline = True
        Me.labeltextboxNotMandatory.Name = "labeltextboxNotMandatory"
        Me.labeltextboxNotMandatory.ReadOnly = True
        Me.labeltextboxNotMandatory.ResourceKeyForTooltip = Nothing
        Me.labeltextboxNotMandatory.Size = New System.Drawing.Size(176, 20)
        Me.labeltextboxNotMandatory.TabIndex = 266
        Me.labeltextboxNotMandatory.TabStop = False
        Me.labeltextboxNotMandatory.Text = "Textbox opcional"
        '
        'labelForm
        '
        Me.labelForm.AllowChangeColor = False
        Me.labelForm.BackColor = System.Drawing.SystemColors.Control
        Me.labelForm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelForm.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelForm.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelForm.Location = New System.Drawing.Point(16, 392)
        Me.labelForm.Multiline = True
        Me.labelForm.Name = "labelForm"
        Me.labelForm.ReadOnly = True
        Me.labelForm.ResourceKeyForTooltip = Nothing
        Me.labelForm.Size = New System.Drawing.Size(176, 30)
        Me.labelForm.TabIndex = 267
        Me.labelForm.TabStop = False
        Me.labelForm.Text = "Formulario"
        '
        'labelPanelIzquierda
        '
        Me.labelPanelIzquierda.AllowChangeColor = False
        Me.labelPanelIzquierda.BackColor = System.Drawing.SystemColors.Control
        Me.labelPanelIzquierda.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPanelIzquierda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPanelIzquierda.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPanelIzquierda.Location = New System.Drawing.Point(16, 16)
        Me.labelPanelIzquierda.Multiline = True
        Me.labelPanelIzquierda.Name = "labelPanelIzquierda"
        Me.labelPanelIzquierda.ReadOnly = True
        Me.labelPanelIzquierda.ResourceKeyForTooltip = Nothing
        Me.labelPanelIzquierda.Size = New System.Drawing.Size(196, 20)
        Me.labelPanelIzquierda.TabIndex = 268
        Me.labelPanelIzquierda.TabStop = False
        Me.labelPanelIzquierda.Text = "Panel izquierda"
        '
        'labelMenuFondo
        '
        Me.labelMenuFondo.AllowChangeColor = False
        Me.labelMenuFondo.BackColor = System.Drawing.SystemColors.Control
        Me.labelMenuFondo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMenuFondo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMenuFondo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMenuFondo.Location = New System.Drawing.Point(16, 48)
        Me.labelMenuFondo.Multiline = True
        Me.labelMenuFondo.Name = "labelMenuFondo"
        Me.labelMenuFondo.ReadOnly = True
        Me.labelMenuFondo.ResourceKeyForTooltip = Nothing
        Me.labelMenuFondo.Size = New System.Drawing.Size(196, 20)
        Me.labelMenuFondo.TabIndex = 269
        Me.labelMenuFondo.TabStop = False
        Me.labelMenuFondo.Text = "Fondo Menu contextual"
        '
        'labelMenuContextual
        '
        Me.labelMenuContextual.AllowChangeColor = False
        Me.labelMenuContextual.BackColor = System.Drawing.SystemColors.Control
        Me.labelMenuContextual.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMenuContextual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMenuContextual.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMenuContextual.Location = New System.Drawing.Point(16, 112)
        Me.labelMenuContextual.Multiline = True
        Me.labelMenuContextual.Name = "labelMenuContextual"
        Me.labelMenuContextual.ReadOnly = True
        Me.labelMenuContextual.ResourceKeyForTooltip = Nothing
        Me.labelMenuContextual.Size = New System.Drawing.Size(200, 20)
        Me.labelMenuContextual.TabIndex = 270
        Me.labelMenuContextual.TabStop = False
        Me.labelMenuContextual.Text = "label Menu contextual"
        '
        'labelMenuContextualBordes
        '
        Me.labelMenuContextualBordes.AllowChangeColor = False
        Me.labelMenuContextualBordes.BackColor = System.Drawing.SystemColors.Control
        Me.labelMenuContextualBordes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMenuContextualBordes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMenuContextualBordes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMenuContextualBordes.Location = New System.Drawing.Point(16, 80)
        Me.labelMenuContextualBordes.Multiline = True
        Me.labelMenuContextualBordes.Name = "labelMenuContextualBordes"
        Me.labelMenuContextualBordes.ReadOnly = True
        Me.labelMenuContextualBordes.ResourceKeyForTooltip = Nothing
        Me.labelMenuContextualBordes.Size = New System.Drawing.Size(196, 20)
        Me.labelMenuContextualBordes.TabIndex = 271
        Me.labelMenuContextualBordes.TabStop = False
        Me.labelMenuContextualBordes.Text = "Menu contextual bordes"
        '
        'labelTextboxView
        '
        Me.labelTextboxView.AllowChangeColor = False
        Me.labelTextboxView.BackColor = System.Drawing.SystemColors.Control
        Me.labelTextboxView.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTextboxView.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTextboxView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTextboxView.Location = New System.Drawing.Point(16, 456)
        Me.labelTextboxView.Multiline = True
        Me.labelTextboxView.Name = "labelTextboxView"
        Me.labelTextboxView.ReadOnly = True
        Me.labelTextboxView.ResourceKeyForTooltip = Nothing
        Me.labelTextboxView.Size = New System.Drawing.Size(176, 20)
        Me.labelTextboxView.TabIndex = 272
        Me.labelTextboxView.TabStop = False
        Me.labelTextboxView.Text = "label Textbox en consulta"
        '
        'labelColorlabel
        '
        Me.labelColorlabel.AllowChangeColor = False
        Me.labelColorlabel.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorlabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorlabel.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorlabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorlabel.Location = New System.Drawing.Point(224, 424)
        Me.labelColorlabel.Multiline = True
        Me.labelColorlabel.Name = "labelColorlabel"
        Me.labelColorlabel.ReadOnly = True
        Me.labelColorlabel.ResourceKeyForTooltip = Nothing
        Me.labelColorlabel.Size = New System.Drawing.Size(77, 24)
        Me.labelColorlabel.TabIndex = 273
        Me.labelColorlabel.TabStop = False
        Me.labelColorlabel.Text = ""
        '
        'ButtonColorlabel
        '
        Me.ButtonColorlabel.CausesValidation = False
        Me.ButtonColorlabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonColorlabel.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonColorlabel.Location = New System.Drawing.Point(304, 424)
        Me.ButtonColorlabel.Name = "ButtonColorlabel"
        Me.ButtonColorlabel.ResourceKeyForBgImage = Nothing
        Me.ButtonColorlabel.ResourceKeyForTooltip = Nothing
        Me.ButtonColorlabel.Size = New System.Drawing.Size(23, 24)
        Me.ButtonColorlabel.TabIndex = 274
        '
        'buttonColorTextboxView
        '
        Me.buttonColorTextboxView.CausesValidation = False
        Me.buttonColorTextboxView.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorTextboxView.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorTextboxView.Location = New System.Drawing.Point(304, 456)
        Me.buttonColorTextboxView.Name = "buttonColorTextboxView"
        Me.buttonColorTextboxView.ResourceKeyForBgImage = Nothing
        Me.buttonColorTextboxView.ResourceKeyForTooltip = Nothing
        Me.buttonColorTextboxView.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorTextboxView.TabIndex = 276
        '
        'labelColorTextboxView
        '
        Me.labelColorTextboxView.AllowChangeColor = False
        Me.labelColorTextboxView.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorTextboxView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorTextboxView.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorTextboxView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorTextboxView.Location = New System.Drawing.Point(224, 456)
        Me.labelColorTextboxView.Multiline = True
        Me.labelColorTextboxView.Name = "labelColorTextboxView"
        Me.labelColorTextboxView.ReadOnly = True
        Me.labelColorTextboxView.ResourceKeyForTooltip = Nothing
        Me.labelColorTextboxView.Size = New System.Drawing.Size(77, 24)
        Me.labelColorTextboxView.TabIndex = 275
        Me.labelColorTextboxView.TabStop = False
        Me.labelColorTextboxView.Text = ""
        '
        'buttonColorTextboxMan
        '
        Me.buttonColorTextboxMan.CausesValidation = False
        Me.buttonColorTextboxMan.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorTextboxMan.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorTextboxMan.Location = New System.Drawing.Point(304, 488)
        Me.buttonColorTextboxMan.Name = "buttonColorTextboxMan"
        Me.buttonColorTextboxMan.ResourceKeyForBgImage = Nothing
        Me.buttonColorTextboxMan.ResourceKeyForTooltip = Nothing
        Me.buttonColorTextboxMan.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorTextboxMan.TabIndex = 278
        '
        'labelColorTextboxMan
        '
        Me.labelColorTextboxMan.AllowChangeColor = False
        Me.labelColorTextboxMan.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorTextboxMan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorTextboxMan.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorTextboxMan.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorTextboxMan.Location = New System.Drawing.Point(224, 488)
        Me.labelColorTextboxMan.Multiline = True
        Me.labelColorTextboxMan.Name = "labelColorTextboxMan"
        Me.labelColorTextboxMan.ReadOnly = True
        Me.labelColorTextboxMan.ResourceKeyForTooltip = Nothing
        Me.labelColorTextboxMan.Size = New System.Drawing.Size(77, 24)
        Me.labelColorTextboxMan.TabIndex = 277
        Me.labelColorTextboxMan.TabStop = False
        Me.labelColorTextboxMan.Text = ""
        '
        'buttonColorTextboxNotMan
        '
        Me.buttonColorTextboxNotMan.CausesValidation = False
        Me.buttonColorTextboxNotMan.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorTextboxNotMan.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorTextboxNotMan.Location = New System.Drawing.Point(304, 520)
        Me.buttonColorTextboxNotMan.Name = "buttonColorTextboxNotMan"
        Me.buttonColorTextboxNotMan.ResourceKeyForBgImage = Nothing
        Me.buttonColorTextboxNotMan.ResourceKeyForTooltip = Nothing
        Me.buttonColorTextboxNotMan.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorTextboxNotMan.TabIndex = 280
        '
        'labelColorTextboxNotMan
        '
        Me.labelColorTextboxNotMan.AllowChangeColor = False
        Me.labelColorTextboxNotMan.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorTextboxNotMan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorTextboxNotMan.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorTextboxNotMan.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorTextboxNotMan.Location = New System.Drawing.Point(224, 520)
        Me.labelColorTextboxNotMan.Multiline = True
        Me.labelColorTextboxNotMan.Name = "labelColorTextboxNotMan"
        Me.labelColorTextboxNotMan.ReadOnly = True
        Me.labelColorTextboxNotMan.ResourceKeyForTooltip = Nothing
        Me.labelColorTextboxNotMan.Size = New System.Drawing.Size(77, 24)
        Me.labelColorTextboxNotMan.TabIndex = 279
        Me.labelColorTextboxNotMan.TabStop = False
        Me.labelColorTextboxNotMan.Text = ""
        '
        'buttonColorPanelIzq
        '
        Me.buttonColorPanelIzq.CausesValidation = False
        Me.buttonColorPanelIzq.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelIzq.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelIzq.Location = New System.Drawing.Point(304, 16)
        Me.buttonColorPanelIzq.Name = "buttonColorPanelIzq"
        Me.buttonColorPanelIzq.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelIzq.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelIzq.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelIzq.TabIndex = 282
        '
        'labelColorPanelIzq
        '
        Me.labelColorPanelIzq.AllowChangeColor = False
        Me.labelColorPanelIzq.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorPanelIzq.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorPanelIzq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorPanelIzq.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorPanelIzq.Location = New System.Drawing.Point(224, 16)
        Me.labelColorPanelIzq.Multiline = True
        Me.labelColorPanelIzq.Name = "labelColorPanelIzq"
        Me.labelColorPanelIzq.ReadOnly = True
        Me.labelColorPanelIzq.ResourceKeyForTooltip = Nothing
        Me.labelColorPanelIzq.Size = New System.Drawing.Size(77, 24)
        Me.labelColorPanelIzq.TabIndex = 281
        Me.labelColorPanelIzq.TabStop = False
        Me.labelColorPanelIzq.Text = ""
        '
        'buttonColorMenuContext
        '
        Me.buttonColorMenuContext.CausesValidation = False
        Me.buttonColorMenuContext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorMenuContext.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorMenuContext.Location = New System.Drawing.Point(304, 48)
        Me.buttonColorMenuContext.Name = "buttonColorMenuContext"
        Me.buttonColorMenuContext.ResourceKeyForBgImage = Nothing
        Me.buttonColorMenuContext.ResourceKeyForTooltip = Nothing
        Me.buttonColorMenuContext.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorMenuContext.TabIndex = 284
        '
        'labelColorMenuContext
        '
        Me.labelColorMenuContext.AllowChangeColor = False
        Me.labelColorMenuContext.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorMenuContext.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorMenuContext.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorMenuContext.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorMenuContext.Location = New System.Drawing.Point(224, 48)
        Me.labelColorMenuContext.Multiline = True
        Me.labelColorMenuContext.Name = "labelColorMenuContext"
        Me.labelColorMenuContext.ReadOnly = True
        Me.labelColorMenuContext.ResourceKeyForTooltip = Nothing
        Me.labelColorMenuContext.Size = New System.Drawing.Size(77, 24)
        Me.labelColorMenuContext.TabIndex = 283
        Me.labelColorMenuContext.TabStop = False
        Me.labelColorMenuContext.Text = ""
        '
        'buttonColorLabelMenuContext
        '
        Me.buttonColorLabelMenuContext.CausesValidation = False
        Me.buttonColorLabelMenuContext.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorLabelMenuContext.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorLabelMenuContext.Location = New System.Drawing.Point(304, 112)
        Me.buttonColorLabelMenuContext.Name = "buttonColorLabelMenuContext"
        Me.buttonColorLabelMenuContext.ResourceKeyForBgImage = Nothing
        Me.buttonColorLabelMenuContext.ResourceKeyForTooltip = Nothing
        Me.buttonColorLabelMenuContext.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorLabelMenuContext.TabIndex = 286
        '
        'buttonColorMenuContextBordes
        '
        Me.buttonColorMenuContextBordes.CausesValidation = False
        Me.buttonColorMenuContextBordes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorMenuContextBordes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorMenuContextBordes.Location = New System.Drawing.Point(304, 80)
        Me.buttonColorMenuContextBordes.Name = "buttonColorMenuContextBordes"
        Me.buttonColorMenuContextBordes.ResourceKeyForBgImage = Nothing
        Me.buttonColorMenuContextBordes.ResourceKeyForTooltip = Nothing
        Me.buttonColorMenuContextBordes.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorMenuContextBordes.TabIndex = 288
        '
        'labelColorMenuContextBordes
        '
        Me.labelColorMenuContextBordes.AllowChangeColor = False
        Me.labelColorMenuContextBordes.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorMenuContextBordes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorMenuContextBordes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorMenuContextBordes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorMenuContextBordes.Location = New System.Drawing.Point(224, 80)
        Me.labelColorMenuContextBordes.Multiline = True
        Me.labelColorMenuContextBordes.Name = "labelColorMenuContextBordes"
        Me.labelColorMenuContextBordes.ReadOnly = True
        Me.labelColorMenuContextBordes.ResourceKeyForTooltip = Nothing
        Me.labelColorMenuContextBordes.Size = New System.Drawing.Size(77, 24)
        Me.labelColorMenuContextBordes.TabIndex = 287
        Me.labelColorMenuContextBordes.TabStop = False
        Me.labelColorMenuContextBordes.Text = ""
        '
        'buttonColorPanelesBordes
        '
        Me.buttonColorPanelesBordes.CausesValidation = False
        Me.buttonColorPanelesBordes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelesBordes.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelesBordes.Location = New System.Drawing.Point(304, 184)
        Me.buttonColorPanelesBordes.Name = "buttonColorPanelesBordes"
        Me.buttonColorPanelesBordes.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelesBordes.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelesBordes.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelesBordes.TabIndex = 291
        '
        'labelColorPanelesBordes
        '
        Me.labelColorPanelesBordes.AllowChangeColor = False
        Me.labelColorPanelesBordes.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorPanelesBordes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorPanelesBordes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorPanelesBordes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorPanelesBordes.Location = New System.Drawing.Point(224, 184)
        Me.labelColorPanelesBordes.Multiline = True
        Me.labelColorPanelesBordes.Name = "labelColorPanelesBordes"
        Me.labelColorPanelesBordes.ReadOnly = True
        Me.labelColorPanelesBordes.ResourceKeyForTooltip = Nothing
        Me.labelColorPanelesBordes.Size = New System.Drawing.Size(77, 24)
        Me.labelColorPanelesBordes.TabIndex = 290
        Me.labelColorPanelesBordes.TabStop = False
        Me.labelColorPanelesBordes.Text = ""
        '
        'LabelPanelesBordes
        '
        Me.LabelPanelesBordes.AllowChangeColor = False
        Me.LabelPanelesBordes.BackColor = System.Drawing.SystemColors.Control
        Me.LabelPanelesBordes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPanelesBordes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPanelesBordes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPanelesBordes.Location = New System.Drawing.Point(16, 184)
        Me.LabelPanelesBordes.Multiline = True
        Me.LabelPanelesBordes.Name = "LabelPanelesBordes"
        Me.LabelPanelesBordes.ReadOnly = True
        Me.LabelPanelesBordes.ResourceKeyForTooltip = Nothing
        Me.LabelPanelesBordes.Size = New System.Drawing.Size(204, 20)
        Me.LabelPanelesBordes.TabIndex = 289
        Me.LabelPanelesBordes.TabStop = False
        Me.LabelPanelesBordes.Text = "Color panel Aceptar-Canc borde"
        '
        'ButtonColorForm
        '
        Me.ButtonColorForm.CausesValidation = False
        Me.ButtonColorForm.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonColorForm.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonColorForm.Location = New System.Drawing.Point(304, 392)
        Me.ButtonColorForm.Name = "ButtonColorForm"
        Me.ButtonColorForm.ResourceKeyForBgImage = Nothing
        Me.ButtonColorForm.ResourceKeyForTooltip = Nothing
        Me.ButtonColorForm.Size = New System.Drawing.Size(23, 24)
        Me.ButtonColorForm.TabIndex = 293
        '
        'labelColorForm
        '
        Me.labelColorForm.AllowChangeColor = False
        Me.labelColorForm.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorForm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorForm.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorForm.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorForm.Location = New System.Drawing.Point(224, 392)
        Me.labelColorForm.Multiline = True
        Me.labelColorForm.Name = "labelColorForm"
        Me.labelColorForm.ReadOnly = True
        Me.labelColorForm.ResourceKeyForTooltip = Nothing
        Me.labelColorForm.Size = New System.Drawing.Size(77, 24)
        Me.labelColorForm.TabIndex = 292
        Me.labelColorForm.TabStop = False
        Me.labelColorForm.Text = ""
        '
        'buttonValoresIniciales
        '
        Me.buttonValoresIniciales.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonValoresIniciales.CausesValidation = False
        Me.buttonValoresIniciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonValoresIniciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonValoresIniciales.Location = New System.Drawing.Point(16, 752)
        Me.buttonValoresIniciales.Name = "buttonValoresIniciales"
        Me.buttonValoresIniciales.ResourceKeyForBgImage = Nothing
        Me.buttonValoresIniciales.ResourceKeyForTooltip = Nothing
        Me.buttonValoresIniciales.Size = New System.Drawing.Size(146, 24)
        Me.buttonValoresIniciales.TabIndex = 294
        Me.buttonValoresIniciales.Text = "Restaurar valores iniciales"
        '
        'buttonColorPanelRedondo
        '
        Me.buttonColorPanelRedondo.CausesValidation = False
        Me.buttonColorPanelRedondo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelRedondo.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelRedondo.Location = New System.Drawing.Point(304, 152)
        Me.buttonColorPanelRedondo.Name = "buttonColorPanelRedondo"
        Me.buttonColorPanelRedondo.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelRedondo.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelRedondo.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelRedondo.TabIndex = 297
        '
        'labelColorPanelRedondo
        '
        Me.labelColorPanelRedondo.AllowChangeColor = False
        Me.labelColorPanelRedondo.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorPanelRedondo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorPanelRedondo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorPanelRedondo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorPanelRedondo.Location = New System.Drawing.Point(224, 152)
        Me.labelColorPanelRedondo.Multiline = True
        Me.labelColorPanelRedondo.Name = "labelColorPanelRedondo"
        Me.labelColorPanelRedondo.ReadOnly = True
        Me.labelColorPanelRedondo.ResourceKeyForTooltip = Nothing
        Me.labelColorPanelRedondo.Size = New System.Drawing.Size(77, 24)
        Me.labelColorPanelRedondo.TabIndex = 296
        Me.labelColorPanelRedondo.TabStop = False
        Me.labelColorPanelRedondo.Text = ""
        '
        'labelPanelRedondo
        '
        Me.labelPanelRedondo.AllowChangeColor = False
        Me.labelPanelRedondo.BackColor = System.Drawing.SystemColors.Control
        Me.labelPanelRedondo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPanelRedondo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPanelRedondo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPanelRedondo.Location = New System.Drawing.Point(16, 152)
        Me.labelPanelRedondo.Multiline = True
        Me.labelPanelRedondo.Name = "labelPanelRedondo"
        Me.labelPanelRedondo.ReadOnly = True
        Me.labelPanelRedondo.ResourceKeyForTooltip = Nothing
        Me.labelPanelRedondo.Size = New System.Drawing.Size(200, 20)
        Me.labelPanelRedondo.TabIndex = 295
        Me.labelPanelRedondo.TabStop = False
        Me.labelPanelRedondo.Text = "Color Panel Aceptar-Canc"
        '
        'buttonColorTituloGroupBox
        '
        Me.buttonColorTituloGroupBox.CausesValidation = False
        Me.buttonColorTituloGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorTituloGroupBox.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorTituloGroupBox.Location = New System.Drawing.Point(304, 552)
        Me.buttonColorTituloGroupBox.Name = "buttonColorTituloGroupBox"
        Me.buttonColorTituloGroupBox.ResourceKeyForBgImage = Nothing
        Me.buttonColorTituloGroupBox.ResourceKeyForTooltip = Nothing
        Me.buttonColorTituloGroupBox.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorTituloGroupBox.TabIndex = 300
        '
        'labelColorTituloGroupBox
        '
        Me.labelColorTituloGroupBox.AllowChangeColor = False
        Me.labelColorTituloGroupBox.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorTituloGroupBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorTituloGroupBox.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorTituloGroupBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorTituloGroupBox.Location = New System.Drawing.Point(224, 552)
        Me.labelColorTituloGroupBox.Multiline = True
        Me.labelColorTituloGroupBox.Name = "labelColorTituloGroupBox"
        Me.labelColorTituloGroupBox.ReadOnly = True
        Me.labelColorTituloGroupBox.ResourceKeyForTooltip = Nothing
        Me.labelColorTituloGroupBox.Size = New System.Drawing.Size(77, 24)
        Me.labelColorTituloGroupBox.TabIndex = 299
        Me.labelColorTituloGroupBox.TabStop = False
        Me.labelColorTituloGroupBox.Text = ""
        '
        'labelTituloGroupBox
        '
        Me.labelTituloGroupBox.AllowChangeColor = False
        Me.labelTituloGroupBox.BackColor = System.Drawing.SystemColors.Control
        Me.labelTituloGroupBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTituloGroupBox.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTituloGroupBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTituloGroupBox.Location = New System.Drawing.Point(16, 552)
        Me.labelTituloGroupBox.Multiline = True
        Me.labelTituloGroupBox.Name = "labelTituloGroupBox"
        Me.labelTituloGroupBox.ReadOnly = True
        Me.labelTituloGroupBox.ResourceKeyForTooltip = Nothing
        Me.labelTituloGroupBox.Size = New System.Drawing.Size(196, 20)
        Me.labelTituloGroupBox.TabIndex = 298
        Me.labelTituloGroupBox.TabStop = False
        Me.labelTituloGroupBox.Text = "Titulo groupbox"
        '
        'buttonColorPanelToolbar
        '
        Me.buttonColorPanelToolbar.CausesValidation = False
        Me.buttonColorPanelToolbar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelToolbar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelToolbar.Location = New System.Drawing.Point(304, 584)
        Me.buttonColorPanelToolbar.Name = "buttonColorPanelToolbar"
        Me.buttonColorPanelToolbar.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelToolbar.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelToolbar.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelToolbar.TabIndex = 303
        '
        'labelColorPanelToolbar
        '
        Me.labelColorPanelToolbar.AllowChangeColor = False
        Me.labelColorPanelToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorPanelToolbar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorPanelToolbar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorPanelToolbar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorPanelToolbar.Location = New System.Drawing.Point(224, 584)
        Me.labelColorPanelToolbar.Multiline = True
        Me.labelColorPanelToolbar.Name = "labelColorPanelToolbar"
        Me.labelColorPanelToolbar.ReadOnly = True
        Me.labelColorPanelToolbar.ResourceKeyForTooltip = Nothing
        Me.labelColorPanelToolbar.Size = New System.Drawing.Size(77, 24)
        Me.labelColorPanelToolbar.TabIndex = 302
        Me.labelColorPanelToolbar.TabStop = False
        Me.labelColorPanelToolbar.Text = ""
        '
        'labelPanelToolbar
        '
        Me.labelPanelToolbar.AllowChangeColor = False
        Me.labelPanelToolbar.BackColor = System.Drawing.SystemColors.Control
        Me.labelPanelToolbar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPanelToolbar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPanelToolbar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPanelToolbar.Location = New System.Drawing.Point(16, 584)
        Me.labelPanelToolbar.Multiline = True
        Me.labelPanelToolbar.Name = "labelPanelToolbar"
        Me.labelPanelToolbar.ReadOnly = True
        Me.labelPanelToolbar.ResourceKeyForTooltip = Nothing
        Me.labelPanelToolbar.Size = New System.Drawing.Size(196, 20)
        Me.labelPanelToolbar.TabIndex = 301
        Me.labelPanelToolbar.TabStop = False
        Me.labelPanelToolbar.Text = "Panel Toolbar"
        '
        'buttonColorPanelPestanas
        '
        Me.buttonColorPanelPestanas.CausesValidation = False
        Me.buttonColorPanelPestanas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelPestanas.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelPestanas.Location = New System.Drawing.Point(304, 712)
        Me.buttonColorPanelPestanas.Name = "buttonColorPanelPestanas"
        Me.buttonColorPanelPestanas.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelPestanas.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelPestanas.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelPestanas.TabIndex = 306
        '
        'LabelColorPanelPestanas
        '
        Me.LabelColorPanelPestanas.AllowChangeColor = False
        Me.LabelColorPanelPestanas.BackColor = System.Drawing.SystemColors.Control
        Me.LabelColorPanelPestanas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelColorPanelPestanas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColorPanelPestanas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColorPanelPestanas.Location = New System.Drawing.Point(224, 712)
        Me.LabelColorPanelPestanas.Multiline = True
        Me.LabelColorPanelPestanas.Name = "LabelColorPanelPestanas"
        Me.LabelColorPanelPestanas.ReadOnly = True
        Me.LabelColorPanelPestanas.ResourceKeyForTooltip = Nothing
        Me.LabelColorPanelPestanas.Size = New System.Drawing.Size(77, 24)
        Me.LabelColorPanelPestanas.TabIndex = 305
        Me.LabelColorPanelPestanas.TabStop = False
        Me.LabelColorPanelPestanas.Text = ""
        '
        'LabelPanelPestanas
        '
        Me.LabelPanelPestanas.AllowChangeColor = False
        Me.LabelPanelPestanas.BackColor = System.Drawing.SystemColors.Control
        Me.LabelPanelPestanas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPanelPestanas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPanelPestanas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPanelPestanas.Location = New System.Drawing.Point(16, 712)
        Me.LabelPanelPestanas.Multiline = True
        Me.LabelPanelPestanas.Name = "LabelPanelPestanas"
        Me.LabelPanelPestanas.ReadOnly = True
        Me.LabelPanelPestanas.ResourceKeyForTooltip = Nothing
        Me.LabelPanelPestanas.Size = New System.Drawing.Size(196, 20)
        Me.LabelPanelPestanas.TabIndex = 304
        Me.LabelPanelPestanas.TabStop = False
        Me.LabelPanelPestanas.Text = "Panel pestañas"
        '
        'buttonColorPanelSeparador
        '
        Me.buttonColorPanelSeparador.CausesValidation = False
        Me.buttonColorPanelSeparador.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelSeparador.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelSeparador.Location = New System.Drawing.Point(304, 616)
        Me.buttonColorPanelSeparador.Name = "buttonColorPanelSeparador"
        Me.buttonColorPanelSeparador.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelSeparador.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelSeparador.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelSeparador.TabIndex = 309
        '
        'LabelColorPanelSeparador
        '
        Me.LabelColorPanelSeparador.AllowChangeColor = False
        Me.LabelColorPanelSeparador.BackColor = System.Drawing.SystemColors.Control
        Me.LabelColorPanelSeparador.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelColorPanelSeparador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColorPanelSeparador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColorPanelSeparador.Location = New System.Drawing.Point(224, 616)
        Me.LabelColorPanelSeparador.Multiline = True
        Me.LabelColorPanelSeparador.Name = "LabelColorPanelSeparador"
        Me.LabelColorPanelSeparador.ReadOnly = True
        Me.LabelColorPanelSeparador.ResourceKeyForTooltip = Nothing
        Me.LabelColorPanelSeparador.Size = New System.Drawing.Size(77, 24)
        Me.LabelColorPanelSeparador.TabIndex = 308
        Me.LabelColorPanelSeparador.TabStop = False
        Me.LabelColorPanelSeparador.Text = ""
        '
        'LabelPanelSeparador
        '
        Me.LabelPanelSeparador.AllowChangeColor = False
        Me.LabelPanelSeparador.BackColor = System.Drawing.SystemColors.Control
        Me.LabelPanelSeparador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPanelSeparador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPanelSeparador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPanelSeparador.Location = New System.Drawing.Point(16, 616)
        Me.LabelPanelSeparador.Multiline = True
        Me.LabelPanelSeparador.Name = "LabelPanelSeparador"
        Me.LabelPanelSeparador.ReadOnly = True
        Me.LabelPanelSeparador.ResourceKeyForTooltip = Nothing
        Me.LabelPanelSeparador.Size = New System.Drawing.Size(196, 20)
        Me.LabelPanelSeparador.TabIndex = 307
        Me.LabelPanelSeparador.TabStop = False
        Me.LabelPanelSeparador.Text = "Panel separador"
        '
        'buttonColorProgressBar
        '
        Me.buttonColorProgressBar.CausesValidation = False
        Me.buttonColorProgressBar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorProgressBar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorProgressBar.Location = New System.Drawing.Point(304, 224)
        Me.buttonColorProgressBar.Name = "buttonColorProgressBar"
        Me.buttonColorProgressBar.ResourceKeyForBgImage = Nothing
        Me.buttonColorProgressBar.ResourceKeyForTooltip = Nothing
        Me.buttonColorProgressBar.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorProgressBar.TabIndex = 312
        '
        'labelColorProgressBar
        '
        Me.labelColorProgressBar.AllowChangeColor = False
        Me.labelColorProgressBar.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorProgressBar.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorProgressBar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorProgressBar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorProgressBar.Location = New System.Drawing.Point(224, 224)
        Me.labelColorProgressBar.Multiline = True
        Me.labelColorProgressBar.Name = "labelColorProgressBar"
        Me.labelColorProgressBar.ReadOnly = True
        Me.labelColorProgressBar.ResourceKeyForTooltip = Nothing
        Me.labelColorProgressBar.Size = New System.Drawing.Size(77, 24)
        Me.labelColorProgressBar.TabIndex = 311
        Me.labelColorProgressBar.TabStop = False
        Me.labelColorProgressBar.Text = ""
        '
        'labelProgressBar
        '
        Me.labelProgressBar.AllowChangeColor = False
        Me.labelProgressBar.BackColor = System.Drawing.SystemColors.Control
        Me.labelProgressBar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProgressBar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProgressBar.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProgressBar.Location = New System.Drawing.Point(16, 224)
        Me.labelProgressBar.Multiline = True
        Me.labelProgressBar.Name = "labelProgressBar"
        Me.labelProgressBar.ReadOnly = True
        Me.labelProgressBar.ResourceKeyForTooltip = Nothing
        Me.labelProgressBar.Size = New System.Drawing.Size(196, 20)
        Me.labelProgressBar.TabIndex = 310
        Me.labelProgressBar.TabStop = False
        Me.labelProgressBar.Text = "Barra de progreso"
        '
        'labelColorLabelMenuContext
        '
        Me.labelColorLabelMenuContext.AllowChangeColor = False
        Me.labelColorLabelMenuContext.BackColor = System.Drawing.SystemColors.Control
        Me.labelColorLabelMenuContext.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorLabelMenuContext.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorLabelMenuContext.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorLabelMenuContext.Location = New System.Drawing.Point(224, 112)
        Me.labelColorLabelMenuContext.Multiline = True
        Me.labelColorLabelMenuContext.Name = "labelColorLabelMenuContext"
        Me.labelColorLabelMenuContext.ReadOnly = True
        Me.labelColorLabelMenuContext.ResourceKeyForTooltip = Nothing
        Me.labelColorLabelMenuContext.Size = New System.Drawing.Size(77, 24)
        Me.labelColorLabelMenuContext.TabIndex = 313
        Me.labelColorLabelMenuContext.TabStop = False
        Me.labelColorLabelMenuContext.Text = ""
        '
        'buttonColorPanelSeparadorToolbarSolap
        '
        Me.buttonColorPanelSeparadorToolbarSolap.CausesValidation = False
        Me.buttonColorPanelSeparadorToolbarSolap.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelSeparadorToolbarSolap.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelSeparadorToolbarSolap.Location = New System.Drawing.Point(304, 680)
        Me.buttonColorPanelSeparadorToolbarSolap.Name = "buttonColorPanelSeparadorToolbarSolap"
        Me.buttonColorPanelSeparadorToolbarSolap.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelSeparadorToolbarSolap.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelSeparadorToolbarSolap.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelSeparadorToolbarSolap.TabIndex = 316
        '
        'LabelColorPanelSeparadorToolbarSolapas
        '
        Me.LabelColorPanelSeparadorToolbarSolapas.AllowChangeColor = False
        Me.LabelColorPanelSeparadorToolbarSolapas.BackColor = System.Drawing.SystemColors.Control
        Me.LabelColorPanelSeparadorToolbarSolapas.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelColorPanelSeparadorToolbarSolapas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColorPanelSeparadorToolbarSolapas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColorPanelSeparadorToolbarSolapas.Location = New System.Drawing.Point(224, 680)
        Me.LabelColorPanelSeparadorToolbarSolapas.Multiline = True
        Me.LabelColorPanelSeparadorToolbarSolapas.Name = "LabelColorPanelSeparadorToolbarSolapas"
        Me.LabelColorPanelSeparadorToolbarSolapas.ReadOnly = True
        Me.LabelColorPanelSeparadorToolbarSolapas.ResourceKeyForTooltip = Nothing
        Me.LabelColorPanelSeparadorToolbarSolapas.Size = New System.Drawing.Size(77, 24)
        Me.LabelColorPanelSeparadorToolbarSolapas.TabIndex = 315
        Me.LabelColorPanelSeparadorToolbarSolapas.TabStop = False
        Me.LabelColorPanelSeparadorToolbarSolapas.Text = ""
        '
        'LabelPanelSeparadorToolbarSolapas
        '
        Me.LabelPanelSeparadorToolbarSolapas.AllowChangeColor = False
        Me.LabelPanelSeparadorToolbarSolapas.BackColor = System.Drawing.SystemColors.Control
        Me.LabelPanelSeparadorToolbarSolapas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPanelSeparadorToolbarSolapas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPanelSeparadorToolbarSolapas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPanelSeparadorToolbarSolapas.Location = New System.Drawing.Point(16, 680)
        Me.LabelPanelSeparadorToolbarSolapas.Multiline = True
        Me.LabelPanelSeparadorToolbarSolapas.Name = "LabelPanelSeparadorToolbarSolapas"
        Me.LabelPanelSeparadorToolbarSolapas.ReadOnly = True
        Me.LabelPanelSeparadorToolbarSolapas.ResourceKeyForTooltip = Nothing
        Me.LabelPanelSeparadorToolbarSolapas.Size = New System.Drawing.Size(196, 20)
        Me.LabelPanelSeparadorToolbarSolapas.TabIndex = 314
        Me.LabelPanelSeparadorToolbarSolapas.TabStop = False
        Me.LabelPanelSeparadorToolbarSolapas.Text = "Linea separador toolbar solapas"
        '
        'buttonColorPanelExplorador
        '
        Me.buttonColorPanelExplorador.CausesValidation = False
        Me.buttonColorPanelExplorador.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelExplorador.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelExplorador.Location = New System.Drawing.Point(304, 648)
        Me.buttonColorPanelExplorador.Name = "buttonColorPanelExplorador"
        Me.buttonColorPanelExplorador.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelExplorador.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelExplorador.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelExplorador.TabIndex = 319
        '
        'LabelColorPanelExplorador
        '
        Me.LabelColorPanelExplorador.AllowChangeColor = False
        Me.LabelColorPanelExplorador.BackColor = System.Drawing.SystemColors.Control
        Me.LabelColorPanelExplorador.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelColorPanelExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelColorPanelExplorador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelColorPanelExplorador.Location = New System.Drawing.Point(224, 648)
        Me.LabelColorPanelExplorador.Multiline = True
        Me.LabelColorPanelExplorador.Name = "LabelColorPanelExplorador"
        Me.LabelColorPanelExplorador.ReadOnly = True
        Me.LabelColorPanelExplorador.ResourceKeyForTooltip = Nothing
        Me.LabelColorPanelExplorador.Size = New System.Drawing.Size(77, 24)
        Me.LabelColorPanelExplorador.TabIndex = 318
        Me.LabelColorPanelExplorador.TabStop = False
        Me.LabelColorPanelExplorador.Text = ""
        '
        'LabelPanelExplorador
        '
        Me.LabelPanelExplorador.AllowChangeColor = False
        Me.LabelPanelExplorador.BackColor = System.Drawing.SystemColors.Control
        Me.LabelPanelExplorador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelPanelExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelPanelExplorador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelPanelExplorador.Location = New System.Drawing.Point(16, 648)
        Me.LabelPanelExplorador.Multiline = True
        Me.LabelPanelExplorador.Name = "LabelPanelExplorador"
        Me.LabelPanelExplorador.ReadOnly = True
        Me.LabelPanelExplorador.ResourceKeyForTooltip = Nothing
        Me.LabelPanelExplorador.Size = New System.Drawing.Size(196, 20)
        Me.LabelPanelExplorador.TabIndex = 317
        Me.LabelPanelExplorador.TabStop = False
        Me.LabelPanelExplorador.Text = "Panel explorador"
        '
        'buttonColorMenu
        '
        Me.buttonColorMenu.CausesValidation = False
        Me.buttonColorMenu.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorMenu.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorMenu.Location = New System.Drawing.Point(304, 256)
        Me.buttonColorMenu.Name = "buttonColorMenu"
        Me.buttonColorMenu.ResourceKeyForBgImage = Nothing
        Me.buttonColorMenu.ResourceKeyForTooltip = Nothing
        Me.buttonColorMenu.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorMenu.TabIndex = 322
        '
        'labelColorMenu
        '
        Me.labelColorMenu.AllowChangeColor = False
        Me.labelColorMenu.BackColor = System.Drawing.SystemColors.Window
        Me.labelColorMenu.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorMenu.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorMenu.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorMenu.Location = New System.Drawing.Point(224, 256)
        Me.labelColorMenu.Multiline = True
        Me.labelColorMenu.Name = "labelColorMenu"
        Me.labelColorMenu.ReadOnly = True
        Me.labelColorMenu.ResourceKeyForTooltip = Nothing
        Me.labelColorMenu.Size = New System.Drawing.Size(77, 24)
        Me.labelColorMenu.TabIndex = 321
        Me.labelColorMenu.TabStop = False
        Me.labelColorMenu.Text = ""
        '
        'labelMenu
        '
        Me.labelMenu.AllowChangeColor = False
        Me.labelMenu.BackColor = System.Drawing.SystemColors.Window
        Me.labelMenu.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMenu.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMenu.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMenu.Location = New System.Drawing.Point(16, 256)
        Me.labelMenu.Multiline = True
        Me.labelMenu.Name = "labelMenu"
        Me.labelMenu.ReadOnly = True
        Me.labelMenu.ResourceKeyForTooltip = Nothing
        Me.labelMenu.Size = New System.Drawing.Size(196, 20)
        Me.labelMenu.TabIndex = 320
        Me.labelMenu.TabStop = False
        Me.labelMenu.Text = "Menu"
        '
        'buttonColorPanelIzquierdaDegradado
        '
        Me.buttonColorPanelIzquierdaDegradado.CausesValidation = False
        Me.buttonColorPanelIzquierdaDegradado.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonColorPanelIzquierdaDegradado.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonColorPanelIzquierdaDegradado.Location = New System.Drawing.Point(304, 288)
        Me.buttonColorPanelIzquierdaDegradado.Name = "buttonColorPanelIzquierdaDegradado"
        Me.buttonColorPanelIzquierdaDegradado.ResourceKeyForBgImage = Nothing
        Me.buttonColorPanelIzquierdaDegradado.ResourceKeyForTooltip = Nothing
        Me.buttonColorPanelIzquierdaDegradado.Size = New System.Drawing.Size(23, 24)
        Me.buttonColorPanelIzquierdaDegradado.TabIndex = 325
        '
        'labelColorPanelIzquierdaDegradado
        '
        Me.labelColorPanelIzquierdaDegradado.AllowChangeColor = False
        Me.labelColorPanelIzquierdaDegradado.BackColor = System.Drawing.SystemColors.Window
        Me.labelColorPanelIzquierdaDegradado.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.labelColorPanelIzquierdaDegradado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColorPanelIzquierdaDegradado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColorPanelIzquierdaDegradado.Location = New System.Drawing.Point(224, 288)
        Me.labelColorPanelIzquierdaDegradado.Multiline = True
        Me.labelColorPanelIzquierdaDegradado.Name = "labelColorPanelIzquierdaDegradado"
        Me.labelColorPanelIzquierdaDegradado.ReadOnly = True
        Me.labelColorPanelIzquierdaDegradado.ResourceKeyForTooltip = Nothing
        Me.labelColorPanelIzquierdaDegradado.Size = New System.Drawing.Size(77, 24)
        Me.labelColorPanelIzquierdaDegradado.TabIndex = 324
        Me.labelColorPanelIzquierdaDegradado.TabStop = False
        Me.labelColorPanelIzquierdaDegradado.Text = ""
        '
        'labelPanelIzquierdaDegradado
        '
        Me.labelPanelIzquierdaDegradado.AllowChangeColor = False
        Me.labelPanelIzquierdaDegradado.BackColor = System.Drawing.SystemColors.Window
        Me.labelPanelIzquierdaDegradado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPanelIzquierdaDegradado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelPanelIzquierdaDegradado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPanelIzquierdaDegradado.Location = New System.Drawing.Point(16, 288)
        Me.labelPanelIzquierdaDegradado.Multiline = True
        Me.labelPanelIzquierdaDegradado.Name = "labelPanelIzquierdaDegradado"
        Me.labelPanelIzquierdaDegradado.ReadOnly = True
        Me.labelPanelIzquierdaDegradado.ResourceKeyForTooltip = Nothing
        Me.labelPanelIzquierdaDegradado.Size = New System.Drawing.Size(196, 20)
        Me.labelPanelIzquierdaDegradado.TabIndex = 323
        Me.labelPanelIzquierdaDegradado.TabStop = False
        Me.labelPanelIzquierdaDegradado.Text = "Panel izquierda degradado"
        '
        'FormColoresUsuario
        '
        Me.AcceptButton = Me.buttonAceptar
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.buttonCancelar
        Me.ClientSize = New System.Drawing.Size(362, 792)
        Me.Controls.Add(Me.buttonColorPanelIzquierdaDegradado)
        Me.Controls.Add(Me.labelColorPanelIzquierdaDegradado)
        Me.Controls.Add(Me.labelPanelIzquierdaDegradado)
        Me.Controls.Add(Me.buttonColorMenu)
        Me.Controls.Add(Me.labelColorMenu)
        Me.Controls.Add(Me.labelMenu)
        Me.Controls.Add(Me.buttonColorPanelExplorador)
        Me.Controls.Add(Me.LabelColorPanelExplorador)
        Me.Controls.Add(Me.LabelPanelExplorador)
        Me.Controls.Add(Me.buttonColorPanelSeparadorToolbarSolap)
        Me.Controls.Add(Me.LabelColorPanelSeparadorToolbarSolapas)
        Me.Controls.Add(Me.LabelPanelSeparadorToolbarSolapas)
        Me.Controls.Add(Me.labelColorLabelMenuContext)
        Me.Controls.Add(Me.buttonColorProgressBar)
        Me.Controls.Add(Me.labelColorProgressBar)
        Me.Controls.Add(Me.labelProgressBar)
        Me.Controls.Add(Me.buttonColorPanelSeparador)
        Me.Controls.Add(Me.LabelColorPanelSeparador)
        Me.Controls.Add(Me.LabelPanelSeparador)
        Me.Controls.Add(Me.buttonColorPanelPestanas)
        Me.Controls.Add(Me.LabelColorPanelPestanas)
        Me.Controls.Add(Me.LabelPanelPestanas)
        Me.Controls.Add(Me.buttonColorPanelToolbar)
        Me.Controls.Add(Me.labelColorPanelToolbar)
        Me.Controls.Add(Me.labelPanelToolbar)
        Me.Controls.Add(Me.buttonColorTituloGroupBox)
        Me.Controls.Add(Me.labelColorTituloGroupBox)
        Me.Controls.Add(Me.labelTituloGroupBox)
        Me.Controls.Add(Me.buttonColorPanelRedondo)
        Me.Controls.Add(Me.labelColorPanelRedondo)
        Me.Controls.Add(Me.labelPanelRedondo)
        Me.Controls.Add(Me.buttonValoresIniciales)
        Me.Controls.Add(Me.ButtonColorForm)
        Me.Controls.Add(Me.labelColorForm)
        Me.Controls.Add(Me.buttonColorPanelesBordes)
        Me.Controls.Add(Me.labelForm)
        Me.Controls.Add(Me.labelColorPanelesBordes)
        Me.Controls.Add(Me.LabelPanelesBordes)
        Me.Controls.Add(Me.buttonColorMenuContextBordes)
        Me.Controls.Add(Me.labelColorMenuContextBordes)
        Me.Controls.Add(Me.buttonColorLabelMenuContext)
        Me.Controls.Add(Me.buttonColorMenuContext)
        Me.Controls.Add(Me.labelColorMenuContext)
        Me.Controls.Add(Me.buttonColorPanelIzq)
        Me.Controls.Add(Me.labelColorPanelIzq)
        Me.Controls.Add(Me.buttonColorTextboxNotMan)
        Me.Controls.Add(Me.labelColorTextboxNotMan)
        Me.Controls.Add(Me.buttonColorTextboxMan)
        Me.Controls.Add(Me.labelColorTextboxMan)
        Me.Controls.Add(Me.buttonColorTextboxView)
        Me.Controls.Add(Me.labelColorTextboxView)
        Me.Controls.Add(Me.ButtonColorlabel)
        Me.Controls.Add(Me.labelColorlabel)
        Me.Controls.Add(Me.labelTextboxView)
        Me.Controls.Add(Me.labelMenuContextualBordes)
        Me.Controls.Add(Me.labelMenuContextual)
        Me.Controls.Add(Me.labelMenuFondo)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.labelPanelIzquierda)
        Me.Controls.Add(Me.labeltextboxNotMandatory)
        Me.Controls.Add(Me.labeltextboxMandatory)
        Me.Controls.Add(Me.labelLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormColoresUsuario"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FormValoresTrabajoUsuario"
        Me.Controls.SetChildIndex(Me.labelLabel, 0)
        Me.Controls.SetChildIndex(Me.labeltextboxMandatory, 0)
        Me.Controls.SetChildIndex(Me.labeltextboxNotMandatory, 0)
        Me.Controls.SetChildIndex(Me.labelPanelIzquierda, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.labelMenuFondo, 0)
        Me.Controls.SetChildIndex(Me.labelMenuContextual, 0)
        Me.Controls.SetChildIndex(Me.labelMenuContextualBordes, 0)
        Me.Controls.SetChildIndex(Me.labelTextboxView, 0)
        Me.Controls.SetChildIndex(Me.labelColorlabel, 0)
        Me.Controls.SetChildIndex(Me.ButtonColorlabel, 0)
        Me.Controls.SetChildIndex(Me.labelColorTextboxView, 0)
        Me.Controls.SetChildIndex(Me.buttonColorTextboxView, 0)
        Me.Controls.SetChildIndex(Me.labelColorTextboxMan, 0)
        Me.Controls.SetChildIndex(Me.buttonColorTextboxMan, 0)
        Me.Controls.SetChildIndex(Me.labelColorTextboxNotMan, 0)
        Me.Controls.SetChildIndex(Me.buttonColorTextboxNotMan, 0)
        Me.Controls.SetChildIndex(Me.labelColorPanelIzq, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelIzq, 0)
        Me.Controls.SetChildIndex(Me.labelColorMenuContext, 0)
        Me.Controls.SetChildIndex(Me.buttonColorMenuContext, 0)
        Me.Controls.SetChildIndex(Me.buttonColorLabelMenuContext, 0)
        Me.Controls.SetChildIndex(Me.labelColorMenuContextBordes, 0)
        Me.Controls.SetChildIndex(Me.buttonColorMenuContextBordes, 0)
        Me.Controls.SetChildIndex(Me.LabelPanelesBordes, 0)
        Me.Controls.SetChildIndex(Me.labelColorPanelesBordes, 0)
        Me.Controls.SetChildIndex(Me.labelForm, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelesBordes, 0)
        Me.Controls.SetChildIndex(Me.labelColorForm, 0)
        Me.Controls.SetChildIndex(Me.ButtonColorForm, 0)
        Me.Controls.SetChildIndex(Me.buttonValoresIniciales, 0)
        Me.Controls.SetChildIndex(Me.labelPanelRedondo, 0)
        Me.Controls.SetChildIndex(Me.labelColorPanelRedondo, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelRedondo, 0)
        Me.Controls.SetChildIndex(Me.labelTituloGroupBox, 0)
        Me.Controls.SetChildIndex(Me.labelColorTituloGroupBox, 0)
        Me.Controls.SetChildIndex(Me.buttonColorTituloGroupBox, 0)
        Me.Controls.SetChildIndex(Me.labelPanelToolbar, 0)
        Me.Controls.SetChildIndex(Me.labelColorPanelToolbar, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelToolbar, 0)
        Me.Controls.SetChildIndex(Me.LabelPanelPestanas, 0)
        Me.Controls.SetChildIndex(Me.LabelColorPanelPestanas, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelPestanas, 0)
        Me.Controls.SetChildIndex(Me.LabelPanelSeparador, 0)
        Me.Controls.SetChildIndex(Me.LabelColorPanelSeparador, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelSeparador, 0)
        Me.Controls.SetChildIndex(Me.labelProgressBar, 0)
        Me.Controls.SetChildIndex(Me.labelColorProgressBar, 0)
        Me.Controls.SetChildIndex(Me.buttonColorProgressBar, 0)
        Me.Controls.SetChildIndex(Me.labelColorLabelMenuContext, 0)
        Me.Controls.SetChildIndex(Me.LabelPanelSeparadorToolbarSolapas, 0)
        Me.Controls.SetChildIndex(Me.LabelColorPanelSeparadorToolbarSolapas, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelSeparadorToolbarSolap, 0)
        Me.Controls.SetChildIndex(Me.LabelPanelExplorador, 0)
        Me.Controls.SetChildIndex(Me.LabelColorPanelExplorador, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelExplorador, 0)
        Me.Controls.SetChildIndex(Me.labelMenu, 0)
        Me.Controls.SetChildIndex(Me.labelColorMenu, 0)
        Me.Controls.SetChildIndex(Me.buttonColorMenu, 0)
        Me.Controls.SetChildIndex(Me.labelPanelIzquierdaDegradado, 0)
        Me.Controls.SetChildIndex(Me.labelColorPanelIzquierdaDegradado, 0)
        Me.Controls.SetChildIndex(Me.buttonColorPanelIzquierdaDegradado, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
