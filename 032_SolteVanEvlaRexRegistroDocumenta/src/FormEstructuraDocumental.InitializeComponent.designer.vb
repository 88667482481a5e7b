Imports Gui.Forms

Partial Class FormEstructuraDocumental
    Inherits WinForm

    Implements Gui.Forms.IContextMenuProvider
    Implements Generic.Resources.IResourceKeys
    Implements ISolapa
#Region " Código generado por el Diseñador de Windows Forms "
    Private components As System.ComponentModel.IContainer

    Friend WithEvents rbtVistaDocumentos As WinRadioButton
    Friend WithEvents labelFechaIncorporacionValor As WinLabel
    Friend WithEvents LabelFechaIncorporacion As WinLabel
    Friend WithEvents labelAcciones As WinLabel
    Friend WithEvents WinGroupBoxInfoAcciones As WinGroupBox
    Friend WithEvents LabelContenido As WinLabel
    Friend WithEvents pictureElemento As WinPictureBox
    Friend WithEvents LabelFirmas As WinLabel
    Friend WithEvents labelFechaEliminado As WinLabel
    Friend WithEvents groupArchivos As WinGroupBox
    Friend WithEvents labelFechaEliminadoValor As WinLabel
    Friend WithEvents panelInfoFichero As WinPanelTortafen
    Friend WithEvents panelInfoDirectorio As WinPanelTortafen
    Friend WithEvents LabelMensajeInfoDirectorio As WinLabel
    Friend WithEvents LabelMessageInfoArchivo As WinLabel
    Friend WithEvents PanelInfoEstado As WinPanelTortafen
    Friend WithEvents panelInfoDocumento As WinPanelTortafen
    Friend WithEvents labelMensajeInfoDocumento As WinLabel
    Friend WithEvents labelInfoDocumentoEstado As WinLabel
    Friend WithEvents WinLinkLabeInfo As WinLinkLabel
    Friend WithEvents WinLabelAccionesrapidas As WinLabel
    Friend WithEvents pictureUpToolTip As WinPictureBox
    Friend WithEvents picturedownTooltip As WinPictureBox
    Friend WithEvents WinToolTip1 As Gui.Forms.WinToolTip
    Friend WithEvents labelElementoExplicativo As Label


    Friend WithEvents labelVista As Gui.Forms.WinLabel

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormEstructuraDocumental))
        Dim XmlDocument1 As System.Xml.XmlDocument = New System.Xml.XmlDocument()
        Dim XmlSchemaSet1 As System.Xml.Schema.XmlSchemaSet = New System.Xml.Schema.XmlSchemaSet()
        Dim XmlSchemaCompilationSettings1 As System.Xml.Schema.XmlSchemaCompilationSettings = New System.Xml.Schema.XmlSchemaCompilationSettings()
        Me.labelExpediente = New Gui.Forms.WinLabel()
        Me.textBoxExpediente = New Gui.Forms.WinTextBox()
        Me.chkExpandir = New Gui.Forms.WinCheckBox()
        Me.panelExplorador = New Gui.Forms.WinPanel()
        Me.WinToolTip1 = New Gui.Forms.WinToolTip()
        Me.splitterPaneles = New System.Windows.Forms.Splitter()
        Me.panelTree = New Gui.Forms.WinPanel()
        Me.chkHistorico = New Gui.Forms.WinCheckBox()
        Me.treeEstructura = New MultiSelectTreeview()
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.rbtVistaTematica = New Gui.Forms.WinRadioButton()
        Me.rbtVistaDocumentos = New Gui.Forms.WinRadioButton()
        Me.TextBoxTitulo = New Gui.Forms.WinTextBox()
        Me.Labeltitulo = New Gui.Forms.WinLabel()
        Me.textBoxExpedienteArchivo = New Gui.Forms.WinTextBox()
        Me.chkVerEntregas = New Gui.Forms.WinCheckBox()
        Me.panelDetalles = New Gui.Forms.WinPanel()
        Me.PanelGestorArchivos = New Gui.Forms.WinPanel()
        Me.labelInfoModoArchivosArrastrarFicheros = New Gui.Forms.WinLabel()
        Me.buttonAsimilar = New Gui.Forms.WinButton()
        Me.buttonIniciarArchivosPorLotes = New Gui.Forms.WinButton()
        Me.ListViewModoArchivos = New Gui.Forms.WinListView()
        Me.picHelp = New Gui.Forms.WinPictureBox()
        Me.labelInfoModoArchivosAsimilacionCarpetas = New Gui.Forms.WinLabel()
        Me.labelInfoModoArchivosSeleccionarCarpetas = New Gui.Forms.WinLabel()
        Me.labelModoInsercionArchivos = New Gui.Forms.WinLabel()
        Me.chkLanzarAsimiliacionCarpetas = New Gui.Forms.WinCheckBox()
        Me.WinLinkLabelInfo1ModoAñadirArchivos = New Gui.Forms.WinLinkLabel()
        Me.buttonDescartar = New Gui.Forms.WinButton()
        Me.buttonFinalizar = New Gui.Forms.WinButton()
        Me.buttonLimpiar = New Gui.Forms.WinButton()
        Me.picHelpVideo = New Gui.Forms.WinPictureBox()
        Me.WinLinkLabelTipoEncomenda = New Gui.Forms.WinLinkLabel()
        Me.WinLinkLabeInfo = New Gui.Forms.WinLinkLabel()
        Me.picturedownTooltip = New Gui.Forms.WinPictureBox()
        Me.pictureUpToolTip = New Gui.Forms.WinPictureBox()
        Me.labelElementoExplicativo = New System.Windows.Forms.Label()
        Me.panelBotones = New PanelRedondo()
        Me.buttonCancelar = New Gui.Forms.WinButton()
        Me.buttonGuardar = New Gui.Forms.WinButton()
        Me.PanelInfoEstado = New WinPanelTortafen()
        Me.WinPictureBoxCatastro = New Gui.Forms.WinPictureBox()
        Me.labelInfoDocumentoEstado = New Gui.Forms.WinLabel()
        Me.WinLinkLabelEstado = New Gui.Forms.WinLinkLabel()
        Me.TextBoxInfoEstado = New Gui.Forms.WinTextBox()
        Me.textboxFechaVisado = New Gui.Forms.WinTextBox()
        Me.TextBoxFechaEntrada = New Gui.Forms.WinTextBox()
        Me.labelFechaVisado = New Gui.Forms.WinLabel()
        Me.labelFechaEntrada = New Gui.Forms.WinLabel()
        Me.pictureElemento = New Gui.Forms.WinPictureBox()
        Me.groupArchivos = New Gui.Forms.WinGroupBox()
        Me.labelFechaEliminadoValor = New Gui.Forms.WinLabel()
        Me.labelFechaEliminado = New Gui.Forms.WinLabel()
        Me.WinListViewAcciones = New Gui.Forms.WinListView()
        Me.WinListViewFirmasArchivo = New Gui.Forms.WinListView()
        Me.labelFechaIncorporacionValor = New Gui.Forms.WinLabel()
        Me.LabelFechaIncorporacion = New Gui.Forms.WinLabel()
        Me.LabelFirmas = New Gui.Forms.WinLabel()
        Me.labelAcciones = New Gui.Forms.WinLabel()
        Me.listViewDetalles = New Gui.Forms.WinListView()
        Me.LabelContenido = New Gui.Forms.WinLabel()
        Me.WinGroupBoxInfoAcciones = New Gui.Forms.WinGroupBox()
        Me.WinLabelAccionesrapidas = New Gui.Forms.WinLabel()
        Me.panelInfoDocumento = New WinPanelTortafen()
        Me.buttonInfoDocPrepararParaEnviar = New Gui.Forms.WinButton()
        Me.buttonInfoDocComunicacionesVisado = New Gui.Forms.WinButton()
        Me.buttonInfoDocFirmar = New Gui.Forms.WinButton()
        Me.buttonInfoAnadirArchivosTraballo = New Gui.Forms.WinButton()
        Me.buttonInfoDocAutoRetencion = New Gui.Forms.WinButton()
        Me.labelMensajeInfoDocumento = New Gui.Forms.WinLabel()
        Me.buttonInfoDocVisadoUrgente = New Gui.Forms.WinButton()
        Me.panelInfoFichero = New WinPanelTortafen()
        Me.buttonInfoFicheroFirmar = New Gui.Forms.WinButton()
        Me.buttonInfoFicheroSustituir = New Gui.Forms.WinButton()
        Me.buttonInfoFicheroExcluir = New Gui.Forms.WinButton()
        Me.LabelMessageInfoArchivo = New Gui.Forms.WinLabel()
        Me.panelInfoDirectorio = New WinPanelTortafen()
        Me.buttonInfoDirectorioBorrarArchivos = New Gui.Forms.WinButton()
        Me.buttonInfoDirectoriofirmar = New Gui.Forms.WinButton()
        Me.buttonInfoDirectorioAnadirfichero = New Gui.Forms.WinButton()
        Me.LabelMensajeInfoDirectorio = New Gui.Forms.WinLabel()
        Me.WinPanelWorking = New Gui.Forms.WinPanel()
        Me.WinLabelProgressBar = New Gui.Forms.WinLabel()
        Me.ProgressBarWorking = New Gui.Forms.WinProgressBar()
        Me.WinCheckBoxVistaDocumentos = New Gui.Forms.WinCheckBox()
        Me.labelVista = New Gui.Forms.WinLabel()
        Me.ToolTipEstr = New System.Windows.Forms.ToolTip(Me.components)
        Me.panelExplorador.SuspendLayout()
        Me.panelTree.SuspendLayout()
        Me.panelDetalles.SuspendLayout()
        Me.PanelGestorArchivos.SuspendLayout()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picHelpVideo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picturedownTooltip, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureUpToolTip, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelBotones.SuspendLayout()
        Me.PanelInfoEstado.SuspendLayout()
        CType(Me.WinPictureBoxCatastro, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictureElemento, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupArchivos.SuspendLayout()
        Me.WinGroupBoxInfoAcciones.SuspendLayout()
        Me.panelInfoDocumento.SuspendLayout()
        Me.panelInfoFichero.SuspendLayout()
        Me.panelInfoDirectorio.SuspendLayout()
        Me.WinPanelWorking.SuspendLayout()
        Me.SuspendLayout()
        '
        'labelExpediente
        '
        Me.labelExpediente.AllowChangeColor = False
        Me.labelExpediente.BackColor = System.Drawing.SystemColors.Window
        Me.labelExpediente.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.labelExpediente.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelExpediente.Location = New System.Drawing.Point(15, 21)
        Me.labelExpediente.Multiline = True
        Me.labelExpediente.Name = "labelExpediente"
        Me.labelExpediente.ReadOnly = True
        Me.labelExpediente.ResourceKeyForTooltip = Nothing
        Me.labelExpediente.Size = New System.Drawing.Size(75, 18)
        Me.labelExpediente.TabIndex = 8
        Me.labelExpediente.TabStop = False
        Me.labelExpediente.Text = "Expediente:"
        Me.labelExpediente.Visible = False
        '
        'textBoxExpediente
        '
        Me.textBoxExpediente.AllowChangeColor = False
        Me.textBoxExpediente.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxExpediente.DecimalNumber = 0R
        Me.textBoxExpediente.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxExpediente.Location = New System.Drawing.Point(91, 18)
        Me.textBoxExpediente.Name = "textBoxExpediente"
        Me.textBoxExpediente.NumberOfDecimalDigits = 2
        Me.textBoxExpediente.ResourceKeyForTooltip = Nothing
        Me.textBoxExpediente.Size = New System.Drawing.Size(70, 24)
        Me.textBoxExpediente.StoreDecimalNumber = False
        Me.textBoxExpediente.TabIndex = 7
        Me.textBoxExpediente.Visible = False
        '
        'chkExpandir
        '
        Me.chkExpandir.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkExpandir.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkExpandir.ForeColor = System.Drawing.Color.FromArgb(77, 103, 130)
        Me.chkExpandir.Location = New System.Drawing.Point(293, 647)
        Me.chkExpandir.Name = "chkExpandir"
        Me.chkExpandir.ResourceKeyForTooltip = Nothing
        Me.chkExpandir.Size = New System.Drawing.Size(88, 13)
        Me.chkExpandir.TabIndex = 2
        Me.chkExpandir.Text = "Expandir"
        Me.chkExpandir.Visible = False
        '
        'panelExplorador
        '
        Me.panelExplorador.AllowChangeColor = False
        Me.panelExplorador.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.panelExplorador.Controls.Add(Me.WinToolTip1)
        Me.panelExplorador.Controls.Add(Me.splitterPaneles)
        Me.panelExplorador.Controls.Add(Me.panelTree)
        Me.panelExplorador.Controls.Add(Me.panelDetalles)
        Me.panelExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelExplorador.Location = New System.Drawing.Point(0, 18)
        Me.panelExplorador.Name = "panelExplorador"
        Me.panelExplorador.Size = New System.Drawing.Size(866, 811)
        Me.panelExplorador.TabIndex = 4
        '
        'WinToolTip1
        '
        Me.WinToolTip1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinToolTip1.Location = New System.Drawing.Point(272, 538)
        Me.WinToolTip1.Name = "WinToolTip1"
        Me.WinToolTip1.Size = New System.Drawing.Size(75, 16)
        Me.WinToolTip1.TabIndex = 25
        Me.WinToolTip1.Text = "WinToolTip1"
        Me.WinToolTip1.Visible = False
        '
        'splitterPaneles
        '
        Me.splitterPaneles.Location = New System.Drawing.Point(0, 0)
        Me.splitterPaneles.Name = "splitterPaneles"
        Me.splitterPaneles.Size = New System.Drawing.Size(4, 811)
        Me.splitterPaneles.TabIndex = 1
        Me.splitterPaneles.TabStop = False
        '
        'panelTree
        '
        Me.panelTree.AllowChangeColor = False
        Me.panelTree.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.panelTree.Controls.Add(Me.chkHistorico)
        Me.panelTree.Controls.Add(Me.treeEstructura)
        Me.panelTree.Controls.Add(Me.rbtVistaTematica)
        Me.panelTree.Controls.Add(Me.rbtVistaDocumentos)
        Me.panelTree.Controls.Add(Me.TextBoxTitulo)
        Me.panelTree.Controls.Add(Me.Labeltitulo)
        Me.panelTree.Controls.Add(Me.textBoxExpedienteArchivo)
        Me.panelTree.Controls.Add(Me.textBoxExpediente)
        Me.panelTree.Controls.Add(Me.chkVerEntregas)
        Me.panelTree.Controls.Add(Me.chkExpandir)
        Me.panelTree.Controls.Add(Me.labelExpediente)
        Me.panelTree.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelTree.Location = New System.Drawing.Point(0, 10)
        Me.panelTree.Name = "panelTree"
        Me.panelTree.Size = New System.Drawing.Size(400, 819)
        Me.panelTree.TabIndex = 0
        '
        'chkHistorico
        '
        Me.chkHistorico.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkHistorico.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHistorico.ForeColor = System.Drawing.Color.FromArgb(77, 103, 130)
        Me.chkHistorico.Location = New System.Drawing.Point(129, 629)
        Me.chkHistorico.Name = "chkHistorico"
        Me.chkHistorico.ResourceKeyForTooltip = Nothing
        Me.chkHistorico.Size = New System.Drawing.Size(107, 15)
        Me.chkHistorico.TabIndex = 6
        Me.chkHistorico.Text = "Historico versiones"
        Me.chkHistorico.Visible = False
        '
        'treeEstructura
        '
        Me.treeEstructura.AllowChangeColor = False
        Me.treeEstructura.AllowDrop = True
        Me.treeEstructura.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.treeEstructura.DescriptionColumn = ""
        Me.treeEstructura.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.treeEstructura.HideSelection = False
        Me.treeEstructura.HierarchyDataSet = Nothing
        Me.treeEstructura.IdColumn = ""
        Me.treeEstructura.ImageIndex = 0
        Me.treeEstructura.ImageList = Me.ImageListIconos
        Me.treeEstructura.Location = New System.Drawing.Point(4, 1)
        Me.treeEstructura.Name = "treeEstructura"
        Me.treeEstructura.NodeImages = Me.ImageListIconos
        Me.treeEstructura.ParentIdColumn = ""
        Me.treeEstructura.ResourceKeyForTooltip = Nothing
        Me.treeEstructura.RootMode = Gui.Forms.WinTreeView.RootDescription.NullValueInTable
        Me.treeEstructura.RootNode = Nothing
        Me.treeEstructura.RootValue = Nothing
        Me.treeEstructura.SelectedImageIndex = 0
        Me.treeEstructura.SelectedNodeBackColor = System.Drawing.SystemColors.Highlight
        Me.treeEstructura.SelectedNodeInSelectedNodes = Nothing
        Me.treeEstructura.SelectedNodes = CType(resources.GetObject("treeEstructura.SelectedNodes"), System.Collections.Generic.List(Of System.Windows.Forms.TreeNode))
        Me.treeEstructura.Separator = "\"
        Me.treeEstructura.SeparatorAtBeginning = False
        Me.treeEstructura.ShowXMLRootNode = True
        Me.treeEstructura.Size = New System.Drawing.Size(392, 776)
        Me.treeEstructura.TabIndex = 0
        Me.treeEstructura.TableIndex = 0
        Me.treeEstructura.TableName = Nothing
        Me.treeEstructura.XMLHierarchyDocument = XmlDocument1
        Me.treeEstructura.XMLHierarchyFile = ""
        Me.treeEstructura.XMLHierarchyText = ""
        Me.treeEstructura.XMLValueAttribute = ""
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'rbtVistaTematica
        '
        Me.rbtVistaTematica.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtVistaTematica.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtVistaTematica.Location = New System.Drawing.Point(15, 645)
        Me.rbtVistaTematica.Name = "rbtVistaTematica"
        Me.rbtVistaTematica.ResourceKeyForTooltip = Nothing
        Me.rbtVistaTematica.Size = New System.Drawing.Size(98, 16)
        Me.rbtVistaTematica.TabIndex = 18
        Me.rbtVistaTematica.Text = "Vista Temática"
        Me.rbtVistaTematica.Visible = False
        '
        'rbtVistaDocumentos
        '
        Me.rbtVistaDocumentos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbtVistaDocumentos.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.rbtVistaDocumentos.Location = New System.Drawing.Point(15, 628)
        Me.rbtVistaDocumentos.Name = "rbtVistaDocumentos"
        Me.rbtVistaDocumentos.ResourceKeyForTooltip = Nothing
        Me.rbtVistaDocumentos.Size = New System.Drawing.Size(108, 16)
        Me.rbtVistaDocumentos.TabIndex = 16
        Me.rbtVistaDocumentos.Text = "Vista Documentos"
        Me.rbtVistaDocumentos.Visible = False
        '
        'TextBoxTitulo
        '
        Me.TextBoxTitulo.AllowChangeColor = False
        Me.TextBoxTitulo.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TextBoxTitulo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.TextBoxTitulo.DecimalNumber = 0R
        Me.TextBoxTitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxTitulo.Location = New System.Drawing.Point(91, 48)
        Me.TextBoxTitulo.Name = "TextBoxTitulo"
        Me.TextBoxTitulo.NumberOfDecimalDigits = 2
        Me.TextBoxTitulo.ResourceKeyForTooltip = Nothing
        Me.TextBoxTitulo.Size = New System.Drawing.Size(55, 24)
        Me.TextBoxTitulo.StoreDecimalNumber = False
        Me.TextBoxTitulo.TabIndex = 10
        Me.TextBoxTitulo.Visible = False
        '
        'Labeltitulo
        '
        Me.Labeltitulo.AllowChangeColor = False
        Me.Labeltitulo.BackColor = System.Drawing.SystemColors.Window
        Me.Labeltitulo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Labeltitulo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.Labeltitulo.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Labeltitulo.Location = New System.Drawing.Point(47, 48)
        Me.Labeltitulo.Multiline = True
        Me.Labeltitulo.Name = "Labeltitulo"
        Me.Labeltitulo.ReadOnly = True
        Me.Labeltitulo.ResourceKeyForTooltip = Nothing
        Me.Labeltitulo.Size = New System.Drawing.Size(46, 18)
        Me.Labeltitulo.TabIndex = 11
        Me.Labeltitulo.TabStop = False
        Me.Labeltitulo.Text = "Titulo:"
        Me.Labeltitulo.Visible = False
        '
        'textBoxExpedienteArchivo
        '
        Me.textBoxExpedienteArchivo.AllowChangeColor = False
        Me.textBoxExpedienteArchivo.CurrentEditionMode = Gui.EditionModes.NotMandatory
        Me.textBoxExpedienteArchivo.DecimalNumber = 0R
        Me.textBoxExpedienteArchivo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textBoxExpedienteArchivo.Location = New System.Drawing.Point(162, 18)
        Me.textBoxExpedienteArchivo.Name = "textBoxExpedienteArchivo"
        Me.textBoxExpedienteArchivo.NumberOfDecimalDigits = 2
        Me.textBoxExpedienteArchivo.ResourceKeyForTooltip = Nothing
        Me.textBoxExpedienteArchivo.Size = New System.Drawing.Size(80, 24)
        Me.textBoxExpedienteArchivo.StoreDecimalNumber = False
        Me.textBoxExpedienteArchivo.TabIndex = 12
        Me.textBoxExpedienteArchivo.Visible = False
        '
        'chkVerEntregas
        '
        Me.chkVerEntregas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkVerEntregas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkVerEntregas.ForeColor = System.Drawing.Color.FromArgb(77, 103, 130)
        Me.chkVerEntregas.Location = New System.Drawing.Point(293, 629)
        Me.chkVerEntregas.Name = "chkVerEntregas"
        Me.chkVerEntregas.ResourceKeyForTooltip = Nothing
        Me.chkVerEntregas.Size = New System.Drawing.Size(110, 16)
        Me.chkVerEntregas.TabIndex = 19
        Me.chkVerEntregas.Text = "Mostrar Entregas"
        Me.chkVerEntregas.Visible = False
        '
        'panelDetalles
        '
        Me.panelDetalles.AllowChangeColor = False
        Me.panelDetalles.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.panelDetalles.Controls.Add(Me.PanelGestorArchivos)
        Me.panelDetalles.Controls.Add(Me.WinLinkLabelTipoEncomenda)
        Me.panelDetalles.Controls.Add(Me.WinLinkLabeInfo)
        Me.panelDetalles.Controls.Add(Me.picturedownTooltip)
        Me.panelDetalles.Controls.Add(Me.pictureUpToolTip)
        Me.panelDetalles.Controls.Add(Me.labelElementoExplicativo)
        Me.panelDetalles.Controls.Add(Me.panelBotones)
        Me.panelDetalles.Controls.Add(Me.PanelInfoEstado)
        Me.panelDetalles.Controls.Add(Me.pictureElemento)
        Me.panelDetalles.Controls.Add(Me.groupArchivos)
        Me.panelDetalles.Controls.Add(Me.listViewDetalles)
        Me.panelDetalles.Controls.Add(Me.LabelContenido)
        Me.panelDetalles.Controls.Add(Me.WinGroupBoxInfoAcciones)
        Me.panelDetalles.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelDetalles.Location = New System.Drawing.Point(400, 10)
        Me.panelDetalles.Name = "panelDetalles"
        Me.panelDetalles.Size = New System.Drawing.Size(480, 820)
        Me.panelDetalles.TabIndex = 2
        '
        'PanelGestorArchivos
        '
        Me.PanelGestorArchivos.AllowChangeColor = False
        Me.PanelGestorArchivos.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.PanelGestorArchivos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanelGestorArchivos.Controls.Add(Me.labelInfoModoArchivosArrastrarFicheros)
        Me.PanelGestorArchivos.Controls.Add(Me.buttonAsimilar)
        Me.PanelGestorArchivos.Controls.Add(Me.buttonIniciarArchivosPorLotes)
        Me.PanelGestorArchivos.Controls.Add(Me.ListViewModoArchivos)
        Me.PanelGestorArchivos.Controls.Add(Me.picHelp)
        Me.PanelGestorArchivos.Controls.Add(Me.labelInfoModoArchivosAsimilacionCarpetas)
        Me.PanelGestorArchivos.Controls.Add(Me.labelInfoModoArchivosSeleccionarCarpetas)
        Me.PanelGestorArchivos.Controls.Add(Me.labelModoInsercionArchivos)
        Me.PanelGestorArchivos.Controls.Add(Me.chkLanzarAsimiliacionCarpetas)
        Me.PanelGestorArchivos.Controls.Add(Me.WinLinkLabelInfo1ModoAñadirArchivos)
        Me.PanelGestorArchivos.Controls.Add(Me.buttonDescartar)
        Me.PanelGestorArchivos.Controls.Add(Me.buttonFinalizar)
        Me.PanelGestorArchivos.Controls.Add(Me.buttonLimpiar)
        Me.PanelGestorArchivos.Controls.Add(Me.picHelpVideo)
        Me.PanelGestorArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelGestorArchivos.Location = New System.Drawing.Point(1, 70)
        Me.PanelGestorArchivos.Name = "PanelGestorArchivos"
        Me.PanelGestorArchivos.Size = New System.Drawing.Size(465, 707)
        Me.PanelGestorArchivos.TabIndex = 20
        Me.PanelGestorArchivos.Visible = False
        '
        'labelInfoModoArchivosArrastrarFicheros
        '
        Me.labelInfoModoArchivosArrastrarFicheros.AllowChangeColor = False
        Me.labelInfoModoArchivosArrastrarFicheros.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.labelInfoModoArchivosArrastrarFicheros.BackColor = System.Drawing.SystemColors.Window
        Me.labelInfoModoArchivosArrastrarFicheros.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelInfoModoArchivosArrastrarFicheros.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelInfoModoArchivosArrastrarFicheros.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelInfoModoArchivosArrastrarFicheros.Location = New System.Drawing.Point(3, 102)
        Me.labelInfoModoArchivosArrastrarFicheros.Multiline = True
        Me.labelInfoModoArchivosArrastrarFicheros.Name = "labelInfoModoArchivosArrastrarFicheros"
        Me.labelInfoModoArchivosArrastrarFicheros.ReadOnly = True
        Me.labelInfoModoArchivosArrastrarFicheros.ResourceKeyForTooltip = Nothing
        Me.labelInfoModoArchivosArrastrarFicheros.Size = New System.Drawing.Size(453, 28)
        Me.labelInfoModoArchivosArrastrarFicheros.TabIndex = 55
        Me.labelInfoModoArchivosArrastrarFicheros.TabStop = False
        Me.labelInfoModoArchivosArrastrarFicheros.Text = "Selecciona de la lista los pdfs que desees y arrastralos a la carpeta de la Estructura Documental. Una vez añadidos  pulsa Finalizar."
        '
        'buttonAsimilar
        '
        Me.buttonAsimilar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonAsimilar.ForeColor = System.Drawing.Color.Black
        Me.buttonAsimilar.Image = My.Resources.Resources.asistente_1
        Me.buttonAsimilar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonAsimilar.Location = New System.Drawing.Point(4, 66)
        Me.buttonAsimilar.Name = "buttonAsimilar"
        Me.buttonAsimilar.ResourceKeyForBgImage = Nothing
        Me.buttonAsimilar.ResourceKeyForTooltip = Nothing
        Me.buttonAsimilar.Size = New System.Drawing.Size(140, 24)
        Me.buttonAsimilar.TabIndex = 280
        Me.buttonAsimilar.Text = "Asignación automática"
        Me.buttonAsimilar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonAsimilar.UseVisualStyleBackColor = True
        '
        'buttonIniciarArchivosPorLotes
        '
        Me.buttonIniciarArchivosPorLotes.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonIniciarArchivosPorLotes.ForeColor = System.Drawing.Color.Black
        Me.buttonIniciarArchivosPorLotes.Image = My.Resources.Resources.carpeta_origen_1
        Me.buttonIniciarArchivosPorLotes.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonIniciarArchivosPorLotes.Location = New System.Drawing.Point(4, 30)
        Me.buttonIniciarArchivosPorLotes.Name = "buttonIniciarArchivosPorLotes"
        Me.buttonIniciarArchivosPorLotes.ResourceKeyForBgImage = Nothing
        Me.buttonIniciarArchivosPorLotes.ResourceKeyForTooltip = Nothing
        Me.buttonIniciarArchivosPorLotes.Size = New System.Drawing.Size(140, 24)
        Me.buttonIniciarArchivosPorLotes.TabIndex = 279
        Me.buttonIniciarArchivosPorLotes.Text = "Seleccionar origen"
        Me.buttonIniciarArchivosPorLotes.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonIniciarArchivosPorLotes.UseVisualStyleBackColor = True
        '
        'ListViewModoArchivos
        '
        Me.ListViewModoArchivos.AllowColumnReorder = True
        Me.ListViewModoArchivos.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.ListViewModoArchivos.BackColor = System.Drawing.Color.White
        Me.ListViewModoArchivos.FullRowSelect = True
        Me.ListViewModoArchivos.Location = New System.Drawing.Point(6, 133)
        Me.ListViewModoArchivos.Name = "ListViewModoArchivos"
        Me.ListViewModoArchivos.ResourceKeyForToolTip = Nothing
        Me.ListViewModoArchivos.ShowHandCursor = False
        Me.ListViewModoArchivos.Size = New System.Drawing.Size(451, 535)
        Me.ListViewModoArchivos.TabIndex = 46
        Me.ListViewModoArchivos.UseCompatibleStateImageBehavior = False
        Me.ListViewModoArchivos.View = System.Windows.Forms.View.Details
        '
        'picHelp
        '
        Me.picHelp.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.picHelp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelp.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picHelp.Location = New System.Drawing.Point(422, 3)
        Me.picHelp.Name = "picHelp"
        Me.picHelp.ResourceKeyForTooltip = Nothing
        Me.picHelp.Size = New System.Drawing.Size(19, 20)
        Me.picHelp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHelp.TabIndex = 277
        Me.picHelp.TabStop = False
        '
        'labelInfoModoArchivosAsimilacionCarpetas
        '
        Me.labelInfoModoArchivosAsimilacionCarpetas.AllowChangeColor = False
        Me.labelInfoModoArchivosAsimilacionCarpetas.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.labelInfoModoArchivosAsimilacionCarpetas.BackColor = System.Drawing.SystemColors.Window
        Me.labelInfoModoArchivosAsimilacionCarpetas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelInfoModoArchivosAsimilacionCarpetas.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelInfoModoArchivosAsimilacionCarpetas.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelInfoModoArchivosAsimilacionCarpetas.Location = New System.Drawing.Point(143, 66)
        Me.labelInfoModoArchivosAsimilacionCarpetas.Margin = New System.Windows.Forms.Padding(0)
        Me.labelInfoModoArchivosAsimilacionCarpetas.Multiline = True
        Me.labelInfoModoArchivosAsimilacionCarpetas.Name = "labelInfoModoArchivosAsimilacionCarpetas"
        Me.labelInfoModoArchivosAsimilacionCarpetas.ReadOnly = True
        Me.labelInfoModoArchivosAsimilacionCarpetas.ResourceKeyForTooltip = Nothing
        Me.labelInfoModoArchivosAsimilacionCarpetas.Size = New System.Drawing.Size(316, 28)
        Me.labelInfoModoArchivosAsimilacionCarpetas.TabIndex = 58
        Me.labelInfoModoArchivosAsimilacionCarpetas.TabStop = False
        Me.labelInfoModoArchivosAsimilacionCarpetas.Text = "Se propone el destino de los pdfs de la lista en la Estructura documental según su nombres"
        '
        'labelInfoModoArchivosSeleccionarCarpetas
        '
        Me.labelInfoModoArchivosSeleccionarCarpetas.AllowChangeColor = False
        Me.labelInfoModoArchivosSeleccionarCarpetas.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.labelInfoModoArchivosSeleccionarCarpetas.BackColor = System.Drawing.SystemColors.Window
        Me.labelInfoModoArchivosSeleccionarCarpetas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelInfoModoArchivosSeleccionarCarpetas.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelInfoModoArchivosSeleccionarCarpetas.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelInfoModoArchivosSeleccionarCarpetas.Location = New System.Drawing.Point(143, 29)
        Me.labelInfoModoArchivosSeleccionarCarpetas.Margin = New System.Windows.Forms.Padding(0)
        Me.labelInfoModoArchivosSeleccionarCarpetas.Multiline = True
        Me.labelInfoModoArchivosSeleccionarCarpetas.Name = "labelInfoModoArchivosSeleccionarCarpetas"
        Me.labelInfoModoArchivosSeleccionarCarpetas.ReadOnly = True
        Me.labelInfoModoArchivosSeleccionarCarpetas.ResourceKeyForTooltip = Nothing
        Me.labelInfoModoArchivosSeleccionarCarpetas.Size = New System.Drawing.Size(316, 33)
        Me.labelInfoModoArchivosSeleccionarCarpetas.TabIndex = 54
        Me.labelInfoModoArchivosSeleccionarCarpetas.TabStop = False
        Me.labelInfoModoArchivosSeleccionarCarpetas.Text = "Se añaden a la lista de archivos los pdfs que hay bajo la carpeta de windows seleccionada. "
        '
        'labelModoInsercionArchivos
        '
        Me.labelModoInsercionArchivos.AllowChangeColor = False
        Me.labelModoInsercionArchivos.BackColor = System.Drawing.SystemColors.Window
        Me.labelModoInsercionArchivos.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelModoInsercionArchivos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelModoInsercionArchivos.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelModoInsercionArchivos.Location = New System.Drawing.Point(4, 7)
        Me.labelModoInsercionArchivos.Multiline = True
        Me.labelModoInsercionArchivos.Name = "labelModoInsercionArchivos"
        Me.labelModoInsercionArchivos.ReadOnly = True
        Me.labelModoInsercionArchivos.ResourceKeyForTooltip = Nothing
        Me.labelModoInsercionArchivos.Size = New System.Drawing.Size(195, 20)
        Me.labelModoInsercionArchivos.TabIndex = 57
        Me.labelModoInsercionArchivos.TabStop = False
        Me.labelModoInsercionArchivos.Text = "Añadir archivos al Trabajo"
        '
        'chkLanzarAsimiliacionCarpetas
        '
        Me.chkLanzarAsimiliacionCarpetas.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkLanzarAsimiliacionCarpetas.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLanzarAsimiliacionCarpetas.ForeColor = System.Drawing.Color.FromArgb(77, 103, 130)
        Me.chkLanzarAsimiliacionCarpetas.Location = New System.Drawing.Point(255, -13)
        Me.chkLanzarAsimiliacionCarpetas.Name = "chkLanzarAsimiliacionCarpetas"
        Me.chkLanzarAsimiliacionCarpetas.ResourceKeyForTooltip = Nothing
        Me.chkLanzarAsimiliacionCarpetas.Size = New System.Drawing.Size(126, 29)
        Me.chkLanzarAsimiliacionCarpetas.TabIndex = 56
        Me.chkLanzarAsimiliacionCarpetas.Text = "Asignación automática"
        Me.chkLanzarAsimiliacionCarpetas.Visible = False
        '
        'WinLinkLabelInfo1ModoAñadirArchivos
        '
        Me.WinLinkLabelInfo1ModoAñadirArchivos.AutoSize = True
        Me.WinLinkLabelInfo1ModoAñadirArchivos.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelInfo1ModoAñadirArchivos.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelInfo1ModoAñadirArchivos.IsBlinking = False
        Me.WinLinkLabelInfo1ModoAñadirArchivos.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabelInfo1ModoAñadirArchivos.LinkColor = System.Drawing.Color.Gray
        Me.WinLinkLabelInfo1ModoAñadirArchivos.Location = New System.Drawing.Point(7, 13)
        Me.WinLinkLabelInfo1ModoAñadirArchivos.Name = "WinLinkLabelInfo1ModoAñadirArchivos"
        Me.WinLinkLabelInfo1ModoAñadirArchivos.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelInfo1ModoAñadirArchivos.Size = New System.Drawing.Size(0, 14)
        Me.WinLinkLabelInfo1ModoAñadirArchivos.TabIndex = 53
        Me.WinLinkLabelInfo1ModoAñadirArchivos.Visible = False
        '
        'buttonDescartar
        '
        Me.buttonDescartar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.buttonDescartar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonDescartar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonDescartar.Location = New System.Drawing.Point(71, 674)
        Me.buttonDescartar.Name = "buttonDescartar"
        Me.buttonDescartar.ResourceKeyForBgImage = Nothing
        Me.buttonDescartar.ResourceKeyForTooltip = Nothing
        Me.buttonDescartar.Size = New System.Drawing.Size(153, 24)
        Me.buttonDescartar.TabIndex = 50
        Me.buttonDescartar.Text = "Quitar archivo de lista (Supr)"
        '
        'buttonFinalizar
        '
        Me.buttonFinalizar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.buttonFinalizar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonFinalizar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonFinalizar.Location = New System.Drawing.Point(321, 674)
        Me.buttonFinalizar.Name = "buttonFinalizar"
        Me.buttonFinalizar.ResourceKeyForBgImage = Nothing
        Me.buttonFinalizar.ResourceKeyForTooltip = Nothing
        Me.buttonFinalizar.Size = New System.Drawing.Size(133, 24)
        Me.buttonFinalizar.TabIndex = 49
        Me.buttonFinalizar.Text = "Finalizar"
        '
        'buttonLimpiar
        '
        Me.buttonLimpiar.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left
        Me.buttonLimpiar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonLimpiar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonLimpiar.Location = New System.Drawing.Point(6, 674)
        Me.buttonLimpiar.Name = "buttonLimpiar"
        Me.buttonLimpiar.ResourceKeyForBgImage = Nothing
        Me.buttonLimpiar.ResourceKeyForTooltip = Nothing
        Me.buttonLimpiar.Size = New System.Drawing.Size(63, 24)
        Me.buttonLimpiar.TabIndex = 48
        Me.buttonLimpiar.Text = "Vaciar lista"
        '
        'picHelpVideo
        '
        Me.picHelpVideo.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.picHelpVideo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picHelpVideo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picHelpVideo.Location = New System.Drawing.Point(441, 3)
        Me.picHelpVideo.Name = "picHelpVideo"
        Me.picHelpVideo.ResourceKeyForTooltip = Nothing
        Me.picHelpVideo.Size = New System.Drawing.Size(19, 20)
        Me.picHelpVideo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picHelpVideo.TabIndex = 281
        Me.picHelpVideo.TabStop = False
        '
        'WinLinkLabelTipoEncomenda
        '
        Me.WinLinkLabelTipoEncomenda.AutoSize = True
        Me.WinLinkLabelTipoEncomenda.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelTipoEncomenda.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelTipoEncomenda.IsBlinking = False
        Me.WinLinkLabelTipoEncomenda.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.WinLinkLabelTipoEncomenda.LinkColor = System.Drawing.Color.Gray
        Me.WinLinkLabelTipoEncomenda.Location = New System.Drawing.Point(26, 50)
        Me.WinLinkLabelTipoEncomenda.Name = "WinLinkLabelTipoEncomenda"
        Me.WinLinkLabelTipoEncomenda.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelTipoEncomenda.Size = New System.Drawing.Size(93, 14)
        Me.WinLinkLabelTipoEncomenda.TabIndex = 44
        Me.WinLinkLabelTipoEncomenda.TabStop = True
        Me.WinLinkLabelTipoEncomenda.Text = "Encomenda de:"
        Me.WinLinkLabelTipoEncomenda.Visible = False
        '
        'WinLinkLabeInfo
        '
        Me.WinLinkLabeInfo.AutoSize = True
        Me.WinLinkLabeInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabeInfo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabeInfo.IsBlinking = False
        Me.WinLinkLabeInfo.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabeInfo.LinkColor = System.Drawing.Color.Gray
        Me.WinLinkLabeInfo.Location = New System.Drawing.Point(124, 50)
        Me.WinLinkLabeInfo.Name = "WinLinkLabeInfo"
        Me.WinLinkLabeInfo.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabeInfo.Size = New System.Drawing.Size(67, 14)
        Me.WinLinkLabeInfo.TabIndex = 43
        Me.WinLinkLabeInfo.TabStop = True
        Me.WinLinkLabeInfo.Text = "Contenido "
        Me.WinLinkLabeInfo.Visible = False
        '
        'picturedownTooltip
        '
        Me.picturedownTooltip.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.picturedownTooltip.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.picturedownTooltip.Location = New System.Drawing.Point(445, 50)
        Me.picturedownTooltip.Name = "picturedownTooltip"
        Me.picturedownTooltip.ResourceKeyForTooltip = Nothing
        Me.picturedownTooltip.Size = New System.Drawing.Size(18, 20)
        Me.picturedownTooltip.TabIndex = 39
        Me.picturedownTooltip.TabStop = False
        Me.picturedownTooltip.Visible = False
        '
        'pictureUpToolTip
        '
        Me.pictureUpToolTip.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.pictureUpToolTip.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureUpToolTip.Location = New System.Drawing.Point(445, 50)
        Me.pictureUpToolTip.Name = "pictureUpToolTip"
        Me.pictureUpToolTip.ResourceKeyForTooltip = Nothing
        Me.pictureUpToolTip.Size = New System.Drawing.Size(18, 20)
        Me.pictureUpToolTip.TabIndex = 40
        Me.pictureUpToolTip.TabStop = False
        Me.pictureUpToolTip.Visible = False
        '
        'labelElementoExplicativo
        '
        Me.labelElementoExplicativo.AutoSize = True
        Me.labelElementoExplicativo.BackColor = System.Drawing.SystemColors.Window
        Me.labelElementoExplicativo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelElementoExplicativo.Location = New System.Drawing.Point(25, 3)
        Me.labelElementoExplicativo.Name = "labelElementoExplicativo"
        Me.labelElementoExplicativo.Size = New System.Drawing.Size(77, 14)
        Me.labelElementoExplicativo.TabIndex = 12
        Me.labelElementoExplicativo.Text = "titulo nodo"
        '
        'panelBotones
        '
        Me.panelBotones.AllowChangeColor = False
        Me.panelBotones.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
        Me.panelBotones.BackColor = System.Drawing.Color.Transparent
        Me.panelBotones.Controls.Add(Me.buttonCancelar)
        Me.panelBotones.Controls.Add(Me.buttonGuardar)
        Me.panelBotones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBotones.Location = New System.Drawing.Point(284, 755)
        Me.panelBotones.Name = "panelBotones"
        Me.panelBotones.Size = New System.Drawing.Size(170, 38)
        Me.panelBotones.TabIndex = 5
        '
        'buttonCancelar
        '
        Me.buttonCancelar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancelar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonCancelar.Location = New System.Drawing.Point(88, 8)
        Me.buttonCancelar.Name = "buttonCancelar"
        Me.buttonCancelar.ResourceKeyForBgImage = Nothing
        Me.buttonCancelar.ResourceKeyForTooltip = Nothing
        Me.buttonCancelar.Size = New System.Drawing.Size(75, 24)
        Me.buttonCancelar.TabIndex = 1
        Me.buttonCancelar.Text = "Cancelar"
        '
        'buttonGuardar
        '
        Me.buttonGuardar.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonGuardar.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.buttonGuardar.Location = New System.Drawing.Point(8, 8)
        Me.buttonGuardar.Name = "buttonGuardar"
        Me.buttonGuardar.ResourceKeyForBgImage = Nothing
        Me.buttonGuardar.ResourceKeyForTooltip = Nothing
        Me.buttonGuardar.Size = New System.Drawing.Size(75, 24)
        Me.buttonGuardar.TabIndex = 0
        Me.buttonGuardar.Text = "Guardar"
        '
        'PanelInfoEstado
        '
        Me.PanelInfoEstado.AllowChangeColor = False
        Me.PanelInfoEstado.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.PanelInfoEstado.Controls.Add(Me.WinPictureBoxCatastro)
        Me.PanelInfoEstado.Controls.Add(Me.labelInfoDocumentoEstado)
        Me.PanelInfoEstado.Controls.Add(Me.WinLinkLabelEstado)
        Me.PanelInfoEstado.Controls.Add(Me.TextBoxInfoEstado)
        Me.PanelInfoEstado.Controls.Add(Me.textboxFechaVisado)
        Me.PanelInfoEstado.Controls.Add(Me.TextBoxFechaEntrada)
        Me.PanelInfoEstado.Controls.Add(Me.labelFechaVisado)
        Me.PanelInfoEstado.Controls.Add(Me.labelFechaEntrada)
        Me.PanelInfoEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.PanelInfoEstado.Location = New System.Drawing.Point(24, 15)
        Me.PanelInfoEstado.Name = "PanelInfoEstado"
        Me.PanelInfoEstado.Size = New System.Drawing.Size(438, 32)
        Me.PanelInfoEstado.TabIndex = 27
        '
        'WinPictureBoxCatastro
        '
        Me.WinPictureBoxCatastro.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinPictureBoxCatastro.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPictureBoxCatastro.Location = New System.Drawing.Point(94, 10)
        Me.WinPictureBoxCatastro.Name = "WinPictureBoxCatastro"
        Me.WinPictureBoxCatastro.ResourceKeyForTooltip = Nothing
        Me.WinPictureBoxCatastro.Size = New System.Drawing.Size(16, 16)
        Me.WinPictureBoxCatastro.TabIndex = 46
        Me.WinPictureBoxCatastro.TabStop = False
        Me.WinPictureBoxCatastro.Visible = False
        '
        'labelInfoDocumentoEstado
        '
        Me.labelInfoDocumentoEstado.AllowChangeColor = False
        Me.labelInfoDocumentoEstado.BackColor = System.Drawing.SystemColors.Window
        Me.labelInfoDocumentoEstado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelInfoDocumentoEstado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelInfoDocumentoEstado.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelInfoDocumentoEstado.Location = New System.Drawing.Point(1, 11)
        Me.labelInfoDocumentoEstado.Multiline = True
        Me.labelInfoDocumentoEstado.Name = "labelInfoDocumentoEstado"
        Me.labelInfoDocumentoEstado.ReadOnly = True
        Me.labelInfoDocumentoEstado.ResourceKeyForTooltip = Nothing
        Me.labelInfoDocumentoEstado.Size = New System.Drawing.Size(91, 20)
        Me.labelInfoDocumentoEstado.TabIndex = 28
        Me.labelInfoDocumentoEstado.TabStop = False
        Me.labelInfoDocumentoEstado.Text = "Emplazamiento: "
        '
        'WinLinkLabelEstado
        '
        Me.WinLinkLabelEstado.AutoSize = True
        Me.WinLinkLabelEstado.Cursor = System.Windows.Forms.Cursors.Hand
        Me.WinLinkLabelEstado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLinkLabelEstado.IsBlinking = False
        Me.WinLinkLabelEstado.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabelEstado.LinkColor = System.Drawing.Color.Black
        Me.WinLinkLabelEstado.Location = New System.Drawing.Point(104, 11)
        Me.WinLinkLabelEstado.Name = "WinLinkLabelEstado"
        Me.WinLinkLabelEstado.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelEstado.Size = New System.Drawing.Size(33, 14)
        Me.WinLinkLabelEstado.TabIndex = 52
        Me.WinLinkLabelEstado.TabStop = True
        Me.WinLinkLabelEstado.Text = "Empl"
        Me.WinLinkLabelEstado.Visible = False
        '
        'TextBoxInfoEstado
        '
        Me.TextBoxInfoEstado.AllowChangeColor = False
        Me.TextBoxInfoEstado.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.TextBoxInfoEstado.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxInfoEstado.DecimalNumber = 0R
        Me.TextBoxInfoEstado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxInfoEstado.Location = New System.Drawing.Point(49, 10)
        Me.TextBoxInfoEstado.MaxLength = 250
        Me.TextBoxInfoEstado.Name = "TextBoxInfoEstado"
        Me.TextBoxInfoEstado.NumberOfDecimalDigits = 2
        Me.TextBoxInfoEstado.ResourceKeyForTooltip = Nothing
        Me.TextBoxInfoEstado.Size = New System.Drawing.Size(390, 24)
        Me.TextBoxInfoEstado.StoreDecimalNumber = False
        Me.TextBoxInfoEstado.TabIndex = 29
        Me.TextBoxInfoEstado.Text = "Pendiente modificación técnica, abierto "
        '
        'textboxFechaVisado
        '
        Me.textboxFechaVisado.AllowChangeColor = False
        Me.textboxFechaVisado.CurrentEditionMode = Gui.EditionModes.None
        Me.textboxFechaVisado.DecimalNumber = 0R
        Me.textboxFechaVisado.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.textboxFechaVisado.Location = New System.Drawing.Point(207, 10)
        Me.textboxFechaVisado.MaxLength = 250
        Me.textboxFechaVisado.Name = "textboxFechaVisado"
        Me.textboxFechaVisado.NumberOfDecimalDigits = 2
        Me.textboxFechaVisado.ResourceKeyForTooltip = Nothing
        Me.textboxFechaVisado.Size = New System.Drawing.Size(80, 22)
        Me.textboxFechaVisado.StoreDecimalNumber = False
        Me.textboxFechaVisado.TabIndex = 51
        Me.textboxFechaVisado.Text = "01/01/1900"
        Me.textboxFechaVisado.Visible = False
        '
        'TextBoxFechaEntrada
        '
        Me.TextBoxFechaEntrada.AllowChangeColor = False
        Me.TextBoxFechaEntrada.CurrentEditionMode = Gui.EditionModes.None
        Me.TextBoxFechaEntrada.DecimalNumber = 0R
        Me.TextBoxFechaEntrada.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.TextBoxFechaEntrada.Location = New System.Drawing.Point(67, 10)
        Me.TextBoxFechaEntrada.MaxLength = 250
        Me.TextBoxFechaEntrada.Name = "TextBoxFechaEntrada"
        Me.TextBoxFechaEntrada.NumberOfDecimalDigits = 2
        Me.TextBoxFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.TextBoxFechaEntrada.Size = New System.Drawing.Size(74, 22)
        Me.TextBoxFechaEntrada.StoreDecimalNumber = False
        Me.TextBoxFechaEntrada.TabIndex = 49
        Me.TextBoxFechaEntrada.Text = "01/01/1900"
        Me.TextBoxFechaEntrada.Visible = False
        '
        'labelFechaVisado
        '
        Me.labelFechaVisado.AllowChangeColor = False
        Me.labelFechaVisado.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaVisado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaVisado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaVisado.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelFechaVisado.Location = New System.Drawing.Point(143, 11)
        Me.labelFechaVisado.Multiline = True
        Me.labelFechaVisado.Name = "labelFechaVisado"
        Me.labelFechaVisado.ReadOnly = True
        Me.labelFechaVisado.ResourceKeyForTooltip = Nothing
        Me.labelFechaVisado.Size = New System.Drawing.Size(67, 20)
        Me.labelFechaVisado.TabIndex = 50
        Me.labelFechaVisado.TabStop = False
        Me.labelFechaVisado.Text = "D. visado:"
        Me.labelFechaVisado.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.labelFechaVisado.Visible = False
        '
        'labelFechaEntrada
        '
        Me.labelFechaEntrada.AllowChangeColor = False
        Me.labelFechaEntrada.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaEntrada.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEntrada.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaEntrada.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelFechaEntrada.Location = New System.Drawing.Point(1, 11)
        Me.labelFechaEntrada.Multiline = True
        Me.labelFechaEntrada.Name = "labelFechaEntrada"
        Me.labelFechaEntrada.ReadOnly = True
        Me.labelFechaEntrada.ResourceKeyForTooltip = Nothing
        Me.labelFechaEntrada.Size = New System.Drawing.Size(69, 20)
        Me.labelFechaEntrada.TabIndex = 48
        Me.labelFechaEntrada.TabStop = False
        Me.labelFechaEntrada.Text = "D. entrada:"
        Me.labelFechaEntrada.Visible = False
        '
        'pictureElemento
        '
        Me.pictureElemento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureElemento.Location = New System.Drawing.Point(3, 3)
        Me.pictureElemento.Name = "pictureElemento"
        Me.pictureElemento.ResourceKeyForTooltip = Nothing
        Me.pictureElemento.Size = New System.Drawing.Size(24, 17)
        Me.pictureElemento.TabIndex = 44
        Me.pictureElemento.TabStop = False
        '
        'groupArchivos
        '
        Me.groupArchivos.AllowChangeColor = False
        Me.groupArchivos.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.groupArchivos.Controls.Add(Me.labelFechaEliminadoValor)
        Me.groupArchivos.Controls.Add(Me.labelFechaEliminado)
        Me.groupArchivos.Controls.Add(Me.WinListViewAcciones)
        Me.groupArchivos.Controls.Add(Me.WinListViewFirmasArchivo)
        Me.groupArchivos.Controls.Add(Me.labelFechaIncorporacionValor)
        Me.groupArchivos.Controls.Add(Me.LabelFechaIncorporacion)
        Me.groupArchivos.Controls.Add(Me.LabelFirmas)
        Me.groupArchivos.Controls.Add(Me.labelAcciones)
        Me.groupArchivos.enabled = True
        Me.groupArchivos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupArchivos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.groupArchivos.Location = New System.Drawing.Point(2, 348)
        Me.groupArchivos.Name = "groupArchivos"
        Me.groupArchivos.Size = New System.Drawing.Size(464, 289)
        Me.groupArchivos.TabIndex = 1
        Me.groupArchivos.TabStop = False
        Me.groupArchivos.text = "Info. Archivo"
        Me.groupArchivos.text = "Info. Archivo"
        Me.groupArchivos.UseLabelTitle = True
        Me.groupArchivos.Visible = False
        '
        'labelFechaEliminadoValor
        '
        Me.labelFechaEliminadoValor.AllowChangeColor = False
        Me.labelFechaEliminadoValor.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaEliminadoValor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEliminadoValor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaEliminadoValor.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelFechaEliminadoValor.Location = New System.Drawing.Point(270, 24)
        Me.labelFechaEliminadoValor.Multiline = True
        Me.labelFechaEliminadoValor.Name = "labelFechaEliminadoValor"
        Me.labelFechaEliminadoValor.ReadOnly = True
        Me.labelFechaEliminadoValor.ResourceKeyForTooltip = Nothing
        Me.labelFechaEliminadoValor.Size = New System.Drawing.Size(111, 18)
        Me.labelFechaEliminadoValor.TabIndex = 26
        Me.labelFechaEliminadoValor.TabStop = False
        Me.labelFechaEliminadoValor.Text = "01/01/01"
        '
        'labelFechaEliminado
        '
        Me.labelFechaEliminado.AllowChangeColor = False
        Me.labelFechaEliminado.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaEliminado.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaEliminado.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaEliminado.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelFechaEliminado.Location = New System.Drawing.Point(216, 23)
        Me.labelFechaEliminado.Multiline = True
        Me.labelFechaEliminado.Name = "labelFechaEliminado"
        Me.labelFechaEliminado.ReadOnly = True
        Me.labelFechaEliminado.ResourceKeyForTooltip = Nothing
        Me.labelFechaEliminado.Size = New System.Drawing.Size(63, 18)
        Me.labelFechaEliminado.TabIndex = 25
        Me.labelFechaEliminado.TabStop = False
        Me.labelFechaEliminado.Text = "Eliminado:"
        '
        'WinListViewAcciones
        '
        Me.WinListViewAcciones.AllowColumnReorder = True
        Me.WinListViewAcciones.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.WinListViewAcciones.BackColor = System.Drawing.Color.White
        Me.WinListViewAcciones.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewAcciones.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinListViewAcciones.FullRowSelect = True
        Me.WinListViewAcciones.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.WinListViewAcciones.HideSelection = False
        Me.WinListViewAcciones.Location = New System.Drawing.Point(12, 192)
        Me.WinListViewAcciones.MultiSelect = False
        Me.WinListViewAcciones.Name = "WinListViewAcciones"
        Me.WinListViewAcciones.ResourceKeyForToolTip = Nothing
        Me.WinListViewAcciones.ShowHandCursor = False
        Me.WinListViewAcciones.Size = New System.Drawing.Size(444, 82)
        Me.WinListViewAcciones.TabIndex = 6
        Me.WinListViewAcciones.UseCompatibleStateImageBehavior = False
        Me.WinListViewAcciones.View = System.Windows.Forms.View.Details
        '
        'WinListViewFirmasArchivo
        '
        Me.WinListViewFirmasArchivo.AllowColumnReorder = True
        Me.WinListViewFirmasArchivo.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.WinListViewFirmasArchivo.BackColor = System.Drawing.Color.White
        Me.WinListViewFirmasArchivo.Cursor = System.Windows.Forms.Cursors.Default
        Me.WinListViewFirmasArchivo.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinListViewFirmasArchivo.FullRowSelect = True
        Me.WinListViewFirmasArchivo.HideSelection = False
        Me.WinListViewFirmasArchivo.Location = New System.Drawing.Point(10, 65)
        Me.WinListViewFirmasArchivo.MultiSelect = False
        Me.WinListViewFirmasArchivo.Name = "WinListViewFirmasArchivo"
        Me.WinListViewFirmasArchivo.ResourceKeyForToolTip = Nothing
        Me.WinListViewFirmasArchivo.ShowHandCursor = False
        Me.WinListViewFirmasArchivo.Size = New System.Drawing.Size(444, 110)
        Me.WinListViewFirmasArchivo.TabIndex = 22
        Me.WinListViewFirmasArchivo.UseCompatibleStateImageBehavior = False
        Me.WinListViewFirmasArchivo.View = System.Windows.Forms.View.Details
        '
        'labelFechaIncorporacionValor
        '
        Me.labelFechaIncorporacionValor.AllowChangeColor = False
        Me.labelFechaIncorporacionValor.BackColor = System.Drawing.SystemColors.Window
        Me.labelFechaIncorporacionValor.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelFechaIncorporacionValor.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelFechaIncorporacionValor.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelFechaIncorporacionValor.Location = New System.Drawing.Point(104, 24)
        Me.labelFechaIncorporacionValor.Multiline = True
        Me.labelFechaIncorporacionValor.Name = "labelFechaIncorporacionValor"
        Me.labelFechaIncorporacionValor.ReadOnly = True
        Me.labelFechaIncorporacionValor.ResourceKeyForTooltip = Nothing
        Me.labelFechaIncorporacionValor.Size = New System.Drawing.Size(112, 18)
        Me.labelFechaIncorporacionValor.TabIndex = 24
        Me.labelFechaIncorporacionValor.TabStop = False
        Me.labelFechaIncorporacionValor.Text = "01/01/01"
        '
        'LabelFechaIncorporacion
        '
        Me.LabelFechaIncorporacion.AllowChangeColor = False
        Me.LabelFechaIncorporacion.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFechaIncorporacion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFechaIncorporacion.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFechaIncorporacion.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelFechaIncorporacion.Location = New System.Drawing.Point(6, 23)
        Me.LabelFechaIncorporacion.Multiline = True
        Me.LabelFechaIncorporacion.Name = "LabelFechaIncorporacion"
        Me.LabelFechaIncorporacion.ReadOnly = True
        Me.LabelFechaIncorporacion.ResourceKeyForTooltip = Nothing
        Me.LabelFechaIncorporacion.Size = New System.Drawing.Size(100, 18)
        Me.LabelFechaIncorporacion.TabIndex = 23
        Me.LabelFechaIncorporacion.TabStop = False
        Me.LabelFechaIncorporacion.Text = "F. Incorporación:"
        '
        'LabelFirmas
        '
        Me.LabelFirmas.AllowChangeColor = False
        Me.LabelFirmas.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFirmas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelFirmas.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelFirmas.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelFirmas.Location = New System.Drawing.Point(7, 47)
        Me.LabelFirmas.Multiline = True
        Me.LabelFirmas.Name = "LabelFirmas"
        Me.LabelFirmas.ReadOnly = True
        Me.LabelFirmas.ResourceKeyForTooltip = Nothing
        Me.LabelFirmas.Size = New System.Drawing.Size(65, 18)
        Me.LabelFirmas.TabIndex = 21
        Me.LabelFirmas.TabStop = False
        Me.LabelFirmas.Text = "Firmas:"
        '
        'labelAcciones
        '
        Me.labelAcciones.AllowChangeColor = False
        Me.labelAcciones.BackColor = System.Drawing.SystemColors.Window
        Me.labelAcciones.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelAcciones.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelAcciones.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelAcciones.Location = New System.Drawing.Point(7, 177)
        Me.labelAcciones.Multiline = True
        Me.labelAcciones.Name = "labelAcciones"
        Me.labelAcciones.ReadOnly = True
        Me.labelAcciones.ResourceKeyForTooltip = Nothing
        Me.labelAcciones.Size = New System.Drawing.Size(65, 18)
        Me.labelAcciones.TabIndex = 20
        Me.labelAcciones.TabStop = False
        Me.labelAcciones.Text = "Acciones:"
        Me.labelAcciones.Visible = False
        '
        'listViewDetalles
        '
        Me.listViewDetalles.AllowColumnReorder = True
        Me.listViewDetalles.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.listViewDetalles.BackColor = System.Drawing.Color.White
        Me.listViewDetalles.Cursor = System.Windows.Forms.Cursors.Default
        Me.listViewDetalles.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listViewDetalles.FullRowSelect = True
        Me.listViewDetalles.HideSelection = False
        Me.listViewDetalles.Location = New System.Drawing.Point(2, 196)
        Me.listViewDetalles.MultiSelect = False
        Me.listViewDetalles.Name = "listViewDetalles"
        Me.listViewDetalles.ResourceKeyForToolTip = Nothing
        Me.listViewDetalles.ShowHandCursor = False
        Me.listViewDetalles.Size = New System.Drawing.Size(462, 581)
        Me.listViewDetalles.TabIndex = 3
        Me.listViewDetalles.UseCompatibleStateImageBehavior = False
        Me.listViewDetalles.View = System.Windows.Forms.View.Details
        '
        'LabelContenido
        '
        Me.LabelContenido.AllowChangeColor = False
        Me.LabelContenido.BackColor = System.Drawing.SystemColors.Window
        Me.LabelContenido.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelContenido.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelContenido.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelContenido.Location = New System.Drawing.Point(24, 49)
        Me.LabelContenido.Multiline = True
        Me.LabelContenido.Name = "LabelContenido"
        Me.LabelContenido.ReadOnly = True
        Me.LabelContenido.ResourceKeyForTooltip = Nothing
        Me.LabelContenido.Size = New System.Drawing.Size(106, 17)
        Me.LabelContenido.TabIndex = 45
        Me.LabelContenido.TabStop = False
        Me.LabelContenido.Text = "Tipo Encomenda:"
        '
        'WinGroupBoxInfoAcciones
        '
        Me.WinGroupBoxInfoAcciones.AllowChangeColor = False
        Me.WinGroupBoxInfoAcciones.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.WinGroupBoxInfoAcciones.Controls.Add(Me.WinLabelAccionesrapidas)
        Me.WinGroupBoxInfoAcciones.Controls.Add(Me.panelInfoDocumento)
        Me.WinGroupBoxInfoAcciones.Controls.Add(Me.panelInfoFichero)
        Me.WinGroupBoxInfoAcciones.Controls.Add(Me.panelInfoDirectorio)
        Me.WinGroupBoxInfoAcciones.enabled = True
        Me.WinGroupBoxInfoAcciones.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinGroupBoxInfoAcciones.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinGroupBoxInfoAcciones.Location = New System.Drawing.Point(2, 64)
        Me.WinGroupBoxInfoAcciones.Name = "WinGroupBoxInfoAcciones"
        Me.WinGroupBoxInfoAcciones.Size = New System.Drawing.Size(463, 132)
        Me.WinGroupBoxInfoAcciones.TabIndex = 20
        Me.WinGroupBoxInfoAcciones.TabStop = False
        Me.WinGroupBoxInfoAcciones.text = ""
        Me.WinGroupBoxInfoAcciones.UseLabelTitle = True
        Me.WinGroupBoxInfoAcciones.Visible = False
        '
        'WinLabelAccionesrapidas
        '
        Me.WinLabelAccionesrapidas.AllowChangeColor = False
        Me.WinLabelAccionesrapidas.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.WinLabelAccionesrapidas.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelAccionesrapidas.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelAccionesrapidas.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WinLabelAccionesrapidas.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelAccionesrapidas.Location = New System.Drawing.Point(400, 0)
        Me.WinLabelAccionesrapidas.Multiline = True
        Me.WinLabelAccionesrapidas.Name = "WinLabelAccionesrapidas"
        Me.WinLabelAccionesrapidas.ReadOnly = True
        Me.WinLabelAccionesrapidas.ResourceKeyForTooltip = Nothing
        Me.WinLabelAccionesrapidas.Size = New System.Drawing.Size(54, 19)
        Me.WinLabelAccionesrapidas.TabIndex = 30
        Me.WinLabelAccionesrapidas.TabStop = False
        Me.WinLabelAccionesrapidas.Text = "Accións"
        '
        'panelInfoDocumento
        '
        Me.panelInfoDocumento.AllowChangeColor = False
        Me.panelInfoDocumento.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.panelInfoDocumento.Controls.Add(Me.buttonInfoDocPrepararParaEnviar)
        Me.panelInfoDocumento.Controls.Add(Me.buttonInfoDocComunicacionesVisado)
        Me.panelInfoDocumento.Controls.Add(Me.buttonInfoDocFirmar)
        Me.panelInfoDocumento.Controls.Add(Me.buttonInfoAnadirArchivosTraballo)
        Me.panelInfoDocumento.Controls.Add(Me.buttonInfoDocAutoRetencion)
        Me.panelInfoDocumento.Controls.Add(Me.labelMensajeInfoDocumento)
        Me.panelInfoDocumento.Controls.Add(Me.buttonInfoDocVisadoUrgente)
        Me.panelInfoDocumento.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelInfoDocumento.Location = New System.Drawing.Point(4, 16)
        Me.panelInfoDocumento.Name = "panelInfoDocumento"
        Me.panelInfoDocumento.Size = New System.Drawing.Size(454, 107)
        Me.panelInfoDocumento.TabIndex = 26
        '
        'buttonInfoDocPrepararParaEnviar
        '
        Me.buttonInfoDocPrepararParaEnviar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDocPrepararParaEnviar.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDocPrepararParaEnviar.Image = My.Resources.Resources.iconobotonenviocompleto
        Me.buttonInfoDocPrepararParaEnviar.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.buttonInfoDocPrepararParaEnviar.Location = New System.Drawing.Point(2, 83)
        Me.buttonInfoDocPrepararParaEnviar.Name = "buttonInfoDocPrepararParaEnviar"
        Me.buttonInfoDocPrepararParaEnviar.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDocPrepararParaEnviar.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDocPrepararParaEnviar.Size = New System.Drawing.Size(196, 23)
        Me.buttonInfoDocPrepararParaEnviar.TabIndex = 51
        Me.buttonInfoDocPrepararParaEnviar.Text = "Preparar Trabajo para enviar"
        Me.buttonInfoDocPrepararParaEnviar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDocPrepararParaEnviar.UseVisualStyleBackColor = True
        '
        'buttonInfoDocComunicacionesVisado
        '
        Me.buttonInfoDocComunicacionesVisado.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDocComunicacionesVisado.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDocComunicacionesVisado.Image = My.Resources.Resources.iconobotoncomunicacionvisado
        Me.buttonInfoDocComunicacionesVisado.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoDocComunicacionesVisado.Location = New System.Drawing.Point(2, 57)
        Me.buttonInfoDocComunicacionesVisado.Name = "buttonInfoDocComunicacionesVisado"
        Me.buttonInfoDocComunicacionesVisado.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDocComunicacionesVisado.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDocComunicacionesVisado.Size = New System.Drawing.Size(196, 23)
        Me.buttonInfoDocComunicacionesVisado.TabIndex = 50
        Me.buttonInfoDocComunicacionesVisado.Text = "Comunicaciones visado"
        Me.buttonInfoDocComunicacionesVisado.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDocComunicacionesVisado.UseVisualStyleBackColor = True
        '
        'buttonInfoDocFirmar
        '
        Me.buttonInfoDocFirmar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDocFirmar.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDocFirmar.Image = My.Resources.Resources.iconobotonfirmar
        Me.buttonInfoDocFirmar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoDocFirmar.Location = New System.Drawing.Point(2, 31)
        Me.buttonInfoDocFirmar.Name = "buttonInfoDocFirmar"
        Me.buttonInfoDocFirmar.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDocFirmar.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDocFirmar.Size = New System.Drawing.Size(196, 23)
        Me.buttonInfoDocFirmar.TabIndex = 49
        Me.buttonInfoDocFirmar.Text = "Firmar Documento"
        Me.buttonInfoDocFirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDocFirmar.UseVisualStyleBackColor = True
        '
        'buttonInfoAnadirArchivosTraballo
        '
        Me.buttonInfoAnadirArchivosTraballo.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoAnadirArchivosTraballo.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoAnadirArchivosTraballo.Image = My.Resources.Resources.iconobotonengadirarquivo
        Me.buttonInfoAnadirArchivosTraballo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoAnadirArchivosTraballo.Location = New System.Drawing.Point(2, 5)
        Me.buttonInfoAnadirArchivosTraballo.Name = "buttonInfoAnadirArchivosTraballo"
        Me.buttonInfoAnadirArchivosTraballo.ResourceKeyForBgImage = Nothing
        Me.buttonInfoAnadirArchivosTraballo.ResourceKeyForTooltip = Nothing
        Me.buttonInfoAnadirArchivosTraballo.Size = New System.Drawing.Size(196, 23)
        Me.buttonInfoAnadirArchivosTraballo.TabIndex = 54
        Me.buttonInfoAnadirArchivosTraballo.Text = "Modo Añadir multiples archivos"
        Me.buttonInfoAnadirArchivosTraballo.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoAnadirArchivosTraballo.UseVisualStyleBackColor = True
        '
        'buttonInfoDocAutoRetencion
        '
        Me.buttonInfoDocAutoRetencion.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDocAutoRetencion.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDocAutoRetencion.Image = CType(resources.GetObject("buttonInfoDocAutoRetencion.Image"), System.Drawing.Image)
        Me.buttonInfoDocAutoRetencion.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoDocAutoRetencion.Location = New System.Drawing.Point(2, 4)
        Me.buttonInfoDocAutoRetencion.Name = "buttonInfoDocAutoRetencion"
        Me.buttonInfoDocAutoRetencion.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDocAutoRetencion.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDocAutoRetencion.Size = New System.Drawing.Size(192, 24)
        Me.buttonInfoDocAutoRetencion.TabIndex = 52
        Me.buttonInfoDocAutoRetencion.Text = "Auto Retención del Trabajo"
        Me.buttonInfoDocAutoRetencion.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDocAutoRetencion.UseVisualStyleBackColor = True
        '
        'labelMensajeInfoDocumento
        '
        Me.labelMensajeInfoDocumento.AllowChangeColor = False
        Me.labelMensajeInfoDocumento.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.labelMensajeInfoDocumento.BackColor = System.Drawing.SystemColors.Window
        Me.labelMensajeInfoDocumento.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelMensajeInfoDocumento.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelMensajeInfoDocumento.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelMensajeInfoDocumento.Location = New System.Drawing.Point(199, 2)
        Me.labelMensajeInfoDocumento.Multiline = True
        Me.labelMensajeInfoDocumento.Name = "labelMensajeInfoDocumento"
        Me.labelMensajeInfoDocumento.ReadOnly = True
        Me.labelMensajeInfoDocumento.ResourceKeyForTooltip = Nothing
        Me.labelMensajeInfoDocumento.Size = New System.Drawing.Size(256, 108)
        Me.labelMensajeInfoDocumento.TabIndex = 32
        Me.labelMensajeInfoDocumento.TabStop = False
        Me.labelMensajeInfoDocumento.Text = "Para preparar para envíar de manera que se envíe el documento en la siguiente sincronización pulse"
        '
        'buttonInfoDocVisadoUrgente
        '
        Me.buttonInfoDocVisadoUrgente.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDocVisadoUrgente.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDocVisadoUrgente.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoDocVisadoUrgente.Location = New System.Drawing.Point(2, 30)
        Me.buttonInfoDocVisadoUrgente.Name = "buttonInfoDocVisadoUrgente"
        Me.buttonInfoDocVisadoUrgente.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDocVisadoUrgente.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDocVisadoUrgente.Size = New System.Drawing.Size(192, 23)
        Me.buttonInfoDocVisadoUrgente.TabIndex = 53
        Me.buttonInfoDocVisadoUrgente.Text = "Visado Urgente"
        Me.buttonInfoDocVisadoUrgente.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDocVisadoUrgente.UseVisualStyleBackColor = True
        Me.buttonInfoDocVisadoUrgente.Visible = False
        '
        'panelInfoFichero
        '
        Me.panelInfoFichero.AllowChangeColor = False
        Me.panelInfoFichero.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.panelInfoFichero.Controls.Add(Me.buttonInfoFicheroFirmar)
        Me.panelInfoFichero.Controls.Add(Me.buttonInfoFicheroSustituir)
        Me.panelInfoFichero.Controls.Add(Me.buttonInfoFicheroExcluir)
        Me.panelInfoFichero.Controls.Add(Me.LabelMessageInfoArchivo)
        Me.panelInfoFichero.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelInfoFichero.Location = New System.Drawing.Point(4, 16)
        Me.panelInfoFichero.Name = "panelInfoFichero"
        Me.panelInfoFichero.Size = New System.Drawing.Size(454, 110)
        Me.panelInfoFichero.TabIndex = 28
        '
        'buttonInfoFicheroFirmar
        '
        Me.buttonInfoFicheroFirmar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoFicheroFirmar.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoFicheroFirmar.Image = My.Resources.Resources.iconobotonfirmar
        Me.buttonInfoFicheroFirmar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoFicheroFirmar.Location = New System.Drawing.Point(3, 4)
        Me.buttonInfoFicheroFirmar.Name = "buttonInfoFicheroFirmar"
        Me.buttonInfoFicheroFirmar.ResourceKeyForBgImage = Nothing
        Me.buttonInfoFicheroFirmar.ResourceKeyForTooltip = Nothing
        Me.buttonInfoFicheroFirmar.Size = New System.Drawing.Size(122, 23)
        Me.buttonInfoFicheroFirmar.TabIndex = 46
        Me.buttonInfoFicheroFirmar.Text = "Firmar archivo"
        Me.buttonInfoFicheroFirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoFicheroFirmar.UseVisualStyleBackColor = True
        '
        'buttonInfoFicheroSustituir
        '
        Me.buttonInfoFicheroSustituir.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoFicheroSustituir.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoFicheroSustituir.Image = My.Resources.Resources.iconobotonsustituir
        Me.buttonInfoFicheroSustituir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoFicheroSustituir.Location = New System.Drawing.Point(3, 34)
        Me.buttonInfoFicheroSustituir.Name = "buttonInfoFicheroSustituir"
        Me.buttonInfoFicheroSustituir.ResourceKeyForBgImage = Nothing
        Me.buttonInfoFicheroSustituir.ResourceKeyForTooltip = Nothing
        Me.buttonInfoFicheroSustituir.Size = New System.Drawing.Size(121, 23)
        Me.buttonInfoFicheroSustituir.TabIndex = 45
        Me.buttonInfoFicheroSustituir.Text = "Eliminar archivo"
        Me.buttonInfoFicheroSustituir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoFicheroSustituir.UseVisualStyleBackColor = True
        '
        'buttonInfoFicheroExcluir
        '
        Me.buttonInfoFicheroExcluir.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoFicheroExcluir.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoFicheroExcluir.Image = My.Resources.Resources.iconobotoneliminar
        Me.buttonInfoFicheroExcluir.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoFicheroExcluir.Location = New System.Drawing.Point(3, 64)
        Me.buttonInfoFicheroExcluir.Name = "buttonInfoFicheroExcluir"
        Me.buttonInfoFicheroExcluir.ResourceKeyForBgImage = Nothing
        Me.buttonInfoFicheroExcluir.ResourceKeyForTooltip = Nothing
        Me.buttonInfoFicheroExcluir.Size = New System.Drawing.Size(121, 23)
        Me.buttonInfoFicheroExcluir.TabIndex = 44
        Me.buttonInfoFicheroExcluir.Text = "Eliminar archivo"
        Me.buttonInfoFicheroExcluir.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoFicheroExcluir.UseVisualStyleBackColor = True
        '
        'LabelMessageInfoArchivo
        '
        Me.LabelMessageInfoArchivo.AllowChangeColor = False
        Me.LabelMessageInfoArchivo.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelMessageInfoArchivo.BackColor = System.Drawing.SystemColors.Window
        Me.LabelMessageInfoArchivo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMessageInfoArchivo.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMessageInfoArchivo.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelMessageInfoArchivo.Location = New System.Drawing.Point(125, 2)
        Me.LabelMessageInfoArchivo.Multiline = True
        Me.LabelMessageInfoArchivo.Name = "LabelMessageInfoArchivo"
        Me.LabelMessageInfoArchivo.ReadOnly = True
        Me.LabelMessageInfoArchivo.ResourceKeyForTooltip = Nothing
        Me.LabelMessageInfoArchivo.Size = New System.Drawing.Size(330, 81)
        Me.LabelMessageInfoArchivo.TabIndex = 29
        Me.LabelMessageInfoArchivo.TabStop = False
        Me.LabelMessageInfoArchivo.Text = "Para eliminar este archivo/s de la documentación del proyecto pulse el botón"
        '
        'panelInfoDirectorio
        '
        Me.panelInfoDirectorio.AllowChangeColor = False
        Me.panelInfoDirectorio.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.panelInfoDirectorio.Controls.Add(Me.buttonInfoDirectorioBorrarArchivos)
        Me.panelInfoDirectorio.Controls.Add(Me.buttonInfoDirectoriofirmar)
        Me.panelInfoDirectorio.Controls.Add(Me.buttonInfoDirectorioAnadirfichero)
        Me.panelInfoDirectorio.Controls.Add(Me.LabelMensajeInfoDirectorio)
        Me.panelInfoDirectorio.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelInfoDirectorio.Location = New System.Drawing.Point(4, 16)
        Me.panelInfoDirectorio.Name = "panelInfoDirectorio"
        Me.panelInfoDirectorio.Size = New System.Drawing.Size(454, 107)
        Me.panelInfoDirectorio.TabIndex = 27
        '
        'buttonInfoDirectorioBorrarArchivos
        '
        Me.buttonInfoDirectorioBorrarArchivos.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDirectorioBorrarArchivos.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDirectorioBorrarArchivos.Image = My.Resources.Resources.iconobotoneliminar
        Me.buttonInfoDirectorioBorrarArchivos.Location = New System.Drawing.Point(3, 64)
        Me.buttonInfoDirectorioBorrarArchivos.Name = "buttonInfoDirectorioBorrarArchivos"
        Me.buttonInfoDirectorioBorrarArchivos.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDirectorioBorrarArchivos.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDirectorioBorrarArchivos.Size = New System.Drawing.Size(174, 23)
        Me.buttonInfoDirectorioBorrarArchivos.TabIndex = 50
        Me.buttonInfoDirectorioBorrarArchivos.Text = "Eliminar Archivos en carpeta"
        Me.buttonInfoDirectorioBorrarArchivos.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDirectorioBorrarArchivos.UseVisualStyleBackColor = True
        '
        'buttonInfoDirectoriofirmar
        '
        Me.buttonInfoDirectoriofirmar.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDirectoriofirmar.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDirectoriofirmar.Image = My.Resources.Resources.iconobotonfirmar
        Me.buttonInfoDirectoriofirmar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoDirectoriofirmar.Location = New System.Drawing.Point(3, 34)
        Me.buttonInfoDirectoriofirmar.Name = "buttonInfoDirectoriofirmar"
        Me.buttonInfoDirectoriofirmar.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDirectoriofirmar.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDirectoriofirmar.Size = New System.Drawing.Size(174, 23)
        Me.buttonInfoDirectoriofirmar.TabIndex = 49
        Me.buttonInfoDirectoriofirmar.Text = "Firmar carpeta"
        Me.buttonInfoDirectoriofirmar.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDirectoriofirmar.UseVisualStyleBackColor = True
        '
        'buttonInfoDirectorioAnadirfichero
        '
        Me.buttonInfoDirectorioAnadirfichero.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.buttonInfoDirectorioAnadirfichero.ForeColor = System.Drawing.Color.Black
        Me.buttonInfoDirectorioAnadirfichero.Image = My.Resources.Resources.iconobotonengadirarquivo
        Me.buttonInfoDirectorioAnadirfichero.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.buttonInfoDirectorioAnadirfichero.Location = New System.Drawing.Point(3, 4)
        Me.buttonInfoDirectorioAnadirfichero.Name = "buttonInfoDirectorioAnadirfichero"
        Me.buttonInfoDirectorioAnadirfichero.ResourceKeyForBgImage = Nothing
        Me.buttonInfoDirectorioAnadirfichero.ResourceKeyForTooltip = Nothing
        Me.buttonInfoDirectorioAnadirfichero.Size = New System.Drawing.Size(174, 23)
        Me.buttonInfoDirectorioAnadirfichero.TabIndex = 48
        Me.buttonInfoDirectorioAnadirfichero.Text = "Añadir archivos"
        Me.buttonInfoDirectorioAnadirfichero.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.buttonInfoDirectorioAnadirfichero.UseVisualStyleBackColor = True
        '
        'LabelMensajeInfoDirectorio
        '
        Me.LabelMensajeInfoDirectorio.AllowChangeColor = False
        Me.LabelMensajeInfoDirectorio.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.LabelMensajeInfoDirectorio.BackColor = System.Drawing.SystemColors.Window
        Me.LabelMensajeInfoDirectorio.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelMensajeInfoDirectorio.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelMensajeInfoDirectorio.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.LabelMensajeInfoDirectorio.Location = New System.Drawing.Point(178, 2)
        Me.LabelMensajeInfoDirectorio.Multiline = True
        Me.LabelMensajeInfoDirectorio.Name = "LabelMensajeInfoDirectorio"
        Me.LabelMensajeInfoDirectorio.ReadOnly = True
        Me.LabelMensajeInfoDirectorio.ResourceKeyForTooltip = Nothing
        Me.LabelMensajeInfoDirectorio.Size = New System.Drawing.Size(277, 102)
        Me.LabelMensajeInfoDirectorio.TabIndex = 44
        Me.LabelMensajeInfoDirectorio.TabStop = False
        Me.LabelMensajeInfoDirectorio.Text = "Para anadir archivos a esta carpeta arrástrelos o pulse el botón"
        '
        'WinPanelWorking
        '
        Me.WinPanelWorking.AllowChangeColor = False
        Me.WinPanelWorking.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Me.WinPanelWorking.Controls.Add(Me.WinLabelProgressBar)
        Me.WinPanelWorking.Controls.Add(Me.ProgressBarWorking)
        Me.WinPanelWorking.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelWorking.Location = New System.Drawing.Point(491, 4)
        Me.WinPanelWorking.Name = "WinPanelWorking"
        Me.WinPanelWorking.Size = New System.Drawing.Size(376, 26)
        Me.WinPanelWorking.TabIndex = 9
        Me.WinPanelWorking.Visible = False
        '
        'WinLabelProgressBar
        '
        Me.WinLabelProgressBar.AllowChangeColor = False
        Me.WinLabelProgressBar.BackColor = System.Drawing.SystemColors.Window
        Me.WinLabelProgressBar.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelProgressBar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinLabelProgressBar.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.WinLabelProgressBar.Location = New System.Drawing.Point(5, 4)
        Me.WinLabelProgressBar.Multiline = True
        Me.WinLabelProgressBar.Name = "WinLabelProgressBar"
        Me.WinLabelProgressBar.ReadOnly = True
        Me.WinLabelProgressBar.ResourceKeyForTooltip = Nothing
        Me.WinLabelProgressBar.Size = New System.Drawing.Size(104, 20)
        Me.WinLabelProgressBar.TabIndex = 1
        Me.WinLabelProgressBar.TabStop = False
        Me.WinLabelProgressBar.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ProgressBarWorking
        '
        Me.ProgressBarWorking.AllowChangeColor = False
        Me.ProgressBarWorking.BackColor = System.Drawing.Color.Transparent
        Me.ProgressBarWorking.BorderColor = System.Drawing.Color.FromArgb(121, 147, 169)
        Me.ProgressBarWorking.CurrentStep = 0
        Me.ProgressBarWorking.FirstStepColor = System.Drawing.Color.FromArgb(226, 236, 242)
        Me.ProgressBarWorking.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.ProgressBarWorking.LastStepColor = System.Drawing.Color.FromArgb(46, 94, 124)
        Me.ProgressBarWorking.Location = New System.Drawing.Point(114, 3)
        Me.ProgressBarWorking.Name = "ProgressBarWorking"
        Me.ProgressBarWorking.Orientation = Gui.Forms.WinProgressBar.ProgressOrientation.Horizontal
        Me.ProgressBarWorking.Size = New System.Drawing.Size(259, 21)
        Me.ProgressBarWorking.TabIndex = 0
        Me.ProgressBarWorking.TotalNumberOfSteps = 30
        Me.ProgressBarWorking.WorkingMode = Gui.Forms.WinProgressBar.ProgressWorkingMode.Sequential
        '
        'WinCheckBoxVistaDocumentos
        '
        Me.WinCheckBoxVistaDocumentos.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.WinCheckBoxVistaDocumentos.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinCheckBoxVistaDocumentos.Location = New System.Drawing.Point(0, 0)
        Me.WinCheckBoxVistaDocumentos.Name = "WinCheckBoxVistaDocumentos"
        Me.WinCheckBoxVistaDocumentos.ResourceKeyForTooltip = Nothing
        Me.WinCheckBoxVistaDocumentos.Size = New System.Drawing.Size(104, 24)
        Me.WinCheckBoxVistaDocumentos.TabIndex = 0
        '
        'labelVista
        '
        Me.labelVista.AllowChangeColor = False
        Me.labelVista.BackColor = System.Drawing.SystemColors.Window
        Me.labelVista.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelVista.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelVista.ForeColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.labelVista.Location = New System.Drawing.Point(110, 14)
        Me.labelVista.Multiline = True
        Me.labelVista.Name = "labelVista"
        Me.labelVista.ReadOnly = True
        Me.labelVista.ResourceKeyForTooltip = Nothing
        Me.labelVista.Size = New System.Drawing.Size(286, 22)
        Me.labelVista.TabIndex = 43
        Me.labelVista.TabStop = False
        Me.labelVista.Text = "Documentos"
        Me.labelVista.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.labelVista.Visible = False
        '
        'ToolTipEstr
        '
        Me.ToolTipEstr.AutoPopDelay = 20000
        Me.ToolTipEstr.InitialDelay = 500
        Me.ToolTipEstr.ReshowDelay = 100
        '
        'FormEstructuraDocumental
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(898, 834)
        Me.ControlBox = False
        Me.Controls.Add(Me.labelVista)
        Me.Controls.Add(Me.WinPanelWorking)
        Me.Controls.Add(Me.panelExplorador)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormEstructuraDocumental"
        Me.Controls.SetChildIndex(Me.panelExplorador, 0)
        Me.Controls.SetChildIndex(Me.WinPanelWorking, 0)
        Me.Controls.SetChildIndex(Me.labelVista, 0)
        Me.panelExplorador.ResumeLayout(False)
        Me.panelTree.ResumeLayout(False)
        Me.panelTree.PerformLayout()
        Me.panelDetalles.ResumeLayout(False)
        Me.panelDetalles.PerformLayout()
        Me.PanelGestorArchivos.ResumeLayout(False)
        Me.PanelGestorArchivos.PerformLayout()
        CType(Me.picHelp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picHelpVideo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picturedownTooltip, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureUpToolTip, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelBotones.ResumeLayout(False)
        Me.PanelInfoEstado.ResumeLayout(False)
        Me.PanelInfoEstado.PerformLayout()
        CType(Me.WinPictureBoxCatastro, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictureElemento, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupArchivos.ResumeLayout(False)
        Me.groupArchivos.PerformLayout()
        Me.WinGroupBoxInfoAcciones.ResumeLayout(False)
        Me.WinGroupBoxInfoAcciones.PerformLayout()
        Me.panelInfoDocumento.ResumeLayout(False)
        Me.panelInfoDocumento.PerformLayout()
        Me.panelInfoFichero.ResumeLayout(False)
        Me.panelInfoFichero.PerformLayout()
        Me.panelInfoDirectorio.ResumeLayout(False)
        Me.panelInfoDirectorio.PerformLayout()
        Me.WinPanelWorking.ResumeLayout(False)
        Me.WinPanelWorking.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region


End Class
