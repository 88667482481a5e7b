' Declares the application's main window, a WinForm subclass implementing IResourceKeys that holds
' the panels, picture boxes, search components, splash form and menu tree as fields. Almost all of
' these are WithEvents fields, so handlers in other parts of this partial class can attach to them
' through Handles clauses. The MDICode instance, the synchronization flag and the explorer form
' reference are declared here without being assigned. Before any instance exists, the shared
' constructor sets the TORNERA flag, so that setting is in place when the form builds its
' controls.
Partial Public Class MDI
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys


#Region "Instancia MDICode para gestionar eventos, etc..."
    ''' <summary>
    ''' Only members of MDI, in any of its partial parts, can read or set this field. It stays
    ''' Nothing until assigned, so any use must come after that assignment.
    ''' </summary>
    Private m_oMDI As MDICode
#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Holds designer components. It is declared without WithEvents, so no Handles clause can bind
    ''' to it, and it is Nothing until assigned.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, assigning a new control to one moves its Handles-bound
    ''' handlers from the old control to the new one. Replacing a control at run time therefore
    ''' keeps its event wiring.
    ''' </summary>
    Friend WithEvents panelOcultarLineas1 As SolteVan.EvlaRex.WinPanelTortafen
    ''' <summary>
    ''' Unlike its neighbours, this field lacks WithEvents, so no Handles clause can bind to the
    ''' splash form's events. Any handler for it must be attached with AddHandler.
    ''' </summary>
    Friend FormSplashAcercaDe As Generic.UtilityForms.FormSplash
    Friend WithEvents WinPanelExplorador As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelIzquierda As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelSplitterIzq As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelOcultarLineas3 As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelLineaPestania As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents imgCaptura As Gui.Forms.WinPictureBox
    Friend WithEvents imgNoMenuContextual As Gui.Forms.WinPictureBox
    ''' <summary>
    ''' The simple search panel and the advanced search manager further down are separate WithEvents
    ''' fields, each with its own event bindings.
    ''' </summary>
    Friend WithEvents oBusquedaSencilla As SolteVan.EvlaRex.PanelBusquedaSencilla
    Friend WithEvents winpanelSeparadorExploradorDerecha As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelpestanias As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents MenuVentana As Gui.Forms.WinMenuItem
    Friend WithEvents MenuVacio As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaAcercaDe As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaOnline As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaFAQ As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyudaContenidos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAyuda As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionCertificados As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionArqAutorizados As Gui.Forms.WinMenuItem
    Friend WithEvents oGestorBusquedaAvanzada As SolteVan.EvlaRex.GestorBusquedaAvanzada
    Friend WithEvents MenuPrincipal As Gui.Forms.WinMainMenu
    Friend WithEvents MenuArchivo As Gui.Forms.WinMenuItem
    Friend WithEvents MenuEnviarRecibir As Gui.Forms.WinMenuItem
    Friend WithEvents MenuImportarExpediente As Gui.Forms.WinMenuItem
    Friend WithEvents MenuArchivoNuevo As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionProteccionContrasena As Gui.Forms.WinMenuItem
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
    Friend WithEvents MenuAdministracionAvisosHistorico As Gui.Forms.WinMenuItem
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
    Friend WithEvents MenuAdministracionAvisosPendientes As Gui.Forms.WinMenuItem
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
    Friend WithEvents MenuAdministracionAvisos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasValoresUsuario As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRenuevaCertificado As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRotarPdfs As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasRegistrarCapicom As Gui.Forms.WinMenuItem
    Friend WithEvents panelBusqueda As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents MenuVerExplorardorExpedientes As Gui.Forms.WinMenuItem
    Friend WithEvents MenuHerramientasColoresUsuario As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracion As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionPermisos As Gui.Forms.WinMenuItem
    Friend WithEvents MenuAdministracionAutenticacion As Gui.Forms.WinMenuItem

#End Region

#Region "Variables privadas globales"

    ''' <summary>
    ''' Friend access lets any code in the same assembly set this flag. As a Boolean field it starts
    ''' False, so no synchronization is in progress until something sets it.
    ''' </summary>
    Friend m_bSincronizando As Boolean  'Variable usada para saber si el usuario esta empleando una clase Proxy de Sincronizacion (Ventana SincronizacionManual).

    ''' <summary>
    ''' This field is Public and lacks WithEvents. Any caller can read or replace the explorer form,
    ''' and its events cannot be bound with Handles. It is Nothing until assigned, so callers must
    ''' check it before use.
    ''' </summary>
    Public m_oExplorador As SolteVan.EvlaRex.RegistroDocumental.FormExplorador

#End Region

    ''' <summary>
    ''' Shared constructor: it runs once, before the first MDI instance is built or any shared
    ''' member is used, so the TORNERA flag is already set when the designer code creates the
    ''' child controls. If it throws, every later use of the MDI type fails with
    ''' TypeInitializationException.
    ''' </summary>
    Shared Sub New()
        ' TORNERA is accessed through its type name, so this assignment changes shared state for
        ' the whole process, not just for MDI instances.
        SolteVan.ComponentesDeServidor.Constantes.TORNERA = True
    End Sub

End Class
