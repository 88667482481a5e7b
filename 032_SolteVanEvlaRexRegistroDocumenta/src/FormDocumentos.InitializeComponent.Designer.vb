Partial Class FormDocumentos
    Inherits Gui.Forms.WinForm

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim TreeView1_XMLHierarchyDocument As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        Dim TreeView1_XMLHierarchyXmlSchemaSet As System.Xml.Schema.XmlSchemaSet = New System.Xml.Schema.XmlSchemaSet()
        Dim TreeView1_XMLHierarchyXmlSchemaCompilationSettings As System.Xml.Schema.XmlSchemaCompilationSettings = New System.Xml.Schema.XmlSchemaCompilationSettings()
        Dim GridBaseStyle13 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridBaseStyle14 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim GridBaseStyle15 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormDocumentos))
        Dim GridBaseStyle16 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
        Me.labelTitulo = New Gui.Forms.WinLabel()
        Me.labelExpediente = New Gui.Forms.WinLabel()
        Me.textBoxExpediente = New Gui.Forms.WinTextBox()
        Me.labelCarpeta = New Gui.Forms.WinLabel()
        Me.groupBoxSituacion = New Gui.Forms.WinGroupBox()
        Me.dtFechaVisado = New Gui.Forms.WinDateTimePicker()
        Me.ComboEstados = New Gui.Forms.WinComboBox()
        Me.labelFechaVisado = New Gui.Forms.WinLabel()
        Me.dtPickerFechaEntrada = New Gui.Forms.WinDateTimePicker()
        Me.labelFechaEntrada = New Gui.Forms.WinLabel()
        Me.TextBoxUsuarioVisador = New Gui.Forms.WinTextBox()
        Me.labelMuestraFechaVisado = New Gui.Forms.WinLabel()
        Me.comboTipoTramite = New Gui.Forms.WinComboBox()
        Me.labelTipoTramite = New Gui.Forms.WinLabel()
        Me.groupBoxCaracteristicas = New Gui.Forms.WinGroupBox()
        Me.comboTrabajoDe = New Gui.Forms.WinComboBox()
        Me.LabelFase = New Gui.Forms.WinLabel()
        Me.ComboFaseDocumentacion = New Gui.Forms.WinComboBox()
        Me.comboTratamiento = New Gui.Forms.WinComboBox()
        Me.labelTrabajoDe = New Gui.Forms.WinLabel()
        Me.progressCaracteristicas = New Gui.Forms.WinProgressBar()
        Me.treeTipologia = New Gui.Forms.WinTreeView()
        Me.labelObservaciones = New Gui.Forms.WinLabel()
        Me.textBoxObservaciones = New Gui.Forms.WinTextBox()
        Me.WinLinkLabelCambiartipoEncargo = New Gui.Forms.WinLinkLabel()
        Me.comboTipoGrupoObra = New Gui.Forms.WinComboBox()
        Me.labelCaracteristicas = New Gui.Forms.WinLabel()
        Me.labelTratamiento = New Gui.Forms.WinLabel()
        Me.comboTipoTramiteMunicipal = New Gui.Forms.WinComboBox()
        Me.labelTipologia = New Gui.Forms.WinLabel()
        Me.labelTramiteMunicipal = New Gui.Forms.WinLabel()
        Me.labelColegiados = New Gui.Forms.WinLabel()
        Me.winDataGridEncargantesDocumento = New Gui.Forms.WinDataGrid()
        Me.dataGridColegiadosDocumento = New Gui.Forms.WinDataGrid()
        Me.pictureEncargantes = New Gui.Forms.WinPictureBox()
        Me.pictureColegiados = New Gui.Forms.WinPictureBox()
        Me.listViewDatosTecnicos = New Gui.Forms.WinListView()
        Me.progressProcesos = New Gui.Forms.WinProgressBar()
        Me.comboCarpeta = New Gui.Forms.WinComboBox()
        Me.labelProcesos = New Gui.Forms.WinLabel()
        Me.gridAtributos = New Gui.Forms.WinDataGrid()
        Me.comboTitulo = New Gui.Forms.WinComboBox()
        Me.PrintPreviewDialogDocumento = New System.Windows.Forms.PrintPreviewDialog()
        Me.TextoBoxTituloComplementario = New Gui.Forms.WinTextBox()
        Me.CheckBoxITE = New Gui.Forms.WinCheckBox()
        Me.panelbotones = New PanelRedondo()
        Me.ButtonGuardar = New Gui.Forms.WinButton()
        Me.ButtonCancelar = New Gui.Forms.WinButton()
        Me.GroupboxColegiadosEncargantes = New Gui.Forms.WinGroupBox()
        Me.WinLinkLabelBajaAgentes = New Gui.Forms.WinLinkLabel()
        Me.WinLinkLabelAltaAgentes = New Gui.Forms.WinLinkLabel()
        Me.WinLinkLabelBajapromotores = New Gui.Forms.WinLinkLabel()
        Me.WinLinkLabelAltapromotores = New Gui.Forms.WinLinkLabel()
        Me.WinLinkLabelAltaArquitectos = New Gui.Forms.WinLinkLabel()
        Me.WinLinkLabelBajaArquitectos = New Gui.Forms.WinLinkLabel()
        Me.pictureOtrosTecnicos = New Gui.Forms.WinPictureBox()
        Me.labelEncargantes = New Gui.Forms.WinLabel()
        Me.WinDataGridProfesionales = New Gui.Forms.WinDataGrid()
        Me.CheckBoxEnvioAdministracion = New Gui.Forms.WinCheckBox()
        Me.TextBoxExpedienteCodigoArchivo = New Gui.Forms.WinTextBox()
        Me.GroupBoxTipoDocumento = New Gui.Forms.WinGroupBox()
        Me.GroupBoxSustanciales = New Gui.Forms.WinGroupBox()
        Me.rbtModificacionesNoSustanciales = New Gui.Forms.WinRadioButton()
        Me.rbtModificacionesSustanciales = New Gui.Forms.WinRadioButton()
        Me.CheckBoxCambiosNonEdif = New Gui.Forms.WinCheckBox()
        Me.CheckBoxCambiosEdif = New Gui.Forms.WinCheckBox()
        Me.CheckBoxAdicional = New Gui.Forms.WinCheckBox()
        Me.CheckBoxModificacions = New Gui.Forms.WinCheckBox()
        Me.CheckBoxNuevoDocumento = New Gui.Forms.WinCheckBox()
        Me.ToolTipDoc = New System.Windows.Forms.ToolTip(Me.components)
        Me.ComboBoxEntregadoEn = New Gui.Forms.WinComboBox()
        Me.labelDelegacionEntrega = New Gui.Forms.WinLabel()
        Me.GroupBoxNuevoCalculoTiposModificaciones = New Gui.Forms.WinGroupBox()
        Me.GroupBoxNuevoCalculoTipoCorreccion = New Gui.Forms.WinGroupBox()
        Me.CheckBoxRequerimientoMunicipal = New Gui.Forms.WinCheckBox()
        Me.rbtNuevoCalculoModificacionesSustanciales = New Gui.Forms.WinRadioButton()
        Me.rbtNuevoCalculoModificacionesBasicas = New Gui.Forms.WinRadioButton()
        Me.CheckBoxNuevoCalculoModificaciones = New Gui.Forms.WinCheckBox()
        Me.checkBoxNuevoCalculoNuevoDocumento = New Gui.Forms.WinCheckBox()
        Me.GroupBoxObservaciones = New Gui.Forms.WinGroupBox()
        Me.WinLabelTituloComplementario = New Gui.Forms.WinLabel()
        Me.WinLinkLabeInfo = New Gui.Forms.WinLinkLabel()
        Me.groupgridatributos = New Gui.Forms.WinGroupBox()
        Me.labelorigen = New Gui.Forms.WinLabel()
        Me.groupBoxSituacion.SuspendLayout()
        Me.groupBoxCaracteristicas.SuspendLayout()
        CType(Me.winDataGridEncargantesDocumento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataGridColegiadosDocumento, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureEncargantes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureColegiados, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridAtributos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelbotones.SuspendLayout()
        Me.GroupboxColegiadosEncargantes.SuspendLayout()
        CType(Me.pictureOtrosTecnicos, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WinDataGridProfesionales, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxTipoDocumento.SuspendLayout()
        Me.GroupBoxSustanciales.SuspendLayout()
        Me.GroupBoxNuevoCalculoTiposModificaciones.SuspendLayout()
        Me.GroupBoxNuevoCalculoTipoCorreccion.SuspendLayout()
        Me.GroupBoxObservaciones.SuspendLayout()
        Me.groupgridatributos.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelTitulo
        '
        Me.labelTitulo.AllowChangeColor = False
        Me.labelTitulo.BackColor = System.Drawing.SystemColors.Window
        Me.labelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTitulo.Location = New System.Drawing.Point(7, 8)
        Me.labelTitulo.Multiline = True
        Me.labelTitulo.Name = "labelTitulo"
        Me.labelTitulo.ReadOnly = True
        Me.labelTitulo.ResourceKeyForTooltip = Nothing
        Me.labelTitulo.Size = New System.Drawing.Size(49, 23)
        Me.labelTitulo.TabIndex = 1
        Me.labelTitulo.TabStop = False
        Me.labelTitulo.Text = "Titulo:"
        '
        'labelExpediente
        '
        Me.labelExpediente.AllowChangeColor = False
        Me.labelExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.labelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExpediente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelExpediente.Location = New System.Drawing.Point(7, 36)
        Me.labelExpediente.Multiline = True
        Me.labelExpediente.Name = "labelExpediente"
        Me.labelExpediente.ReadOnly = True
        Me.labelExpediente.ResourceKeyForTooltip = Nothing
        Me.labelExpediente.Size = New System.Drawing.Size(52, 24)
        Me.labelExpediente.TabIndex = 2
        Me.labelExpediente.TabStop = False
        Me.labelExpediente.Text = "Codigo:"
        '
        'textBoxExpediente
        '
        Me.textBoxExpediente.AllowChangeColor = False
        Me.textBoxExpediente.CurrentEditionMode = Gui.EditionModes.None
        Me.textBoxExpediente.DecimalNumber = 0R
        Me.textBoxExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxExpediente.Location = New System.Drawing.Point(56, 36)
        Me.textBoxExpediente.Name = "textBoxExpediente"
        Me.textBoxExpediente.NumberOfDecimalDigits = 2
        Me.textBoxExpediente.ResourceKeyForTooltip = Nothing
        Me.textBoxExpediente.Size = New System.Drawing.Size(90, 24)
        Me.textBoxExpediente.StoreDecimalNumber = False
        Me.textBoxExpediente.TabIndex = 2
        '
        'labelCarpeta
        '
        Me.labelCarpeta.AllowChangeColor = False
        Me.labelCarpeta.BackColor = System.Drawing.SystemColors.Window
        Me.labelCarpeta.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCarpeta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCarpeta.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCarpeta.Location = New System.Drawing.Point(236, 36)
        Me.labelCarpeta.Multiline = True
        Me.labelCarpeta.Name = "labelCarpeta"
        Me.labelCarpeta.ReadOnly = True
        Me.labelCarpeta.ResourceKeyForTooltip = Nothing
        Me.labelCarpeta.Size = New System.Drawing.Size(56, 24)
        Me.labelCarpeta.TabIndex = 4
        Me.labelCarpeta.TabStop = False
        Me.labelCarpeta.Text = "Carpeta:"
        '
        'groupBoxSituacion
        '
        Me.groupBoxSituacion.AllowChangeColor = False
        Me.groupBoxSituacion.Controls.Add(Me.dtFechaVisado)
        Me.groupBoxSituacion.Controls.Add(Me.ComboEstados)
        Me.groupBoxSituacion.Controls.Add(Me.labelFechaVisado)
        Me.groupBoxSituacion.Controls.Add(Me.dtPickerFechaEntrada)
        Me.groupBoxSituacion.Controls.Add(Me.labelFechaEntrada)
        Me.groupBoxSituacion.Controls.Add(Me.TextBoxUsuarioVisador)
        Me.groupBoxSituacion.Controls.Add(Me.labelMuestraFechaVisado)
        Me.groupBoxSituacion.enabled = True
        Me.groupBoxSituacion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBoxSituacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupBoxSituacion.Location = New System.Drawing.Point(8, 121)
        Me.groupBoxSituacion.Name = "groupBoxSituacion"
        Me.groupBoxSituacion.Size = New System.Drawing.Size(712, 52)
        Me.groupBoxSituacion.TabIndex = 7
        Me.groupBoxSituacion.TabStop = False
        Me.groupBoxSituacion.text = "Situación del Documento:"
        Me.groupBoxSituacion.Text = "Situación del Documento:"
        Me.groupBoxSituacion.UseLabelTitle = True
        '
        'dtFechaVisado
        '
        Me.dtFechaVisado.AllowChangeColor = False
        Me.dtFechaVisado.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtFechaVisado.CurrentEditionMode = Gui.EditionModes.None
        Me.dtFechaVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtFechaVisado.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtFechaVisado.Location = New System.Drawing.Point(250, 22)
        Me.dtFechaVisado.Name = "dtFechaVisado"
        Me.dtFechaVisado.Size = New System.Drawing.Size(88, 24)
        Me.dtFechaVisado.TabIndex = 5
        Me.dtFechaVisado.Visible = False
        '
        'ComboEstados
        '
        Me.ComboEstados.AllowChangeColor = False
        Me.ComboEstados.AutoComplete = True
        Me.ComboEstados.CurrentEditionMode = Gui.EditionModes.None
        Me.ComboEstados.DisplayMember = Nothing
        Me.ComboEstados.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboEstados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboEstados.ItemHeight = 16
        Me.ComboEstados.Location = New System.Drawing.Point(340, 22)
        Me.ComboEstados.Name = "ComboEstados"
        Me.ComboEstados.ResourceKeyForTooltip = Nothing
        Me.ComboEstados.Size = New System.Drawing.Size(290, 24)
        Me.ComboEstados.TabIndex = 6
        Me.ComboEstados.TextoPrimerElemento = ""
        Me.ComboEstados.ValueMember = Nothing
        '
        'labelFechaVisado
        '
        Me.labelFechaVisado.AllowChangeColor = False
        Me.labelFechaVisado.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaVisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaVisado.Location = New System.Drawing.Point(180, 22)
        Me.labelFechaVisado.Multiline = True
        Me.labelFechaVisado.Name = "labelFechaVisado"
        Me.labelFechaVisado.ReadOnly = True
        Me.labelFechaVisado.ResourceKeyForTooltip = Nothing
        Me.labelFechaVisado.Size = New System.Drawing.Size(73, 17)
        Me.labelFechaVisado.TabIndex = 8
        Me.labelFechaVisado.TabStop = False
        Me.labelFechaVisado.Text = "D.Visado:"
        '
        'dtPickerFechaEntrada
        '
        Me.dtPickerFechaEntrada.AllowChangeColor = False
        Me.dtPickerFechaEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.dtPickerFechaEntrada.CurrentEditionMode = Gui.EditionModes.None
        Me.dtPickerFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.dtPickerFechaEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dtPickerFechaEntrada.Location = New System.Drawing.Point(80, 22)
        Me.dtPickerFechaEntrada.Name = "dtPickerFechaEntrada"
        Me.dtPickerFechaEntrada.Size = New System.Drawing.Size(92, 24)
        Me.dtPickerFechaEntrada.TabIndex = 4
        '
        'labelFechaEntrada
        '
        Me.labelFechaEntrada.AllowChangeColor = False
        Me.labelFechaEntrada.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelFechaEntrada.Location = New System.Drawing.Point(8, 22)
        Me.labelFechaEntrada.Multiline = True
        Me.labelFechaEntrada.Name = "labelFechaEntrada"
        Me.labelFechaEntrada.ReadOnly = True
        Me.labelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.labelFechaEntrada.Size = New System.Drawing.Size(72, 16)
        Me.labelFechaEntrada.TabIndex = 6
        Me.labelFechaEntrada.TabStop = False
        Me.labelFechaEntrada.Text = "D. Entrada:"
        '
        'TextBoxUsuarioVisador
        '
        Me.TextBoxUsuarioVisador.AllowChangeColor = False
        Me.TextBoxUsuarioVisador.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxUsuarioVisador.DecimalNumber = 0R
        Me.TextBoxUsuarioVisador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxUsuarioVisador.Location = New System.Drawing.Point(629, 22)
        Me.TextBoxUsuarioVisador.MaxLength = 250
        Me.TextBoxUsuarioVisador.Name = "TextBoxUsuarioVisador"
        Me.TextBoxUsuarioVisador.NumberOfDecimalDigits = 2
        Me.TextBoxUsuarioVisador.ResourceKeyForTooltip = Nothing
        Me.TextBoxUsuarioVisador.Size = New System.Drawing.Size(79, 24)
        Me.TextBoxUsuarioVisador.StoreDecimalNumber = False
        Me.TextBoxUsuarioVisador.TabIndex = 7
        '
        'labelMuestraFechaVisado
        '
        Me.labelMuestraFechaVisado.AllowChangeColor = False
        Me.labelMuestraFechaVisado.BackColor = System.Drawing.SystemColors.Window
        Me.labelMuestraFechaVisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMuestraFechaVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelMuestraFechaVisado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelMuestraFechaVisado.Location = New System.Drawing.Point(252, 22)
        Me.labelMuestraFechaVisado.Multiline = True
        Me.labelMuestraFechaVisado.Name = "labelMuestraFechaVisado"
        Me.labelMuestraFechaVisado.ReadOnly = True
        Me.labelMuestraFechaVisado.ResourceKeyForTooltip = Nothing
        Me.labelMuestraFechaVisado.Size = New System.Drawing.Size(88, 16)
        Me.labelMuestraFechaVisado.TabIndex = 9
        Me.labelMuestraFechaVisado.TabStop = False
        Me.labelMuestraFechaVisado.Text = "00/00/2000"
        '
        'comboTipoTramite
        '
        Me.comboTipoTramite.AllowChangeColor = False
        Me.comboTipoTramite.AutoComplete = True
        Me.comboTipoTramite.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTipoTramite.DisplayMember = Nothing
        Me.comboTipoTramite.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoTramite.Location = New System.Drawing.Point(702, 22)
        Me.comboTipoTramite.Name = "comboTipoTramite"
        Me.comboTipoTramite.ResourceKeyForTooltip = Nothing
        Me.comboTipoTramite.Size = New System.Drawing.Size(81, 24)
        Me.comboTipoTramite.TabIndex = 10
        Me.comboTipoTramite.TextoPrimerElemento = ""
        Me.comboTipoTramite.ValueMember = Nothing
        '
        'labelTipoTramite
        '
        Me.labelTipoTramite.AllowChangeColor = False
        Me.labelTipoTramite.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipoTramite.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipoTramite.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipoTramite.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipoTramite.Location = New System.Drawing.Point(618, 22)
        Me.labelTipoTramite.Multiline = True
        Me.labelTipoTramite.Name = "labelTipoTramite"
        Me.labelTipoTramite.ReadOnly = True
        Me.labelTipoTramite.ResourceKeyForTooltip = Nothing
        Me.labelTipoTramite.Size = New System.Drawing.Size(85, 17)
        Me.labelTipoTramite.TabIndex = 12
        Me.labelTipoTramite.TabStop = False
        Me.labelTipoTramite.Text = "Tipo Tramite:"
        '
        'groupBoxCaracteristicas
        '
        Me.groupBoxCaracteristicas.AllowChangeColor = False
        Me.groupBoxCaracteristicas.Controls.Add(Me.comboTrabajoDe)
        Me.groupBoxCaracteristicas.Controls.Add(Me.LabelFase)
        Me.groupBoxCaracteristicas.Controls.Add(Me.ComboFaseDocumentacion)
        Me.groupBoxCaracteristicas.Controls.Add(Me.comboTratamiento)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelTrabajoDe)
        Me.groupBoxCaracteristicas.Controls.Add(Me.progressCaracteristicas)
        Me.groupBoxCaracteristicas.Controls.Add(Me.treeTipologia)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelObservaciones)
        Me.groupBoxCaracteristicas.Controls.Add(Me.textBoxObservaciones)
        Me.groupBoxCaracteristicas.Controls.Add(Me.WinLinkLabelCambiartipoEncargo)
        Me.groupBoxCaracteristicas.Controls.Add(Me.comboTipoGrupoObra)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelCaracteristicas)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelTratamiento)
        Me.groupBoxCaracteristicas.Controls.Add(Me.comboTipoTramiteMunicipal)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelTipologia)
        Me.groupBoxCaracteristicas.Controls.Add(Me.labelTramiteMunicipal)
        Me.groupBoxCaracteristicas.enabled = True
        Me.groupBoxCaracteristicas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBoxCaracteristicas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupBoxCaracteristicas.Location = New System.Drawing.Point(8, 175)
        Me.groupBoxCaracteristicas.Name = "groupBoxCaracteristicas"
        Me.groupBoxCaracteristicas.Size = New System.Drawing.Size(577, 164)
        Me.groupBoxCaracteristicas.TabIndex = 11
        Me.groupBoxCaracteristicas.TabStop = False
        Me.groupBoxCaracteristicas.text = "Características del Documento:"
        Me.groupBoxCaracteristicas.Text = "Características del Documento:"
        Me.groupBoxCaracteristicas.UseLabelTitle = True
        '
        'comboTrabajoDe
        '
        Me.comboTrabajoDe.AllowChangeColor = False
        Me.comboTrabajoDe.AutoComplete = True
        Me.comboTrabajoDe.CurrentEditionMode = Gui.EditionModes.None
        Me.comboTrabajoDe.DisplayMember = Nothing
        Me.comboTrabajoDe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTrabajoDe.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTrabajoDe.ItemHeight = 16
        Me.comboTrabajoDe.Location = New System.Drawing.Point(124, 19)
        Me.comboTrabajoDe.Name = "comboTrabajoDe"
        Me.comboTrabajoDe.ResourceKeyForTooltip = Nothing
        Me.comboTrabajoDe.Size = New System.Drawing.Size(402, 24)
        Me.comboTrabajoDe.TabIndex = 9
        Me.comboTrabajoDe.TextoPrimerElemento = ""
        Me.comboTrabajoDe.ValueMember = Nothing
        '
        'LabelFase
        '
        Me.LabelFase.AllowChangeColor = False
        Me.LabelFase.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFase.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFase.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.LabelFase.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LabelFase.Location = New System.Drawing.Point(8, 71)
        Me.LabelFase.Multiline = True
        Me.LabelFase.Name = "LabelFase"
        Me.LabelFase.ReadOnly = True
        Me.LabelFase.ResourceKeyForTooltip = Nothing
        Me.LabelFase.Size = New System.Drawing.Size(116, 17)
        Me.LabelFase.TabIndex = 237
        Me.LabelFase.TabStop = False
        Me.LabelFase.Text = "Documentación de:"
        '
        'ComboFaseDocumentacion
        '
        Me.ComboFaseDocumentacion.AllowChangeColor = False
        Me.ComboFaseDocumentacion.AutoComplete = True
        Me.ComboFaseDocumentacion.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboFaseDocumentacion.DisplayMember = Nothing
        Me.ComboFaseDocumentacion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboFaseDocumentacion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboFaseDocumentacion.Location = New System.Drawing.Point(124, 71)
        Me.ComboFaseDocumentacion.Name = "ComboFaseDocumentacion"
        Me.ComboFaseDocumentacion.ResourceKeyForTooltip = Nothing
        Me.ComboFaseDocumentacion.Size = New System.Drawing.Size(448, 24)
        Me.ComboFaseDocumentacion.TabIndex = 238
        Me.ComboFaseDocumentacion.TextoPrimerElemento = ""
        Me.ComboFaseDocumentacion.ValueMember = Nothing
        '
        'comboTratamiento
        '
        Me.comboTratamiento.AllowChangeColor = False
        Me.comboTratamiento.AutoComplete = True
        Me.comboTratamiento.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTratamiento.DisplayMember = Nothing
        Me.comboTratamiento.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTratamiento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTratamiento.Location = New System.Drawing.Point(124, 71)
        Me.comboTratamiento.Name = "comboTratamiento"
        Me.comboTratamiento.ResourceKeyForTooltip = Nothing
        Me.comboTratamiento.Size = New System.Drawing.Size(108, 24)
        Me.comboTratamiento.TabIndex = 11
        Me.comboTratamiento.TextoPrimerElemento = ""
        Me.comboTratamiento.ValueMember = Nothing
        '
        'labelTrabajoDe
        '
        Me.labelTrabajoDe.AllowChangeColor = False
        Me.labelTrabajoDe.BackColor = System.Drawing.SystemColors.Window
        Me.labelTrabajoDe.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTrabajoDe.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTrabajoDe.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTrabajoDe.Location = New System.Drawing.Point(6, 20)
        Me.labelTrabajoDe.Multiline = True
        Me.labelTrabajoDe.Name = "labelTrabajoDe"
        Me.labelTrabajoDe.ReadOnly = True
        Me.labelTrabajoDe.ResourceKeyForTooltip = Nothing
        Me.labelTrabajoDe.Size = New System.Drawing.Size(112, 17)
        Me.labelTrabajoDe.TabIndex = 16
        Me.labelTrabajoDe.TabStop = False
        Me.labelTrabajoDe.Text = "Trabajo de:"
        '
        'progressCaracteristicas
        '
        Me.progressCaracteristicas.AllowChangeColor = False
        Me.progressCaracteristicas.BackColor = System.Drawing.Color.Transparent
        Me.progressCaracteristicas.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(169, Byte), Integer))
        Me.progressCaracteristicas.CurrentStep = 0
        Me.progressCaracteristicas.FirstStepColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.progressCaracteristicas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.progressCaracteristicas.LastStepColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.progressCaracteristicas.Location = New System.Drawing.Point(532, 19)
        Me.progressCaracteristicas.Name = "progressCaracteristicas"
        Me.progressCaracteristicas.Orientation = Gui.Forms.WinProgressBar.ProgressOrientation.Vertical
        Me.progressCaracteristicas.Size = New System.Drawing.Size(40, 139)
        Me.progressCaracteristicas.TabIndex = 9
        Me.progressCaracteristicas.TotalNumberOfSteps = 15
        Me.progressCaracteristicas.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
        '
        'treeTipologia
        '
        Me.treeTipologia.AllowChangeColor = False
        Me.treeTipologia.DescriptionColumn = ""
        Me.treeTipologia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeTipologia.HierarchyDataSet = Nothing
        Me.treeTipologia.IdColumn = ""
        Me.treeTipologia.Location = New System.Drawing.Point(124, 46)
        Me.treeTipologia.Name = "treeTipologia"
        Me.treeTipologia.NodeImages = Nothing
        Me.treeTipologia.ParentIdColumn = ""
        Me.treeTipologia.ResourceKeyForTooltip = Nothing
        Me.treeTipologia.RootMode = Gui.Forms.WinTreeView.RootDescription.NullValueInTable
        Me.treeTipologia.RootNode = Nothing
        Me.treeTipologia.RootValue = Nothing
        Me.treeTipologia.Separator = "\"
        Me.treeTipologia.SeparatorAtBeginning = False
        Me.treeTipologia.ShowXMLRootNode = True
        Me.treeTipologia.Size = New System.Drawing.Size(402, 24)
        Me.treeTipologia.TabIndex = 8
        Me.treeTipologia.TableIndex = 0
        Me.treeTipologia.TableName = Nothing
        Me.treeTipologia.XMLHierarchyDocument = TreeView1_XMLHierarchyDocument
        Me.treeTipologia.XMLHierarchyFile = ""
        Me.treeTipologia.XMLHierarchyText = ""
        Me.treeTipologia.XMLValueAttribute = ""
        '
        'labelObservaciones
        '
        Me.labelObservaciones.AllowChangeColor = False
        Me.labelObservaciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelObservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelObservaciones.Location = New System.Drawing.Point(9, 106)
        Me.labelObservaciones.Multiline = True
        Me.labelObservaciones.Name = "labelObservaciones"
        Me.labelObservaciones.ReadOnly = True
        Me.labelObservaciones.ResourceKeyForTooltip = Nothing
        Me.labelObservaciones.Size = New System.Drawing.Size(109, 17)
        Me.labelObservaciones.TabIndex = 20
        Me.labelObservaciones.TabStop = False
        Me.labelObservaciones.Text = "Observaciones:"
        '
        'textBoxObservaciones
        '
        Me.textBoxObservaciones.AllowChangeColor = False
        Me.textBoxObservaciones.CurrentEditionMode = Gui.EditionModes.None
        Me.textBoxObservaciones.DecimalNumber = 0R
        Me.textBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxObservaciones.Location = New System.Drawing.Point(124, 106)
        Me.textBoxObservaciones.MaxLength = 250
        Me.textBoxObservaciones.Multiline = True
        Me.textBoxObservaciones.Name = "textBoxObservaciones"
        Me.textBoxObservaciones.NumberOfDecimalDigits = 2
        Me.textBoxObservaciones.ResourceKeyForTooltip = Nothing
        Me.textBoxObservaciones.Size = New System.Drawing.Size(448, 52)
        Me.textBoxObservaciones.StoreDecimalNumber = False
        Me.textBoxObservaciones.TabIndex = 13
        '
        'WinLinkLabelCambiartipoEncargo
        '
        Me.WinLinkLabelCambiartipoEncargo.AutoSize = True
        Me.WinLinkLabelCambiartipoEncargo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelCambiartipoEncargo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelCambiartipoEncargo.IsBlinking = False
        Me.WinLinkLabelCambiartipoEncargo.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelCambiartipoEncargo.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabelCambiartipoEncargo.Location = New System.Drawing.Point(410, 19)
        Me.WinLinkLabelCambiartipoEncargo.Name = "WinLinkLabelCambiartipoEncargo"
        Me.WinLinkLabelCambiartipoEncargo.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelCambiartipoEncargo.Size = New System.Drawing.Size(166, 13)
        Me.WinLinkLabelCambiartipoEncargo.TabIndex = 239
        Me.WinLinkLabelCambiartipoEncargo.TabStop = True
        Me.WinLinkLabelCambiartipoEncargo.Text = "Cambiar Tipo de Encomenda"
        Me.WinLinkLabelCambiartipoEncargo.Visible = False
        '
        'comboTipoGrupoObra
        '
        Me.comboTipoGrupoObra.AllowChangeColor = False
        Me.comboTipoGrupoObra.AutoComplete = True
        Me.comboTipoGrupoObra.CurrentEditionMode = Gui.EditionModes.None
        Me.comboTipoGrupoObra.DisplayMember = Nothing
        Me.comboTipoGrupoObra.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoGrupoObra.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoGrupoObra.ItemHeight = 16
        Me.comboTipoGrupoObra.Location = New System.Drawing.Point(124, 19)
        Me.comboTipoGrupoObra.Name = "comboTipoGrupoObra"
        Me.comboTipoGrupoObra.ResourceKeyForTooltip = Nothing
        Me.comboTipoGrupoObra.Size = New System.Drawing.Size(281, 24)
        Me.comboTipoGrupoObra.TabIndex = 236
        Me.comboTipoGrupoObra.TextoPrimerElemento = ""
        Me.comboTipoGrupoObra.ValueMember = Nothing
        '
        'labelCaracteristicas
        '
        Me.labelCaracteristicas.AllowChangeColor = False
        Me.labelCaracteristicas.BackColor = System.Drawing.SystemColors.Window
        Me.labelCaracteristicas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelCaracteristicas.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelCaracteristicas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelCaracteristicas.Location = New System.Drawing.Point(488, 128)
        Me.labelCaracteristicas.Multiline = True
        Me.labelCaracteristicas.Name = "labelCaracteristicas"
        Me.labelCaracteristicas.ReadOnly = True
        Me.labelCaracteristicas.ResourceKeyForTooltip = Nothing
        Me.labelCaracteristicas.Size = New System.Drawing.Size(56, 17)
        Me.labelCaracteristicas.TabIndex = 8
        Me.labelCaracteristicas.TabStop = False
        Me.labelCaracteristicas.Text = "Fases:"
        Me.labelCaracteristicas.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.labelCaracteristicas.Visible = False
        '
        'labelTratamiento
        '
        Me.labelTratamiento.AllowChangeColor = False
        Me.labelTratamiento.BackColor = System.Drawing.SystemColors.Window
        Me.labelTratamiento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTratamiento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTratamiento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTratamiento.Location = New System.Drawing.Point(6, 71)
        Me.labelTratamiento.Multiline = True
        Me.labelTratamiento.Name = "labelTratamiento"
        Me.labelTratamiento.ReadOnly = True
        Me.labelTratamiento.ResourceKeyForTooltip = Nothing
        Me.labelTratamiento.Size = New System.Drawing.Size(82, 17)
        Me.labelTratamiento.TabIndex = 14
        Me.labelTratamiento.TabStop = False
        Me.labelTratamiento.Text = "Tratamiento:"
        '
        'comboTipoTramiteMunicipal
        '
        Me.comboTipoTramiteMunicipal.AllowChangeColor = False
        Me.comboTipoTramiteMunicipal.AutoComplete = True
        Me.comboTipoTramiteMunicipal.CurrentEditionMode = Gui.EditionModes.None
        Me.comboTipoTramiteMunicipal.DisplayMember = Nothing
        Me.comboTipoTramiteMunicipal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTipoTramiteMunicipal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTipoTramiteMunicipal.ItemHeight = 16
        Me.comboTipoTramiteMunicipal.Location = New System.Drawing.Point(124, 44)
        Me.comboTipoTramiteMunicipal.Name = "comboTipoTramiteMunicipal"
        Me.comboTipoTramiteMunicipal.ResourceKeyForTooltip = Nothing
        Me.comboTipoTramiteMunicipal.Size = New System.Drawing.Size(448, 24)
        Me.comboTipoTramiteMunicipal.TabIndex = 234
        Me.comboTipoTramiteMunicipal.TextoPrimerElemento = ""
        Me.comboTipoTramiteMunicipal.ValueMember = Nothing
        Me.comboTipoTramiteMunicipal.Visible = False
        '
        'labelTipologia
        '
        Me.labelTipologia.AllowChangeColor = False
        Me.labelTipologia.BackColor = System.Drawing.SystemColors.Window
        Me.labelTipologia.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTipologia.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTipologia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTipologia.Location = New System.Drawing.Point(6, 44)
        Me.labelTipologia.Multiline = True
        Me.labelTipologia.Name = "labelTipologia"
        Me.labelTipologia.ReadOnly = True
        Me.labelTipologia.ResourceKeyForTooltip = Nothing
        Me.labelTipologia.Size = New System.Drawing.Size(111, 17)
        Me.labelTipologia.TabIndex = 10
        Me.labelTipologia.TabStop = False
        Me.labelTipologia.Text = "Tipología:"
        '
        'labelTramiteMunicipal
        '
        Me.labelTramiteMunicipal.AllowChangeColor = False
        Me.labelTramiteMunicipal.BackColor = System.Drawing.SystemColors.Window
        Me.labelTramiteMunicipal.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelTramiteMunicipal.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelTramiteMunicipal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelTramiteMunicipal.Location = New System.Drawing.Point(6, 44)
        Me.labelTramiteMunicipal.Multiline = True
        Me.labelTramiteMunicipal.Name = "labelTramiteMunicipal"
        Me.labelTramiteMunicipal.ReadOnly = True
        Me.labelTramiteMunicipal.ResourceKeyForTooltip = Nothing
        Me.labelTramiteMunicipal.Size = New System.Drawing.Size(114, 17)
        Me.labelTramiteMunicipal.TabIndex = 235
        Me.labelTramiteMunicipal.TabStop = False
        Me.labelTramiteMunicipal.Text = "Tramite municipal:"
        Me.labelTramiteMunicipal.Visible = False
        '
        'labelColegiados
        '
        Me.labelColegiados.AllowChangeColor = False
        Me.labelColegiados.BackColor = System.Drawing.SystemColors.Window
        Me.labelColegiados.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelColegiados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelColegiados.Location = New System.Drawing.Point(8, 72)
        Me.labelColegiados.Multiline = True
        Me.labelColegiados.Name = "labelColegiados"
        Me.labelColegiados.ReadOnly = True
        Me.labelColegiados.ResourceKeyForTooltip = Nothing
        Me.labelColegiados.Size = New System.Drawing.Size(144, 17)
        Me.labelColegiados.TabIndex = 1
        Me.labelColegiados.TabStop = False
        Me.labelColegiados.Text = "Colegiados"
        Me.labelColegiados.Visible = False
        '
        'winDataGridEncargantesDocumento
        '
        Me.winDataGridEncargantesDocumento.AllowDragSelectedCols = True
        Me.winDataGridEncargantesDocumento.AllowResizeToFit = False
        Me.winDataGridEncargantesDocumento.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.winDataGridEncargantesDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.winDataGridEncargantesDocumento.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragColumnHeader), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.winDataGridEncargantesDocumento.ExtendedTextColumns = Nothing
        Me.winDataGridEncargantesDocumento.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.winDataGridEncargantesDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.winDataGridEncargantesDocumento.Location = New System.Drawing.Point(32, 120)
        Me.winDataGridEncargantesDocumento.Name = "winDataGridEncargantesDocumento"
        Me.winDataGridEncargantesDocumento.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.winDataGridEncargantesDocumento.ResourceKeyForTooltip = "TextToolTipVerEncargante"
        Me.winDataGridEncargantesDocumento.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.winDataGridEncargantesDocumento.ShowHandCursor = True
        Me.winDataGridEncargantesDocumento.ShowPopUpForText = True
        Me.winDataGridEncargantesDocumento.Size = New System.Drawing.Size(608, 74)
        Me.winDataGridEncargantesDocumento.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.winDataGridEncargantesDocumento.TabIndex = 17
        GridBaseStyle13.CheckBoxOptions.CheckedValue = "1"
        GridBaseStyle13.CheckBoxOptions.UncheckedValue = "0"
        GridBaseStyle13.Font.Bold = False
        GridBaseStyle13.Font.Facename = "Tahoma"
        GridBaseStyle13.Font.Italic = False
        GridBaseStyle13.Font.Size = 8.0!
        GridBaseStyle13.Font.Strikeout = False
        GridBaseStyle13.Font.Underline = False
        Me.winDataGridEncargantesDocumento.TableStyle = GridBaseStyle13
        Me.winDataGridEncargantesDocumento.Text = "WinDataGrid2"
        Me.winDataGridEncargantesDocumento.ThemesEnabled = True
        '
        'dataGridColegiadosDocumento
        '
        Me.dataGridColegiadosDocumento.AllowDragSelectedCols = True
        Me.dataGridColegiadosDocumento.AllowResizeToFit = False
        Me.dataGridColegiadosDocumento.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.dataGridColegiadosDocumento.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.dataGridColegiadosDocumento.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragColumnHeader), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.dataGridColegiadosDocumento.ExtendedTextColumns = Nothing
        Me.dataGridColegiadosDocumento.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.dataGridColegiadosDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.dataGridColegiadosDocumento.Location = New System.Drawing.Point(32, 23)
        Me.dataGridColegiadosDocumento.Name = "dataGridColegiadosDocumento"
        Me.dataGridColegiadosDocumento.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.dataGridColegiadosDocumento.ResourceKeyForTooltip = "TextToolTipVerColegiado"
        Me.dataGridColegiadosDocumento.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.dataGridColegiadosDocumento.ShowHandCursor = True
        Me.dataGridColegiadosDocumento.ShowPopUpForText = True
        Me.dataGridColegiadosDocumento.Size = New System.Drawing.Size(608, 91)
        Me.dataGridColegiadosDocumento.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.dataGridColegiadosDocumento.TabIndex = 16
        GridBaseStyle14.CheckBoxOptions.CheckedValue = "1"
        GridBaseStyle14.CheckBoxOptions.UncheckedValue = "0"
        GridBaseStyle14.Font.Bold = False
        GridBaseStyle14.Font.Facename = "Tahoma"
        GridBaseStyle14.Font.Italic = False
        GridBaseStyle14.Font.Size = 8.0!
        GridBaseStyle14.Font.Strikeout = False
        GridBaseStyle14.Font.Underline = False
        Me.dataGridColegiadosDocumento.TableStyle = GridBaseStyle14
        Me.dataGridColegiadosDocumento.ThemesEnabled = True
        '
        'pictureEncargantes
        '
        Me.pictureEncargantes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureEncargantes.Location = New System.Drawing.Point(6, 120)
        Me.pictureEncargantes.Name = "pictureEncargantes"
        Me.pictureEncargantes.ResourceKeyForTooltip = Nothing
        Me.pictureEncargantes.Size = New System.Drawing.Size(24, 24)
        Me.pictureEncargantes.TabIndex = 4
        Me.pictureEncargantes.TabStop = False
        '
        'pictureColegiados
        '
        Me.pictureColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureColegiados.Location = New System.Drawing.Point(6, 28)
        Me.pictureColegiados.Name = "pictureColegiados"
        Me.pictureColegiados.ResourceKeyForTooltip = Nothing
        Me.pictureColegiados.Size = New System.Drawing.Size(24, 24)
        Me.pictureColegiados.TabIndex = 0
        Me.pictureColegiados.TabStop = False
        '
        'listViewDatosTecnicos
        '
        Me.listViewDatosTecnicos.AllowColumnReorder = True
        Me.listViewDatosTecnicos.BackColor = System.Drawing.Color.White
        Me.listViewDatosTecnicos.Cursor = System.Windows.Forms.Cursors.Default
        Me.listViewDatosTecnicos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.listViewDatosTecnicos.FullRowSelect = True
        Me.listViewDatosTecnicos.Location = New System.Drawing.Point(8, 614)
        Me.listViewDatosTecnicos.Name = "listViewDatosTecnicos"
        Me.listViewDatosTecnicos.ResourceKeyForToolTip = Nothing
        Me.listViewDatosTecnicos.ShowHandCursor = False
        Me.listViewDatosTecnicos.Size = New System.Drawing.Size(788, 46)
        Me.listViewDatosTecnicos.TabIndex = 23
        Me.listViewDatosTecnicos.UseCompatibleStateImageBehavior = False
        Me.listViewDatosTecnicos.View = System.Windows.Forms.View.Details
        '
        'progressProcesos
        '
        Me.progressProcesos.AllowChangeColor = False
        Me.progressProcesos.BackColor = System.Drawing.Color.Transparent
        Me.progressProcesos.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(169, Byte), Integer))
        Me.progressProcesos.CurrentStep = 8
        Me.progressProcesos.FirstStepColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(242, Byte), Integer))
        Me.progressProcesos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.progressProcesos.LastStepColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(124, Byte), Integer))
        Me.progressProcesos.Location = New System.Drawing.Point(723, 127)
        Me.progressProcesos.Name = "progressProcesos"
        Me.progressProcesos.Orientation = Gui.Forms.WinProgressBar.ProgressOrientation.Vertical
        Me.progressProcesos.Size = New System.Drawing.Size(78, 148)
        Me.progressProcesos.TabIndex = 0
        Me.progressProcesos.TotalNumberOfSteps = 10
        Me.progressProcesos.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
        '
        'comboCarpeta
        '
        Me.comboCarpeta.AllowChangeColor = False
        Me.comboCarpeta.AutoComplete = False
        Me.comboCarpeta.CurrentEditionMode = Gui.EditionModes.None
        Me.comboCarpeta.DisplayMember = Nothing
        Me.comboCarpeta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboCarpeta.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboCarpeta.Location = New System.Drawing.Point(292, 36)
        Me.comboCarpeta.MaxLength = 50
        Me.comboCarpeta.Name = "comboCarpeta"
        Me.comboCarpeta.ResourceKeyForTooltip = Nothing
        Me.comboCarpeta.Size = New System.Drawing.Size(138, 24)
        Me.comboCarpeta.TabIndex = 3
        Me.comboCarpeta.TextoPrimerElemento = ""
        Me.comboCarpeta.ValueMember = Nothing
        '
        'labelProcesos
        '
        Me.labelProcesos.AllowChangeColor = False
        Me.labelProcesos.BackColor = System.Drawing.SystemColors.Window
        Me.labelProcesos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelProcesos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelProcesos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelProcesos.Location = New System.Drawing.Point(6, 23)
        Me.labelProcesos.Multiline = True
        Me.labelProcesos.Name = "labelProcesos"
        Me.labelProcesos.ReadOnly = True
        Me.labelProcesos.ResourceKeyForTooltip = Nothing
        Me.labelProcesos.Size = New System.Drawing.Size(100, 17)
        Me.labelProcesos.TabIndex = 21
        Me.labelProcesos.TabStop = False
        Me.labelProcesos.Text = "Estado Colegial:"
        Me.labelProcesos.Visible = False
        '
        'gridAtributos
        '
        Me.gridAtributos.AllowDragSelectedCols = True
        Me.gridAtributos.AllowResizeToFit = False
        Me.gridAtributos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.gridAtributos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.gridAtributos.EnableIntelliMouse = True
        Me.gridAtributos.ExtendedTextColumns = Nothing
        Me.gridAtributos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.gridAtributos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.gridAtributos.HorizontalThumbTrack = True
        Me.gridAtributos.Location = New System.Drawing.Point(2, 10)
        Me.gridAtributos.Name = "gridAtributos"
        Me.gridAtributos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.gridAtributos.Properties.RowHeaders = False
        Me.gridAtributos.ResizeColsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
        Me.gridAtributos.ResizeRowsBehavior = Syncfusion.Windows.Forms.Grid.GridResizeCellsBehavior.None
        Me.gridAtributos.ResourceKeyForTooltip = Nothing
        Me.gridAtributos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.gridAtributos.ShowHandCursor = False
        Me.gridAtributos.ShowPopUpForText = False
        Me.gridAtributos.Size = New System.Drawing.Size(129, 86)
        Me.gridAtributos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.gridAtributos.TabIndex = 12
        GridBaseStyle15.CheckBoxOptions.CheckedValue = "1"
        GridBaseStyle15.CheckBoxOptions.UncheckedValue = "0"
        GridBaseStyle15.Font.Bold = False
        GridBaseStyle15.Font.Facename = "Tahoma"
        GridBaseStyle15.Font.Italic = False
        GridBaseStyle15.Font.Size = 10.0!
        GridBaseStyle15.Font.Strikeout = False
        GridBaseStyle15.Font.Underline = False
        Me.gridAtributos.TableStyle = GridBaseStyle15
        Me.gridAtributos.TabStop = False
        Me.gridAtributos.ThemesEnabled = True
        Me.gridAtributos.VerticalThumbTrack = True
        '
        'comboTitulo
        '
        Me.comboTitulo.AllowChangeColor = False
        Me.comboTitulo.AutoComplete = True
        Me.comboTitulo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.comboTitulo.DisplayMember = Nothing
        Me.comboTitulo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.comboTitulo.Location = New System.Drawing.Point(56, 8)
        Me.comboTitulo.MaxLength = 250
        Me.comboTitulo.Name = "comboTitulo"
        Me.comboTitulo.ResourceKeyForTooltip = Nothing
        Me.comboTitulo.Size = New System.Drawing.Size(426, 24)
        Me.comboTitulo.TabIndex = 0
        Me.comboTitulo.TextoPrimerElemento = ""
        Me.comboTitulo.ValueMember = Nothing
        '
        'PrintPreviewDialogDocumento
        '
        Me.PrintPreviewDialogDocumento.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogDocumento.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialogDocumento.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialogDocumento.Enabled = True
        Me.PrintPreviewDialogDocumento.Icon = CType(resources.GetObject("PrintPreviewDialogDocumento.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialogDocumento.Name = "PrintPreviewDialogDocumento"
        Me.PrintPreviewDialogDocumento.Visible = False
        '
        'TextoBoxTituloComplementario
        '
        Me.TextoBoxTituloComplementario.AllowChangeColor = False
        Me.TextoBoxTituloComplementario.CurrentEditionMode = Gui.EditionModes.None
        Me.TextoBoxTituloComplementario.DecimalNumber = 0R
        Me.TextoBoxTituloComplementario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextoBoxTituloComplementario.Location = New System.Drawing.Point(574, 8)
        Me.TextoBoxTituloComplementario.MaxLength = 250
        Me.TextoBoxTituloComplementario.Name = "TextoBoxTituloComplementario"
        Me.TextoBoxTituloComplementario.NumberOfDecimalDigits = 2
        Me.TextoBoxTituloComplementario.ResourceKeyForTooltip = Nothing
        Me.TextoBoxTituloComplementario.Size = New System.Drawing.Size(218, 24)
        Me.TextoBoxTituloComplementario.StoreDecimalNumber = False
        Me.TextoBoxTituloComplementario.TabIndex = 1
        '
        'CheckBoxITE
        '
        Me.CheckBoxITE.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxITE.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxITE.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxITE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxITE.Location = New System.Drawing.Point(738, 623)
        Me.CheckBoxITE.Name = "CheckBoxITE"
        Me.CheckBoxITE.ResourceKeyForTooltip = Nothing
        Me.CheckBoxITE.Size = New System.Drawing.Size(40, 24)
        Me.CheckBoxITE.TabIndex = 30
        Me.CheckBoxITE.Visible = False
        '
        'panelbotones
        '
        Me.panelbotones.AllowChangeColor = False
        Me.panelbotones.BackColor = System.Drawing.Color.Transparent
        Me.panelbotones.Controls.Add(Me.ButtonGuardar)
        Me.panelbotones.Controls.Add(Me.ButtonCancelar)
        Me.panelbotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelbotones.Location = New System.Drawing.Point(614, 281)
        Me.panelbotones.Name = "panelbotones"
        Me.panelbotones.Size = New System.Drawing.Size(165, 40)
        Me.panelbotones.TabIndex = 47
        '
        'ButtonGuardar
        '
        Me.ButtonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.ButtonGuardar.Name = "ButtonGuardar"
        Me.ButtonGuardar.ResourceKeyForBgImage = Nothing
        Me.ButtonGuardar.ResourceKeyForTooltip = Nothing
        Me.ButtonGuardar.Size = New System.Drawing.Size(71, 24)
        Me.ButtonGuardar.TabIndex = 19
        Me.ButtonGuardar.Text = "Guardar"
        '
        'ButtonCancelar
        '
        Me.ButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.ButtonCancelar.Location = New System.Drawing.Point(85, 8)
        Me.ButtonCancelar.Name = "ButtonCancelar"
        Me.ButtonCancelar.ResourceKeyForBgImage = Nothing
        Me.ButtonCancelar.ResourceKeyForTooltip = Nothing
        Me.ButtonCancelar.Size = New System.Drawing.Size(71, 24)
        Me.ButtonCancelar.TabIndex = 20
        Me.ButtonCancelar.Text = "Finalizar"
        '
        'GroupboxColegiadosEncargantes
        '
        Me.GroupboxColegiadosEncargantes.AllowChangeColor = False
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.WinLinkLabelBajaAgentes)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.WinLinkLabelAltaAgentes)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.WinLinkLabelBajapromotores)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.WinLinkLabelAltapromotores)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.WinLinkLabelAltaArquitectos)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.WinLinkLabelBajaArquitectos)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.pictureOtrosTecnicos)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.labelEncargantes)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.labelColegiados)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.dataGridColegiadosDocumento)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.pictureEncargantes)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.pictureColegiados)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.WinDataGridProfesionales)
        Me.GroupboxColegiadosEncargantes.Controls.Add(Me.winDataGridEncargantesDocumento)
        Me.GroupboxColegiadosEncargantes.enabled = True
        Me.GroupboxColegiadosEncargantes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupboxColegiadosEncargantes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupboxColegiadosEncargantes.Location = New System.Drawing.Point(8, 345)
        Me.GroupboxColegiadosEncargantes.Name = "GroupboxColegiadosEncargantes"
        Me.GroupboxColegiadosEncargantes.Size = New System.Drawing.Size(788, 265)
        Me.GroupboxColegiadosEncargantes.TabIndex = 49
        Me.GroupboxColegiadosEncargantes.TabStop = False
        Me.GroupboxColegiadosEncargantes.text = "Colegiados y encargantes actuales"
        Me.GroupboxColegiadosEncargantes.Text = "Colegiados y encargantes actuales"
        Me.GroupboxColegiadosEncargantes.UseLabelTitle = True
        '
        'WinLinkLabelBajaAgentes
        '
        Me.WinLinkLabelBajaAgentes.AutoSize = True
        Me.WinLinkLabelBajaAgentes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelBajaAgentes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelBajaAgentes.IsBlinking = False
        Me.WinLinkLabelBajaAgentes.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelBajaAgentes.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabelBajaAgentes.Location = New System.Drawing.Point(650, 233)
        Me.WinLinkLabelBajaAgentes.Name = "WinLinkLabelBajaAgentes"
        Me.WinLinkLabelBajaAgentes.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelBajaAgentes.Size = New System.Drawing.Size(121, 13)
        Me.WinLinkLabelBajaAgentes.TabIndex = 247
        Me.WinLinkLabelBajaAgentes.TabStop = True
        Me.WinLinkLabelBajaAgentes.Text = "Baja outros axentes"
        Me.WinLinkLabelBajaAgentes.Visible = False
        '
        'WinLinkLabelAltaAgentes
        '
        Me.WinLinkLabelAltaAgentes.AutoSize = True
        Me.WinLinkLabelAltaAgentes.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelAltaAgentes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelAltaAgentes.IsBlinking = False
        Me.WinLinkLabelAltaAgentes.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelAltaAgentes.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabelAltaAgentes.Location = New System.Drawing.Point(650, 207)
        Me.WinLinkLabelAltaAgentes.Name = "WinLinkLabelAltaAgentes"
        Me.WinLinkLabelAltaAgentes.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelAltaAgentes.Size = New System.Drawing.Size(119, 13)
        Me.WinLinkLabelAltaAgentes.TabIndex = 248
        Me.WinLinkLabelAltaAgentes.TabStop = True
        Me.WinLinkLabelAltaAgentes.Text = "Alta outros axentes"
        Me.WinLinkLabelAltaAgentes.Visible = False
        '
        'WinLinkLabelBajapromotores
        '
        Me.WinLinkLabelBajapromotores.AutoSize = True
        Me.WinLinkLabelBajapromotores.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelBajapromotores.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelBajapromotores.IsBlinking = False
        Me.WinLinkLabelBajapromotores.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelBajapromotores.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabelBajapromotores.Location = New System.Drawing.Point(650, 183)
        Me.WinLinkLabelBajapromotores.Name = "WinLinkLabelBajapromotores"
        Me.WinLinkLabelBajapromotores.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelBajapromotores.Size = New System.Drawing.Size(119, 13)
        Me.WinLinkLabelBajapromotores.TabIndex = 246
        Me.WinLinkLabelBajapromotores.TabStop = True
        Me.WinLinkLabelBajapromotores.Text = "Baja de promotores"
        Me.WinLinkLabelBajapromotores.Visible = False
        '
        'WinLinkLabelAltapromotores
        '
        Me.WinLinkLabelAltapromotores.AutoSize = True
        Me.WinLinkLabelAltapromotores.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelAltapromotores.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelAltapromotores.IsBlinking = False
        Me.WinLinkLabelAltapromotores.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelAltapromotores.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabelAltapromotores.Location = New System.Drawing.Point(650, 153)
        Me.WinLinkLabelAltapromotores.Name = "WinLinkLabelAltapromotores"
        Me.WinLinkLabelAltapromotores.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelAltapromotores.Size = New System.Drawing.Size(117, 13)
        Me.WinLinkLabelAltapromotores.TabIndex = 247
        Me.WinLinkLabelAltapromotores.TabStop = True
        Me.WinLinkLabelAltapromotores.Text = "Alta de promotores"
        Me.WinLinkLabelAltapromotores.Visible = False
        '
        'WinLinkLabelAltaArquitectos
        '
        Me.WinLinkLabelAltaArquitectos.AutoSize = True
        Me.WinLinkLabelAltaArquitectos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelAltaArquitectos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelAltaArquitectos.IsBlinking = False
        Me.WinLinkLabelAltaArquitectos.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelAltaArquitectos.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabelAltaArquitectos.Location = New System.Drawing.Point(650, 34)
        Me.WinLinkLabelAltaArquitectos.Name = "WinLinkLabelAltaArquitectos"
        Me.WinLinkLabelAltaArquitectos.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelAltaArquitectos.Size = New System.Drawing.Size(116, 13)
        Me.WinLinkLabelAltaArquitectos.TabIndex = 244
        Me.WinLinkLabelAltaArquitectos.TabStop = True
        Me.WinLinkLabelAltaArquitectos.Text = "Alta de Arquitectos"
        Me.WinLinkLabelAltaArquitectos.Visible = False
        '
        'WinLinkLabelBajaArquitectos
        '
        Me.WinLinkLabelBajaArquitectos.AutoSize = True
        Me.WinLinkLabelBajaArquitectos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelBajaArquitectos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelBajaArquitectos.IsBlinking = False
        Me.WinLinkLabelBajaArquitectos.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelBajaArquitectos.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabelBajaArquitectos.Location = New System.Drawing.Point(650, 62)
        Me.WinLinkLabelBajaArquitectos.Name = "WinLinkLabelBajaArquitectos"
        Me.WinLinkLabelBajaArquitectos.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelBajaArquitectos.Size = New System.Drawing.Size(118, 13)
        Me.WinLinkLabelBajaArquitectos.TabIndex = 245
        Me.WinLinkLabelBajaArquitectos.TabStop = True
        Me.WinLinkLabelBajaArquitectos.Text = "Baja de Arquitectos"
        Me.WinLinkLabelBajaArquitectos.Visible = False
        '
        'pictureOtrosTecnicos
        '
        Me.pictureOtrosTecnicos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureOtrosTecnicos.Location = New System.Drawing.Point(7, 203)
        Me.pictureOtrosTecnicos.Name = "pictureOtrosTecnicos"
        Me.pictureOtrosTecnicos.ResourceKeyForTooltip = Nothing
        Me.pictureOtrosTecnicos.Size = New System.Drawing.Size(24, 24)
        Me.pictureOtrosTecnicos.TabIndex = 54
        Me.pictureOtrosTecnicos.TabStop = False
        '
        'labelEncargantes
        '
        Me.labelEncargantes.AllowChangeColor = False
        Me.labelEncargantes.BackColor = System.Drawing.SystemColors.Window
        Me.labelEncargantes.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEncargantes.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelEncargantes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelEncargantes.Location = New System.Drawing.Point(16, 216)
        Me.labelEncargantes.Multiline = True
        Me.labelEncargantes.Name = "labelEncargantes"
        Me.labelEncargantes.ReadOnly = True
        Me.labelEncargantes.ResourceKeyForTooltip = Nothing
        Me.labelEncargantes.Size = New System.Drawing.Size(56, 17)
        Me.labelEncargantes.TabIndex = 5
        Me.labelEncargantes.TabStop = False
        Me.labelEncargantes.Text = "Encargantes"
        Me.labelEncargantes.Visible = False
        '
        'WinDataGridProfesionales
        '
        Me.WinDataGridProfesionales.AllowDragSelectedCols = True
        Me.WinDataGridProfesionales.AllowResizeToFit = False
        Me.WinDataGridProfesionales.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.WinDataGridProfesionales.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinDataGridProfesionales.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ResizeCells) _
                    Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragColumnHeader), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
        Me.WinDataGridProfesionales.ExtendedTextColumns = Nothing
        Me.WinDataGridProfesionales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinDataGridProfesionales.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinDataGridProfesionales.Location = New System.Drawing.Point(32, 201)
        Me.WinDataGridProfesionales.Name = "WinDataGridProfesionales"
        Me.WinDataGridProfesionales.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.WinDataGridProfesionales.ResourceKeyForTooltip = "TextToolTipVerEncargante"
        Me.WinDataGridProfesionales.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
        Me.WinDataGridProfesionales.ShowHandCursor = True
        Me.WinDataGridProfesionales.ShowPopUpForText = False
        Me.WinDataGridProfesionales.Size = New System.Drawing.Size(608, 58)
        Me.WinDataGridProfesionales.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
        Me.WinDataGridProfesionales.TabIndex = 53
        GridBaseStyle16.CheckBoxOptions.CheckedValue = "1"
        GridBaseStyle16.CheckBoxOptions.UncheckedValue = "0"
        GridBaseStyle16.Font.Bold = False
        GridBaseStyle16.Font.Facename = "Tahoma"
        GridBaseStyle16.Font.Italic = False
        GridBaseStyle16.Font.Size = 8.0!
        GridBaseStyle16.Font.Strikeout = False
        GridBaseStyle16.Font.Underline = False
        Me.WinDataGridProfesionales.TableStyle = GridBaseStyle16
        Me.WinDataGridProfesionales.Text = "WinDataGrid2"
        Me.WinDataGridProfesionales.ThemesEnabled = True
        Me.WinDataGridProfesionales.Visible = False
        '
        'CheckBoxEnvioAdministracion
        '
        Me.CheckBoxEnvioAdministracion.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxEnvioAdministracion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxEnvioAdministracion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxEnvioAdministracion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxEnvioAdministracion.Location = New System.Drawing.Point(488, 33)
        Me.CheckBoxEnvioAdministracion.Name = "CheckBoxEnvioAdministracion"
        Me.CheckBoxEnvioAdministracion.ResourceKeyForTooltip = Nothing
        Me.CheckBoxEnvioAdministracion.Size = New System.Drawing.Size(265, 24)
        Me.CheckBoxEnvioAdministracion.TabIndex = 50
        Me.CheckBoxEnvioAdministracion.Text = "Enviar a la administración una vez visado"
        Me.CheckBoxEnvioAdministracion.Visible = False
        '
        'TextBoxExpedienteCodigoArchivo
        '
        Me.TextBoxExpedienteCodigoArchivo.AllowChangeColor = False
        Me.TextBoxExpedienteCodigoArchivo.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxExpedienteCodigoArchivo.DecimalNumber = 0R
        Me.TextBoxExpedienteCodigoArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxExpedienteCodigoArchivo.Location = New System.Drawing.Point(148, 36)
        Me.TextBoxExpedienteCodigoArchivo.Name = "TextBoxExpedienteCodigoArchivo"
        Me.TextBoxExpedienteCodigoArchivo.NumberOfDecimalDigits = 2
        Me.TextBoxExpedienteCodigoArchivo.ResourceKeyForTooltip = Nothing
        Me.TextBoxExpedienteCodigoArchivo.Size = New System.Drawing.Size(82, 24)
        Me.TextBoxExpedienteCodigoArchivo.StoreDecimalNumber = False
        Me.TextBoxExpedienteCodigoArchivo.TabIndex = 51
        '
        'GroupBoxTipoDocumento
        '
        Me.GroupBoxTipoDocumento.AllowChangeColor = False
        Me.GroupBoxTipoDocumento.BackColor = System.Drawing.SystemColors.Window
        Me.GroupBoxTipoDocumento.Controls.Add(Me.GroupBoxSustanciales)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxCambiosNonEdif)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxCambiosEdif)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxAdicional)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxModificacions)
        Me.GroupBoxTipoDocumento.Controls.Add(Me.CheckBoxNuevoDocumento)
        Me.GroupBoxTipoDocumento.enabled = True
        Me.GroupBoxTipoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxTipoDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxTipoDocumento.Location = New System.Drawing.Point(8, 58)
        Me.GroupBoxTipoDocumento.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxTipoDocumento.Name = "GroupBoxTipoDocumento"
        Me.GroupBoxTipoDocumento.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxTipoDocumento.Size = New System.Drawing.Size(788, 64)
        Me.GroupBoxTipoDocumento.TabIndex = 52
        Me.GroupBoxTipoDocumento.TabStop = False
        Me.GroupBoxTipoDocumento.text = "Tipo de Documento:"
        Me.GroupBoxTipoDocumento.Text = "Tipo de Documento:"
        Me.GroupBoxTipoDocumento.UseLabelTitle = True
        '
        'GroupBoxSustanciales
        '
        Me.GroupBoxSustanciales.AllowChangeColor = True
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesNoSustanciales)
        Me.GroupBoxSustanciales.Controls.Add(Me.rbtModificacionesSustanciales)
        Me.GroupBoxSustanciales.enabled = True
        Me.GroupBoxSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxSustanciales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxSustanciales.Location = New System.Drawing.Point(601, 20)
        Me.GroupBoxSustanciales.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBoxSustanciales.Name = "GroupBoxSustanciales"
        Me.GroupBoxSustanciales.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBoxSustanciales.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GroupBoxSustanciales.Size = New System.Drawing.Size(179, 29)
        Me.GroupBoxSustanciales.TabIndex = 241
        Me.GroupBoxSustanciales.TabStop = False
        Me.GroupBoxSustanciales.text = ""
        Me.GroupBoxSustanciales.UseLabelTitle = True
        '
        'rbtModificacionesNoSustanciales
        '
        Me.rbtModificacionesNoSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesNoSustanciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtModificacionesNoSustanciales.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbtModificacionesNoSustanciales.Location = New System.Drawing.Point(81, 12)
        Me.rbtModificacionesNoSustanciales.Name = "rbtModificacionesNoSustanciales"
        Me.rbtModificacionesNoSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesNoSustanciales.Size = New System.Drawing.Size(96, 16)
        Me.rbtModificacionesNoSustanciales.TabIndex = 1
        Me.rbtModificacionesNoSustanciales.Text = "No sustanciales"
        Me.rbtModificacionesNoSustanciales.Visible = False
        '
        'rbtModificacionesSustanciales
        '
        Me.rbtModificacionesSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtModificacionesSustanciales.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtModificacionesSustanciales.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.rbtModificacionesSustanciales.Location = New System.Drawing.Point(1, 12)
        Me.rbtModificacionesSustanciales.Name = "rbtModificacionesSustanciales"
        Me.rbtModificacionesSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtModificacionesSustanciales.Size = New System.Drawing.Size(80, 16)
        Me.rbtModificacionesSustanciales.TabIndex = 0
        Me.rbtModificacionesSustanciales.Text = "Sustanciales"
        Me.rbtModificacionesSustanciales.Visible = False
        '
        'CheckBoxCambiosNonEdif
        '
        Me.CheckBoxCambiosNonEdif.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxCambiosNonEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCambiosNonEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxCambiosNonEdif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxCambiosNonEdif.Location = New System.Drawing.Point(402, 14)
        Me.CheckBoxCambiosNonEdif.Name = "CheckBoxCambiosNonEdif"
        Me.CheckBoxCambiosNonEdif.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCambiosNonEdif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxCambiosNonEdif.Size = New System.Drawing.Size(206, 15)
        Me.CheckBoxCambiosNonEdif.TabIndex = 34
        Me.CheckBoxCambiosNonEdif.Text = "Cambios que non afectan a edificación"
        Me.CheckBoxCambiosNonEdif.Visible = False
        '
        'CheckBoxCambiosEdif
        '
        Me.CheckBoxCambiosEdif.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxCambiosEdif.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxCambiosEdif.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxCambiosEdif.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxCambiosEdif.Location = New System.Drawing.Point(402, 31)
        Me.CheckBoxCambiosEdif.Name = "CheckBoxCambiosEdif"
        Me.CheckBoxCambiosEdif.ResourceKeyForTooltip = Nothing
        Me.CheckBoxCambiosEdif.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxCambiosEdif.Size = New System.Drawing.Size(194, 14)
        Me.CheckBoxCambiosEdif.TabIndex = 33
        Me.CheckBoxCambiosEdif.Text = "Cambios que afectan a edificación"
        Me.CheckBoxCambiosEdif.Visible = False
        '
        'CheckBoxAdicional
        '
        Me.CheckBoxAdicional.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxAdicional.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxAdicional.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.CheckBoxAdicional.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxAdicional.Location = New System.Drawing.Point(402, 46)
        Me.CheckBoxAdicional.Name = "CheckBoxAdicional"
        Me.CheckBoxAdicional.ResourceKeyForTooltip = Nothing
        Me.CheckBoxAdicional.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxAdicional.Size = New System.Drawing.Size(156, 15)
        Me.CheckBoxAdicional.TabIndex = 35
        Me.CheckBoxAdicional.Text = "Documentación adicional"
        Me.CheckBoxAdicional.Visible = False
        '
        'CheckBoxModificacions
        '
        Me.CheckBoxModificacions.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxModificacions.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxModificacions.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxModificacions.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxModificacions.Location = New System.Drawing.Point(133, 28)
        Me.CheckBoxModificacions.Name = "CheckBoxModificacions"
        Me.CheckBoxModificacions.ResourceKeyForTooltip = Nothing
        Me.CheckBoxModificacions.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxModificacions.Size = New System.Drawing.Size(272, 20)
        Me.CheckBoxModificacions.TabIndex = 32
        Me.CheckBoxModificacions.Text = "Modificaciones sobre documentación visada"
        '
        'CheckBoxNuevoDocumento
        '
        Me.CheckBoxNuevoDocumento.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxNuevoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxNuevoDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.CheckBoxNuevoDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxNuevoDocumento.Location = New System.Drawing.Point(8, 28)
        Me.CheckBoxNuevoDocumento.Name = "CheckBoxNuevoDocumento"
        Me.CheckBoxNuevoDocumento.ResourceKeyForTooltip = Nothing
        Me.CheckBoxNuevoDocumento.Size = New System.Drawing.Size(128, 20)
        Me.CheckBoxNuevoDocumento.TabIndex = 31
        Me.CheckBoxNuevoDocumento.Text = "Nuevo Documento"
        '
        'ToolTipDoc
        '
        Me.ToolTipDoc.AutoPopDelay = 30000
        Me.ToolTipDoc.InitialDelay = 500
        Me.ToolTipDoc.ReshowDelay = 100
        '
        'ComboBoxEntregadoEn
        '
        Me.ComboBoxEntregadoEn.AllowChangeColor = False
        Me.ComboBoxEntregadoEn.AutoComplete = False
        Me.ComboBoxEntregadoEn.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.ComboBoxEntregadoEn.DisplayMember = Nothing
        Me.ComboBoxEntregadoEn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxEntregadoEn.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ComboBoxEntregadoEn.Location = New System.Drawing.Point(738, 38)
        Me.ComboBoxEntregadoEn.Name = "ComboBoxEntregadoEn"
        Me.ComboBoxEntregadoEn.ResourceKeyForTooltip = Nothing
        Me.ComboBoxEntregadoEn.Size = New System.Drawing.Size(52, 24)
        Me.ComboBoxEntregadoEn.TabIndex = 53
        Me.ComboBoxEntregadoEn.TextoPrimerElemento = ""
        Me.ComboBoxEntregadoEn.ValueMember = Nothing
        Me.ComboBoxEntregadoEn.Visible = False
        '
        'labelDelegacionEntrega
        '
        Me.labelDelegacionEntrega.AllowChangeColor = False
        Me.labelDelegacionEntrega.BackColor = System.Drawing.SystemColors.Window
        Me.labelDelegacionEntrega.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelDelegacionEntrega.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelDelegacionEntrega.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelDelegacionEntrega.Location = New System.Drawing.Point(644, 38)
        Me.labelDelegacionEntrega.Multiline = True
        Me.labelDelegacionEntrega.Name = "labelDelegacionEntrega"
        Me.labelDelegacionEntrega.ReadOnly = True
        Me.labelDelegacionEntrega.ResourceKeyForTooltip = Nothing
        Me.labelDelegacionEntrega.Size = New System.Drawing.Size(88, 24)
        Me.labelDelegacionEntrega.TabIndex = 54
        Me.labelDelegacionEntrega.TabStop = False
        Me.labelDelegacionEntrega.Text = "Entregado en:"
        Me.labelDelegacionEntrega.Visible = False
        '
        'GroupBoxNuevoCalculoTiposModificaciones
        '
        Me.GroupBoxNuevoCalculoTiposModificaciones.AllowChangeColor = False
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.comboTipoTramite)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.GroupBoxNuevoCalculoTipoCorreccion)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.CheckBoxNuevoCalculoModificaciones)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.checkBoxNuevoCalculoNuevoDocumento)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Controls.Add(Me.labelTipoTramite)
        Me.GroupBoxNuevoCalculoTiposModificaciones.enabled = True
        Me.GroupBoxNuevoCalculoTiposModificaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxNuevoCalculoTiposModificaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Location = New System.Drawing.Point(7, 61)
        Me.GroupBoxNuevoCalculoTiposModificaciones.Name = "GroupBoxNuevoCalculoTiposModificaciones"
        Me.GroupBoxNuevoCalculoTiposModificaciones.Size = New System.Drawing.Size(789, 58)
        Me.GroupBoxNuevoCalculoTiposModificaciones.TabIndex = 233
        Me.GroupBoxNuevoCalculoTiposModificaciones.TabStop = False
        Me.GroupBoxNuevoCalculoTiposModificaciones.text = "Tipo de modificaciones"
        Me.GroupBoxNuevoCalculoTiposModificaciones.Text = "Tipo de modificaciones"
        Me.GroupBoxNuevoCalculoTiposModificaciones.UseLabelTitle = True
        Me.GroupBoxNuevoCalculoTiposModificaciones.Visible = False
        '
        'GroupBoxNuevoCalculoTipoCorreccion
        '
        Me.GroupBoxNuevoCalculoTipoCorreccion.AllowChangeColor = True
        Me.GroupBoxNuevoCalculoTipoCorreccion.Controls.Add(Me.CheckBoxRequerimientoMunicipal)
        Me.GroupBoxNuevoCalculoTipoCorreccion.Controls.Add(Me.rbtNuevoCalculoModificacionesSustanciales)
        Me.GroupBoxNuevoCalculoTipoCorreccion.Controls.Add(Me.rbtNuevoCalculoModificacionesBasicas)
        Me.GroupBoxNuevoCalculoTipoCorreccion.enabled = True
        Me.GroupBoxNuevoCalculoTipoCorreccion.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxNuevoCalculoTipoCorreccion.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxNuevoCalculoTipoCorreccion.Location = New System.Drawing.Point(217, 13)
        Me.GroupBoxNuevoCalculoTipoCorreccion.Name = "GroupBoxNuevoCalculoTipoCorreccion"
        Me.GroupBoxNuevoCalculoTipoCorreccion.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.GroupBoxNuevoCalculoTipoCorreccion.Size = New System.Drawing.Size(396, 32)
        Me.GroupBoxNuevoCalculoTipoCorreccion.TabIndex = 243
        Me.GroupBoxNuevoCalculoTipoCorreccion.TabStop = False
        Me.GroupBoxNuevoCalculoTipoCorreccion.text = ""
        Me.GroupBoxNuevoCalculoTipoCorreccion.UseLabelTitle = True
        '
        'CheckBoxRequerimientoMunicipal
        '
        Me.CheckBoxRequerimientoMunicipal.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxRequerimientoMunicipal.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxRequerimientoMunicipal.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxRequerimientoMunicipal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxRequerimientoMunicipal.Location = New System.Drawing.Point(248, 12)
        Me.CheckBoxRequerimientoMunicipal.Name = "CheckBoxRequerimientoMunicipal"
        Me.CheckBoxRequerimientoMunicipal.ResourceKeyForTooltip = Nothing
        Me.CheckBoxRequerimientoMunicipal.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxRequerimientoMunicipal.Size = New System.Drawing.Size(145, 16)
        Me.CheckBoxRequerimientoMunicipal.TabIndex = 244
        Me.CheckBoxRequerimientoMunicipal.Text = "Notificación administrativa"
        '
        'rbtNuevoCalculoModificacionesSustanciales
        '
        Me.rbtNuevoCalculoModificacionesSustanciales.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtNuevoCalculoModificacionesSustanciales.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNuevoCalculoModificacionesSustanciales.Location = New System.Drawing.Point(6, 11)
        Me.rbtNuevoCalculoModificacionesSustanciales.Name = "rbtNuevoCalculoModificacionesSustanciales"
        Me.rbtNuevoCalculoModificacionesSustanciales.ResourceKeyForTooltip = Nothing
        Me.rbtNuevoCalculoModificacionesSustanciales.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rbtNuevoCalculoModificacionesSustanciales.Size = New System.Drawing.Size(128, 18)
        Me.rbtNuevoCalculoModificacionesSustanciales.TabIndex = 242
        Me.rbtNuevoCalculoModificacionesSustanciales.Text = "Modificación sustancial"
        Me.rbtNuevoCalculoModificacionesSustanciales.Visible = False
        '
        'rbtNuevoCalculoModificacionesBasicas
        '
        Me.rbtNuevoCalculoModificacionesBasicas.AutoSize = True
        Me.rbtNuevoCalculoModificacionesBasicas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtNuevoCalculoModificacionesBasicas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtNuevoCalculoModificacionesBasicas.Location = New System.Drawing.Point(140, 11)
        Me.rbtNuevoCalculoModificacionesBasicas.Name = "rbtNuevoCalculoModificacionesBasicas"
        Me.rbtNuevoCalculoModificacionesBasicas.ResourceKeyForTooltip = Nothing
        Me.rbtNuevoCalculoModificacionesBasicas.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.rbtNuevoCalculoModificacionesBasicas.Size = New System.Drawing.Size(115, 18)
        Me.rbtNuevoCalculoModificacionesBasicas.TabIndex = 241
        Me.rbtNuevoCalculoModificacionesBasicas.Text = "Corrección básica"
        Me.rbtNuevoCalculoModificacionesBasicas.Visible = False
        '
        'CheckBoxNuevoCalculoModificaciones
        '
        Me.CheckBoxNuevoCalculoModificaciones.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBoxNuevoCalculoModificaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CheckBoxNuevoCalculoModificaciones.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.CheckBoxNuevoCalculoModificaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.CheckBoxNuevoCalculoModificaciones.Location = New System.Drawing.Point(118, 23)
        Me.CheckBoxNuevoCalculoModificaciones.Name = "CheckBoxNuevoCalculoModificaciones"
        Me.CheckBoxNuevoCalculoModificaciones.ResourceKeyForTooltip = Nothing
        Me.CheckBoxNuevoCalculoModificaciones.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CheckBoxNuevoCalculoModificaciones.Size = New System.Drawing.Size(187, 15)
        Me.CheckBoxNuevoCalculoModificaciones.TabIndex = 37
        Me.CheckBoxNuevoCalculoModificaciones.Text = "Modificaciones "
        '
        'checkBoxNuevoCalculoNuevoDocumento
        '
        Me.checkBoxNuevoCalculoNuevoDocumento.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.checkBoxNuevoCalculoNuevoDocumento.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkBoxNuevoCalculoNuevoDocumento.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.checkBoxNuevoCalculoNuevoDocumento.ForeColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.checkBoxNuevoCalculoNuevoDocumento.Location = New System.Drawing.Point(8, 23)
        Me.checkBoxNuevoCalculoNuevoDocumento.Name = "checkBoxNuevoCalculoNuevoDocumento"
        Me.checkBoxNuevoCalculoNuevoDocumento.ResourceKeyForTooltip = Nothing
        Me.checkBoxNuevoCalculoNuevoDocumento.Size = New System.Drawing.Size(128, 15)
        Me.checkBoxNuevoCalculoNuevoDocumento.TabIndex = 36
        Me.checkBoxNuevoCalculoNuevoDocumento.Text = "Nuevo Trabajo"
        '
        'GroupBoxObservaciones
        '
        Me.GroupBoxObservaciones.AllowChangeColor = False
        Me.GroupBoxObservaciones.Controls.Add(Me.labelProcesos)
        Me.GroupBoxObservaciones.enabled = True
        Me.GroupBoxObservaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GroupBoxObservaciones.Location = New System.Drawing.Point(708, 614)
        Me.GroupBoxObservaciones.Name = "GroupBoxObservaciones"
        Me.GroupBoxObservaciones.Size = New System.Drawing.Size(114, 66)
        Me.GroupBoxObservaciones.TabIndex = 234
        Me.GroupBoxObservaciones.TabStop = False
        Me.GroupBoxObservaciones.text = "Observacións:"
        Me.GroupBoxObservaciones.Text = "Observacións:"
        Me.GroupBoxObservaciones.UseLabelTitle = True
        Me.GroupBoxObservaciones.Visible = False
        '
        'WinLabelTituloComplementario
        '
        Me.WinLabelTituloComplementario.AllowChangeColor = False
        Me.WinLabelTituloComplementario.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelTituloComplementario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelTituloComplementario.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelTituloComplementario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.WinLabelTituloComplementario.Location = New System.Drawing.Point(488, 8)
        Me.WinLabelTituloComplementario.Multiline = True
        Me.WinLabelTituloComplementario.Name = "WinLabelTituloComplementario"
        Me.WinLabelTituloComplementario.ReadOnly = True
        Me.WinLabelTituloComplementario.ResourceKeyForTooltip = Nothing
        Me.WinLabelTituloComplementario.Size = New System.Drawing.Size(87, 24)
        Me.WinLabelTituloComplementario.TabIndex = 235
        Me.WinLabelTituloComplementario.TabStop = False
        Me.WinLabelTituloComplementario.Text = "Titulo compl.:"
        '
        'WinLinkLabeInfo
        '
        Me.WinLinkLabeInfo.AutoSize = True
        Me.WinLinkLabeInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabeInfo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabeInfo.IsBlinking = False
        Me.WinLinkLabeInfo.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabeInfo.LinkColor = System.Drawing.Color.FromArgb(CType(CType(77, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(130, Byte), Integer))
        Me.WinLinkLabeInfo.Location = New System.Drawing.Point(612, 326)
        Me.WinLinkLabeInfo.Name = "WinLinkLabeInfo"
        Me.WinLinkLabeInfo.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabeInfo.Size = New System.Drawing.Size(167, 13)
        Me.WinLinkLabeInfo.TabIndex = 236
        Me.WinLinkLabeInfo.TabStop = True
        Me.WinLinkLabeInfo.Text = "Mostrar Agentes del trabajo"
        Me.WinLinkLabeInfo.Visible = False
        '
        'groupgridatributos
        '
        Me.groupgridatributos.AllowChangeColor = False
        Me.groupgridatributos.Controls.Add(Me.gridAtributos)
        Me.groupgridatributos.enabled = True
        Me.groupgridatributos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupgridatributos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupgridatributos.Location = New System.Drawing.Point(587, 175)
        Me.groupgridatributos.Name = "groupgridatributos"
        Me.groupgridatributos.Size = New System.Drawing.Size(133, 100)
        Me.groupgridatributos.TabIndex = 237
        Me.groupgridatributos.TabStop = False
        Me.groupgridatributos.text = ""
        Me.groupgridatributos.UseLabelTitle = True
        '
        'labelorigen
        '
        Me.labelorigen.AllowChangeColor = False
        Me.labelorigen.BackColor = System.Drawing.SystemColors.Window
        Me.labelorigen.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelorigen.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelorigen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.labelorigen.Location = New System.Drawing.Point(738, 36)
        Me.labelorigen.Multiline = True
        Me.labelorigen.Name = "labelorigen"
        Me.labelorigen.ReadOnly = True
        Me.labelorigen.ResourceKeyForTooltip = Nothing
        Me.labelorigen.Size = New System.Drawing.Size(54, 24)
        Me.labelorigen.TabIndex = 238
        Me.labelorigen.TabStop = False
        Me.labelorigen.Text = "- Web"
        Me.labelorigen.Visible = False
        '
        'FormDocumentos
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(806, 356)
        Me.Controls.Add(Me.labelorigen)
        Me.Controls.Add(Me.groupBoxCaracteristicas)
        Me.Controls.Add(Me.groupgridatributos)
        Me.Controls.Add(Me.TextoBoxTituloComplementario)
        Me.Controls.Add(Me.WinLinkLabeInfo)
        Me.Controls.Add(Me.WinLabelTituloComplementario)
        Me.Controls.Add(Me.GroupBoxObservaciones)
        Me.Controls.Add(Me.textBoxExpediente)
        Me.Controls.Add(Me.TextBoxExpedienteCodigoArchivo)
        Me.Controls.Add(Me.labelDelegacionEntrega)
        Me.Controls.Add(Me.ComboBoxEntregadoEn)
        Me.Controls.Add(Me.comboCarpeta)
        Me.Controls.Add(Me.comboTitulo)
        Me.Controls.Add(Me.panelbotones)
        Me.Controls.Add(Me.CheckBoxEnvioAdministracion)
        Me.Controls.Add(Me.GroupboxColegiadosEncargantes)
        Me.Controls.Add(Me.labelCarpeta)
        Me.Controls.Add(Me.labelExpediente)
        Me.Controls.Add(Me.labelTitulo)
        Me.Controls.Add(Me.groupBoxSituacion)
        Me.Controls.Add(Me.progressProcesos)
        Me.Controls.Add(Me.CheckBoxITE)
        Me.Controls.Add(Me.listViewDatosTecnicos)
        Me.Controls.Add(Me.GroupBoxNuevoCalculoTiposModificaciones)
        Me.Controls.Add(Me.GroupBoxTipoDocumento)
        Me.Name = "FormDocumentos"
        Me.Text = "Documento"
        Me.Controls.SetChildIndex(Me.GroupBoxTipoDocumento, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxNuevoCalculoTiposModificaciones, 0)
        Me.Controls.SetChildIndex(Me.listViewDatosTecnicos, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxITE, 0)
        Me.Controls.SetChildIndex(Me.progressProcesos, 0)
        Me.Controls.SetChildIndex(Me.groupBoxSituacion, 0)
        Me.Controls.SetChildIndex(Me.labelTitulo, 0)
        Me.Controls.SetChildIndex(Me.labelExpediente, 0)
        Me.Controls.SetChildIndex(Me.labelCarpeta, 0)
        Me.Controls.SetChildIndex(Me.GroupboxColegiadosEncargantes, 0)
        Me.Controls.SetChildIndex(Me.CheckBoxEnvioAdministracion, 0)
        Me.Controls.SetChildIndex(Me.panelbotones, 0)
        Me.Controls.SetChildIndex(Me.comboTitulo, 0)
        Me.Controls.SetChildIndex(Me.comboCarpeta, 0)
        Me.Controls.SetChildIndex(Me.ComboBoxEntregadoEn, 0)
        Me.Controls.SetChildIndex(Me.labelDelegacionEntrega, 0)
        Me.Controls.SetChildIndex(Me.TextBoxExpedienteCodigoArchivo, 0)
        Me.Controls.SetChildIndex(Me.textBoxExpediente, 0)
        Me.Controls.SetChildIndex(Me.GroupBoxObservaciones, 0)
        Me.Controls.SetChildIndex(Me.WinLabelTituloComplementario, 0)
        Me.Controls.SetChildIndex(Me.WinLinkLabeInfo, 0)
        Me.Controls.SetChildIndex(Me.TextoBoxTituloComplementario, 0)
        Me.Controls.SetChildIndex(Me.groupgridatributos, 0)
        Me.Controls.SetChildIndex(Me.groupBoxCaracteristicas, 0)
        Me.Controls.SetChildIndex(Me.labelorigen, 0)
        Me.groupBoxSituacion.ResumeLayout(False)
        Me.groupBoxSituacion.PerformLayout()
        Me.groupBoxCaracteristicas.ResumeLayout(False)
        Me.groupBoxCaracteristicas.PerformLayout()
        CType(Me.winDataGridEncargantesDocumento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataGridColegiadosDocumento, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureEncargantes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureColegiados, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridAtributos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelbotones.ResumeLayout(False)
        Me.GroupboxColegiadosEncargantes.ResumeLayout(False)
        Me.GroupboxColegiadosEncargantes.PerformLayout()
        CType(Me.pictureOtrosTecnicos, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WinDataGridProfesionales, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxTipoDocumento.ResumeLayout(False)
        Me.GroupBoxSustanciales.ResumeLayout(False)
        Me.GroupBoxNuevoCalculoTiposModificaciones.ResumeLayout(False)
        Me.GroupBoxNuevoCalculoTiposModificaciones.PerformLayout()
        Me.GroupBoxNuevoCalculoTipoCorreccion.ResumeLayout(False)
        Me.GroupBoxNuevoCalculoTipoCorreccion.PerformLayout()
        Me.GroupBoxObservaciones.ResumeLayout(False)
        Me.GroupBoxObservaciones.PerformLayout()
        Me.groupgridatributos.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub


End Class
