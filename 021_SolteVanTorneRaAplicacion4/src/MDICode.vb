Option Strict On
Option Explicit On

Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Arquitectos
Imports Generic.UtilityForms
Imports System.IO
Imports SolteVan.TorneRa

Partial Public Class MDICode


#Region "Constantes"

    ''' <summary>
    ''' Para el número de veces que se puede intentar loguearse en la aplicación.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const REINTENTOS_LOGIN As String = "ReintentosLogin"

    ''' <summary>
    ''' constante de altura del panel , con el panel de busquedas abierto.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ALTURA_PANEL_BUSQUEDA_ABIERTO As Integer = 60

    ''' <summary>
    ''' constante de altura del panel , con el panel de busquedas cerrado.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ALTURA_PANEL_BUSQUEDA_CERRADO As Integer = 0

    ''' <summary>
    ''' Clave en resourcespool de vgelocidad de expansión y contracción del 
    ''' panel de búsquedas.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_CONSTANTE_DESPLAZAMIENTO As String = "VelocidadExpansionContraccion"

    ''' <summary>
    ''' Clave en resourcespool de vgelocidad de expansión y contracción del 
    ''' panel del menú de gestión de arquitectos
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_DESPLAZAMIENTO_MENU_CONTEXTUAL As String = "VelocidadDeslizamientoMenuContextual"

    Private Const KEY_IMG_NO_MENU_CTXT As String = "imagenNoMenuContextual"

    ''' <summary>
    ''' Resource keys of the status images for a removed, rejected and inserted token.
    ''' </summary>
    Private Const KEY_IMAGEN_TOKEN_EXTRAIDO As String = "imgTokenOutEstudio"

    Private Const KEY_IMAGEN_TOKEN_ERRONEO As String = "imgTokenForbiddenEstudio"

    Private Const KEY_IMAGEN_TOKEN_INTRODUCIDO As String = "imgTokenInEstudio"

    ''' <summary>
    ''' Constante que indica el key del texto cuando el token no está insertado
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TEXTO_TOKEN_EXTRAIDO As String = "TextTokenExtraido"

    ''' <summary>
    ''' Constante que indica el key del texto cuando el token está insertado
    ''' </summary>
    ''' <remarks></remarks>
    Private Const TEXTO_TOKEN_INTRODUCIDO As String = "TextTokenIntroducido"

    ''' <summary>
    ''' Texto para mostrar la ausencia de resultados en la búsqueda
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TEXT_BUSQUEDA_SIN_RESULTADOS As String = "TextBusquedaSinResultados"

    ''' <summary>
    ''' Texto explicativo cuando se quiere insertar el token
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_INSERTAR_TOKEN As String = "TextInsertarToken"

    ''' <summary>
    ''' Texto de error cuando el usuario no es propietario
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_ERROR_NO_PROPIETARIO As String = "TextErrorNoPropietario"

    ''' <summary>
    ''' Texto explicativo cuando se quiere insertar un token de un arquitecto que
    ''' ya está autorizado
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_ARQUITECTO_YA_AUTORIZADO As String = "TextArquitectoYaAutorizado"

    ''' <summary>
    ''' KEY del modulo de recursos que contiene el texto de error cuando el token es necesario.
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TOKEN_NO_INTRODUCIDO As String = "TextErrorTokenNecesario"

    ''' <summary>
    ''' Clave que representa el Botón imagen de Enviando
    ''' </summary>
    Private Const CLAVE_IMAGEN_ENVIAR As String = "imgEnviando"

    ''' <summary>
    ''' Clave que representa el Botón imagen de Recibiendo
    ''' </summary>
    Private Const CLAVE_IMAGEN_RECIBIR As String = "imgRecibiendo"

    ''' <summary>
    ''' Constante para la clave donde guardas el texto para decir que tu identidad ha sido validada con el
    ''' token
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TEXTO_TOKEN_IN As String = "TextIdentificado"

    ''' <summary>
    ''' Constante para la clave donde guardas el texto para decir que tu identidad no está validada con el
    ''' token
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TEXTO_TOKEN_KO As String = "TextNoAutorizado"

    ''' <summary>
    ''' Constante para la clave donde guardas el texto para decir que tienes que reconectar tu token
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TEXTO_TOKEN_OUT As String = "TextNoIdentificado"

    ''' <summary>
    ''' Clave del fichero de configuración donde se encuentra la url de acceso
    ''' a la página principal.
    ''' </summary>
    Private Const KEY_URL_TORTAFEN As String = "UrlTORTAFEN"

    ''' <summary>
    ''' Clave del fichero de configuración donde se encuentra la url de acceso
    ''' a la página de ayuda.
    ''' </summary>
    Private Const KEY_URL_AYUDA As String = "UrlAyuda"

    ''' <summary>
    ''' Clave del fichero de configuración donde se encuentra la url de acceso
    ''' a la página de ayuda online.
    ''' </summary>
    Private Const KEY_URL_AYUDA_ON_LINE As String = "UrlAyudaOnLine"

    ''' <summary>
    ''' Clave del fichero de configuración donde se encuentra el ejecutable
    ''' de la ayuda online.
    ''' </summary>
    Private Const KEY_EXE_AYUDA_ON_LINE As String = "ExeAyudaOnLine"

    ''' <summary>
    ''' Clave del fichero de configuración donde se encuentra el nombre del proceso de la ayuda
    ''' online, por si hay que matarlo (o esperar a que acabe).
    ''' </summary>
    Private Const KEY_PROCESO_AYUDA_ON_LINE As String = "ProcesoAyudaOnline"

    ''' <summary>
    ''' Clave del fichero de configuracion donde se encuentra la url de acceso
    ''' a la pagina de FAQ
    ''' </summary>
    Private Const KEY_URL_AYUDA_FAQ As String = "UrlFAQ"

    ''' <summary>
    ''' Nombre de la clave en el fichero de configuración donde se encuentra
    ''' la ruta al fichero mdb.
    ''' </summary>
    Private Const NOMBRE_DE_CLAVE_FICHERO_MDB As String = "DDBB Local Path"

    ''' <summary>
    ''' Constante del texto que sale cuado se pide un token que no coincide con la identidad
    ''' </summary>
    ''' <remarks></remarks>
    Private Const KEY_TEXT_IDENTIDAD_TOKEN_NO_COINCIDE As String = "TextIdentidadTokenNoCoincide"

    ''' <summary>
    ''' Clave del Label de la barra de estado de la ventana principal de la aplicación
    ''' </summary>
    Private Const CONST_LABEL_ESTADO_TOKEN As String = "labelEstadoToken"

    ''' <summary>
    ''' Constante para definir la delegación digital en función de la configuración
    ''' </summary>
    Private Const DELEGACION_DIGITAL As String = "CodDelegacionDigital"

    ''' <summary>
    ''' Constante para indicar que se debe insertar el token de un arquitecto autorizado antes de realizar una gestión
    ''' </summary>
    Private Const KEY_INSERTAR_TOKEN_AUTORIZADO_PERMISO_GESTION As String = "TextErrorTokenPropietarioNecesario"

    Private KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"

#End Region


#Region "Constantes"

    Private Const ENTIDAD_PERSONA As Integer = -1
    Private Const ENTIDAD_COLEGIO As Integer = 5
    Private Const ENTIDAD_DELEGACION As Integer = 6
    Private Const ENTIDAD_BANCO As Integer = 7
    Private Const ENTIDAD_OFICINA As Integer = 8

#End Region

#Region "Atributos"

    ''' <summary>
    ''' WithEvents lets Handles clauses in other parts of this class bind to these objects.
    ''' Assigning a new instance moves the handlers to it.
    ''' </summary>
    Private WithEvents m_oFormAsistenteDocNuevo As FormWizardNuevo
    Private WithEvents m_frmMeMDI As MDI
    ''' <summary>
    ''' Flag que informa de si el panel de búsquedas está abierto o cerrado.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_bPanelBusquedaVisible As Boolean

#End Region

#Region "Atributos"

    ''' <summary>
    ''' Campo privado en el que se guarda el número máximo de resultados que se devuelven en cada búsqueda simple.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_iNumeroResultadosPorPagina As Integer
    ''' <summary>
    ''' This must be assigned before PanelBusquedaVisible is set, because it is moved in step
    ''' with the search panel. If it is Nothing, the setter fails and the error is logged.
    ''' </summary>
    Private m_pnlInicio As PanelInicio
    ''' <summary>
    ''' Ventana de gestion de usuarios
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents m_frmUsuarios As FormGestionUsuariosTorneRa

    Private m_bCapturaPantalla As Boolean
    Private m_bCerrando As Boolean
    Private m_bLoad As Boolean
    Private m_bAltaAutorizadoEnProceso As Boolean

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Gestiona el control de toques de tokens
    ''' </summary>
    Private WithEvents m_oControladorToken As GestorToken

