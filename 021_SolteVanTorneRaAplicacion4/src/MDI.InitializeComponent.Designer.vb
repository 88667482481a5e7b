Partial Class MDI
    Inherits Gui.Forms.WinForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDI))
        Me.oAppUpdater = New Global.AppUpdater(Me.components)
        Me.toolBarMenu = New Gui.Forms.WinToolbar
        Me.labelEstadoToken = New Gui.Forms.WinLabel
        Me.pictureToken = New Gui.Forms.WinPictureBox
        Me.WinLabelBarra = New Gui.Forms.WinLabel
        Me.WinLinkLabelAyudaEnLinea = New Gui.Forms.WinLinkLabel
        Me.WinLabelBarra2 = New Gui.Forms.WinLabel
        Me.WinLinkLabelIdioma = New Gui.Forms.WinLinkLabel
        Me.WinPanelSeparadorToolbar = New SolteVan.EvlaRex.WinPanelTortafen
        Me.WinLinkLabelWeb = New Gui.Forms.WinLinkLabel
        Me.ImageListIconos = New System.Windows.Forms.ImageList(Me.components)
        Me.WinToolTip1 = New Gui.Forms.WinToolTip
        Me.WinPanelSeparadorIzquierdaPanelExplorador = New SolteVan.EvlaRex.WinPanelTortafen
        Me.WinSplitterExplorador = New SolteVan.EvlaRex.WinSplitterTortafen
        Me.panelpestanias = New SolteVan.EvlaRex.WinPanelTortafen
        Me.panelLineaPestania = New SolteVan.EvlaRex.WinPanelTortafen
        Me.buttonCerrarTodo = New Gui.Forms.WinImageButton
        Me.tabctlpestanias = New Gui.Forms.WinTabControl
        Me.panelSplitterIzq = New SolteVan.EvlaRex.WinPanelTortafen
        Me.panelBusqueda = New SolteVan.EvlaRex.WinPanelTortafen
        Me.panelOcultarLineas3 = New SolteVan.EvlaRex.WinPanelTortafen
        Me.panelIzquierda = New SolteVan.EvlaRex.WinPanelTortafen
        Me.WinPanelPictureToken = New SolteVan.EvlaRex.WinPanelTortafen
        Me.labelUsuario = New Gui.Forms.WinLabel
        Me.WinPanelSuperiorPicturetoken = New SolteVan.EvlaRex.WinPanelTortafen
        Me.WinPanelDerechaDePanelIzquierda = New SolteVan.EvlaRex.WinPanelTortafen
        Me.panelMenuContextual = New SolteVan.EvlaRex.WinPanelTortafen
        Me.WinPanelInferiorPicturetoken = New SolteVan.EvlaRex.WinPanelTortafen
        Me.GrupoMenusContextuales = New Gui.Forms.WinPanel
        Me.WinPanelExplorador = New SolteVan.EvlaRex.WinPanelTortafen
        Me.winpanelSeparadorExploradorDerecha = New SolteVan.EvlaRex.WinPanelTortafen
        Me.WinPanelSeparadorExploradorIzquierda = New SolteVan.EvlaRex.WinPanelTortafen
        Me.UcExploradorExpedientes1 = New SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
        Me.panelOcultarLineas1 = New SolteVan.EvlaRex.WinPanelTortafen
        CType(Me.oAppUpdater, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.toolBarMenu.SuspendLayout()
        CType(Me.pictureToken, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelpestanias.SuspendLayout()
        CType(Me.buttonCerrarTodo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelIzquierda.SuspendLayout()
        Me.WinPanelPictureToken.SuspendLayout()
        Me.panelMenuContextual.SuspendLayout()
        Me.WinPanelExplorador.SuspendLayout()
        Me.SuspendLayout()
        '
        'oAppUpdater
        '
        Me.oAppUpdater.AppStartConfigPath = "..\Tornera.config"
        Me.oAppUpdater.ChangeDetectionMode = Global.ChangeDetectionModes.ServerManifestCheck
        Me.oAppUpdater.Downloader.DownloadRetryAttempts = 1
        Me.oAppUpdater.Downloader.SecondsBetweenDownloadRetry = 0
        Me.oAppUpdater.Downloader.UpdateRetryAttempts = 1
        Me.oAppUpdater.Poller.AutoStart = False
        Me.oAppUpdater.Poller.DownloadOnDetection = False
        Me.oAppUpdater.UpdateUrl = ""
        '
        'toolBarMenu
        '
        Me.toolBarMenu.AllowChangeColor = False
        Me.toolBarMenu.ButtonSpaceWidth = 5
        Me.toolBarMenu.Controls.Add(Me.labelEstadoToken)
        Me.toolBarMenu.Controls.Add(Me.pictureToken)
        Me.toolBarMenu.Controls.Add(Me.WinLabelBarra)
        Me.toolBarMenu.Controls.Add(Me.WinLinkLabelAyudaEnLinea)
        Me.toolBarMenu.Controls.Add(Me.WinLabelBarra2)
        Me.toolBarMenu.Controls.Add(Me.WinLinkLabelIdioma)
        Me.toolBarMenu.Controls.Add(Me.WinPanelSeparadorToolbar)
        Me.toolBarMenu.Controls.Add(Me.WinLinkLabelWeb)
        Me.toolBarMenu.Dock = System.Windows.Forms.DockStyle.Top
        Me.toolBarMenu.Docktoolbar = True
        Me.toolBarMenu.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.toolBarMenu.Location = New System.Drawing.Point(0, 0)
        Me.toolBarMenu.Name = "toolBarMenu"
        Me.toolBarMenu.Size = New System.Drawing.Size(1048, 42)
        Me.toolBarMenu.TabIndex = 15
        '
        'labelEstadoToken
        '
        Me.labelEstadoToken.AllowChangeColor = False
        Me.labelEstadoToken.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelEstadoToken.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.labelEstadoToken.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelEstadoToken.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Bold)
        Me.labelEstadoToken.ForeColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(122, Byte), Integer))
        Me.labelEstadoToken.Location = New System.Drawing.Point(722, 18)
        Me.labelEstadoToken.Multiline = True
        Me.labelEstadoToken.Name = "labelEstadoToken"
        Me.labelEstadoToken.ReadOnly = True
        Me.labelEstadoToken.ResourceKeyForTooltip = Nothing
        Me.labelEstadoToken.Size = New System.Drawing.Size(108, 12)
        Me.labelEstadoToken.TabIndex = 4
        Me.labelEstadoToken.TabStop = False
        '
        'pictureToken
        '
        Me.pictureToken.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pictureToken.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.pictureToken.Location = New System.Drawing.Point(680, 16)
        Me.pictureToken.Name = "pictureToken"
        Me.pictureToken.ResourceKeyForTooltip = Nothing
        Me.pictureToken.Size = New System.Drawing.Size(47, 19)
        Me.pictureToken.TabIndex = 1
        Me.pictureToken.TabStop = False
        '
        'WinLabelBarra
        '
        Me.WinLabelBarra.AllowChangeColor = False
        Me.WinLabelBarra.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLabelBarra.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.WinLabelBarra.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelBarra.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelBarra.Location = New System.Drawing.Point(916, 16)
        Me.WinLabelBarra.Multiline = True
        Me.WinLabelBarra.Name = "WinLabelBarra"
        Me.WinLabelBarra.ReadOnly = True
        Me.WinLabelBarra.ResourceKeyForTooltip = Nothing
        Me.WinLabelBarra.Size = New System.Drawing.Size(8, 20)
        Me.WinLabelBarra.TabIndex = 21
        Me.WinLabelBarra.TabStop = False
        Me.WinLabelBarra.Text = "|"
        '
        'WinLinkLabelAyudaEnLinea
        '
        Me.WinLinkLabelAyudaEnLinea.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLinkLabelAyudaEnLinea.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLinkLabelAyudaEnLinea.IsBlinking = False
        Me.WinLinkLabelAyudaEnLinea.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabelAyudaEnLinea.Location = New System.Drawing.Point(836, 16)
        Me.WinLinkLabelAyudaEnLinea.Name = "WinLinkLabelAyudaEnLinea"
        Me.WinLinkLabelAyudaEnLinea.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelAyudaEnLinea.Size = New System.Drawing.Size(80, 16)
        Me.WinLinkLabelAyudaEnLinea.TabIndex = 18
        Me.WinLinkLabelAyudaEnLinea.TabStop = True
        Me.WinLinkLabelAyudaEnLinea.Text = "Ayuda en linea"
        '
        'WinLabelBarra2
        '
        Me.WinLabelBarra2.AllowChangeColor = False
        Me.WinLabelBarra2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLabelBarra2.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.WinLabelBarra2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.WinLabelBarra2.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLabelBarra2.Location = New System.Drawing.Point(984, 16)
        Me.WinLabelBarra2.Multiline = True
        Me.WinLabelBarra2.Name = "WinLabelBarra2"
        Me.WinLabelBarra2.ReadOnly = True
        Me.WinLabelBarra2.ResourceKeyForTooltip = Nothing
        Me.WinLabelBarra2.Size = New System.Drawing.Size(8, 20)
        Me.WinLabelBarra2.TabIndex = 16
        Me.WinLabelBarra2.TabStop = False
        Me.WinLabelBarra2.Text = "|"
        '
        'WinLinkLabelIdioma
        '
        Me.WinLinkLabelIdioma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLinkLabelIdioma.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLinkLabelIdioma.IsBlinking = False
        Me.WinLinkLabelIdioma.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabelIdioma.Location = New System.Drawing.Point(990, 16)
        Me.WinLinkLabelIdioma.Name = "WinLinkLabelIdioma"
        Me.WinLinkLabelIdioma.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelIdioma.Size = New System.Drawing.Size(56, 16)
        Me.WinLinkLabelIdioma.TabIndex = 20
        Me.WinLinkLabelIdioma.TabStop = True
        Me.WinLinkLabelIdioma.Text = "Castellano"
        '
        'WinPanelSeparadorToolbar
        '
        Me.WinPanelSeparadorToolbar.AllowChangeColor = False
        Me.WinPanelSeparadorToolbar.BackColor = System.Drawing.Color.DarkGray
        Me.WinPanelSeparadorToolbar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.WinPanelSeparadorToolbar.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelSeparadorToolbar.Location = New System.Drawing.Point(0, 41)
        Me.WinPanelSeparadorToolbar.Name = "WinPanelSeparadorToolbar"
        Me.WinPanelSeparadorToolbar.Size = New System.Drawing.Size(1048, 1)
        Me.WinPanelSeparadorToolbar.TabIndex = 11
        '
        'WinLinkLabelWeb
        '
        Me.WinLinkLabelWeb.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WinLinkLabelWeb.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinLinkLabelWeb.IsBlinking = False
        Me.WinLinkLabelWeb.LinkBehavior = System.Windows.Forms.LinkBehavior.HoverUnderline
        Me.WinLinkLabelWeb.Location = New System.Drawing.Point(922, 16)
        Me.WinLinkLabelWeb.Name = "WinLinkLabelWeb"
        Me.WinLinkLabelWeb.ResourceKeyForTooltip = Nothing
        Me.WinLinkLabelWeb.Size = New System.Drawing.Size(58, 16)
        Me.WinLinkLabelWeb.TabIndex = 19
        Me.WinLinkLabelWeb.TabStop = True
        Me.WinLinkLabelWeb.Text = "Web Tortafen"
        '
        'ImageListIconos
        '
        Me.ImageListIconos.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageListIconos.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageListIconos.TransparentColor = System.Drawing.Color.Transparent
        '
        'WinToolTip1
        '
        Me.WinToolTip1.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.WinToolTip1.Location = New System.Drawing.Point(320, 264)
        Me.WinToolTip1.Name = "WinToolTip1"
        Me.WinToolTip1.Size = New System.Drawing.Size(75, 16)
        Me.WinToolTip1.TabIndex = 17
        Me.WinToolTip1.Text = "WinToolTip1"
        Me.WinToolTip1.Visible = False
        '
        'WinPanelSeparadorIzquierdaPanelExplorador
        '
        Me.WinPanelSeparadorIzquierdaPanelExplorador.AllowChangeColor = False
        Me.WinPanelSeparadorIzquierdaPanelExplorador.Dock = System.Windows.Forms.DockStyle.Right
        Me.WinPanelSeparadorIzquierdaPanelExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelSeparadorIzquierdaPanelExplorador.Location = New System.Drawing.Point(798, 64)
        Me.WinPanelSeparadorIzquierdaPanelExplorador.Name = "WinPanelSeparadorIzquierdaPanelExplorador"
        Me.WinPanelSeparadorIzquierdaPanelExplorador.Size = New System.Drawing.Size(1, 622)
        Me.WinPanelSeparadorIzquierdaPanelExplorador.TabIndex = 23
        Me.WinPanelSeparadorIzquierdaPanelExplorador.Visible = False
        '
        'WinSplitterExplorador
        '
        Me.WinSplitterExplorador.AllowChangeColor = False
        Me.WinSplitterExplorador.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.WinSplitterExplorador.Dock = System.Windows.Forms.DockStyle.Right
        Me.WinSplitterExplorador.Enabled = False
        Me.WinSplitterExplorador.Location = New System.Drawing.Point(799, 64)
        Me.WinSplitterExplorador.MinExtra = 668
        Me.WinSplitterExplorador.MinSize = 0
        Me.WinSplitterExplorador.Name = "WinSplitterExplorador"
        Me.WinSplitterExplorador.Size = New System.Drawing.Size(1, 622)
        Me.WinSplitterExplorador.TabIndex = 31
        Me.WinSplitterExplorador.TabStop = False
        '
        'panelpestanias
        '
        Me.panelpestanias.AllowChangeColor = False
        Me.panelpestanias.Controls.Add(Me.panelLineaPestania)
        Me.panelpestanias.Controls.Add(Me.buttonCerrarTodo)
        Me.panelpestanias.Controls.Add(Me.tabctlpestanias)
        Me.panelpestanias.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelpestanias.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelpestanias.Location = New System.Drawing.Point(191, 42)
        Me.panelpestanias.Name = "panelpestanias"
        Me.panelpestanias.Size = New System.Drawing.Size(609, 22)
        Me.panelpestanias.TabIndex = 29
        '
        'panelLineaPestania
        '
        Me.panelLineaPestania.AllowChangeColor = False
        Me.panelLineaPestania.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelLineaPestania.BackColor = System.Drawing.Color.FromArgb(CType(CType(145, Byte), Integer), CType(CType(155, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.panelLineaPestania.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelLineaPestania.Location = New System.Drawing.Point(552, 21)
        Me.panelLineaPestania.Name = "panelLineaPestania"
        Me.panelLineaPestania.Size = New System.Drawing.Size(96, 8)
        Me.panelLineaPestania.TabIndex = 14
        Me.panelLineaPestania.Visible = False
        '
        'buttonCerrarTodo
        '
        Me.buttonCerrarTodo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.buttonCerrarTodo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.buttonCerrarTodo.DialogResult = System.Windows.Forms.DialogResult.None
        Me.buttonCerrarTodo.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.buttonCerrarTodo.Location = New System.Drawing.Point(565, 2)
        Me.buttonCerrarTodo.Name = "buttonCerrarTodo"
        Me.buttonCerrarTodo.ResourceKeyForImage = Nothing
        Me.buttonCerrarTodo.ResourceKeyForImageDown = Nothing
        Me.buttonCerrarTodo.ResourceKeyForImageOver = Nothing
        Me.buttonCerrarTodo.ResourceKeyForText = Nothing
        Me.buttonCerrarTodo.ResourceKeyForTooltip = Nothing
        Me.buttonCerrarTodo.Size = New System.Drawing.Size(48, 20)
        Me.buttonCerrarTodo.TabIndex = 14
        Me.buttonCerrarTodo.TabStop = False
        Me.buttonCerrarTodo.Visible = False
        '
        'tabctlpestanias
        '
        Me.tabctlpestanias.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabctlpestanias.Font = New System.Drawing.Font("Tahoma", 9.0!)
        Me.tabctlpestanias.iPreviousSelectedIndex = -1
        Me.tabctlpestanias.Location = New System.Drawing.Point(0, 0)
        Me.tabctlpestanias.Name = "tabctlpestanias"
        Me.tabctlpestanias.SelectedIndex = 0
        Me.tabctlpestanias.Size = New System.Drawing.Size(560, 25)
        Me.tabctlpestanias.TabIndex = 13
        Me.tabctlpestanias.Visible = False
        '
        'panelSplitterIzq
        '
        Me.panelSplitterIzq.AllowChangeColor = False
        Me.panelSplitterIzq.Dock = System.Windows.Forms.DockStyle.Left
        Me.panelSplitterIzq.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelSplitterIzq.Location = New System.Drawing.Point(191, 42)
        Me.panelSplitterIzq.Name = "panelSplitterIzq"
        Me.panelSplitterIzq.Size = New System.Drawing.Size(0, 644)
        Me.panelSplitterIzq.TabIndex = 11
        '
        'panelBusqueda
        '
        Me.panelBusqueda.AllowChangeColor = False
        Me.panelBusqueda.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelBusqueda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelBusqueda.Location = New System.Drawing.Point(191, 42)
        Me.panelBusqueda.Name = "panelBusqueda"
        Me.panelBusqueda.Size = New System.Drawing.Size(609, 0)
        Me.panelBusqueda.TabIndex = 33
        '
        'panelOcultarLineas3
        '
        Me.panelOcultarLineas3.AllowChangeColor = False
        Me.panelOcultarLineas3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panelOcultarLineas3.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelOcultarLineas3.Location = New System.Drawing.Point(192, 61)
        Me.panelOcultarLineas3.Name = "panelOcultarLineas3"
        Me.panelOcultarLineas3.Size = New System.Drawing.Size(1, 928)
        Me.panelOcultarLineas3.TabIndex = 9
        '
        'panelIzquierda
        '
        Me.panelIzquierda.AllowChangeColor = False
        Me.panelIzquierda.Controls.Add(Me.WinPanelPictureToken)
        Me.panelIzquierda.Controls.Add(Me.WinPanelSuperiorPicturetoken)
        Me.panelIzquierda.Controls.Add(Me.WinPanelDerechaDePanelIzquierda)
        Me.panelIzquierda.Controls.Add(Me.panelMenuContextual)
        Me.panelIzquierda.Dock = System.Windows.Forms.DockStyle.Left
        Me.panelIzquierda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelIzquierda.Location = New System.Drawing.Point(0, 42)
        Me.panelIzquierda.Name = "panelIzquierda"
        Me.panelIzquierda.Size = New System.Drawing.Size(191, 644)
        Me.panelIzquierda.TabIndex = 3
        '
        'WinPanelPictureToken
        '
        Me.WinPanelPictureToken.AllowChangeColor = False
        Me.WinPanelPictureToken.Controls.Add(Me.labelUsuario)
        Me.WinPanelPictureToken.Dock = System.Windows.Forms.DockStyle.Top
        Me.WinPanelPictureToken.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelPictureToken.Location = New System.Drawing.Point(0, 1)
        Me.WinPanelPictureToken.Name = "WinPanelPictureToken"
        Me.WinPanelPictureToken.Size = New System.Drawing.Size(190, 20)
        Me.WinPanelPictureToken.TabIndex = 35
        '
        'labelUsuario
        '
        Me.labelUsuario.AllowChangeColor = False
        Me.labelUsuario.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelUsuario.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.labelUsuario.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.labelUsuario.Font = New System.Drawing.Font("Tahoma", 7.0!, System.Drawing.FontStyle.Bold)
        Me.labelUsuario.ForeColor = System.Drawing.Color.FromArgb(CType(CType(67, Byte), Integer), CType(CType(99, Byte), Integer), CType(CType(122, Byte), Integer))
        Me.labelUsuario.Location = New System.Drawing.Point(8, 5)
        Me.labelUsuario.Multiline = True
        Me.labelUsuario.Name = "labelUsuario"
        Me.labelUsuario.ReadOnly = True
        Me.labelUsuario.ResourceKeyForTooltip = Nothing
        Me.labelUsuario.Size = New System.Drawing.Size(176, 12)
        Me.labelUsuario.TabIndex = 3
        Me.labelUsuario.TabStop = False
        '
        'WinPanelSuperiorPicturetoken
        '
        Me.WinPanelSuperiorPicturetoken.AllowChangeColor = False
        Me.WinPanelSuperiorPicturetoken.BackColor = System.Drawing.Color.Silver
        Me.WinPanelSuperiorPicturetoken.Dock = System.Windows.Forms.DockStyle.Top
        Me.WinPanelSuperiorPicturetoken.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelSuperiorPicturetoken.Location = New System.Drawing.Point(0, 0)
        Me.WinPanelSuperiorPicturetoken.Name = "WinPanelSuperiorPicturetoken"
        Me.WinPanelSuperiorPicturetoken.Size = New System.Drawing.Size(190, 1)
        Me.WinPanelSuperiorPicturetoken.TabIndex = 13
        '
        'WinPanelDerechaDePanelIzquierda
        '
        Me.WinPanelDerechaDePanelIzquierda.AllowChangeColor = False
        Me.WinPanelDerechaDePanelIzquierda.BackColor = System.Drawing.Color.Silver
        Me.WinPanelDerechaDePanelIzquierda.Dock = System.Windows.Forms.DockStyle.Right
        Me.WinPanelDerechaDePanelIzquierda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelDerechaDePanelIzquierda.Location = New System.Drawing.Point(190, 0)
        Me.WinPanelDerechaDePanelIzquierda.Name = "WinPanelDerechaDePanelIzquierda"
        Me.WinPanelDerechaDePanelIzquierda.Size = New System.Drawing.Size(1, 644)
        Me.WinPanelDerechaDePanelIzquierda.TabIndex = 35
        '
        'panelMenuContextual
        '
        Me.panelMenuContextual.AllowChangeColor = False
        Me.panelMenuContextual.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.panelMenuContextual.Controls.Add(Me.WinPanelInferiorPicturetoken)
        Me.panelMenuContextual.Controls.Add(Me.GrupoMenusContextuales)
        Me.panelMenuContextual.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelMenuContextual.Location = New System.Drawing.Point(0, 20)
        Me.panelMenuContextual.Name = "panelMenuContextual"
        Me.panelMenuContextual.Size = New System.Drawing.Size(191, 620)
        Me.panelMenuContextual.TabIndex = 2
        '
        'WinPanelInferiorPicturetoken
        '
        Me.WinPanelInferiorPicturetoken.AllowChangeColor = False
        Me.WinPanelInferiorPicturetoken.BackColor = System.Drawing.Color.Brown
        Me.WinPanelInferiorPicturetoken.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelInferiorPicturetoken.Location = New System.Drawing.Point(0, 0)
        Me.WinPanelInferiorPicturetoken.Name = "WinPanelInferiorPicturetoken"
        Me.WinPanelInferiorPicturetoken.Size = New System.Drawing.Size(191, 1)
        Me.WinPanelInferiorPicturetoken.TabIndex = 13
        '
        'GrupoMenusContextuales
        '
        Me.GrupoMenusContextuales.AllowChangeColor = False
        Me.GrupoMenusContextuales.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GrupoMenusContextuales.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.GrupoMenusContextuales.Location = New System.Drawing.Point(0, 0)
        Me.GrupoMenusContextuales.Name = "GrupoMenusContextuales"
        Me.GrupoMenusContextuales.Size = New System.Drawing.Size(191, 592)
        Me.GrupoMenusContextuales.TabIndex = 1
        '
        'WinPanelExplorador
        '
        Me.WinPanelExplorador.AllowChangeColor = False
        Me.WinPanelExplorador.Controls.Add(Me.winpanelSeparadorExploradorDerecha)
        Me.WinPanelExplorador.Controls.Add(Me.WinPanelSeparadorExploradorIzquierda)
        Me.WinPanelExplorador.Controls.Add(Me.UcExploradorExpedientes1)
        Me.WinPanelExplorador.Dock = System.Windows.Forms.DockStyle.Right
        Me.WinPanelExplorador.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelExplorador.Location = New System.Drawing.Point(800, 42)
        Me.WinPanelExplorador.Name = "WinPanelExplorador"
        Me.WinPanelExplorador.Size = New System.Drawing.Size(248, 644)
        Me.WinPanelExplorador.TabIndex = 22
        Me.WinPanelExplorador.Visible = False
        '
        'winpanelSeparadorExploradorDerecha
        '
        Me.winpanelSeparadorExploradorDerecha.AllowChangeColor = False
        Me.winpanelSeparadorExploradorDerecha.Dock = System.Windows.Forms.DockStyle.Right
        Me.winpanelSeparadorExploradorDerecha.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.winpanelSeparadorExploradorDerecha.Location = New System.Drawing.Point(247, 0)
        Me.winpanelSeparadorExploradorDerecha.Name = "winpanelSeparadorExploradorDerecha"
        Me.winpanelSeparadorExploradorDerecha.Size = New System.Drawing.Size(1, 644)
        Me.winpanelSeparadorExploradorDerecha.TabIndex = 11
        '
        'WinPanelSeparadorExploradorIzquierda
        '
        Me.WinPanelSeparadorExploradorIzquierda.AllowChangeColor = False
        Me.WinPanelSeparadorExploradorIzquierda.Dock = System.Windows.Forms.DockStyle.Left
        Me.WinPanelSeparadorExploradorIzquierda.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.WinPanelSeparadorExploradorIzquierda.Location = New System.Drawing.Point(0, 0)
        Me.WinPanelSeparadorExploradorIzquierda.Name = "WinPanelSeparadorExploradorIzquierda"
        Me.WinPanelSeparadorExploradorIzquierda.Size = New System.Drawing.Size(1, 644)
        Me.WinPanelSeparadorExploradorIzquierda.TabIndex = 10
        '
        'UcExploradorExpedientes1
        '
        Me.UcExploradorExpedientes1.Activo = True
        Me.UcExploradorExpedientes1.AllowChangeColor = False
        Me.UcExploradorExpedientes1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcExploradorExpedientes1.BackColor = System.Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.UcExploradorExpedientes1.Location = New System.Drawing.Point(4, 1)
        Me.UcExploradorExpedientes1.Modo = CType(0, Byte)
        Me.UcExploradorExpedientes1.Name = "UcExploradorExpedientes1"
        Me.UcExploradorExpedientes1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.UcExploradorExpedientes1.Size = New System.Drawing.Size(240, 640)
        Me.UcExploradorExpedientes1.TabIndex = 1
        Me.UcExploradorExpedientes1.TipoExplorador = CType(0, Byte)
        '
        'panelOcultarLineas1
        '
        Me.panelOcultarLineas1.AllowChangeColor = False
        Me.panelOcultarLineas1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelOcultarLineas1.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.panelOcultarLineas1.Font = New System.Drawing.Font("Tahoma", 10.0!)
        Me.panelOcultarLineas1.Location = New System.Drawing.Point(193, 63)
        Me.panelOcultarLineas1.Name = "panelOcultarLineas1"
        Me.panelOcultarLineas1.Size = New System.Drawing.Size(879, 8)
        Me.panelOcultarLineas1.TabIndex = 27
        '
        'MDI
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(230, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1072, 686)
        Me.Controls.Add(Me.WinPanelSeparadorIzquierdaPanelExplorador)
        Me.Controls.Add(Me.WinSplitterExplorador)
        Me.Controls.Add(Me.panelpestanias)
        Me.Controls.Add(Me.panelSplitterIzq)
        Me.Controls.Add(Me.panelBusqueda)
        Me.Controls.Add(Me.WinToolTip1)
        Me.Controls.Add(Me.panelOcultarLineas3)
        Me.Controls.Add(Me.panelIzquierda)
        Me.Controls.Add(Me.WinPanelExplorador)
        Me.Controls.Add(Me.toolBarMenu)
        Me.Controls.Add(Me.panelOcultarLineas1)
        ' The form's .resx is not among the sources: without it the form keeps the default icon.
        Try
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Catch ex As System.Resources.MissingManifestResourceException
        End Try
        Me.IsMdiContainer = True
        Me.Name = "MDI"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TorneRa"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Controls.SetChildIndex(Me.panelOcultarLineas1, 0)
        Me.Controls.SetChildIndex(Me.toolBarMenu, 0)
        Me.Controls.SetChildIndex(Me.WinPanelExplorador, 0)
        Me.Controls.SetChildIndex(Me.panelIzquierda, 0)
        Me.Controls.SetChildIndex(Me.panelOcultarLineas3, 0)
        Me.Controls.SetChildIndex(Me.WinToolTip1, 0)
        Me.Controls.SetChildIndex(Me.panelBusqueda, 0)
        Me.Controls.SetChildIndex(Me.panelSplitterIzq, 0)
        Me.Controls.SetChildIndex(Me.panelpestanias, 0)
        Me.Controls.SetChildIndex(Me.WinSplitterExplorador, 0)
        Me.Controls.SetChildIndex(Me.WinPanelSeparadorIzquierdaPanelExplorador, 0)
        CType(Me.oAppUpdater, System.ComponentModel.ISupportInitialize).EndInit()
        Me.toolBarMenu.ResumeLayout(False)
        Me.toolBarMenu.PerformLayout()
        CType(Me.pictureToken, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelpestanias.ResumeLayout(False)
        CType(Me.buttonCerrarTodo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelIzquierda.ResumeLayout(False)
        Me.WinPanelPictureToken.ResumeLayout(False)
        Me.WinPanelPictureToken.PerformLayout()
        Me.panelMenuContextual.ResumeLayout(False)
        Me.WinPanelExplorador.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
