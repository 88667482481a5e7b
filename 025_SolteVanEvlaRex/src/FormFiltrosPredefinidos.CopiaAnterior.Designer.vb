Partial Class FormFiltrosPredefinidos

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.buttonAceptar = New Gui.Forms.WinButton
        Me.buttonCancelar = New Gui.Forms.WinButton
        Me.labelConsulta = New Gui.Forms.WinLabel
        Me.groupBoxNuevoFiltro = New Gui.Forms.WinGroupBox
        Me.textBoxValor = New Gui.Forms.WinTextBox
        Me.textBoxNombreNuevoFiltro = New Gui.Forms.WinTextBox
        Me.listBoxPosiblesValores = New Gui.Forms.WinListBox
        Me.buttonLimpiarFiltro = New Gui.Forms.WinButton
        Me.buttonGuardarFiltro = New Gui.Forms.WinButton
        Me.buttonParentesisDerecho = New Gui.Forms.WinButton
        Me.buttonParentesisIzquierdo = New Gui.Forms.WinButton
        Me.buttonPreguntar = New Gui.Forms.WinButton
        Me.buttonAniadir = New Gui.Forms.WinButton
        Me.labelNombreNuevoFiltro = New Gui.Forms.WinLabel
        Me.labelValor = New Gui.Forms.WinLabel
        Me.labelOperador = New Gui.Forms.WinLabel
        Me.checkBoxOperadorNOT = New Gui.Forms.WinCheckBox
        Me.radioButtonOperadorOR = New Gui.Forms.WinRadioButton
        Me.radioButtonOperadorAND = New Gui.Forms.WinRadioButton
        Me.ComboBoxOperador = New Gui.Forms.WinComboBox
        Me.listBoxCampos = New Gui.Forms.WinListBox
        Me.labelCampos = New Gui.Forms.WinLabel
        Me.buttonEsconder = New Gui.Forms.WinButton
        Me.panelSeleccionFiltros = New Gui.Forms.WinPanel
        Me.oWinDataGridFiltros = New Gui.Forms.WinListView
        Me.buttonModificarFiltro = New Gui.Forms.WinButton
        Me.buttonEliminarFiltro = New Gui.Forms.WinButton
        Me.buttonNuevoFiltro = New Gui.Forms.WinButton
        Me.labelFiltrosPredefinidos = New Gui.Forms.WinLabel
        Me.richTextConsulta = New System.Windows.Forms.RichTextBox
        Me.buttonContar = New Gui.Forms.WinButton
        Me.labelCuenta = New Gui.Forms.WinLabel
        Me.WinRoundPanel1 = New SolteVan.EvlaRex.PanelRedondo
        Me.groupBoxNuevoFiltro.SuspendLayout()
        Me.panelSeleccionFiltros.SuspendLayout()
        Me.WinRoundPanel1.SuspendLayout()
        Me.SuspendLayout()
        'buttonAceptar
        Me.buttonAceptar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonAceptar.BackColor = System.Drawing.Color.Aqua
        Me.buttonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAceptar.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonAceptar.Location = New System.Drawing.Point(8, 8)
        Me.buttonAceptar.Name = "buttonAceptar"
        Me.buttonAceptar.ResourceKeyForBgImage = Nothing
        Me.buttonAceptar.ResourceKeyForTooltip = Nothing
        Me.buttonAceptar.Size = New System.Drawing.Size(68, 22)
        Me.buttonAceptar.TabIndex = 22
        Me.buttonAceptar.Text = "Buscar"
        'buttonCancelar
        Me.buttonCancelar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCancelar.BackColor = System.Drawing.Color.Aqua
        Me.buttonCancelar.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(68, 22)
        Me.buttonCancelar.TabIndex = 23
        Me.buttonCancelar.Text = "Cerrar"
        'labelConsulta
        Me.labelConsulta.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelConsulta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConsulta.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.labelConsulta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConsulta.Location = New System.Drawing.Point(8, 354)
        Me.labelConsulta.Multiline = True
        Me.labelConsulta.Name = "labelConsulta"
        Me.labelConsulta.ReadOnly = True
        Me.labelConsulta.ResourceKeyForTooltip = Nothing
        Me.labelConsulta.Size = New System.Drawing.Size(320, 16)
        Me.labelConsulta.TabIndex = 19
        Me.labelConsulta.TabStop = False
        Me.labelConsulta.Text = "Consulta:"
        'groupBoxNuevoFiltro
        Me.groupBoxNuevoFiltro.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.textBoxValor)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.textBoxNombreNuevoFiltro)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.listBoxPosiblesValores)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.buttonLimpiarFiltro)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.buttonGuardarFiltro)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.buttonParentesisDerecho)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.buttonParentesisIzquierdo)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.buttonPreguntar)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.buttonAniadir)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.labelNombreNuevoFiltro)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.labelValor)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.labelOperador)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.checkBoxOperadorNOT)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.radioButtonOperadorOR)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.radioButtonOperadorAND)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.ComboBoxOperador)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.listBoxCampos)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.labelCampos)
        Me.groupBoxNuevoFiltro.Controls.Add(Me.buttonEsconder)
        Me.groupBoxNuevoFiltro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBoxNuevoFiltro.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.groupBoxNuevoFiltro.Location = New System.Drawing.Point(328, 8)
        Me.groupBoxNuevoFiltro.Name = "groupBoxNuevoFiltro"
        Me.groupBoxNuevoFiltro.Size = New System.Drawing.Size(538, 338)
        Me.groupBoxNuevoFiltro.TabIndex = 7
        Me.groupBoxNuevoFiltro.TabStop = False
        Me.groupBoxNuevoFiltro.text = "Nuevo Filtro"
        'textBoxValor
        Me.textBoxValor.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.textBoxValor.CurrentEditionMode = Gui.EditionModes.ModeEdicion
        Me.textBoxValor.DecimalNumber = 0
        Me.textBoxValor.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.textBoxValor.Location = New System.Drawing.Point(272, 80)
        Me.textBoxValor.Name = "textBoxValor"
        Me.textBoxValor.NumberOfDecimalDigits = 2
        Me.textBoxValor.ResourceKeyForTooltip = Nothing
        Me.textBoxValor.Size = New System.Drawing.Size(184, 24)
        Me.textBoxValor.StoreDecimalNumber = False
        Me.textBoxValor.TabIndex = 11
        Me.textBoxValor.Text = ""
        'textBoxNombreNuevoFiltro
        Me.textBoxNombreNuevoFiltro.BackColor = System.Drawing.Color.FromArgb(CType(CType(252, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(180, Byte), Integer))
        Me.textBoxNombreNuevoFiltro.CurrentEditionMode = Gui.EditionModes.ModeEdicion
        Me.textBoxNombreNuevoFiltro.DecimalNumber = 0
        Me.textBoxNombreNuevoFiltro.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.textBoxNombreNuevoFiltro.Location = New System.Drawing.Point(160, 24)
        Me.textBoxNombreNuevoFiltro.Name = "textBoxNombreNuevoFiltro"
        Me.textBoxNombreNuevoFiltro.NumberOfDecimalDigits = 2
        Me.textBoxNombreNuevoFiltro.ResourceKeyForTooltip = Nothing
        Me.textBoxNombreNuevoFiltro.Size = New System.Drawing.Size(368, 24)
        Me.textBoxNombreNuevoFiltro.StoreDecimalNumber = False
        Me.textBoxNombreNuevoFiltro.TabIndex = 5
        Me.textBoxNombreNuevoFiltro.Text = ""
        'listBoxPosiblesValores
        Me.listBoxPosiblesValores.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.listBoxPosiblesValores.CheckedList = False
        Me.listBoxPosiblesValores.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.listBoxPosiblesValores.ItemHeight = 16
        Me.listBoxPosiblesValores.Location = New System.Drawing.Point(272, 103)
        Me.listBoxPosiblesValores.Name = "listBoxPosiblesValores"
        Me.listBoxPosiblesValores.ResourceKeyForTooltip = Nothing
        Me.listBoxPosiblesValores.Size = New System.Drawing.Size(184, 196)
        Me.listBoxPosiblesValores.TabIndex = 12
        Me.listBoxPosiblesValores.Visible = False
        'buttonLimpiarFiltro
        Me.buttonLimpiarFiltro.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonLimpiarFiltro.BackColor = System.Drawing.Color.Aqua
        Me.buttonLimpiarFiltro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonLimpiarFiltro.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonLimpiarFiltro.Location = New System.Drawing.Point(384, 304)
        Me.buttonLimpiarFiltro.Name = "buttonLimpiarFiltro"
        Me.buttonLimpiarFiltro.ResourceKeyForBgImage = Nothing
        Me.buttonLimpiarFiltro.ResourceKeyForTooltip = Nothing
        Me.buttonLimpiarFiltro.Size = New System.Drawing.Size(68, 22)
        Me.buttonLimpiarFiltro.TabIndex = 18
        Me.buttonLimpiarFiltro.Text = "Limpiar"
        'buttonGuardarFiltro
        Me.buttonGuardarFiltro.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonGuardarFiltro.BackColor = System.Drawing.Color.Aqua
        Me.buttonGuardarFiltro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardarFiltro.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonGuardarFiltro.Location = New System.Drawing.Point(304, 304)
        Me.buttonGuardarFiltro.Name = "buttonGuardarFiltro"
        Me.buttonGuardarFiltro.ResourceKeyForBgImage = Nothing
        Me.buttonGuardarFiltro.ResourceKeyForTooltip = Nothing
        Me.buttonGuardarFiltro.Size = New System.Drawing.Size(68, 22)
        Me.buttonGuardarFiltro.TabIndex = 17
        Me.buttonGuardarFiltro.Text = "Guardar"
        'buttonParentesisDerecho
        Me.buttonParentesisDerecho.BackColor = System.Drawing.Color.Aqua
        Me.buttonParentesisDerecho.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonParentesisDerecho.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonParentesisDerecho.Location = New System.Drawing.Point(498, 143)
        Me.buttonParentesisDerecho.Name = "buttonParentesisDerecho"
        Me.buttonParentesisDerecho.ResourceKeyForBgImage = Nothing
        Me.buttonParentesisDerecho.ResourceKeyForTooltip = Nothing
        Me.buttonParentesisDerecho.Size = New System.Drawing.Size(18, 22)
        Me.buttonParentesisDerecho.TabIndex = 16
        Me.buttonParentesisDerecho.Text = ")"
        'buttonParentesisIzquierdo
        Me.buttonParentesisIzquierdo.BackColor = System.Drawing.Color.Aqua
        Me.buttonParentesisIzquierdo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonParentesisIzquierdo.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonParentesisIzquierdo.Location = New System.Drawing.Point(470, 143)
        Me.buttonParentesisIzquierdo.Name = "buttonParentesisIzquierdo"
        Me.buttonParentesisIzquierdo.ResourceKeyForBgImage = Nothing
        Me.buttonParentesisIzquierdo.ResourceKeyForTooltip = Nothing
        Me.buttonParentesisIzquierdo.Size = New System.Drawing.Size(18, 22)
        Me.buttonParentesisIzquierdo.TabIndex = 15
        Me.buttonParentesisIzquierdo.Text = "("
        'buttonPreguntar
        Me.buttonPreguntar.BackColor = System.Drawing.Color.Aqua
        Me.buttonPreguntar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonPreguntar.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonPreguntar.Location = New System.Drawing.Point(460, 111)
        Me.buttonPreguntar.Name = "buttonPreguntar"
        Me.buttonPreguntar.ResourceKeyForBgImage = Nothing
        Me.buttonPreguntar.ResourceKeyForTooltip = Nothing
        Me.buttonPreguntar.Size = New System.Drawing.Size(68, 22)
        Me.buttonPreguntar.TabIndex = 14
        Me.buttonPreguntar.Text = "Preguntar"
        'buttonAniadir
        Me.buttonAniadir.BackColor = System.Drawing.Color.Aqua
        Me.buttonAniadir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAniadir.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonAniadir.Location = New System.Drawing.Point(460, 80)
        Me.buttonAniadir.Name = "buttonAniadir"
        Me.buttonAniadir.ResourceKeyForBgImage = Nothing
        Me.buttonAniadir.ResourceKeyForTooltip = Nothing
        Me.buttonAniadir.Size = New System.Drawing.Size(68, 22)
        Me.buttonAniadir.TabIndex = 13
        Me.buttonAniadir.Text = "Añadir"
        'labelNombreNuevoFiltro
        Me.labelNombreNuevoFiltro.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelNombreNuevoFiltro.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNombreNuevoFiltro.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.labelNombreNuevoFiltro.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNombreNuevoFiltro.Location = New System.Drawing.Point(8, 26)
        Me.labelNombreNuevoFiltro.Multiline = True
        Me.labelNombreNuevoFiltro.Name = "labelNombreNuevoFiltro"
        Me.labelNombreNuevoFiltro.ReadOnly = True
        Me.labelNombreNuevoFiltro.ResourceKeyForTooltip = Nothing
        Me.labelNombreNuevoFiltro.Size = New System.Drawing.Size(144, 16)
        Me.labelNombreNuevoFiltro.TabIndex = 9
        Me.labelNombreNuevoFiltro.TabStop = False
        Me.labelNombreNuevoFiltro.Text = "Nombre del filtro:"
        'labelValor
        Me.labelValor.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelValor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelValor.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.labelValor.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelValor.Location = New System.Drawing.Point(272, 55)
        Me.labelValor.Multiline = True
        Me.labelValor.Name = "labelValor"
        Me.labelValor.ReadOnly = True
        Me.labelValor.ResourceKeyForTooltip = Nothing
        Me.labelValor.Size = New System.Drawing.Size(160, 16)
        Me.labelValor.TabIndex = 8
        Me.labelValor.TabStop = False
        Me.labelValor.Text = "Valor:"
        'labelOperador
        Me.labelOperador.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelOperador.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelOperador.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.labelOperador.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelOperador.Location = New System.Drawing.Point(160, 55)
        Me.labelOperador.Multiline = True
        Me.labelOperador.Name = "labelOperador"
        Me.labelOperador.ReadOnly = True
        Me.labelOperador.ResourceKeyForTooltip = Nothing
        Me.labelOperador.Size = New System.Drawing.Size(104, 16)
        Me.labelOperador.TabIndex = 7
        Me.labelOperador.TabStop = False
        Me.labelOperador.Text = "Operador:"
        'checkBoxOperadorNOT
        Me.checkBoxOperadorNOT.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxOperadorNOT.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.checkBoxOperadorNOT.Location = New System.Drawing.Point(160, 159)
        Me.checkBoxOperadorNOT.Name = "checkBoxOperadorNOT"
        Me.checkBoxOperadorNOT.ResourceKeyForTooltip = Nothing
        Me.checkBoxOperadorNOT.Size = New System.Drawing.Size(96, 16)
        Me.checkBoxOperadorNOT.TabIndex = 10
        Me.checkBoxOperadorNOT.Text = "No"
        'radioButtonOperadorOR
        Me.radioButtonOperadorOR.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonOperadorOR.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.radioButtonOperadorOR.Location = New System.Drawing.Point(160, 135)
        Me.radioButtonOperadorOR.Name = "radioButtonOperadorOR"
        Me.radioButtonOperadorOR.ResourceKeyForTooltip = Nothing
        Me.radioButtonOperadorOR.Size = New System.Drawing.Size(96, 16)
        Me.radioButtonOperadorOR.TabIndex = 9
        Me.radioButtonOperadorOR.Text = "O"
        'radioButtonOperadorAND
        Me.radioButtonOperadorAND.Checked = True
        Me.radioButtonOperadorAND.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioButtonOperadorAND.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.radioButtonOperadorAND.Location = New System.Drawing.Point(160, 111)
        Me.radioButtonOperadorAND.Name = "radioButtonOperadorAND"
        Me.radioButtonOperadorAND.ResourceKeyForTooltip = Nothing
        Me.radioButtonOperadorAND.Size = New System.Drawing.Size(96, 16)
        Me.radioButtonOperadorAND.TabIndex = 8
        Me.radioButtonOperadorAND.TabStop = True
        Me.radioButtonOperadorAND.Text = "Y"
        'ComboBoxOperador
        Me.ComboBoxOperador.AutoComplete = False
        Me.ComboBoxOperador.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ComboBoxOperador.CurrentEditionMode = Gui.EditionModes.ModeSoloLectura
        Me.ComboBoxOperador.DisplayMember = Nothing
        Me.ComboBoxOperador.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOperador.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.ComboBoxOperador.Location = New System.Drawing.Point(160, 79)
        Me.ComboBoxOperador.Name = "ComboBoxOperador"
        Me.ComboBoxOperador.ResourceKeyForTooltip = Nothing
        Me.ComboBoxOperador.Size = New System.Drawing.Size(104, 24)
        Me.ComboBoxOperador.TabIndex = 7
        Me.ComboBoxOperador.ValueMember = Nothing
        'listBoxCampos
        Me.listBoxCampos.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.listBoxCampos.CheckedList = False
        Me.listBoxCampos.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.listBoxCampos.ItemHeight = 16
        Me.listBoxCampos.Location = New System.Drawing.Point(8, 79)
        Me.listBoxCampos.Name = "listBoxCampos"
        Me.listBoxCampos.ResourceKeyForTooltip = Nothing
        Me.listBoxCampos.Size = New System.Drawing.Size(144, 244)
        Me.listBoxCampos.TabIndex = 6
        'labelCampos
        Me.labelCampos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelCampos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCampos.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.labelCampos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCampos.Location = New System.Drawing.Point(8, 55)
        Me.labelCampos.Multiline = True
        Me.labelCampos.Name = "labelCampos"
        Me.labelCampos.ReadOnly = True
        Me.labelCampos.ResourceKeyForTooltip = Nothing
        Me.labelCampos.Size = New System.Drawing.Size(144, 16)
        Me.labelCampos.TabIndex = 0
        Me.labelCampos.TabStop = False
        Me.labelCampos.Text = "Campos:"
        'buttonEsconder
        Me.buttonEsconder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonEsconder.BackColor = System.Drawing.Color.Aqua
        Me.buttonEsconder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonEsconder.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonEsconder.Location = New System.Drawing.Point(464, 304)
        Me.buttonEsconder.Name = "buttonEsconder"
        Me.buttonEsconder.ResourceKeyForBgImage = Nothing
        Me.buttonEsconder.ResourceKeyForTooltip = Nothing
        Me.buttonEsconder.Size = New System.Drawing.Size(68, 22)
        Me.buttonEsconder.TabIndex = 19
        Me.buttonEsconder.Text = "JARL"
        'panelSeleccionFiltros
        Me.panelSeleccionFiltros.Controls.Add(Me.oWinDataGridFiltros)
        Me.panelSeleccionFiltros.Controls.Add(Me.buttonModificarFiltro)
        Me.panelSeleccionFiltros.Controls.Add(Me.buttonEliminarFiltro)
        Me.panelSeleccionFiltros.Controls.Add(Me.buttonNuevoFiltro)
        Me.panelSeleccionFiltros.Controls.Add(Me.labelFiltrosPredefinidos)
        Me.panelSeleccionFiltros.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.panelSeleccionFiltros.Location = New System.Drawing.Point(0, 0)
        Me.panelSeleccionFiltros.Name = "panelSeleccionFiltros"
        Me.panelSeleccionFiltros.Size = New System.Drawing.Size(327, 344)
        Me.panelSeleccionFiltros.TabIndex = 22
        'oWinDataGridFiltros
        Me.oWinDataGridFiltros.AllowColumnReorder = True
        Me.oWinDataGridFiltros.FullRowSelect = True
        Me.oWinDataGridFiltros.HideSelection = False
        Me.oWinDataGridFiltros.Location = New System.Drawing.Point(8, 32)
        Me.oWinDataGridFiltros.Name = "oWinDataGridFiltros"
        Me.oWinDataGridFiltros.ResourceKeyForToolTip = Nothing
        Me.oWinDataGridFiltros.ShowHandCursor = False
        Me.oWinDataGridFiltros.Size = New System.Drawing.Size(312, 272)
        Me.oWinDataGridFiltros.TabIndex = 28
        Me.oWinDataGridFiltros.View = System.Windows.Forms.View.Details
        'buttonModificarFiltro
        Me.buttonModificarFiltro.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonModificarFiltro.BackColor = System.Drawing.Color.Aqua
        Me.buttonModificarFiltro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonModificarFiltro.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonModificarFiltro.Location = New System.Drawing.Point(88, 312)
        Me.buttonModificarFiltro.Name = "buttonModificarFiltro"
        Me.buttonModificarFiltro.ResourceKeyForBgImage = Nothing
        Me.buttonModificarFiltro.ResourceKeyForTooltip = Nothing
        Me.buttonModificarFiltro.Size = New System.Drawing.Size(68, 22)
        Me.buttonModificarFiltro.TabIndex = 3
        Me.buttonModificarFiltro.Text = "Modificar"
        'buttonEliminarFiltro
        Me.buttonEliminarFiltro.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonEliminarFiltro.BackColor = System.Drawing.Color.Aqua
        Me.buttonEliminarFiltro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonEliminarFiltro.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonEliminarFiltro.Location = New System.Drawing.Point(168, 312)
        Me.buttonEliminarFiltro.Name = "buttonEliminarFiltro"
        Me.buttonEliminarFiltro.ResourceKeyForBgImage = Nothing
        Me.buttonEliminarFiltro.ResourceKeyForTooltip = Nothing
        Me.buttonEliminarFiltro.Size = New System.Drawing.Size(68, 22)
        Me.buttonEliminarFiltro.TabIndex = 4
        Me.buttonEliminarFiltro.Text = "Eliminar"
        'buttonNuevoFiltro
        Me.buttonNuevoFiltro.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonNuevoFiltro.BackColor = System.Drawing.Color.Aqua
        Me.buttonNuevoFiltro.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonNuevoFiltro.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonNuevoFiltro.Location = New System.Drawing.Point(8, 312)
        Me.buttonNuevoFiltro.Name = "buttonNuevoFiltro"
        Me.buttonNuevoFiltro.ResourceKeyForBgImage = Nothing
        Me.buttonNuevoFiltro.ResourceKeyForTooltip = Nothing
        Me.buttonNuevoFiltro.Size = New System.Drawing.Size(68, 22)
        Me.buttonNuevoFiltro.TabIndex = 2
        Me.buttonNuevoFiltro.Text = "Nuevo"
        'labelFiltrosPredefinidos
        Me.labelFiltrosPredefinidos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelFiltrosPredefinidos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFiltrosPredefinidos.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.labelFiltrosPredefinidos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFiltrosPredefinidos.Location = New System.Drawing.Point(8, 8)
        Me.labelFiltrosPredefinidos.Multiline = True
        Me.labelFiltrosPredefinidos.Name = "labelFiltrosPredefinidos"
        Me.labelFiltrosPredefinidos.ReadOnly = True
        Me.labelFiltrosPredefinidos.ResourceKeyForTooltip = Nothing
        Me.labelFiltrosPredefinidos.Size = New System.Drawing.Size(312, 16)
        Me.labelFiltrosPredefinidos.TabIndex = 27
        Me.labelFiltrosPredefinidos.TabStop = False
        Me.labelFiltrosPredefinidos.Text = "Filtros predefinidos:"
        'richTextConsulta
        Me.richTextConsulta.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.richTextConsulta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.richTextConsulta.Location = New System.Drawing.Point(8, 370)
        Me.richTextConsulta.Name = "richTextConsulta"
        Me.richTextConsulta.ReadOnly = True
        Me.richTextConsulta.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.richTextConsulta.Size = New System.Drawing.Size(858, 56)
        Me.richTextConsulta.TabIndex = 20
        Me.richTextConsulta.TabStop = False
        Me.richTextConsulta.Text = ""
        'buttonContar
        Me.buttonContar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.buttonContar.BackColor = System.Drawing.Color.Aqua
        Me.buttonContar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonContar.Font = New System.Drawing.Font("Tahoma", 8!)
        Me.buttonContar.Location = New System.Drawing.Point(8, 432)
        Me.buttonContar.Name = "buttonContar"
        Me.buttonContar.ResourceKeyForBgImage = Nothing
        Me.buttonContar.ResourceKeyForTooltip = Nothing
        Me.buttonContar.Size = New System.Drawing.Size(68, 22)
        Me.buttonContar.TabIndex = 21
        Me.buttonContar.Text = "Contar"
        'labelCuenta
        Me.labelCuenta.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.labelCuenta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCuenta.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.labelCuenta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCuenta.Location = New System.Drawing.Point(80, 432)
        Me.labelCuenta.Multiline = True
        Me.labelCuenta.Name = "labelCuenta"
        Me.labelCuenta.ReadOnly = True
        Me.labelCuenta.ResourceKeyForTooltip = Nothing
        Me.labelCuenta.Size = New System.Drawing.Size(64, 22)
        Me.labelCuenta.TabIndex = 34
        Me.labelCuenta.TabStop = False
        Me.labelCuenta.Text = "0"
        'WinRoundPanel1
        Me.WinRoundPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
        Me.WinRoundPanel1.Controls.Add(Me.buttonAceptar)
        Me.WinRoundPanel1.Controls.Add(Me.buttonCancelar)
        Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10!)
        Me.WinRoundPanel1.Location = New System.Drawing.Point(712, 432)
        Me.WinRoundPanel1.Name = "WinRoundPanel1"
        Me.WinRoundPanel1.Size = New System.Drawing.Size(184, 40)
        Me.WinRoundPanel1.TabIndex = 35
        'FormFiltrosPredefinidos
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.buttonCancelar
        Me.ClientSize = New System.Drawing.Size(874, 464)
        Me.Controls.Add(Me.WinRoundPanel1)
        Me.Controls.Add(Me.labelCuenta)
        Me.Controls.Add(Me.buttonContar)
        Me.Controls.Add(Me.richTextConsulta)
        Me.Controls.Add(Me.panelSeleccionFiltros)
        Me.Controls.Add(Me.labelConsulta)
        Me.Controls.Add(Me.groupBoxNuevoFiltro)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormFiltrosPredefinidos"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Filtros Predefinidos"
        Me.Controls.SetChildIndex(Me.groupBoxNuevoFiltro, 0)
        Me.Controls.SetChildIndex(Me.labelConsulta, 0)
        Me.Controls.SetChildIndex(Me.panelSeleccionFiltros, 0)
        Me.Controls.SetChildIndex(Me.richTextConsulta, 0)
        Me.Controls.SetChildIndex(Me.buttonContar, 0)
        Me.Controls.SetChildIndex(Me.labelCuenta, 0)
        Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
        Me.groupBoxNuevoFiltro.ResumeLayout(False)
        Me.panelSeleccionFiltros.ResumeLayout(False)
        Me.WinRoundPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
