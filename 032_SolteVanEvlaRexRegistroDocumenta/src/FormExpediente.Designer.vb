Imports Gui.Forms
Imports SolteVan.EvlaRex

Partial Class FormExpediente
       Inherits WinForm
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
           Me.components = New System.ComponentModel.Container()
           Dim GridBaseStyle1 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle2 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle3 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle4 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridStyleInfo1 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
           Dim GridBaseStyle5 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle6 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle7 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle8 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridStyleInfo2 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
           Dim GridBaseStyle9 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle10 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle11 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridBaseStyle12 As Syncfusion.Windows.Forms.Grid.GridBaseStyle = New Syncfusion.Windows.Forms.Grid.GridBaseStyle()
           Dim GridStyleInfo4 As Syncfusion.Windows.Forms.Grid.GridStyleInfo = New Syncfusion.Windows.Forms.Grid.GridStyleInfo()
           Me.WinLabelCodigo = New Gui.Forms.WinLabel()
           Me.WinTextBoxCodigo = New Gui.Forms.WinTextBox()
           Me.WinLabelTitulo = New Gui.Forms.WinLabel()
           Me.WinTextBoxTitulo = New Gui.Forms.WinTextBox()
           Me.WinGroupBoxEstadoFechas = New Gui.Forms.WinGroupBox()
           Me.WinComboBoxEstado = New Gui.Forms.WinComboBox()
           Me.WinDateTimePickerEntrada = New Gui.Forms.WinDateTimePicker()
           Me.WinLabelFEntrada = New Gui.Forms.WinLabel()
           Me.WinLabelEstado = New Gui.Forms.WinLabel()
           Me.WinDateTimePickerCierre = New Gui.Forms.WinDateTimePicker()
           Me.WinLabelFCierre = New Gui.Forms.WinLabel()
           Me.ComboBoxAlmacen = New Gui.Forms.WinComboBox()
           Me.labelAlmacen = New Gui.Forms.WinLabel()
           Me.WinGroupBoxTipologias = New Gui.Forms.WinGroupBox()
           Me.WinLinkLabeInfoExpurgo = New Gui.Forms.WinLinkLabel()
           Me.WinProgressBarFases = New Gui.Forms.WinProgressBar()
           Me.WinTextBoxObservaciones = New Gui.Forms.WinTextBox()
           Me.WinComboTreeTipoEncargante = New Gui.Forms.WinComboTree()
           Me.WinComboTreeTipologia = New Gui.Forms.WinComboTree()
           Me.WinLabelTipoEncargante = New Gui.Forms.WinLabel()
           Me.WinComboBoxTarifas = New Gui.Forms.WinComboBox()
           Me.WinLabelTarifa = New Gui.Forms.WinLabel()
           Me.WinLabelTipologia = New Gui.Forms.WinLabel()
           Me.WinLabelTipoTrabajo = New Gui.Forms.WinLabel()
           Me.WinComboBoxClaseEncargo = New Gui.Forms.WinComboBox()
           Me.WinLabelClaseEncargo = New Gui.Forms.WinLabel()
           Me.WinLabelObservaciones = New Gui.Forms.WinLabel()
           Me.WinLabelTipoObraAutorizacionMunicipal = New Gui.Forms.WinLabel()
           Me.WinComboBoxTipoTrabajo = New Gui.Forms.WinComboBox()
           Me.WinListViewDirecciones = New Gui.Forms.WinListView()
           Me.ImageListDocumentos = New System.Windows.Forms.ImageList(Me.components)
           Me.WinListViewDocumentos = New Gui.Forms.WinListView()
           Me.WinLabelDomicilios = New Gui.Forms.WinLabel()
           Me.TablesManager1 = New Generic.DataManager.Client.TablesManager(Me.components)
           Me.gridAtributos = New Gui.Forms.WinDataGrid()
           Me.WinTextBoxCodigoEstudio = New Gui.Forms.WinTextBox()
           Me.WinLabelCodigoEstudio = New Gui.Forms.WinLabel()
           Me.pictureColegiados = New Gui.Forms.WinPictureBox()
           Me.pictureEncargantes = New Gui.Forms.WinPictureBox()
           Me.WinToolTipExpediente = New Gui.Forms.WinToolTip()
           Me.pictureDocumentos = New Gui.Forms.WinPictureBox()
           Me.dataGridColegiados = New Gui.Forms.WinDataGrid()
           Me.dataGridEncargantes = New Gui.Forms.WinDataGrid()
           Me.WinTextBoxAntecedente = New Gui.Forms.WinTextBox()
           Me.LabelAntecedente = New Gui.Forms.WinLabel()
           Me.WinPictureExp = New Gui.Forms.WinPictureBox()
           Me.labeldocumentos = New Gui.Forms.WinLabel()
           Me.LabelColegiados = New Gui.Forms.WinLabel()
           Me.LabelEncargantes = New Gui.Forms.WinLabel()
           Me.WinTextBoxCodigoArchivo = New Gui.Forms.WinTextBox()
           Me.labelCodigoArchivo = New Gui.Forms.WinLabel()
           Me.WinGroupboxArchivo = New Gui.Forms.WinGroupBox()
           Me.ImageListDirecciones = New System.Windows.Forms.ImageList(Me.components)
           Me.GroupBoxObservaciones = New Gui.Forms.WinGroupBox()
           Me.groupgridatributos = New Gui.Forms.WinGroupBox()
           Me.WinRoundPanel1 = New PanelRedondo()
           Me.WinButtonAceptar = New Gui.Forms.WinButton()
           Me.winButtonCancelar = New Gui.Forms.WinButton()
           Me.WinGroupBoxEstadoFechas.SuspendLayout()
           Me.WinGroupBoxTipologias.SuspendLayout()
           CType(Me.gridAtributos, System.ComponentModel.ISupportInitialize).BeginInit()
           CType(Me.pictureColegiados, System.ComponentModel.ISupportInitialize).BeginInit()
           CType(Me.pictureEncargantes, System.ComponentModel.ISupportInitialize).BeginInit()
           CType(Me.pictureDocumentos, System.ComponentModel.ISupportInitialize).BeginInit()
           CType(Me.dataGridColegiados, System.ComponentModel.ISupportInitialize).BeginInit()
           CType(Me.dataGridEncargantes, System.ComponentModel.ISupportInitialize).BeginInit()
           CType(Me.WinPictureExp, System.ComponentModel.ISupportInitialize).BeginInit()
           Me.WinGroupboxArchivo.SuspendLayout()
           Me.groupgridatributos.SuspendLayout()
           Me.WinRoundPanel1.SuspendLayout()
           Me.SuspendLayout()
           '
           'WinLabelCodigo
           '
           Me.WinLabelCodigo.AllowChangeColor = False
           Me.WinLabelCodigo.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelCodigo.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelCodigo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelCodigo.Location = New System.Drawing.Point(9, 8)
           Me.WinLabelCodigo.Multiline = True
           Me.WinLabelCodigo.Name = "WinLabelCodigo"
           Me.WinLabelCodigo.ReadOnly = True
           Me.WinLabelCodigo.ResourceKeyForTooltip = Nothing
           Me.WinLabelCodigo.Size = New System.Drawing.Size(37, 22)
           Me.WinLabelCodigo.TabIndex = 0
           Me.WinLabelCodigo.TabStop = False
           Me.WinLabelCodigo.Text = "Cod.:"
           '
           'WinTextBoxCodigo
           '
           Me.WinTextBoxCodigo.AllowChangeColor = False
           Me.WinTextBoxCodigo.CurrentEditionMode = Gui.EditionModes.None
           Me.WinTextBoxCodigo.DecimalNumber = 0R
           Me.WinTextBoxCodigo.Enabled = False
           Me.WinTextBoxCodigo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinTextBoxCodigo.Location = New System.Drawing.Point(45, 8)
           Me.WinTextBoxCodigo.MaxLength = 9
           Me.WinTextBoxCodigo.Name = "WinTextBoxCodigo"
           Me.WinTextBoxCodigo.NumberOfDecimalDigits = 2
           Me.WinTextBoxCodigo.ResourceKeyForTooltip = Nothing
           Me.WinTextBoxCodigo.Size = New System.Drawing.Size(71, 24)
           Me.WinTextBoxCodigo.StoreDecimalNumber = False
           Me.WinTextBoxCodigo.TabIndex = 1
           '
           'WinLabelTitulo
           '
           Me.WinLabelTitulo.AllowChangeColor = False
           Me.WinLabelTitulo.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelTitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelTitulo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelTitulo.Location = New System.Drawing.Point(116, 8)
           Me.WinLabelTitulo.Multiline = True
           Me.WinLabelTitulo.Name = "WinLabelTitulo"
           Me.WinLabelTitulo.ReadOnly = True
           Me.WinLabelTitulo.ResourceKeyForTooltip = Nothing
           Me.WinLabelTitulo.Size = New System.Drawing.Size(45, 22)
           Me.WinLabelTitulo.TabIndex = 2
           Me.WinLabelTitulo.TabStop = False
           Me.WinLabelTitulo.Text = "Titulo:"
           '
           'WinTextBoxTitulo
           '
           Me.WinTextBoxTitulo.AllowChangeColor = False
           Me.WinTextBoxTitulo.CurrentEditionMode = Gui.EditionModes.None
           Me.WinTextBoxTitulo.DecimalNumber = 0R
           Me.WinTextBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinTextBoxTitulo.Location = New System.Drawing.Point(158, 8)
           Me.WinTextBoxTitulo.MaxLength = 250
           Me.WinTextBoxTitulo.Name = "WinTextBoxTitulo"
           Me.WinTextBoxTitulo.NumberOfDecimalDigits = 2
           Me.WinTextBoxTitulo.ResourceKeyForTooltip = Nothing
           Me.WinTextBoxTitulo.Size = New System.Drawing.Size(509, 24)
           Me.WinTextBoxTitulo.StoreDecimalNumber = False
           Me.WinTextBoxTitulo.TabIndex = 3
           '
           'WinGroupBoxEstadoFechas
           '
           Me.WinGroupBoxEstadoFechas.AllowChangeColor = False
           Me.WinGroupBoxEstadoFechas.Controls.Add(Me.WinComboBoxEstado)
           Me.WinGroupBoxEstadoFechas.Controls.Add(Me.WinDateTimePickerEntrada)
           Me.WinGroupBoxEstadoFechas.Controls.Add(Me.WinLabelFEntrada)
           Me.WinGroupBoxEstadoFechas.Controls.Add(Me.WinLabelEstado)
           Me.WinGroupBoxEstadoFechas.enabled = True
           Me.WinGroupBoxEstadoFechas.FlatStyle = System.Windows.Forms.FlatStyle.System
           Me.WinGroupBoxEstadoFechas.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinGroupBoxEstadoFechas.Location = New System.Drawing.Point(400, 35)
           Me.WinGroupBoxEstadoFechas.Name = "WinGroupBoxEstadoFechas"
           Me.WinGroupBoxEstadoFechas.Size = New System.Drawing.Size(393, 52)
           Me.WinGroupBoxEstadoFechas.TabIndex = 14
           Me.WinGroupBoxEstadoFechas.TabStop = False
           Me.WinGroupBoxEstadoFechas.text = "Estado y Fechas"
           Me.WinGroupBoxEstadoFechas.text = "Estado y Fechas"
           Me.WinGroupBoxEstadoFechas.UseLabelTitle = True
           '
           'WinComboBoxEstado
           '
           Me.WinComboBoxEstado.AllowChangeColor = False
           Me.WinComboBoxEstado.AutoComplete = False
           Me.WinComboBoxEstado.CurrentEditionMode = Gui.EditionModes.NotMandatory
           Me.WinComboBoxEstado.DisplayMember = Nothing
           Me.WinComboBoxEstado.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
           Me.WinComboBoxEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinComboBoxEstado.Location = New System.Drawing.Point(55, 20)
           Me.WinComboBoxEstado.Name = "WinComboBoxEstado"
           Me.WinComboBoxEstado.ResourceKeyForTooltip = Nothing
           Me.WinComboBoxEstado.Size = New System.Drawing.Size(169, 24)
           Me.WinComboBoxEstado.TabIndex = 6
           Me.WinComboBoxEstado.TextoPrimerElemento = ""
           Me.WinComboBoxEstado.ValueMember = Nothing
           '
           'WinDateTimePickerEntrada
           '
           Me.WinDateTimePickerEntrada.AllowChangeColor = False
           Me.WinDateTimePickerEntrada.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
           Me.WinDateTimePickerEntrada.CurrentEditionMode = Gui.EditionModes.Mandatory
           Me.WinDateTimePickerEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinDateTimePickerEntrada.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
           Me.WinDateTimePickerEntrada.Location = New System.Drawing.Point(298, 20)
           Me.WinDateTimePickerEntrada.Name = "WinDateTimePickerEntrada"
           Me.WinDateTimePickerEntrada.Size = New System.Drawing.Size(86, 24)
           Me.WinDateTimePickerEntrada.TabIndex = 7
           Me.WinDateTimePickerEntrada.Value = CDate(Now.ToShortDateString)
           '
           'WinLabelFEntrada
           '
           Me.WinLabelFEntrada.AllowChangeColor = False
           Me.WinLabelFEntrada.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelFEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelFEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelFEntrada.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelFEntrada.Location = New System.Drawing.Point(223, 19)
           Me.WinLabelFEntrada.Multiline = True
           Me.WinLabelFEntrada.Name = "WinLabelFEntrada"
           Me.WinLabelFEntrada.ReadOnly = True
           Me.WinLabelFEntrada.ResourceKeyForTooltip = Nothing
           Me.WinLabelFEntrada.Size = New System.Drawing.Size(75, 24)
           Me.WinLabelFEntrada.TabIndex = 6
           Me.WinLabelFEntrada.TabStop = False
           Me.WinLabelFEntrada.Text = "F. Entrada:"
           Me.WinLabelFEntrada.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
           '
           'WinLabelEstado
           '
           Me.WinLabelEstado.AllowChangeColor = False
           Me.WinLabelEstado.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelEstado.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelEstado.Location = New System.Drawing.Point(5, 20)
           Me.WinLabelEstado.Multiline = True
           Me.WinLabelEstado.Name = "WinLabelEstado"
           Me.WinLabelEstado.ReadOnly = True
           Me.WinLabelEstado.ResourceKeyForTooltip = Nothing
           Me.WinLabelEstado.Size = New System.Drawing.Size(50, 24)
           Me.WinLabelEstado.TabIndex = 1
           Me.WinLabelEstado.TabStop = False
           Me.WinLabelEstado.Text = "Estado:"
           '
           'WinDateTimePickerCierre
           '
           Me.WinDateTimePickerCierre.AllowChangeColor = False
           Me.WinDateTimePickerCierre.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
           Me.WinDateTimePickerCierre.Checked = False
           Me.WinDateTimePickerCierre.CurrentEditionMode = Gui.EditionModes.NotMandatory
           Me.WinDateTimePickerCierre.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinDateTimePickerCierre.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
           Me.WinDateTimePickerCierre.Location = New System.Drawing.Point(350, 235)
           Me.WinDateTimePickerCierre.Name = "WinDateTimePickerCierre"
           Me.WinDateTimePickerCierre.ShowCheckBox = True
           Me.WinDateTimePickerCierre.Size = New System.Drawing.Size(40, 24)
           Me.WinDateTimePickerCierre.TabIndex = 9
           Me.WinDateTimePickerCierre.Visible = False
           '
           'WinLabelFCierre
           '
           Me.WinLabelFCierre.AllowChangeColor = False
           Me.WinLabelFCierre.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelFCierre.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelFCierre.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelFCierre.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelFCierre.Location = New System.Drawing.Point(285, 235)
           Me.WinLabelFCierre.Multiline = True
           Me.WinLabelFCierre.Name = "WinLabelFCierre"
           Me.WinLabelFCierre.ReadOnly = True
           Me.WinLabelFCierre.ResourceKeyForTooltip = Nothing
           Me.WinLabelFCierre.Size = New System.Drawing.Size(64, 24)
           Me.WinLabelFCierre.TabIndex = 8
           Me.WinLabelFCierre.TabStop = False
           Me.WinLabelFCierre.Text = "F. Cierre:"
           Me.WinLabelFCierre.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
           Me.WinLabelFCierre.Visible = False
           '
           'ComboBoxAlmacen
           '
           Me.ComboBoxAlmacen.AllowChangeColor = False
           Me.ComboBoxAlmacen.AutoComplete = False
           Me.ComboBoxAlmacen.CurrentEditionMode = Gui.EditionModes.None
           Me.ComboBoxAlmacen.DisplayMember = Nothing
           Me.ComboBoxAlmacen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
           Me.ComboBoxAlmacen.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.ComboBoxAlmacen.Location = New System.Drawing.Point(178, 20)
           Me.ComboBoxAlmacen.Name = "ComboBoxAlmacen"
           Me.ComboBoxAlmacen.ResourceKeyForTooltip = Nothing
           Me.ComboBoxAlmacen.Size = New System.Drawing.Size(41, 24)
           Me.ComboBoxAlmacen.TabIndex = 9
           Me.ComboBoxAlmacen.TextoPrimerElemento = ""
           Me.ComboBoxAlmacen.ValueMember = Nothing
           Me.ComboBoxAlmacen.Visible = False
           '
           'labelAlmacen
           '
           Me.labelAlmacen.AllowChangeColor = False
           Me.labelAlmacen.BackColor = System.Drawing.SystemColors.Window
           Me.labelAlmacen.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.labelAlmacen.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.labelAlmacen.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.labelAlmacen.Location = New System.Drawing.Point(110, 20)
           Me.labelAlmacen.Multiline = True
           Me.labelAlmacen.Name = "labelAlmacen"
           Me.labelAlmacen.ReadOnly = True
           Me.labelAlmacen.ResourceKeyForTooltip = Nothing
           Me.labelAlmacen.Size = New System.Drawing.Size(70, 24)
           Me.labelAlmacen.TabIndex = 46
           Me.labelAlmacen.TabStop = False
           Me.labelAlmacen.Text = "doc. fisica:"
           '
           'WinGroupBoxTipologias
           '
           Me.WinGroupBoxTipologias.AllowChangeColor = False
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLinkLabeInfoExpurgo)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinProgressBarFases)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinTextBoxObservaciones)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinComboTreeTipoEncargante)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinComboTreeTipologia)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLabelTipoEncargante)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinComboBoxTarifas)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLabelTarifa)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLabelTipologia)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLabelTipoTrabajo)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinComboBoxClaseEncargo)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLabelClaseEncargo)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLabelObservaciones)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinLabelTipoObraAutorizacionMunicipal)
           Me.WinGroupBoxTipologias.Controls.Add(Me.WinComboBoxTipoTrabajo)
           Me.WinGroupBoxTipologias.enabled = True
           Me.WinGroupBoxTipologias.FlatStyle = System.Windows.Forms.FlatStyle.System
           Me.WinGroupBoxTipologias.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinGroupBoxTipologias.Location = New System.Drawing.Point(8, 87)
           Me.WinGroupBoxTipologias.Name = "WinGroupBoxTipologias"
           Me.WinGroupBoxTipologias.Size = New System.Drawing.Size(622, 156)
           Me.WinGroupBoxTipologias.TabIndex = 15
           Me.WinGroupBoxTipologias.TabStop = False
           Me.WinGroupBoxTipologias.text = "Tipologías"
           Me.WinGroupBoxTipologias.text = "Tipologías"
           Me.WinGroupBoxTipologias.UseLabelTitle = True
           '
           'WinLinkLabeInfoExpurgo
           '
           Me.WinLinkLabeInfoExpurgo.AutoSize = True
           Me.WinLinkLabeInfoExpurgo.Cursor = System.Windows.Forms.Cursors.Hand
           Me.WinLinkLabeInfoExpurgo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.WinLinkLabeInfoExpurgo.IsBlinking = False
           Me.WinLinkLabeInfoExpurgo.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
           Me.WinLinkLabeInfoExpurgo.LinkColor = System.Drawing.Color.Gray
           Me.WinLinkLabeInfoExpurgo.Location = New System.Drawing.Point(10, 129)
           Me.WinLinkLabeInfoExpurgo.Name = "WinLinkLabeInfoExpurgo"
           Me.WinLinkLabeInfoExpurgo.ResourceKeyForTooltip = Nothing
           Me.WinLinkLabeInfoExpurgo.Size = New System.Drawing.Size(82, 14)
           Me.WinLinkLabeInfoExpurgo.TabIndex = 44
           Me.WinLinkLabeInfoExpurgo.TabStop = True
           Me.WinLinkLabeInfoExpurgo.Text = "Info. Expurgo"
           Me.WinLinkLabeInfoExpurgo.Visible = False
           '
           'WinProgressBarFases
           '
           Me.WinProgressBarFases.AllowChangeColor = False
           Me.WinProgressBarFases.BackColor = System.Drawing.Color.Transparent
           Me.WinProgressBarFases.BorderColor = System.Drawing.Color.FromArgb(CType(CType(121, Byte), Integer), CType(CType(147, Byte), Integer), CType(CType(169, Byte), Integer))
           Me.WinProgressBarFases.CurrentStep = 0
           Me.WinProgressBarFases.FirstStepColor = System.Drawing.Color.FromArgb(CType(CType(226, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(242, Byte), Integer))
           Me.WinProgressBarFases.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinProgressBarFases.LastStepColor = System.Drawing.Color.FromArgb(CType(CType(46, Byte), Integer), CType(CType(94, Byte), Integer), CType(CType(124, Byte), Integer))
           Me.WinProgressBarFases.Location = New System.Drawing.Point(562, 41)
           Me.WinProgressBarFases.Name = "WinProgressBarFases"
           Me.WinProgressBarFases.Orientation = Gui.Forms.WinProgressBar.ProgressOrientation.Vertical
           Me.WinProgressBarFases.Size = New System.Drawing.Size(50, 110)
           Me.WinProgressBarFases.TabIndex = 32
           Me.WinProgressBarFases.TotalNumberOfSteps = 5
           Me.WinProgressBarFases.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
           '
           'WinTextBoxObservaciones
           '
           Me.WinTextBoxObservaciones.AllowChangeColor = False
           Me.WinTextBoxObservaciones.CurrentEditionMode = Gui.EditionModes.NotMandatory
           Me.WinTextBoxObservaciones.DecimalNumber = 0R
           Me.WinTextBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinTextBoxObservaciones.Location = New System.Drawing.Point(115, 109)
           Me.WinTextBoxObservaciones.Multiline = True
           Me.WinTextBoxObservaciones.Name = "WinTextBoxObservaciones"
           Me.WinTextBoxObservaciones.NumberOfDecimalDigits = 2
           Me.WinTextBoxObservaciones.ResourceKeyForTooltip = Nothing
           Me.WinTextBoxObservaciones.Size = New System.Drawing.Size(501, 40)
           Me.WinTextBoxObservaciones.StoreDecimalNumber = False
           Me.WinTextBoxObservaciones.TabIndex = 21
           '
           'WinComboTreeTipoEncargante
           '
           Me.WinComboTreeTipoEncargante.AllowChangeColor = False
           Me.WinComboTreeTipoEncargante.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
           Me.WinComboTreeTipoEncargante.AutoComplete = False
           Me.WinComboTreeTipoEncargante.CollapseItemsOnDropDown = False
           Me.WinComboTreeTipoEncargante.CurrentEditionMode = Gui.EditionModes.None
           Me.WinComboTreeTipoEncargante.DisplayMember = Nothing
           Me.WinComboTreeTipoEncargante.DropDownHeight = 170
           Me.WinComboTreeTipoEncargante.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
           Me.WinComboTreeTipoEncargante.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinComboTreeTipoEncargante.Location = New System.Drawing.Point(115, 76)
           Me.WinComboTreeTipoEncargante.Name = "WinComboTreeTipoEncargante"
           Me.WinComboTreeTipoEncargante.ResourceKeyForTooltip = Nothing
           Me.WinComboTreeTipoEncargante.Size = New System.Drawing.Size(501, 24)
           Me.WinComboTreeTipoEncargante.TabIndex = 19
           Me.WinComboTreeTipoEncargante.TextoPrimerElemento = ""
           Me.WinComboTreeTipoEncargante.ValueMember = Nothing
           '
           'WinComboTreeTipologia
           '
           Me.WinComboTreeTipologia.AllowChangeColor = False
           Me.WinComboTreeTipologia.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
           Me.WinComboTreeTipologia.AutoComplete = False
           Me.WinComboTreeTipologia.CollapseItemsOnDropDown = True
           Me.WinComboTreeTipologia.CurrentEditionMode = Gui.EditionModes.None
           Me.WinComboTreeTipologia.DisplayMember = Nothing
           Me.WinComboTreeTipologia.DropDownHeight = 310
           Me.WinComboTreeTipologia.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
           Me.WinComboTreeTipologia.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinComboTreeTipologia.Location = New System.Drawing.Point(115, 48)
           Me.WinComboTreeTipologia.Name = "WinComboTreeTipologia"
           Me.WinComboTreeTipologia.ResourceKeyForTooltip = Nothing
           Me.WinComboTreeTipologia.Size = New System.Drawing.Size(501, 24)
           Me.WinComboTreeTipologia.TabIndex = 17
           Me.WinComboTreeTipologia.TextoPrimerElemento = ""
           Me.WinComboTreeTipologia.ValueMember = Nothing
           '
           'WinLabelTipoEncargante
           '
           Me.WinLabelTipoEncargante.AllowChangeColor = False
           Me.WinLabelTipoEncargante.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelTipoEncargante.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelTipoEncargante.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelTipoEncargante.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelTipoEncargante.Location = New System.Drawing.Point(5, 76)
           Me.WinLabelTipoEncargante.Multiline = True
           Me.WinLabelTipoEncargante.Name = "WinLabelTipoEncargante"
           Me.WinLabelTipoEncargante.ReadOnly = True
           Me.WinLabelTipoEncargante.ResourceKeyForTooltip = Nothing
           Me.WinLabelTipoEncargante.Size = New System.Drawing.Size(105, 24)
           Me.WinLabelTipoEncargante.TabIndex = 18
           Me.WinLabelTipoEncargante.TabStop = False
           Me.WinLabelTipoEncargante.Text = "Tipo Encargante:"
           '
           'WinComboBoxTarifas
           '
           Me.WinComboBoxTarifas.AllowChangeColor = False
           Me.WinComboBoxTarifas.AutoComplete = False
           Me.WinComboBoxTarifas.CurrentEditionMode = Gui.EditionModes.None
           Me.WinComboBoxTarifas.DisplayMember = Nothing
           Me.WinComboBoxTarifas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
           Me.WinComboBoxTarifas.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinComboBoxTarifas.Location = New System.Drawing.Point(466, 18)
           Me.WinComboBoxTarifas.Name = "WinComboBoxTarifas"
           Me.WinComboBoxTarifas.ResourceKeyForTooltip = Nothing
           Me.WinComboBoxTarifas.Size = New System.Drawing.Size(35, 24)
           Me.WinComboBoxTarifas.TabIndex = 15
           Me.WinComboBoxTarifas.TextoPrimerElemento = ""
           Me.WinComboBoxTarifas.ValueMember = Nothing
           Me.WinComboBoxTarifas.Visible = False
           '
           'WinLabelTarifa
           '
           Me.WinLabelTarifa.AllowChangeColor = False
           Me.WinLabelTarifa.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelTarifa.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelTarifa.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelTarifa.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelTarifa.Location = New System.Drawing.Point(438, 21)
           Me.WinLabelTarifa.Multiline = True
           Me.WinLabelTarifa.Name = "WinLabelTarifa"
           Me.WinLabelTarifa.ReadOnly = True
           Me.WinLabelTarifa.ResourceKeyForTooltip = Nothing
           Me.WinLabelTarifa.Size = New System.Drawing.Size(30, 24)
           Me.WinLabelTarifa.TabIndex = 14
           Me.WinLabelTarifa.TabStop = False
           Me.WinLabelTarifa.Text = "Tarifa"
           Me.WinLabelTarifa.Visible = False
           '
           'WinLabelTipologia
           '
           Me.WinLabelTipologia.AllowChangeColor = False
           Me.WinLabelTipologia.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelTipologia.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelTipologia.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelTipologia.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelTipologia.Location = New System.Drawing.Point(4, 46)
           Me.WinLabelTipologia.Multiline = True
           Me.WinLabelTipologia.Name = "WinLabelTipologia"
           Me.WinLabelTipologia.ReadOnly = True
           Me.WinLabelTipologia.ResourceKeyForTooltip = Nothing
           Me.WinLabelTipologia.Size = New System.Drawing.Size(105, 24)
           Me.WinLabelTipologia.TabIndex = 16
           Me.WinLabelTipologia.TabStop = False
           Me.WinLabelTipologia.Text = "Tipología:"
           '
           'WinLabelTipoTrabajo
           '
           Me.WinLabelTipoTrabajo.AllowChangeColor = False
           Me.WinLabelTipoTrabajo.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelTipoTrabajo.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelTipoTrabajo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelTipoTrabajo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelTipoTrabajo.Location = New System.Drawing.Point(5, 20)
           Me.WinLabelTipoTrabajo.Multiline = True
           Me.WinLabelTipoTrabajo.Name = "WinLabelTipoTrabajo"
           Me.WinLabelTipoTrabajo.ReadOnly = True
           Me.WinLabelTipoTrabajo.ResourceKeyForTooltip = Nothing
           Me.WinLabelTipoTrabajo.Size = New System.Drawing.Size(110, 24)
           Me.WinLabelTipoTrabajo.TabIndex = 12
           Me.WinLabelTipoTrabajo.TabStop = False
           Me.WinLabelTipoTrabajo.Text = "Tipo Encomenda:"
           '
           'WinComboBoxClaseEncargo
           '
           Me.WinComboBoxClaseEncargo.AllowChangeColor = False
           Me.WinComboBoxClaseEncargo.AutoComplete = False
           Me.WinComboBoxClaseEncargo.CurrentEditionMode = Gui.EditionModes.None
           Me.WinComboBoxClaseEncargo.DisplayMember = Nothing
           Me.WinComboBoxClaseEncargo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
           Me.WinComboBoxClaseEncargo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinComboBoxClaseEncargo.Location = New System.Drawing.Point(521, 20)
           Me.WinComboBoxClaseEncargo.Name = "WinComboBoxClaseEncargo"
           Me.WinComboBoxClaseEncargo.ResourceKeyForTooltip = Nothing
           Me.WinComboBoxClaseEncargo.Size = New System.Drawing.Size(34, 24)
           Me.WinComboBoxClaseEncargo.TabIndex = 11
           Me.WinComboBoxClaseEncargo.TextoPrimerElemento = ""
           Me.WinComboBoxClaseEncargo.ValueMember = Nothing
           '
           'WinLabelClaseEncargo
           '
           Me.WinLabelClaseEncargo.AllowChangeColor = False
           Me.WinLabelClaseEncargo.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelClaseEncargo.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelClaseEncargo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelClaseEncargo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelClaseEncargo.Location = New System.Drawing.Point(496, 20)
           Me.WinLabelClaseEncargo.Multiline = True
           Me.WinLabelClaseEncargo.Name = "WinLabelClaseEncargo"
           Me.WinLabelClaseEncargo.ReadOnly = True
           Me.WinLabelClaseEncargo.ResourceKeyForTooltip = Nothing
           Me.WinLabelClaseEncargo.Size = New System.Drawing.Size(30, 24)
           Me.WinLabelClaseEncargo.TabIndex = 10
           Me.WinLabelClaseEncargo.TabStop = False
           Me.WinLabelClaseEncargo.Text = "Clase Encargo:"
           '
           'WinLabelObservaciones
           '
           Me.WinLabelObservaciones.AllowChangeColor = False
           Me.WinLabelObservaciones.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelObservaciones.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelObservaciones.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelObservaciones.Location = New System.Drawing.Point(6, 106)
           Me.WinLabelObservaciones.Multiline = True
           Me.WinLabelObservaciones.Name = "WinLabelObservaciones"
           Me.WinLabelObservaciones.ReadOnly = True
           Me.WinLabelObservaciones.ResourceKeyForTooltip = Nothing
           Me.WinLabelObservaciones.Size = New System.Drawing.Size(104, 24)
           Me.WinLabelObservaciones.TabIndex = 20
           Me.WinLabelObservaciones.TabStop = False
           Me.WinLabelObservaciones.Text = "Observaciones:"
           '
           'WinLabelTipoObraAutorizacionMunicipal
           '
           Me.WinLabelTipoObraAutorizacionMunicipal.AllowChangeColor = False
           Me.WinLabelTipoObraAutorizacionMunicipal.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelTipoObraAutorizacionMunicipal.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelTipoObraAutorizacionMunicipal.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.WinLabelTipoObraAutorizacionMunicipal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelTipoObraAutorizacionMunicipal.Location = New System.Drawing.Point(115, 21)
           Me.WinLabelTipoObraAutorizacionMunicipal.Multiline = True
           Me.WinLabelTipoObraAutorizacionMunicipal.Name = "WinLabelTipoObraAutorizacionMunicipal"
           Me.WinLabelTipoObraAutorizacionMunicipal.ReadOnly = True
           Me.WinLabelTipoObraAutorizacionMunicipal.ResourceKeyForTooltip = Nothing
           Me.WinLabelTipoObraAutorizacionMunicipal.Size = New System.Drawing.Size(501, 20)
           Me.WinLabelTipoObraAutorizacionMunicipal.TabIndex = 20
           Me.WinLabelTipoObraAutorizacionMunicipal.TabStop = False
           Me.WinLabelTipoObraAutorizacionMunicipal.Text = "Tipo Trabajo:"
           Me.WinLabelTipoObraAutorizacionMunicipal.Visible = False
           '
           'WinComboBoxTipoTrabajo
           '
           Me.WinComboBoxTipoTrabajo.AllowChangeColor = False
           Me.WinComboBoxTipoTrabajo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
           Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
           Me.WinComboBoxTipoTrabajo.AutoComplete = False
           Me.WinComboBoxTipoTrabajo.CurrentEditionMode = Gui.EditionModes.None
           Me.WinComboBoxTipoTrabajo.DisplayMember = Nothing
           Me.WinComboBoxTipoTrabajo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
           Me.WinComboBoxTipoTrabajo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinComboBoxTipoTrabajo.Location = New System.Drawing.Point(115, 20)
           Me.WinComboBoxTipoTrabajo.Name = "WinComboBoxTipoTrabajo"
           Me.WinComboBoxTipoTrabajo.ResourceKeyForTooltip = Nothing
           Me.WinComboBoxTipoTrabajo.Size = New System.Drawing.Size(441, 24)
           Me.WinComboBoxTipoTrabajo.TabIndex = 13
           Me.WinComboBoxTipoTrabajo.TextoPrimerElemento = ""
           Me.WinComboBoxTipoTrabajo.ValueMember = Nothing
           '
           'WinListViewDirecciones
           '
           Me.WinListViewDirecciones.AllowColumnReorder = True
           Me.WinListViewDirecciones.AutoArrange = False
           Me.WinListViewDirecciones.BackColor = System.Drawing.Color.White
           Me.WinListViewDirecciones.Cursor = System.Windows.Forms.Cursors.Default
           Me.WinListViewDirecciones.Font = New System.Drawing.Font("Tahoma", 8.0!)
           Me.WinListViewDirecciones.FullRowSelect = True
           Me.WinListViewDirecciones.Location = New System.Drawing.Point(10, 262)
           Me.WinListViewDirecciones.Name = "WinListViewDirecciones"
           Me.WinListViewDirecciones.ResourceKeyForToolTip = Nothing
           Me.WinListViewDirecciones.ShowHandCursor = False
           Me.WinListViewDirecciones.Size = New System.Drawing.Size(780, 62)
           Me.WinListViewDirecciones.TabIndex = 28
           Me.WinListViewDirecciones.UseCompatibleStateImageBehavior = False
           Me.WinListViewDirecciones.View = System.Windows.Forms.View.Details
           '
           'ImageListDocumentos
           '
           Me.ImageListDocumentos.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
           Me.ImageListDocumentos.ImageSize = New System.Drawing.Size(16, 16)
           Me.ImageListDocumentos.TransparentColor = System.Drawing.Color.Transparent
           '
           'WinListViewDocumentos
           '
           Me.WinListViewDocumentos.AllowColumnReorder = True
           Me.WinListViewDocumentos.AutoArrange = False
           Me.WinListViewDocumentos.BackColor = System.Drawing.Color.White
           Me.WinListViewDocumentos.Cursor = System.Windows.Forms.Cursors.Default
           Me.WinListViewDocumentos.Font = New System.Drawing.Font("Tahoma", 8.0!)
           Me.WinListViewDocumentos.FullRowSelect = True
           Me.WinListViewDocumentos.Location = New System.Drawing.Point(10, 452)
           Me.WinListViewDocumentos.Name = "WinListViewDocumentos"
           Me.WinListViewDocumentos.ResourceKeyForToolTip = Nothing
           Me.WinListViewDocumentos.ShowHandCursor = False
           Me.WinListViewDocumentos.Size = New System.Drawing.Size(780, 163)
           Me.WinListViewDocumentos.TabIndex = 27
           Me.WinListViewDocumentos.UseCompatibleStateImageBehavior = False
           Me.WinListViewDocumentos.View = System.Windows.Forms.View.Details
           '
           'WinLabelDomicilios
           '
           Me.WinLabelDomicilios.AllowChangeColor = False
           Me.WinLabelDomicilios.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelDomicilios.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelDomicilios.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.WinLabelDomicilios.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelDomicilios.Location = New System.Drawing.Point(16, 246)
           Me.WinLabelDomicilios.Multiline = True
           Me.WinLabelDomicilios.Name = "WinLabelDomicilios"
           Me.WinLabelDomicilios.ReadOnly = True
           Me.WinLabelDomicilios.ResourceKeyForTooltip = Nothing
           Me.WinLabelDomicilios.Size = New System.Drawing.Size(110, 17)
           Me.WinLabelDomicilios.TabIndex = 31
           Me.WinLabelDomicilios.TabStop = False
           Me.WinLabelDomicilios.Text = "Domicilios"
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
           'gridAtributos
           '
           Me.gridAtributos.AllowDragSelectedCols = True
           Me.gridAtributos.AllowResizeToFit = False
           Me.gridAtributos.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
           Me.gridAtributos.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
           GridBaseStyle1.Name = "Column Header"
           GridBaseStyle1.StyleInfo.BaseStyle = "Header"
           GridBaseStyle1.StyleInfo.CellType = "ColumnHeaderCell"
           GridBaseStyle1.StyleInfo.Enabled = False
           GridBaseStyle1.StyleInfo.Font.Bold = False
           GridBaseStyle1.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
           GridBaseStyle2.Name = "Header"
           GridBaseStyle2.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle2.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle2.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle2.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle2.StyleInfo.CellType = "Header"
           GridBaseStyle2.StyleInfo.Font.Bold = True
           GridBaseStyle2.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
           GridBaseStyle2.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
           GridBaseStyle3.Name = "Standard"
           GridBaseStyle3.StyleInfo.CheckBoxOptions.CheckedValue = "True"
           GridBaseStyle3.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
           GridBaseStyle3.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
           GridBaseStyle4.Name = "Row Header"
           GridBaseStyle4.StyleInfo.BaseStyle = "Header"
           GridBaseStyle4.StyleInfo.CellType = "RowHeaderCell"
           GridBaseStyle4.StyleInfo.Enabled = True
           GridBaseStyle4.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
           Me.gridAtributos.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle1, GridBaseStyle2, GridBaseStyle3, GridBaseStyle4})
           Me.gridAtributos.EnableIntelliMouse = True
           Me.gridAtributos.ExtendedTextColumns = Nothing
           Me.gridAtributos.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.gridAtributos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.gridAtributos.HorizontalThumbTrack = True
           Me.gridAtributos.Location = New System.Drawing.Point(3, 11)
           Me.gridAtributos.Name = "gridAtributos"
           Me.gridAtributos.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
           Me.gridAtributos.ResourceKeyForTooltip = Nothing
           Me.gridAtributos.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
           Me.gridAtributos.ShowHandCursor = False
           Me.gridAtributos.ShowPopUpForText = False
           Me.gridAtributos.Size = New System.Drawing.Size(152, 90)
           Me.gridAtributos.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
           Me.gridAtributos.TabIndex = 22
           GridStyleInfo1.CheckBoxOptions.CheckedValue = "1"
           GridStyleInfo1.CheckBoxOptions.UncheckedValue = "0"
           GridStyleInfo1.Font.Bold = False
           GridStyleInfo1.Font.Facename = "Tahoma"
           GridStyleInfo1.Font.Italic = False
           GridStyleInfo1.Font.Size = 10.0!
           GridStyleInfo1.Font.Strikeout = False
           GridStyleInfo1.Font.Underline = False
           Me.gridAtributos.TableStyle = GridStyleInfo1
           Me.gridAtributos.TabStop = False
           Me.gridAtributos.Text = "WinDataGrid1"
           Me.gridAtributos.ThemesEnabled = True
           Me.gridAtributos.VerticalThumbTrack = True
           '
           'WinTextBoxCodigoEstudio
           '
           Me.WinTextBoxCodigoEstudio.AllowChangeColor = False
           Me.WinTextBoxCodigoEstudio.CurrentEditionMode = Gui.EditionModes.NotMandatory
           Me.WinTextBoxCodigoEstudio.DecimalNumber = 0R
           Me.WinTextBoxCodigoEstudio.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinTextBoxCodigoEstudio.Location = New System.Drawing.Point(725, 10)
           Me.WinTextBoxCodigoEstudio.MaxLength = 15
           Me.WinTextBoxCodigoEstudio.Name = "WinTextBoxCodigoEstudio"
           Me.WinTextBoxCodigoEstudio.NumberOfDecimalDigits = 2
           Me.WinTextBoxCodigoEstudio.ResourceKeyForTooltip = Nothing
           Me.WinTextBoxCodigoEstudio.Size = New System.Drawing.Size(64, 24)
           Me.WinTextBoxCodigoEstudio.StoreDecimalNumber = False
           Me.WinTextBoxCodigoEstudio.TabIndex = 4
           '
           'WinLabelCodigoEstudio
           '
           Me.WinLabelCodigoEstudio.AllowChangeColor = False
           Me.WinLabelCodigoEstudio.BackColor = System.Drawing.SystemColors.Window
           Me.WinLabelCodigoEstudio.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.WinLabelCodigoEstudio.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinLabelCodigoEstudio.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.WinLabelCodigoEstudio.Location = New System.Drawing.Point(669, 10)
           Me.WinLabelCodigoEstudio.Multiline = True
           Me.WinLabelCodigoEstudio.Name = "WinLabelCodigoEstudio"
           Me.WinLabelCodigoEstudio.ReadOnly = True
           Me.WinLabelCodigoEstudio.ResourceKeyForTooltip = Nothing
           Me.WinLabelCodigoEstudio.Size = New System.Drawing.Size(58, 22)
           Me.WinLabelCodigoEstudio.TabIndex = 34
           Me.WinLabelCodigoEstudio.TabStop = False
           Me.WinLabelCodigoEstudio.Text = "Cod.Est.:"
           Me.WinLabelCodigoEstudio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
           '
           'pictureColegiados
           '
           Me.pictureColegiados.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.pictureColegiados.Location = New System.Drawing.Point(10, 325)
           Me.pictureColegiados.Name = "pictureColegiados"
           Me.pictureColegiados.ResourceKeyForTooltip = Nothing
           Me.pictureColegiados.Size = New System.Drawing.Size(21, 20)
           Me.pictureColegiados.TabIndex = 38
           Me.pictureColegiados.TabStop = False
           '
           'pictureEncargantes
           '
           Me.pictureEncargantes.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.pictureEncargantes.Location = New System.Drawing.Point(440, 326)
           Me.pictureEncargantes.Name = "pictureEncargantes"
           Me.pictureEncargantes.ResourceKeyForTooltip = Nothing
           Me.pictureEncargantes.Size = New System.Drawing.Size(24, 24)
           Me.pictureEncargantes.TabIndex = 39
           Me.pictureEncargantes.TabStop = False
           '
           'WinToolTipExpediente
           '
           Me.WinToolTipExpediente.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
           Me.WinToolTipExpediente.Font = New System.Drawing.Font("Tahoma", 8.0!)
           Me.WinToolTipExpediente.Location = New System.Drawing.Point(600, 615)
           Me.WinToolTipExpediente.Name = "WinToolTipExpediente"
           Me.WinToolTipExpediente.Size = New System.Drawing.Size(75, 23)
           Me.WinToolTipExpediente.TabIndex = 33
           Me.WinToolTipExpediente.Visible = False
           '
           'pictureDocumentos
           '
           Me.pictureDocumentos.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.pictureDocumentos.Location = New System.Drawing.Point(115, 435)
           Me.pictureDocumentos.Name = "pictureDocumentos"
           Me.pictureDocumentos.ResourceKeyForTooltip = Nothing
           Me.pictureDocumentos.Size = New System.Drawing.Size(15, 18)
           Me.pictureDocumentos.TabIndex = 40
           Me.pictureDocumentos.TabStop = False
           Me.pictureDocumentos.Visible = False
           '
           'dataGridColegiados
           '
           Me.dataGridColegiados.AllowDragSelectedCols = True
           Me.dataGridColegiados.AllowResizeToFit = False
           Me.dataGridColegiados.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
           Me.dataGridColegiados.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
           GridBaseStyle5.Name = "Column Header"
           GridBaseStyle5.StyleInfo.BaseStyle = "Header"
           GridBaseStyle5.StyleInfo.CellType = "ColumnHeaderCell"
           GridBaseStyle5.StyleInfo.Enabled = False
           GridBaseStyle5.StyleInfo.Font.Bold = False
           GridBaseStyle5.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
           GridBaseStyle6.Name = "Header"
           GridBaseStyle6.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle6.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle6.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle6.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle6.StyleInfo.CellType = "Header"
           GridBaseStyle6.StyleInfo.Font.Bold = True
           GridBaseStyle6.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
           GridBaseStyle6.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
           GridBaseStyle7.Name = "Standard"
           GridBaseStyle7.StyleInfo.CheckBoxOptions.CheckedValue = "True"
           GridBaseStyle7.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
           GridBaseStyle7.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
           GridBaseStyle8.Name = "Row Header"
           GridBaseStyle8.StyleInfo.BaseStyle = "Header"
           GridBaseStyle8.StyleInfo.CellType = "RowHeaderCell"
           GridBaseStyle8.StyleInfo.Enabled = True
           GridBaseStyle8.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
           Me.dataGridColegiados.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle5, GridBaseStyle6, GridBaseStyle7, GridBaseStyle8})
           Me.dataGridColegiados.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
           Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.OleDataSource) _
           Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
           Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ExcelLikeSelection), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
           Me.dataGridColegiados.ExtendedTextColumns = Nothing
           Me.dataGridColegiados.Font = New System.Drawing.Font("Tahoma", 8.0!)
           Me.dataGridColegiados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.dataGridColegiados.ListBoxSelectionMode = System.Windows.Forms.SelectionMode.One
           Me.dataGridColegiados.Location = New System.Drawing.Point(10, 344)
           Me.dataGridColegiados.Name = "dataGridColegiados"
           Me.dataGridColegiados.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
           Me.dataGridColegiados.ResourceKeyForTooltip = "TextToolTipVerColegiado"
           Me.dataGridColegiados.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
           Me.dataGridColegiados.ShowHandCursor = True
           Me.dataGridColegiados.ShowPopUpForText = True
           Me.dataGridColegiados.Size = New System.Drawing.Size(422, 91)
           Me.dataGridColegiados.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
           Me.dataGridColegiados.TabIndex = 41
           GridStyleInfo2.CheckBoxOptions.CheckedValue = "1"
           GridStyleInfo2.CheckBoxOptions.UncheckedValue = "0"
           GridStyleInfo2.Font.Bold = False
           GridStyleInfo2.Font.Facename = "Tahoma"
           GridStyleInfo2.Font.Italic = False
           GridStyleInfo2.Font.Size = 8.0!
           GridStyleInfo2.Font.Strikeout = False
           GridStyleInfo2.Font.Underline = False
           Me.dataGridColegiados.TableStyle = GridStyleInfo2
           Me.dataGridColegiados.ThemesEnabled = True
           '
           'dataGridEncargantes
           '
           Me.dataGridEncargantes.AllowDragSelectedCols = True
           Me.dataGridEncargantes.AllowResizeToFit = False
           Me.dataGridEncargantes.AlphaBlendSelectionColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(250, Byte), Integer), CType(CType(188, Byte), Integer), CType(CType(108, Byte), Integer))
           Me.dataGridEncargantes.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
           GridBaseStyle9.Name = "Column Header"
           GridBaseStyle9.StyleInfo.BaseStyle = "Header"
           GridBaseStyle9.StyleInfo.CellType = "ColumnHeaderCell"
           GridBaseStyle9.StyleInfo.Enabled = False
           GridBaseStyle9.StyleInfo.Font.Bold = False
           GridBaseStyle9.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Center
           GridBaseStyle10.Name = "Header"
           GridBaseStyle10.StyleInfo.Borders.Bottom = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle10.StyleInfo.Borders.Left = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle10.StyleInfo.Borders.Right = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle10.StyleInfo.Borders.Top = New Syncfusion.Windows.Forms.Grid.GridBorder(Syncfusion.Windows.Forms.Grid.GridBorderStyle.None)
           GridBaseStyle10.StyleInfo.CellType = "Header"
           GridBaseStyle10.StyleInfo.Font.Bold = True
           GridBaseStyle10.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Control)
           GridBaseStyle10.StyleInfo.VerticalAlignment = Syncfusion.Windows.Forms.Grid.GridVerticalAlignment.Middle
           GridBaseStyle11.Name = "Standard"
           GridBaseStyle11.StyleInfo.CheckBoxOptions.CheckedValue = "True"
           GridBaseStyle11.StyleInfo.CheckBoxOptions.UncheckedValue = "False"
           GridBaseStyle11.StyleInfo.Interior = New Syncfusion.Drawing.BrushInfo(System.Drawing.SystemColors.Window)
           GridBaseStyle12.Name = "Row Header"
           GridBaseStyle12.StyleInfo.BaseStyle = "Header"
           GridBaseStyle12.StyleInfo.CellType = "RowHeaderCell"
           GridBaseStyle12.StyleInfo.Enabled = True
           GridBaseStyle12.StyleInfo.HorizontalAlignment = Syncfusion.Windows.Forms.Grid.GridHorizontalAlignment.Left
           Me.dataGridEncargantes.BaseStylesMap.AddRange(New Syncfusion.Windows.Forms.Grid.GridBaseStyle() {GridBaseStyle9, GridBaseStyle10, GridBaseStyle11, GridBaseStyle12})
           Me.dataGridEncargantes.ControllerOptions = CType(((((Syncfusion.Windows.Forms.Grid.GridControllerOptions.ClickCells Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.DragSelectRowOrColumn) _
           Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.OleDataSource) _
           Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.SelectCells) _
           Or Syncfusion.Windows.Forms.Grid.GridControllerOptions.ExcelLikeSelection), Syncfusion.Windows.Forms.Grid.GridControllerOptions)
           Me.dataGridEncargantes.ExtendedTextColumns = Nothing
           Me.dataGridEncargantes.Font = New System.Drawing.Font("Tahoma", 8.0!)
           Me.dataGridEncargantes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.dataGridEncargantes.Location = New System.Drawing.Point(440, 344)
           Me.dataGridEncargantes.Name = "dataGridEncargantes"
           Me.dataGridEncargantes.Properties.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
           Me.dataGridEncargantes.ResourceKeyForTooltip = "TextToolTipVerColegiado"
           Me.dataGridEncargantes.ShowCurrentCellBorderBehavior = Syncfusion.Windows.Forms.Grid.GridShowCurrentCellBorder.GrayWhenLostFocus
           Me.dataGridEncargantes.ShowHandCursor = True
           Me.dataGridEncargantes.ShowPopUpForText = True
           Me.dataGridEncargantes.Size = New System.Drawing.Size(350, 91)
           Me.dataGridEncargantes.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.DoubleClick
           Me.dataGridEncargantes.TabIndex = 42
           GridStyleInfo4.CheckBoxOptions.CheckedValue = "1"
           GridStyleInfo4.CheckBoxOptions.UncheckedValue = "0"
           GridStyleInfo4.Font.Bold = False
           GridStyleInfo4.Font.Facename = "Tahoma"
           GridStyleInfo4.Font.Italic = False
           GridStyleInfo4.Font.Size = 8.0!
           GridStyleInfo4.Font.Strikeout = False
           GridStyleInfo4.Font.Underline = False
           Me.dataGridEncargantes.TableStyle = GridStyleInfo4
           Me.dataGridEncargantes.ThemesEnabled = True
           '
           'WinTextBoxAntecedente
           '
           Me.WinTextBoxAntecedente.AllowChangeColor = False
           Me.WinTextBoxAntecedente.CurrentEditionMode = Gui.EditionModes.NotMandatory
           Me.WinTextBoxAntecedente.DecimalNumber = 0R
           Me.WinTextBoxAntecedente.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinTextBoxAntecedente.Location = New System.Drawing.Point(300, 20)
           Me.WinTextBoxAntecedente.MaxLength = 9
           Me.WinTextBoxAntecedente.Name = "WinTextBoxAntecedente"
           Me.WinTextBoxAntecedente.NumberOfDecimalDigits = 2
           Me.WinTextBoxAntecedente.ResourceKeyForTooltip = Nothing
           Me.WinTextBoxAntecedente.Size = New System.Drawing.Size(71, 24)
           Me.WinTextBoxAntecedente.StoreDecimalNumber = False
           Me.WinTextBoxAntecedente.TabIndex = 5
           '
           'LabelAntecedente
           '
           Me.LabelAntecedente.AllowChangeColor = False
           Me.LabelAntecedente.BackColor = System.Drawing.SystemColors.Window
           Me.LabelAntecedente.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.LabelAntecedente.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.LabelAntecedente.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.LabelAntecedente.Location = New System.Drawing.Point(219, 20)
           Me.LabelAntecedente.Multiline = True
           Me.LabelAntecedente.Name = "LabelAntecedente"
           Me.LabelAntecedente.ReadOnly = True
           Me.LabelAntecedente.ResourceKeyForTooltip = Nothing
           Me.LabelAntecedente.Size = New System.Drawing.Size(82, 24)
           Me.LabelAntecedente.TabIndex = 44
           Me.LabelAntecedente.TabStop = False
           Me.LabelAntecedente.Text = "Antecedente:"
           '
           'WinPictureExp
           '
           Me.WinPictureExp.Cursor = System.Windows.Forms.Cursors.Hand
           Me.WinPictureExp.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinPictureExp.Location = New System.Drawing.Point(366, 20)
           Me.WinPictureExp.Name = "WinPictureExp"
           Me.WinPictureExp.ResourceKeyForTooltip = ""
           Me.WinPictureExp.Size = New System.Drawing.Size(16, 15)
           Me.WinPictureExp.TabIndex = 45
           Me.WinPictureExp.TabStop = False
           Me.WinPictureExp.Visible = False
           '
           'labeldocumentos
           '
           Me.labeldocumentos.AllowChangeColor = False
           Me.labeldocumentos.BackColor = System.Drawing.SystemColors.Window
           Me.labeldocumentos.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.labeldocumentos.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.labeldocumentos.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.labeldocumentos.Location = New System.Drawing.Point(16, 435)
           Me.labeldocumentos.Multiline = True
           Me.labeldocumentos.Name = "labeldocumentos"
           Me.labeldocumentos.ReadOnly = True
           Me.labeldocumentos.ResourceKeyForTooltip = Nothing
           Me.labeldocumentos.Size = New System.Drawing.Size(85, 15)
           Me.labeldocumentos.TabIndex = 50
           Me.labeldocumentos.TabStop = False
           Me.labeldocumentos.Text = "Documentos"
           '
           'LabelColegiados
           '
           Me.LabelColegiados.AllowChangeColor = False
           Me.LabelColegiados.BackColor = System.Drawing.SystemColors.Window
           Me.LabelColegiados.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.LabelColegiados.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.LabelColegiados.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.LabelColegiados.Location = New System.Drawing.Point(34, 327)
           Me.LabelColegiados.Multiline = True
           Me.LabelColegiados.Name = "LabelColegiados"
           Me.LabelColegiados.ReadOnly = True
           Me.LabelColegiados.ResourceKeyForTooltip = Nothing
           Me.LabelColegiados.Size = New System.Drawing.Size(250, 20)
           Me.LabelColegiados.TabIndex = 52
           Me.LabelColegiados.TabStop = False
           Me.LabelColegiados.Text = "Colegiados"
           '
           'LabelEncargantes
           '
           Me.LabelEncargantes.AllowChangeColor = False
           Me.LabelEncargantes.BackColor = System.Drawing.SystemColors.Window
           Me.LabelEncargantes.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.LabelEncargantes.Font = New System.Drawing.Font("Tahoma", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.LabelEncargantes.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.LabelEncargantes.Location = New System.Drawing.Point(466, 327)
           Me.LabelEncargantes.Multiline = True
           Me.LabelEncargantes.Name = "LabelEncargantes"
           Me.LabelEncargantes.ReadOnly = True
           Me.LabelEncargantes.ResourceKeyForTooltip = Nothing
           Me.LabelEncargantes.Size = New System.Drawing.Size(250, 20)
           Me.LabelEncargantes.TabIndex = 53
           Me.LabelEncargantes.TabStop = False
           Me.LabelEncargantes.Text = "Encargantes"
           '
           'WinTextBoxCodigoArchivo
           '
           Me.WinTextBoxCodigoArchivo.AllowChangeColor = False
           Me.WinTextBoxCodigoArchivo.CurrentEditionMode = Gui.EditionModes.None
           Me.WinTextBoxCodigoArchivo.DecimalNumber = 0R
           Me.WinTextBoxCodigoArchivo.Enabled = False
           Me.WinTextBoxCodigoArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinTextBoxCodigoArchivo.Location = New System.Drawing.Point(37, 20)
           Me.WinTextBoxCodigoArchivo.MaxLength = 9
           Me.WinTextBoxCodigoArchivo.Name = "WinTextBoxCodigoArchivo"
           Me.WinTextBoxCodigoArchivo.NumberOfDecimalDigits = 2
           Me.WinTextBoxCodigoArchivo.ResourceKeyForTooltip = Nothing
           Me.WinTextBoxCodigoArchivo.Size = New System.Drawing.Size(71, 24)
           Me.WinTextBoxCodigoArchivo.StoreDecimalNumber = False
           Me.WinTextBoxCodigoArchivo.TabIndex = 54
           '
           'labelCodigoArchivo
           '
           Me.labelCodigoArchivo.AllowChangeColor = False
           Me.labelCodigoArchivo.BackColor = System.Drawing.SystemColors.Window
           Me.labelCodigoArchivo.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.labelCodigoArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.labelCodigoArchivo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
           Me.labelCodigoArchivo.Location = New System.Drawing.Point(2, 20)
           Me.labelCodigoArchivo.Multiline = True
           Me.labelCodigoArchivo.Name = "labelCodigoArchivo"
           Me.labelCodigoArchivo.ReadOnly = True
           Me.labelCodigoArchivo.ResourceKeyForTooltip = Nothing
           Me.labelCodigoArchivo.Size = New System.Drawing.Size(37, 24)
           Me.labelCodigoArchivo.TabIndex = 55
           Me.labelCodigoArchivo.TabStop = False
           Me.labelCodigoArchivo.Text = "Cod.:"
           '
           'WinGroupboxArchivo
           '
           Me.WinGroupboxArchivo.AllowChangeColor = False
           Me.WinGroupboxArchivo.Controls.Add(Me.ComboBoxAlmacen)
           Me.WinGroupboxArchivo.Controls.Add(Me.labelAlmacen)
           Me.WinGroupboxArchivo.Controls.Add(Me.WinTextBoxAntecedente)
           Me.WinGroupboxArchivo.Controls.Add(Me.WinTextBoxCodigoArchivo)
           Me.WinGroupboxArchivo.Controls.Add(Me.LabelAntecedente)
           Me.WinGroupboxArchivo.Controls.Add(Me.labelCodigoArchivo)
           Me.WinGroupboxArchivo.Controls.Add(Me.WinPictureExp)
           Me.WinGroupboxArchivo.enabled = True
           Me.WinGroupboxArchivo.FlatStyle = System.Windows.Forms.FlatStyle.System
           Me.WinGroupboxArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinGroupboxArchivo.Location = New System.Drawing.Point(8, 35)
           Me.WinGroupboxArchivo.Name = "WinGroupboxArchivo"
           Me.WinGroupboxArchivo.RightToLeft = System.Windows.Forms.RightToLeft.No
           Me.WinGroupboxArchivo.Size = New System.Drawing.Size(387, 52)
           Me.WinGroupboxArchivo.TabIndex = 56
           Me.WinGroupboxArchivo.TabStop = False
           Me.WinGroupboxArchivo.text = "Archivo"
           Me.WinGroupboxArchivo.text = "Archivo"
           Me.WinGroupboxArchivo.UseLabelTitle = True
           '
           'ImageListDirecciones
           '
           Me.ImageListDirecciones.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
           Me.ImageListDirecciones.ImageSize = New System.Drawing.Size(16, 16)
           Me.ImageListDirecciones.TransparentColor = System.Drawing.Color.Transparent
           '
           'GroupBoxObservaciones
           '
           Me.GroupBoxObservaciones.AllowChangeColor = False
           Me.GroupBoxObservaciones.enabled = True
           Me.GroupBoxObservaciones.FlatStyle = System.Windows.Forms.FlatStyle.System
           Me.GroupBoxObservaciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.GroupBoxObservaciones.Location = New System.Drawing.Point(55, 615)
           Me.GroupBoxObservaciones.Name = "GroupBoxObservaciones"
           Me.GroupBoxObservaciones.Size = New System.Drawing.Size(562, 54)
           Me.GroupBoxObservaciones.TabIndex = 235
           Me.GroupBoxObservaciones.TabStop = False
           Me.GroupBoxObservaciones.text = "Observaciones:"
           Me.GroupBoxObservaciones.text = "Observaciones:"
           Me.GroupBoxObservaciones.UseLabelTitle = True
           Me.GroupBoxObservaciones.Visible = False
           '
           'groupgridatributos
           '
           Me.groupgridatributos.AllowChangeColor = False
           Me.groupgridatributos.Controls.Add(Me.gridAtributos)
           Me.groupgridatributos.enabled = True
           Me.groupgridatributos.FlatStyle = System.Windows.Forms.FlatStyle.System
           Me.groupgridatributos.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.groupgridatributos.Location = New System.Drawing.Point(635, 87)
           Me.groupgridatributos.Name = "groupgridatributos"
           Me.groupgridatributos.Size = New System.Drawing.Size(158, 105)
           Me.groupgridatributos.TabIndex = 238
           Me.groupgridatributos.TabStop = False
           Me.groupgridatributos.text = ""
           Me.groupgridatributos.UseLabelTitle = True
           '
           'WinRoundPanel1
           '
           Me.WinRoundPanel1.AllowChangeColor = False
           Me.WinRoundPanel1.BackColor = System.Drawing.Color.Transparent
           Me.WinRoundPanel1.Controls.Add(Me.WinButtonAceptar)
           Me.WinRoundPanel1.Controls.Add(Me.winButtonCancelar)
           Me.WinRoundPanel1.Font = New System.Drawing.Font("Tahoma", 10.0!)
           Me.WinRoundPanel1.Location = New System.Drawing.Point(635, 198)
           Me.WinRoundPanel1.Name = "WinRoundPanel1"
           Me.WinRoundPanel1.Size = New System.Drawing.Size(155, 40)
           Me.WinRoundPanel1.TabIndex = 46
           '
           'WinButtonAceptar
           '
           Me.WinButtonAceptar.FlatStyle = System.Windows.Forms.FlatStyle.System
           Me.WinButtonAceptar.Font = New System.Drawing.Font("Tahoma", 8.0!)
           Me.WinButtonAceptar.Location = New System.Drawing.Point(8, 8)
           Me.WinButtonAceptar.Name = "WinButtonAceptar"
           Me.WinButtonAceptar.ResourceKeyForBgImage = Nothing
           Me.WinButtonAceptar.ResourceKeyForTooltip = Nothing
           Me.WinButtonAceptar.Size = New System.Drawing.Size(66, 24)
           Me.WinButtonAceptar.TabIndex = 19
           Me.WinButtonAceptar.Text = "Guardar"
           '
           'winButtonCancelar
           '
           Me.winButtonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
           Me.winButtonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
           Me.winButtonCancelar.Location = New System.Drawing.Point(81, 8)
           Me.winButtonCancelar.Name = "winButtonCancelar"
           Me.winButtonCancelar.ResourceKeyForBgImage = Nothing
           Me.winButtonCancelar.ResourceKeyForTooltip = Nothing
           Me.winButtonCancelar.Size = New System.Drawing.Size(66, 24)
           Me.winButtonCancelar.TabIndex = 20
           Me.winButtonCancelar.Text = "Cancelar"
           '
           'FormExpediente
           '
           Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
           Me.ClientSize = New System.Drawing.Size(832, 666)
           Me.Controls.Add(Me.groupgridatributos)
           Me.Controls.Add(Me.WinListViewDirecciones)
           Me.Controls.Add(Me.WinLabelDomicilios)
           Me.Controls.Add(Me.GroupBoxObservaciones)
           Me.Controls.Add(Me.WinTextBoxCodigoEstudio)
           Me.Controls.Add(Me.WinTextBoxCodigo)
           Me.Controls.Add(Me.WinTextBoxTitulo)
           Me.Controls.Add(Me.WinGroupBoxEstadoFechas)
           Me.Controls.Add(Me.WinGroupboxArchivo)
           Me.Controls.Add(Me.WinListViewDocumentos)
           Me.Controls.Add(Me.WinRoundPanel1)
           Me.Controls.Add(Me.dataGridColegiados)
           Me.Controls.Add(Me.dataGridEncargantes)
           Me.Controls.Add(Me.WinLabelCodigoEstudio)
           Me.Controls.Add(Me.WinToolTipExpediente)
           Me.Controls.Add(Me.WinGroupBoxTipologias)
           Me.Controls.Add(Me.WinLabelCodigo)
           Me.Controls.Add(Me.pictureDocumentos)
           Me.Controls.Add(Me.labeldocumentos)
           Me.Controls.Add(Me.pictureColegiados)
           Me.Controls.Add(Me.LabelColegiados)
           Me.Controls.Add(Me.LabelEncargantes)
           Me.Controls.Add(Me.pictureEncargantes)
           Me.Controls.Add(Me.WinDateTimePickerCierre)
           Me.Controls.Add(Me.WinLabelFCierre)
           Me.Controls.Add(Me.WinLabelTitulo)
           Me.Name = "FormExpediente"
           Me.Controls.SetChildIndex(Me.WinLabelTitulo, 0)
           Me.Controls.SetChildIndex(Me.WinLabelFCierre, 0)
           Me.Controls.SetChildIndex(Me.WinDateTimePickerCierre, 0)
           Me.Controls.SetChildIndex(Me.pictureEncargantes, 0)
           Me.Controls.SetChildIndex(Me.LabelEncargantes, 0)
           Me.Controls.SetChildIndex(Me.LabelColegiados, 0)
           Me.Controls.SetChildIndex(Me.pictureColegiados, 0)
           Me.Controls.SetChildIndex(Me.labeldocumentos, 0)
           Me.Controls.SetChildIndex(Me.pictureDocumentos, 0)
           Me.Controls.SetChildIndex(Me.WinLabelCodigo, 0)
           Me.Controls.SetChildIndex(Me.WinGroupBoxTipologias, 0)
           Me.Controls.SetChildIndex(Me.WinToolTipExpediente, 0)
           Me.Controls.SetChildIndex(Me.WinLabelCodigoEstudio, 0)
           Me.Controls.SetChildIndex(Me.dataGridEncargantes, 0)
           Me.Controls.SetChildIndex(Me.dataGridColegiados, 0)
           Me.Controls.SetChildIndex(Me.WinRoundPanel1, 0)
           Me.Controls.SetChildIndex(Me.WinListViewDocumentos, 0)
           Me.Controls.SetChildIndex(Me.WinGroupboxArchivo, 0)
           Me.Controls.SetChildIndex(Me.WinGroupBoxEstadoFechas, 0)
           Me.Controls.SetChildIndex(Me.WinTextBoxTitulo, 0)
           Me.Controls.SetChildIndex(Me.WinTextBoxCodigo, 0)
           Me.Controls.SetChildIndex(Me.WinTextBoxCodigoEstudio, 0)
           Me.Controls.SetChildIndex(Me.GroupBoxObservaciones, 0)
           Me.Controls.SetChildIndex(Me.WinLabelDomicilios, 0)
           Me.Controls.SetChildIndex(Me.WinListViewDirecciones, 0)
           Me.Controls.SetChildIndex(Me.groupgridatributos, 0)
           Me.WinGroupBoxEstadoFechas.ResumeLayout(False)
           Me.WinGroupBoxEstadoFechas.PerformLayout()
           Me.WinGroupBoxTipologias.ResumeLayout(False)
           Me.WinGroupBoxTipologias.PerformLayout()
           CType(Me.gridAtributos, System.ComponentModel.ISupportInitialize).EndInit()
           CType(Me.pictureColegiados, System.ComponentModel.ISupportInitialize).EndInit()
           CType(Me.pictureEncargantes, System.ComponentModel.ISupportInitialize).EndInit()
           CType(Me.pictureDocumentos, System.ComponentModel.ISupportInitialize).EndInit()
           CType(Me.dataGridColegiados, System.ComponentModel.ISupportInitialize).EndInit()
           CType(Me.dataGridEncargantes, System.ComponentModel.ISupportInitialize).EndInit()
           CType(Me.WinPictureExp, System.ComponentModel.ISupportInitialize).EndInit()
           Me.WinGroupboxArchivo.ResumeLayout(False)
           Me.WinGroupboxArchivo.PerformLayout()
           Me.groupgridatributos.ResumeLayout(False)
           Me.WinRoundPanel1.ResumeLayout(False)
           Me.ResumeLayout(False)
           Me.PerformLayout()

       End Sub

   End Class
