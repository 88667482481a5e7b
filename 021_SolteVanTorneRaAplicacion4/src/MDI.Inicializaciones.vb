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



    'Busqueda sencilla


#End Region

#Region "Inicializaciones"

    'Variables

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


#End Region

End Class