#End Region

#Region "Propiedades públicas"

    ''' <summary>
    ''' Establece o devuelve el flag que indica si el panel búsqueda está visible o no.
    ''' </summary>
    ''' <value>Se puede pasar un valor "True" o "False" al flag.</value>
    ''' <returns>Un booleano con "True" si el panel búsqueda está visible, y con "False" si está oculto.</returns>
    ''' <remarks></remarks>
    Friend Property PanelBusquedaVisible() As Boolean
        Get
            Return m_bPanelBusquedaVisible
        End Get
        Set(ByVal value As Boolean)
            ' The flag is stored before the panels move, so it holds the requested state even
            ' if the slide fails partway.
            Try
                'Se guarda el valor del flag.
                m_bPanelBusquedaVisible = value

                ' This follows the requested value, which is set before the animation starts
                ' rather than when it ends.
                m_frmMeMDI.oBusquedaSencilla.HabilitaRetornoParaBuscar = value

                'Se obtiene la constante de desplazamiento (leida del recurso)
                Dim iDesplazamiento As Integer = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_CONSTANTE_DESPLAZAMIENTO))

                'Se van moviendo los Paneles el alto del panel búsqueda hacia abajo, para que se vea.
                If value = True Then
                    ' The loop stops once the height reaches or passes the target, so a step
                    ' that does not divide 60 overshoots. With a step of 7 the panel stops at
                    ' 63, and closing with the same step lands exactly on 0. If the panel is
                    ' already open the body never runs and nothing moves, so setting True
                    ' twice is harmless.
                    Do Until m_frmMeMDI.panelBusqueda.Height >= ALTURA_PANEL_BUSQUEDA_ABIERTO
                        'panelOcultarLineas 
                        m_frmMeMDI.panelOcultarLineas1.Top = m_frmMeMDI.panelOcultarLineas1.Top + iDesplazamiento
                        'panelOcultarLineas 
                        m_frmMeMDI.panelOcultarLineas3.Top = m_frmMeMDI.panelOcultarLineas3.Top + iDesplazamiento
                        'PanelInicio
                        m_pnlInicio.Top = m_pnlInicio.Top + iDesplazamiento
                        ''PanelBusquedas
                        m_frmMeMDI.panelBusqueda.Height = m_frmMeMDI.panelBusqueda.Height + iDesplazamiento
                        ' This repaints after every step. The loop runs on the UI thread, so
                        ' the window takes no input until the slide ends.
                        m_frmMeMDI.panelBusqueda.Refresh()
                    Loop
                    ' Focus is set only after the panel is fully open; closing does not move
                    ' focus.
                    m_frmMeMDI.oBusquedaSencilla.InicializarFoco()
                Else
                    'Se van moviendo los paneles el alto del panel búsqueda hacia arriba, para cerrarlo.
                    Do Until m_frmMeMDI.panelBusqueda.Height <= ALTURA_PANEL_BUSQUEDA_CERRADO
                        'panelOcultarLineas 
                        m_frmMeMDI.panelOcultarLineas1.Top = m_frmMeMDI.panelOcultarLineas1.Top - iDesplazamiento
                        'panelOcultarLineas 
                        m_frmMeMDI.panelOcultarLineas3.Top = m_frmMeMDI.panelOcultarLineas3.Top - iDesplazamiento
                        'PanelInicio
                        m_pnlInicio.Top = m_pnlInicio.Top - iDesplazamiento
                        ''PanelBusquedas
                        m_frmMeMDI.panelBusqueda.Height = m_frmMeMDI.panelBusqueda.Height - iDesplazamiento

                        'Se refresca para ver las itneraciones (Sin esto cuando hago el do until no se entera que estoy moviendo los paneles y se lo salta)
                        m_frmMeMDI.panelBusqueda.Refresh()
                    Loop
                End If

            Catch ex As LogSavedException
                ' The error is already logged, so only the generic message is shown and
                ' nothing is rethrown. A LogSavedException never leaves this setter.
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Catch ex As Exception
                ' The error is logged remotely here and rethrown as LogSavedException so
                ' callers do not log it again. The original exception is not attached; only
                ' the remote log keeps its details.
                Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

#End Region

#Region "Constructores"

    '''<summary>
    ''' Constructor
    ''' </summary>    
    Public Sub New(ByRef frmMDI As MDI)
        Try
            ' Inicialización
            m_frmMeMDI = frmMDI
            ' The panels only move in the setter, and the loops compare heights rather than
            ' this flag. Setting the flag here changes nothing on screen.
            m_bPanelBusquedaVisible = False

            ' Nuevo objeto...
            m_oControladorToken = New GestorToken()
            ' The field is assigned before checking starts, so any event raised from the start
            ' reaches this class's handlers.
            m_oControladorToken.IniciarComprobacion()
        Catch ex As LogSavedException
            ' The error is already logged, so it is passed on and not logged twice.
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos de Form"

    Friend Sub OnClosing()
        Try
            ' The tag is set before token checking stops, so it is in place even if stopping
            ' throws.
            m_frmMeMDI.Tag = "Close"

            ' This stops the checking started in the constructor. It is called only here.
            m_oControladorToken.TerminarComprobacion()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
