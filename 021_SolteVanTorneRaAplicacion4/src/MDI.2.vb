Imports AppUpdater
Imports System.Resources
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa
Imports SolteVan.Avisos
Imports SolteVan.TorneRa.Arquitectos
Imports Generic.Log
Imports SolteVan.EvlaRex.Seguridad.Arquitectos
Imports SolteVan.EvlaRex.Arquitectos

Partial Public Class MDI
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys


#Region " Controles "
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

    'Busqueda sencilla
    Friend WithEvents oBusquedaSencilla As EvlaRex.PanelBusquedaSencilla

    Friend WithEvents oGestorBusquedaAvanzada As EvlaRex.GestorBusquedaAvanzada

    Friend WithEvents imgNoMenuContextual As Gui.Forms.WinPictureBox
    Friend WithEvents imgCaptura As Gui.Forms.WinPictureBox
#End Region

#Region "Inicializaciones"

    'Variables
    Private m_oMDI As MDICode

    Public Sub New()
        MyBase.New()

        ' MDICode is built before InitializeComponent, so none of the form's controls exist
        ' yet when it receives this form. Its menu and delegation setup runs later, from
        ' CommonInit.
        MyClass.m_oMDI = New MDICode(Me)

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Agregar cualquier inicialización después de la llamada a InitializeComponent()
        InicializarColores()

    End Sub

    Friend Sub CommonInit()
        Try
            'Para salvar las limitaciones de .net framework 1.1
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

            'Funciones previas de inicializacion del CommonInit
            'las del CommonInit son para inicializar controles comunes
            'a cualquier TabbedForm
            ConstruyeMenu()
            SetResourceKeys()
            ' This runs after the menu is built and the resource keys are set, so the new
            ' language reaches items that already exist.
            ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            IniciaPanelBusqueda()
            IniciaBarraDeHerramientas()
            IniciaPanelesDecorativos()

            'Este MDI abrirá una aplicación interna con un formulario
            TabbedForm = False

            MyClass.m_oMDI.InicializaMenuContextual()

            MyClass.m_oMDI.AltaDelegacionTramiteTorneRa()

            ' Configuramos el UserControl Expediente
            UcExploradorExpedientes1.InicializarExploradorExpedientes()
            ' This runs last so the user label stays in front of the panels and explorer set
            ' up above it.
            Me.labelUsuario.BringToFront()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            Exit Sub
        Catch ex As Exception
            ' Any other error is logged remotely before the generic message, so the user never
            ' sees the details.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            Exit Sub
        End Try
    End Sub


#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The components container may be Nothing, and it is only disposed when called with
    ''' disposing set to True.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents panelBusqueda As EvlaRex.WinPanelTortafen
    Friend WithEvents oAppUpdater As AppUpdater
    Friend WithEvents panelOcultarLineas3 As EvlaRex.WinPanelTortafen
    Friend WithEvents panelSplitterIzq As EvlaRex.WinPanelTortafen
    Friend WithEvents pictureToken As WinPictureBox
    Friend WithEvents panelIzquierda As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents panelMenuContextual As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents GrupoMenusContextuales As Gui.Forms.WinPanel
    Friend WithEvents labelUsuario As Gui.Forms.WinLabel
    Friend WithEvents labelEstadoToken As Gui.Forms.WinLabel
    Friend WithEvents WinToolTip1 As Gui.Forms.WinToolTip
    Friend WithEvents UcExploradorExpedientes1 As SolteVan.EvlaRex.RegistroDocumental.UcExploradorExpedientes
    Friend WithEvents WinPanelExplorador As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents WinSplitterExplorador As SolteVan.EvlaRex.WinSplitterTortafen
    Friend WithEvents panelOcultarLineas1 As EvlaRex.WinPanelTortafen
    Friend WithEvents ImageListIconos As System.Windows.Forms.ImageList
    Friend WithEvents buttonCerrarTodo As Gui.Forms.WinImageButton
    Friend WithEvents panelLineaPestania As EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelSeparadorExploradorIzquierda As EvlaRex.WinPanelTortafen
    Friend WithEvents winpanelSeparadorExploradorDerecha As EvlaRex.WinPanelTortafen
    Friend WithEvents WinPanelSeparadorIzquierdaPanelExplorador As SolteVan.EvlaRex.WinPanelTortafen
    Friend WithEvents toolBarMenu As Gui.Forms.WinToolbar
    Friend WithEvents panelpestanias As SolteVan.EvlaRex.WinPanelTortafen

#End Region

End Class
