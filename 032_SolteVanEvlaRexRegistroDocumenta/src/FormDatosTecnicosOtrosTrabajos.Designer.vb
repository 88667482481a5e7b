Imports Generic.Resources
Imports Generic.Log
Imports Gui.Forms
Imports Gui

Partial Class FormDatosTecnicosOtrosTrabajos
    Inherits Gui.Forms.WinForm

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents panelBotones As SolteVan.EvlaRex.PanelRedondo
    Friend WithEvents buttonCancelar As Gui.Forms.WinButton
    Friend WithEvents buttonGuardar As WinButton
    Friend WithEvents labelTrabajo As Gui.Forms.WinLabel
    Friend WithEvents comboTrabajo As Gui.Forms.WinComboBox
    Friend WithEvents GroupDatosTecnicos As Gui.Forms.WinGroupBox
    Friend WithEvents Grid As Syncfusion.Windows.Forms.Grid.GridControl
    Friend WithEvents textboxHonorariosFinales As Gui.Forms.WinTextBox
    Friend WithEvents textboxHonorariosReales As Gui.Forms.WinTextBox
    Friend WithEvents labelHonorariosFinales As WinLabel
    Friend WithEvents labelHonorariosReales As WinLabel
    Friend WithEvents LabelHonorariosRec As WinLabel
    Friend WithEvents textboxHonorariosRec As WinTextBox
    Friend WithEvents comboMotivo As WinComboBox
    Friend WithEvents labelMotivo As WinLabel
    Friend WithEvents groupHonorarios As WinGroupBox
    Friend WithEvents labelConfirmacion As WinLabel
    Friend WithEvents pictureConfirmacion As WinPictureBox
    Friend WithEvents buttonFinalizar As WinButton
    Friend WithEvents textboxNumeroViviendasAfectadas As WinTextBox
    Friend WithEvents textboxNumeroViviendas As WinTextBox
    Friend WithEvents TextBoxPem As WinTextBox
    Friend WithEvents LabelNumeroViviendas As WinLabel
    Friend WithEvents labelNumeroViviendasAfectadas As WinLabel
    Friend WithEvents labelPem As WinLabel
    Friend WithEvents labelPrecio As WinLabel
    Friend WithEvents labelPrecioFinal As WinLabel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.panelBotones = New SolteVan.EvlaRex.PanelRedondo()
        Me.buttonFinalizar = New Gui.Forms.WinButton()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonGuardar = New Gui.Forms.WinButton()
        Me.comboTrabajo = New Gui.Forms.WinComboBox()
        Me.labelTrabajo = New Gui.Forms.WinLabel()
        Me.GroupDatosTecnicos = New Gui.Forms.WinGroupBox()
        Me.LabelNumeroViviendas = New Gui.Forms.WinLabel()
        Me.labelNumeroViviendasAfectadas = New Gui.Forms.WinLabel()
        Me.labelPem = New Gui.Forms.WinLabel()
        Me.TextBoxPem = New Gui.Forms.WinTextBox()
        Me.textboxNumeroViviendas = New Gui.Forms.WinTextBox()
        Me.textboxNumeroViviendasAfectadas = New Gui.Forms.WinTextBox()
        Me.groupHonorarios = New Gui.Forms.WinGroupBox()
        Me.labelHonorariosReales = New Gui.Forms.WinLabel()
        Me.labelMotivo = New Gui.Forms.WinLabel()
        Me.comboMotivo = New Gui.Forms.WinComboBox()
        Me.textboxHonorariosReales = New Gui.Forms.WinTextBox()
        Me.labelPrecioFinal = New Gui.Forms.WinLabel()
        Me.labelPrecio = New Gui.Forms.WinLabel()
        Me.textboxHonorariosRec = New Gui.Forms.WinTextBox()
        Me.LabelHonorariosRec = New Gui.Forms.WinLabel()
        Me.labelHonorariosFinales = New Gui.Forms.WinLabel()
        Me.textboxHonorariosFinales = New Gui.Forms.WinTextBox()
        Me.labelConfirmacion = New Gui.Forms.WinLabel()
        Me.pictureConfirmacion = New Gui.Forms.WinPictureBox()
        Me.panelBotones.SuspendLayout()
        Me.GroupDatosTecnicos.SuspendLayout()
        Me.groupHonorarios.SuspendLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonFinalizar)
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(568, 472)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(175, 38)
        Me.panelBotones.TabIndex = 199
        '
        'buttonFinalizar
        '
        Me.buttonFinalizar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonFinalizar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonFinalizar.Location = New System.Drawing.Point(48, -8)
        Me.buttonFinalizar.Name = "buttonFinalizar"
        Me.buttonFinalizar.ResourceKeyForBgImage = Nothing
        Me.buttonFinalizar.ResourceKeyForTooltip = Nothing
        Me.buttonFinalizar.Size = New System.Drawing.Size(77, 24)
        Me.buttonFinalizar.TabIndex = 241
        Me.buttonFinalizar.Text = "Finalizar"
        Me.buttonFinalizar.Visible = False
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(92, 7)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(77, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 7)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(77, 24)
        Me.buttonGuardar.TabIndex = 0
        Me.buttonGuardar.Text = "Guardar"
        '
        'comboTrabajo
        '
        Me.comboTrabajo.AllowChangeColor = False
        Me.comboTrabajo.AutoComplete = True
        Me.comboTrabajo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTrabajo.DisplayMember = Nothing
        Me.comboTrabajo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTrabajo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTrabajo.Location = New System.Drawing.Point(16, 48)
        Me.comboTrabajo.Name = "comboTrabajo"
        Me.comboTrabajo.ResourceKeyForTooltip = Nothing
        Me.comboTrabajo.Size = New System.Drawing.Size(728, 24)
        Me.comboTrabajo.TabIndex = 200
        Me.comboTrabajo.ValueMember = Nothing
        '
        'labelTrabajo
        '
        Me.labelTrabajo.AllowChangeColor = False
        Me.labelTrabajo.BackColor = System.Drawing.SystemColors.Window
        Me.labelTrabajo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTrabajo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTrabajo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTrabajo.Location = New System.Drawing.Point(16, 24)
        Me.labelTrabajo.Multiline = True
        Me.labelTrabajo.Name = "labelTrabajo"
        Me.labelTrabajo.ReadOnly = True
        Me.labelTrabajo.ResourceKeyForTooltip = Nothing
        Me.labelTrabajo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelTrabajo.Size = New System.Drawing.Size(94, 24)
        Me.labelTrabajo.TabIndex = 203
        Me.labelTrabajo.TabStop = False
        Me.labelTrabajo.Text = "Trabajo de:"
        '
        'GroupDatosTecnicos
        '
        Me.GroupDatosTecnicos.AllowChangeColor = False
        Me.GroupDatosTecnicos.Controls.Add(Me.LabelNumeroViviendas)
        Me.GroupDatosTecnicos.Controls.Add(Me.labelNumeroViviendasAfectadas)
        Me.GroupDatosTecnicos.Controls.Add(Me.labelPem)
        Me.GroupDatosTecnicos.Controls.Add(Me.TextBoxPem)
        Me.GroupDatosTecnicos.Controls.Add(Me.textboxNumeroViviendas)
        Me.GroupDatosTecnicos.Controls.Add(Me.textboxNumeroViviendasAfectadas)
        Me.GroupDatosTecnicos.enabled = True
        Me.GroupDatosTecnicos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupDatosTecnicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupDatosTecnicos.Location = New System.Drawing.Point(16, 72)
        Me.GroupDatosTecnicos.Name = "GroupDatosTecnicos"
        Me.GroupDatosTecnicos.Size = New System.Drawing.Size(728, 384)
        Me.GroupDatosTecnicos.TabIndex = 204
        Me.GroupDatosTecnicos.TabStop = False
        Me.GroupDatosTecnicos.text = "Datos Técnicos del trabajo"
        Me.GroupDatosTecnicos.text = "Datos Técnicos del trabajo"
        Me.GroupDatosTecnicos.UseLabelTitle = True
        '
        'LabelNumeroViviendas
        '
        Me.LabelNumeroViviendas.AllowChangeColor = False
        Me.LabelNumeroViviendas.BackColor = System.Drawing.SystemColors.Window
        Me.LabelNumeroViviendas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelNumeroViviendas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelNumeroViviendas.Location = New System.Drawing.Point(496, 352)
        Me.LabelNumeroViviendas.Multiline = True
        Me.LabelNumeroViviendas.Name = "LabelNumeroViviendas"
        Me.LabelNumeroViviendas.ReadOnly = True
        Me.LabelNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.LabelNumeroViviendas.Size = New System.Drawing.Size(40, 24)
        Me.LabelNumeroViviendas.TabIndex = 246
        Me.LabelNumeroViviendas.TabStop = False
        Me.LabelNumeroViviendas.Text = "Viv.:"
        '
        'labelNumeroViviendasAfectadas
        '
        Me.labelNumeroViviendasAfectadas.AllowChangeColor = False
        Me.labelNumeroViviendasAfectadas.BackColor = System.Drawing.SystemColors.Window
        Me.labelNumeroViviendasAfectadas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelNumeroViviendasAfectadas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelNumeroViviendasAfectadas.Location = New System.Drawing.Point(584, 352)
        Me.labelNumeroViviendasAfectadas.Multiline = True
        Me.labelNumeroViviendasAfectadas.Name = "labelNumeroViviendasAfectadas"
        Me.labelNumeroViviendasAfectadas.ReadOnly = True
        Me.labelNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.labelNumeroViviendasAfectadas.Size = New System.Drawing.Size(80, 24)
        Me.labelNumeroViviendasAfectadas.TabIndex = 244
        Me.labelNumeroViviendasAfectadas.TabStop = False
        Me.labelNumeroViviendasAfectadas.Text = "Viv. afect.:"
        '
        'labelPem
        '
        Me.labelPem.AllowChangeColor = False
        Me.labelPem.BackColor = System.Drawing.SystemColors.Window
        Me.labelPem.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPem.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPem.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPem.Location = New System.Drawing.Point(368, 352)
        Me.labelPem.Multiline = True
        Me.labelPem.Name = "labelPem"
        Me.labelPem.ReadOnly = True
        Me.labelPem.ResourceKeyForTooltip = Nothing
        Me.labelPem.Size = New System.Drawing.Size(36, 24)
        Me.labelPem.TabIndex = 245
        Me.labelPem.TabStop = False
        Me.labelPem.Text = "PEM:"
        '
        'TextBoxPem
        '
        Me.TextBoxPem.AllowChangeColor = False
        Me.TextBoxPem.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxPem.DecimalNumber = CType(0, Double)
        Me.TextBoxPem.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxPem.Location = New System.Drawing.Point(408, 352)
        Me.TextBoxPem.Name = "TextBoxPem"
        Me.TextBoxPem.NumberOfDecimalDigits = 2
        Me.TextBoxPem.ResourceKeyForTooltip = Nothing
        Me.TextBoxPem.Size = New System.Drawing.Size(85, 24)
        Me.TextBoxPem.StoreDecimalNumber = True
        Me.TextBoxPem.TabIndex = 241
        '
        'textboxNumeroViviendas
        '
        Me.textboxNumeroViviendas.AllowChangeColor = False
        Me.textboxNumeroViviendas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumeroViviendas.DecimalNumber = CType(0, Double)
        Me.textboxNumeroViviendas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroViviendas.Location = New System.Drawing.Point(536, 352)
        Me.textboxNumeroViviendas.Name = "textboxNumeroViviendas"
        Me.textboxNumeroViviendas.NumberOfDecimalDigits = 0
        Me.textboxNumeroViviendas.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroViviendas.Size = New System.Drawing.Size(40, 24)
        Me.textboxNumeroViviendas.StoreDecimalNumber = True
        Me.textboxNumeroViviendas.TabIndex = 242
        '
        'textboxNumeroViviendasAfectadas
        '
        Me.textboxNumeroViviendasAfectadas.AllowChangeColor = False
        Me.textboxNumeroViviendasAfectadas.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxNumeroViviendasAfectadas.DecimalNumber = CType(0, Double)
        Me.textboxNumeroViviendasAfectadas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxNumeroViviendasAfectadas.Location = New System.Drawing.Point(664, 352)
        Me.textboxNumeroViviendasAfectadas.Name = "textboxNumeroViviendasAfectadas"
        Me.textboxNumeroViviendasAfectadas.NumberOfDecimalDigits = 0
        Me.textboxNumeroViviendasAfectadas.ResourceKeyForTooltip = Nothing
        Me.textboxNumeroViviendasAfectadas.Size = New System.Drawing.Size(40, 24)
        Me.textboxNumeroViviendasAfectadas.StoreDecimalNumber = True
        Me.textboxNumeroViviendasAfectadas.TabIndex = 243
        '
        'groupHonorarios
        '
        Me.groupHonorarios.AllowChangeColor = False
        Me.groupHonorarios.Controls.Add(Me.labelHonorariosReales)
        Me.groupHonorarios.Controls.Add(Me.labelMotivo)
        Me.groupHonorarios.Controls.Add(Me.comboMotivo)
        Me.groupHonorarios.Controls.Add(Me.textboxHonorariosReales)
        Me.groupHonorarios.Controls.Add(Me.labelPrecioFinal)
        Me.groupHonorarios.Controls.Add(Me.labelPrecio)
        Me.groupHonorarios.Controls.Add(Me.textboxHonorariosRec)
        Me.groupHonorarios.Controls.Add(Me.LabelHonorariosRec)
        Me.groupHonorarios.Controls.Add(Me.labelHonorariosFinales)
        Me.groupHonorarios.Controls.Add(Me.textboxHonorariosFinales)
        Me.groupHonorarios.enabled = True
        Me.groupHonorarios.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupHonorarios.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupHonorarios.Location = New System.Drawing.Point(16, 456)
        Me.groupHonorarios.Name = "groupHonorarios"
        Me.groupHonorarios.Size = New System.Drawing.Size(544, 96)
        Me.groupHonorarios.TabIndex = 214
        Me.groupHonorarios.TabStop = False
        Me.groupHonorarios.Tag = "Invisible por el momento"
        Me.groupHonorarios.text = "Honorarios"
        Me.groupHonorarios.text = "Honorarios"
        Me.groupHonorarios.UseLabelTitle = True
        '
        'labelHonorariosReales
        '
        Me.labelHonorariosReales.AllowChangeColor = False
        Me.labelHonorariosReales.BackColor = System.Drawing.SystemColors.Window
        Me.labelHonorariosReales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosReales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHonorariosReales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosReales.Location = New System.Drawing.Point(354, 24)
        Me.labelHonorariosReales.Multiline = True
        Me.labelHonorariosReales.Name = "labelHonorariosReales"
        Me.labelHonorariosReales.ReadOnly = True
        Me.labelHonorariosReales.ResourceKeyForTooltip = Nothing
        Me.labelHonorariosReales.Size = New System.Drawing.Size(86, 24)
        Me.labelHonorariosReales.TabIndex = 37
        Me.labelHonorariosReales.TabStop = False
        Me.labelHonorariosReales.Text = "Hon. Reales:"
        Me.labelHonorariosReales.Visible = False
        '
        'labelMotivo
        '
        Me.labelMotivo.AllowChangeColor = False
        Me.labelMotivo.BackColor = System.Drawing.SystemColors.Window
        Me.labelMotivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMotivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMotivo.Location = New System.Drawing.Point(8, 56)
        Me.labelMotivo.Multiline = True
        Me.labelMotivo.Name = "labelMotivo"
        Me.labelMotivo.ReadOnly = True
        Me.labelMotivo.ResourceKeyForTooltip = Nothing
        Me.labelMotivo.Size = New System.Drawing.Size(72, 24)
        Me.labelMotivo.TabIndex = 207
        Me.labelMotivo.TabStop = False
        Me.labelMotivo.Text = "Motivo:"
        '
        'comboMotivo
        '
        Me.comboMotivo.AllowChangeColor = False
        Me.comboMotivo.AutoComplete = True
        Me.comboMotivo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboMotivo.DisplayMember = Nothing
        Me.comboMotivo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboMotivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboMotivo.Location = New System.Drawing.Point(80, 56)
        Me.comboMotivo.Name = "comboMotivo"
        Me.comboMotivo.ResourceKeyForTooltip = Nothing
        Me.comboMotivo.Size = New System.Drawing.Size(448, 24)
        Me.comboMotivo.TabIndex = 206
        Me.comboMotivo.ValueMember = Nothing
        '
        'textboxHonorariosReales
        '
        Me.textboxHonorariosReales.AllowChangeColor = False
        Me.textboxHonorariosReales.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textboxHonorariosReales.DecimalNumber = CType(0, Double)
        Me.textboxHonorariosReales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosReales.Location = New System.Drawing.Point(440, 24)
        Me.textboxHonorariosReales.Name = "textboxHonorariosReales"
        Me.textboxHonorariosReales.NumberOfDecimalDigits = 2
        Me.textboxHonorariosReales.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosReales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosReales.StoreDecimalNumber = True
        Me.textboxHonorariosReales.TabIndex = 35
        Me.textboxHonorariosReales.Text = "0,00"
        Me.textboxHonorariosReales.Visible = False
        '
        'labelPrecioFinal
        '
        Me.labelPrecioFinal.AllowChangeColor = False
        Me.labelPrecioFinal.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrecioFinal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrecioFinal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPrecioFinal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPrecioFinal.Location = New System.Drawing.Point(184, 24)
        Me.labelPrecioFinal.Multiline = True
        Me.labelPrecioFinal.Name = "labelPrecioFinal"
        Me.labelPrecioFinal.ReadOnly = True
        Me.labelPrecioFinal.ResourceKeyForTooltip = Nothing
        Me.labelPrecioFinal.Size = New System.Drawing.Size(80, 24)
        Me.labelPrecioFinal.TabIndex = 242
        Me.labelPrecioFinal.TabStop = False
        Me.labelPrecioFinal.Text = "Precio Final:"
        '
        'labelPrecio
        '
        Me.labelPrecio.AllowChangeColor = False
        Me.labelPrecio.BackColor = System.Drawing.SystemColors.Window
        Me.labelPrecio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelPrecio.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelPrecio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelPrecio.Location = New System.Drawing.Point(8, 24)
        Me.labelPrecio.Multiline = True
        Me.labelPrecio.Name = "labelPrecio"
        Me.labelPrecio.ReadOnly = True
        Me.labelPrecio.ResourceKeyForTooltip = Nothing
        Me.labelPrecio.Size = New System.Drawing.Size(72, 24)
        Me.labelPrecio.TabIndex = 243
        Me.labelPrecio.TabStop = False
        Me.labelPrecio.Text = "Precio:"
        '
        'textboxHonorariosRec
        '
        Me.textboxHonorariosRec.AllowChangeColor = False
        Me.textboxHonorariosRec.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxHonorariosRec.DecimalNumber = CType(0, Double)
        Me.textboxHonorariosRec.Enabled = False
        Me.textboxHonorariosRec.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosRec.Location = New System.Drawing.Point(80, 24)
        Me.textboxHonorariosRec.Name = "textboxHonorariosRec"
        Me.textboxHonorariosRec.NumberOfDecimalDigits = 2
        Me.textboxHonorariosRec.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosRec.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosRec.StoreDecimalNumber = True
        Me.textboxHonorariosRec.TabIndex = 59
        Me.textboxHonorariosRec.Text = "0,00"
        Me.textboxHonorariosRec.Visible = False
        '
        'LabelHonorariosRec
        '
        Me.LabelHonorariosRec.AllowChangeColor = False
        Me.LabelHonorariosRec.BackColor = System.Drawing.SystemColors.Window
        Me.LabelHonorariosRec.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelHonorariosRec.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelHonorariosRec.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelHonorariosRec.Location = New System.Drawing.Point(8, 24)
        Me.LabelHonorariosRec.Multiline = True
        Me.LabelHonorariosRec.Name = "LabelHonorariosRec"
        Me.LabelHonorariosRec.ReadOnly = True
        Me.LabelHonorariosRec.ResourceKeyForTooltip = Nothing
        Me.LabelHonorariosRec.Size = New System.Drawing.Size(72, 24)
        Me.LabelHonorariosRec.TabIndex = 39
        Me.LabelHonorariosRec.TabStop = False
        Me.LabelHonorariosRec.Text = "Hon. Rec.:"
        Me.LabelHonorariosRec.Visible = False
        '
        'labelHonorariosFinales
        '
        Me.labelHonorariosFinales.AllowChangeColor = False
        Me.labelHonorariosFinales.BackColor = System.Drawing.SystemColors.Window
        Me.labelHonorariosFinales.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelHonorariosFinales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelHonorariosFinales.Location = New System.Drawing.Point(176, 24)
        Me.labelHonorariosFinales.Multiline = True
        Me.labelHonorariosFinales.Name = "labelHonorariosFinales"
        Me.labelHonorariosFinales.ReadOnly = True
        Me.labelHonorariosFinales.ResourceKeyForTooltip = Nothing
        Me.labelHonorariosFinales.Size = New System.Drawing.Size(88, 24)
        Me.labelHonorariosFinales.TabIndex = 36
        Me.labelHonorariosFinales.TabStop = False
        Me.labelHonorariosFinales.Text = "Hon. Finales:"
        Me.labelHonorariosFinales.Visible = False
        '
        'textboxHonorariosFinales
        '
        Me.textboxHonorariosFinales.AllowChangeColor = False
        Me.textboxHonorariosFinales.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxHonorariosFinales.DecimalNumber = CType(0, Double)
        Me.textboxHonorariosFinales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxHonorariosFinales.Location = New System.Drawing.Point(264, 24)
        Me.textboxHonorariosFinales.Name = "textboxHonorariosFinales"
        Me.textboxHonorariosFinales.NumberOfDecimalDigits = 2
        Me.textboxHonorariosFinales.ResourceKeyForTooltip = Nothing
        Me.textboxHonorariosFinales.Size = New System.Drawing.Size(88, 24)
        Me.textboxHonorariosFinales.StoreDecimalNumber = True
        Me.textboxHonorariosFinales.TabIndex = 34
        Me.textboxHonorariosFinales.Text = "0,00"
        Me.textboxHonorariosFinales.Visible = False
        '
        'labelConfirmacion
        '
        Me.labelConfirmacion.AllowChangeColor = False
        Me.labelConfirmacion.BackColor = System.Drawing.SystemColors.Window
        Me.labelConfirmacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelConfirmacion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelConfirmacion.Location = New System.Drawing.Point(472, 16)
        Me.labelConfirmacion.Multiline = True
        Me.labelConfirmacion.Name = "labelConfirmacion"
        Me.labelConfirmacion.ReadOnly = True
        Me.labelConfirmacion.ResourceKeyForTooltip = Nothing
        Me.labelConfirmacion.Size = New System.Drawing.Size(272, 24)
        Me.labelConfirmacion.TabIndex = 240
        Me.labelConfirmacion.TabStop = False
        Me.labelConfirmacion.Text = "Información economica confirmada"
        '
        'pictureConfirmacion
        '
        Me.pictureConfirmacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureConfirmacion.Location = New System.Drawing.Point(450, 16)
        Me.pictureConfirmacion.Name = "pictureConfirmacion"
        Me.pictureConfirmacion.ResourceKeyForTooltip = Nothing
        Me.pictureConfirmacion.Size = New System.Drawing.Size(24, 24)
        Me.pictureConfirmacion.TabIndex = 239
        Me.pictureConfirmacion.TabStop = False
        '
        'FormDatosTecnicosOtrosTrabajos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 646)
        Me.Controls.Add(Me.labelConfirmacion)
        Me.Controls.Add(Me.pictureConfirmacion)
        Me.Controls.Add(Me.groupHonorarios)
        Me.Controls.Add(Me.labelTrabajo)
        Me.Controls.Add(Me.comboTrabajo)
        Me.Controls.Add(Me.panelBotones)
        Me.Controls.Add(Me.GroupDatosTecnicos)
        Me.Name = "FormDatosTecnicosOtrosTrabajos"
        Me.Text = "Datos Tecnicos Otros Trabajos"
        Me.Controls.SetChildIndex(Me.GroupDatosTecnicos, 0)
        Me.Controls.SetChildIndex(Me.panelBotones, 0)
        Me.Controls.SetChildIndex(Me.comboTrabajo, 0)
        Me.Controls.SetChildIndex(Me.labelTrabajo, 0)
        Me.Controls.SetChildIndex(Me.groupHonorarios, 0)
        Me.Controls.SetChildIndex(Me.pictureConfirmacion, 0)
        Me.Controls.SetChildIndex(Me.labelConfirmacion, 0)
        Me.panelBotones.ResumeLayout(False)
        Me.GroupDatosTecnicos.ResumeLayout(False)
        Me.GroupDatosTecnicos.PerformLayout()
        Me.groupHonorarios.ResumeLayout(False)
        Me.groupHonorarios.PerformLayout()
        CType(Me.pictureConfirmacion, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
