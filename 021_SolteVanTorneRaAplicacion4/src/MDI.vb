' Declares the state of the MDI main window: fields for its main menu bar and menu items, search
' components, an explorer control, a token indicator, a tool bar, a tab control, layout panels and
' an updater component, plus a shared constructor. The whole class is compiled only when the
' _MyType compilation constant is not "Empty", so setting it to Empty removes MDI from the build.
' Most fields are declared WithEvents, which lets methods of the class handle their events through
' Handles clauses. The shared constructor sets a process-wide flag the first time the type is
' used, before any instance exists.
#If _MyType <> "Empty" Then

Imports SolteVan.ComponentesDeServidor

Imports Gui.Forms
Partial Public Class MDI
    Inherits WinForm

    Implements Generic.Resources.IResourceKeys

    'Objeto que implementa la barra de menus principal, y que necesariamente es
    'de tipo <i>IMDI</i>, cualquier aplicación MDI que utilice
    'la arquitectura de <b>TORTAFEN</b>.
    '
    Private m_oMDI As MDICode

    ''' <summary>
    ''' Friend lets other code in the same assembly reach each menu item, and WithEvents lets
    ''' handlers in this class bind to it through Handles clauses. Assigning a new object to a
    ''' WithEvents field detaches those handlers from the old object and attaches them to the new
    ''' one, so an item replaced at run time keeps its handlers. Assigning Nothing leaves them
    ''' unattached until another object is assigned.
    ''' </summary>
    Friend WithEvents MenuPrincipal As Gui.Forms.WinMainMenu
    Friend WithEvents MenuArchivo As Gui.Forms.WinMenuItem
    Friend WithEvents MenuEnviarRecibir As Gui.Forms.WinMenuItem
    Friend WithEvents MenuImportarExpediente As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevo As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevoArquitecto As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevoExpediente As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevoPersona As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevoOrganismo As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevoBanco As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevoColegio As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevoRegistro As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoColaVisado As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoSalir As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscar As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarArquitecto As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarExpediente As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarDocumento As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarPersona As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarOrganismo As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarEncargante As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarColegio As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarBanco As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarOficinaBancaria As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoBuscarRegistro As Gui.Forms.WinMenuItem
    Friend WithEvents MenuWebTORTAFEN As Gui.Forms.WinMenuItem
    Friend WithEvents MenuInformes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuInformesSolicitar As Gui.Forms.WinMenuItem
    Friend WithEvents MenuInformesMisInformes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientas As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasEditorHTML As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRTFVisor As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasLogin As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasSincronizaTablaCertificados As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasCompruebaNuevaVersion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasAltaAutorizado As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasGestionAutorizados As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasCambiarIdioma As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasBackup As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRestore As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasValoresUsuario As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRenuevaCertificado As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRotarPdfs As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRegistrarCapicom As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasFirmarPdf As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasVerCertificados As Gui.Forms.WinMenuItem
    Friend WithEvents MenuVerExplorardorExpedientes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasColoresUsuario As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionPermisos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAutenticacion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAvisos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAvisosPendientes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAvisosHistorico As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionProteccionContrasena As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionArqAutorizados As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionCertificados As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionComprobarActualizacionesVersion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionObtenerUltimosArchivosVersion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyuda As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaContenidos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaFAQ As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaOnline As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaAcercaDe As Gui.Forms.WinMenuItem
    Friend WithEvents MenuVacio As Gui.Forms.WinMenuItem
    Friend WithEvents MenuActualizaciones As Gui.Forms.WinMenuItem
    Friend WithEvents MenuVentana As Gui.Forms.WinMenuItem
    ''' <summary>
    ''' Both search components come from SolteVan.EvlaRex. Like every WithEvents field they start as
    ''' Nothing, so a handler bound to them by Handles can only fire once an instance has been
    ''' assigned.
    ''' </summary>
    Friend WithEvents oBusquedaSencilla As SolteVan.EvlaRex.PanelBusquedaSencilla
    Friend WithEvents oGestorBusquedaAvanzada As SolteVan.EvlaRex.GestorBusquedaAvanzada
    Friend WithEvents imgNoMenuContextual As Gui.Forms.WinPictureBox
    Friend WithEvents imgCaptura As Gui.Forms.WinPictureBox
    ''' <summary>
    ''' Unlike its neighbours, FormSplashAcercaDe is not WithEvents, so its events cannot be bound
    ''' with Handles clauses; handlers for it would have to be attached with AddHandler.
    ''' </summary>
    Friend FormSplashAcercaDe As Generic.UtilityForms.FormSplash
    ''' <summary>
    ''' A plain Boolean, so it starts as False for each new MDI instance. Being Friend, any code in
    ''' the same assembly can read or set it.
    ''' </summary>
    Friend m_bSincronizando As Boolean
    Friend WithEvents labelEstadoToken As Gui.Forms.WinLabel

    ''' <summary>
    ''' Public and not WithEvents, so any code holding a reference to the form can replace it, and
    ''' its events are not wired through Handles clauses. It holds Nothing until something assigns
    ''' it.
    ''' </summary>
    Public m_oExplorador As SolteVan.EvlaRex.RegistroDocumental.FormExplorador
    ''' <summary>
    ''' Typed as the IContainer interface, so any implementation of it can be assigned; it stays
    ''' Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The panels typed WinPanelTortafen and the splitter typed WinSplitterTortafen come from
    ''' SolteVan.EvlaRex. Labels, link labels, buttons, picture boxes, the tool bar, the tool tip
    ''' and the tab control come from Gui.Forms, as does GrupoMenusContextuales, which is a plain
    ''' WinPanel.
    ''' </summary>
    Friend WithEvents panelBusqueda As SolteVan.EvlaRex.WinPanelTortafen
    ''' <summary>
    ''' The Global prefix makes the name resolve from the root namespace. Without it, a type named
    ''' AppUpdater inside SolteVan or its child namespaces would be chosen instead.
    ''' </summary>
    Friend WithEvents oAppUpdater As Global.AppUpdater
    Friend WithEvents panelOcultarLineas3 As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelSplitterIzq As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents pictureToken As Gui.Forms.WinPictureBox
    Friend WithEvents panelIzquierda As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelMenuContextual As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents GrupoMenusContextuales As Gui.Forms.WinPanel
    Friend WithEvents labelUsuario As Gui.Forms.WinLabel
    Friend WithEvents WinToolTip1 As Gui.Forms.WinToolTip
    ''' <summary>
    ''' Shares the SolteVan.EvlaRex.RegistroDocumental namespace with m_oExplorador, but unlike that
    ''' field it is Friend and WithEvents, so its events can be handled by Handles clauses in this
    ''' class.
    ''' </summary>
    Friend WithEvents UcExploradorExpedientes1 As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
    Friend WithEvents WinPanelExplorador As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinSplitterExplorador As SolteVan.EvlaRex.WinSplitterTortafen
    Friend WithEvents panelOcultarLineas1 As SolteVan.EvlaRex.WinPanelTortafen
    ''' <summary>
    ''' The one field typed directly from System.Windows.Forms rather than from a wrapper library.
    ''' As an ImageList it holds images that other controls can refer to by index or key.
    ''' </summary>
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents buttonCerrarTodo As Gui.Forms.WinImageButton
    Friend WithEvents panelLineaPestania As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelSeparadorExploradorIzquierda As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents winpanelSeparadorExploradorDerecha As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelSeparadorIzquierdaPanelExplorador As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents toolBarMenu As Gui.Forms.WinToolbar
    Friend WithEvents panelpestanias As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents tabctlpestanias As Gui.Forms.WinTabControl
    Friend WithEvents WinPanelSeparadorToolbar As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelPictureToken As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelSuperiorPicturetoken As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelDerechaDePanelIzquierda As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelInferiorPicturetoken As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinLinkLabelWeb As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelIdioma As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLinkLabelAyudaEnLinea As Gui.Forms.WinLinkLabel
    Friend WithEvents WinLabelBarra2 As Gui.Forms.WinLabel
    Friend WithEvents WinLabelBarra As Gui.Forms.WinLabel

    ''' <summary>
    ''' The shared constructor runs once per process, before the first MDI is created or a shared
    ''' member of MDI is used. It sets Constantes.TORNERA to True for the whole process and never
    ''' sets it back. Code that reads the flag before MDI is first touched still sees the earlier
    ''' value, so this type must be touched before anything that depends on the flag.
    ''' </summary>
    Shared Sub New()
        ''''''''''''''''''''''''''''''''''''''''''''''''
        '' Para la versión TORNERA
        ''''''''''''''''''''''''''''''''''''''''''''''''
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
    End Sub

End Class
#End If
