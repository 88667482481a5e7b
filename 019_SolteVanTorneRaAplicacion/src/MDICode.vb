' Drives the main MDI window: it holds the form, runs a token-checking controller for the form's
' lifetime, animates the search panel open and closed, and builds the main menu tree. The
' constructor stores the form and starts token checking, and OnClosing marks the form as closing
' and stops that checking, so the two calls bracket the checker's run. The PanelBusquedaVisible
' setter slides the search panel and the panels around it by a configured pixel step until the
' panel reaches its open or closed height. ConstruyeMenu creates all the form's menu items, nests
' them under the top-level menus and installs the result as the form's menu. Errors follow one
' pattern: unexpected exceptions are logged remotely and rethrown as LogSavedException, and an
' already logged LogSavedException is passed on or shown to the user.
Imports System.Configuration
Imports Gui.Forms
Imports Gui
Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.TorneRa.Aplicacion.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Partial Public Class MDICode

#Region "Constantes"
    Private Const REINTENTOS_LOGIN As String = "ReintentosLogin"

    ''' <summary>
    ''' Target heights for the search panel animation. The loops stop once the height reaches or
    ''' passes these bounds, so the final height can overshoot them.
    ''' </summary>
    Private Const ALTURA_PANEL_BUSQUEDA_ABIERTO As Integer = 60
    Private Const ALTURA_PANEL_BUSQUEDA_CERRADO As Integer = 0
    ''' <summary>
    ''' App setting that holds the pixel step used for each iteration of the open and close
    ''' animation loops. It must be a positive integer, or the loops cannot reach their target
    ''' height.
    ''' </summary>
    Private Const KEY_CONSTANTE_DESPLAZAMIENTO As String = "VelocidadExpansionContraccion"
    Private Const KEY_DESPLAZAMIENTO_MENU_CONTEXTUAL As String = "VelocidadDeslizamientoMenuContextual"
    ''' <summary>
    ''' Keys for resource strings, images and config entries.
    ''' </summary>
    Private Const KEY_IMG_NO_MENU_CTXT As String = "imagenNoMenuContextual"
    Private Const KEY_IMAGEN_TOKEN_EXTRAIDO As String = "imgTokenOutEstudio"
    Private Const KEY_IMAGEN_TOKEN_ERRONEO As String = "imgTokenForbiddenEstudio"
    Private Const KEY_IMAGEN_TOKEN_INTRODUCIDO As String = "imgTokenInEstudio"
    Private Const TEXTO_TOKEN_EXTRAIDO As String = "TextTokenExtraido"
    Private Const TEXTO_TOKEN_INTRODUCIDO As String = "TextTokenIntroducido"
    Private Const KEY_TEXT_BUSQUEDA_SIN_RESULTADOS As String = "TextBusquedaSinResultados"
    Private Const KEY_INSERTAR_TOKEN As String = "TextInsertarToken"
    Private Const KEY_ERROR_NO_PROPIETARIO As String = "TextErrorNoPropietario"
    Private Const KEY_ARQUITECTO_YA_AUTORIZADO As String = "TextArquitectoYaAutorizado"
    Private Const KEY_TOKEN_NO_INTRODUCIDO As String = "TextErrorTokenNecesario"
    Private Const CLAVE_IMAGEN_ENVIAR As String = "imgEnviando"
    Private Const CLAVE_IMAGEN_RECIBIR As String = "imgRecibiendo"
    Private Const KEY_TEXTO_TOKEN_IN As String = "TextIdentificado"
    Private Const KEY_TEXTO_TOKEN_KO As String = "TextNoAutorizado"
    Private Const KEY_TEXTO_TOKEN_OUT As String = "TextNoIdentificado"
    Private Const KEY_URL_TORTAFEN As String = "UrlTORTAFEN"
    Private Const KEY_URL_AYUDA As String = "UrlAyuda"
    Private Const KEY_URL_AYUDA_ON_LINE As String = "UrlAyudaOnLine"
    Private Const KEY_EXE_AYUDA_ON_LINE As String = "ExeAyudaOnLine"
    Private Const KEY_PROCESO_AYUDA_ON_LINE As String = "ProcesoAyudaOnline"
    Private Const KEY_URL_AYUDA_FAQ As String = "UrlFAQ"
    Private Const NOMBRE_DE_CLAVE_FICHERO_MDB As String = "DDBB Local Path"
    Private Const KEY_TEXT_IDENTIDAD_TOKEN_NO_COINCIDE As String = "TextIdentidadTokenNoCoincide"
    Private Const CONST_LABEL_ESTADO_TOKEN As String = "labelEstadoToken"
    Private Const DELEGACION_DIGITAL As String = "CodDelegacionDigital"
    Private Const KEY_INSERTAR_TOKEN_AUTORIZADO_PERMISO_GESTION As String = "TextErrorTokenPropietarioNecesario"
    Private KEY_TIPOS_DOCUMENTOS_OBRAOFICIAL As String = "TiposDocumentosObraOficial"

    'Constantes para identificar el tipo de entidad seleccionado en el MDI con una busqueda basica "ENTPersona.Tipo: Ent. Colaboradora"
    Private Const ENTIDAD_PERSONA As Integer = -1
    Private Const ENTIDAD_COLEGIO As Integer = 5
    Private Const ENTIDAD_DELEGACION As Integer = 6
    Private Const ENTIDAD_BANCO As Integer = 7
    Private Const ENTIDAD_OFICINA As Integer = 8

#End Region


#Region "Variables generales"

    ''' <summary>
    ''' Backing field for PanelBusquedaVisible. It holds the requested state, not whether the
    ''' animation has finished.
    ''' </summary>
    Private m_bPanelBusquedaVisible As Boolean

    Private m_iNumeroResultadosPorPagina As Integer
    ''' <summary>
    ''' Moved by the same step as the search panel on every animation iteration, so it stays
    ''' directly below the panel as the panel grows or shrinks.
    ''' </summary>
    Private m_pnlInicio As PanelInicio
    Private m_bCapturaPantalla As Boolean
    Private m_bCerrando As Boolean
    Private m_bLoad As Boolean
    Private m_bAltaAutorizadoEnProceso As Boolean

#End Region

#Region "Modulos de nivel lógico"

    ''' <summary>
    ''' The form this class drives. It is declared WithEvents so its events can be handled here with
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents m_frmMeMDI As MDI
    Private WithEvents m_frmUsuarios As SolteVan.TorneRa.Seguridad.FormGestionUsuariosTorneRa
    ''' <summary>
    ''' Created and started in the constructor and stopped in OnClosing. It is declared WithEvents
    ''' so its events can be handled here.
    ''' </summary>
    Private WithEvents m_oControladorToken As GestorToken

#End Region

#Region "Propiedades"

    ''' <summary>
    ''' Reading the property returns the stored flag. Setting it runs a blocking animation on the
    ''' calling thread until the panel is fully open or closed.
    ''' </summary>
    Friend Property PanelBusquedaVisible() As Boolean
        Get
            Return m_bPanelBusquedaVisible
        End Get
        Set(ByVal Value As Boolean)
            Dim iDesplazamiento As Integer

            Try
                ' The flag is stored before the animation runs, so it already holds the new value
                ' if a later step throws.
                m_bPanelBusquedaVisible = Value
                ' Enter-to-search is allowed only while the panel is open.
                m_frmMeMDI.oBusquedaSencilla.HabilitaRetornoParaBuscar = Value
                ' The step is read on every set, so a change to the setting takes effect on the
                ' next toggle. A non-numeric value makes CInt throw, and the catch below logs that
                ' error.
                iDesplazamiento = CInt(ConfigurationSettings.AppSettings.Get(KEY_CONSTANTE_DESPLAZAMIENTO))

                If Value Then
                    ' Worked example with a step of 7: the height goes 0, 7, …, 56, 63 and the
                    ' loop ends at 63. That is nine steps, and each step also moves the two
                    ' line-hiding panels and the start panel down by 7. Refresh forces each frame
                    ' to paint before the next step.
                    While m_frmMeMDI.panelBusqueda.Height < ALTURA_PANEL_BUSQUEDA_ABIERTO
                        m_frmMeMDI.panelOcultarLineas1.Top += iDesplazamiento
                        m_frmMeMDI.panelOcultarLineas3.Top += iDesplazamiento
                        m_pnlInicio.Top += iDesplazamiento
                        m_frmMeMDI.panelBusqueda.Height += iDesplazamiento
                        m_frmMeMDI.panelBusqueda.Refresh()
                    End While
                    ' Focus is moved into the search box only after the panel is fully open.
                    m_frmMeMDI.oBusquedaSencilla.InicializarFoco()
                Else
                    ' Closing reverses the opening steps one for one. With a step of 7, a height
                    ' of 63 shrinks to 0 in nine steps, so the other panels return by exactly 63
                    ' pixels to where they started.
                    While m_frmMeMDI.panelBusqueda.Height > ALTURA_PANEL_BUSQUEDA_CERRADO
                        m_frmMeMDI.panelOcultarLineas1.Top -= iDesplazamiento
                        m_frmMeMDI.panelOcultarLineas3.Top -= iDesplazamiento
                        m_pnlInicio.Top -= iDesplazamiento
                        m_frmMeMDI.panelBusqueda.Height -= iDesplazamiento
                        m_frmMeMDI.panelBusqueda.Refresh()
                    End While
                End If

            Catch exLog As LogSavedException
                ' A LogSavedException means the error was already logged, so only the generic
                ' error message is shown here.
                WinMsgForm.ShowError(ResourcesPool.DefaultError)

            Catch ex As Exception
                ' The error is logged once and then replaced by LogSavedException, so callers know
                ' not to log it again.
                LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException
            End Try
        End Set
    End Property

#End Region

#Region "Constructor y destructor de la clase"

    ''' <summary>
    ''' Token checking starts as soon as this object is constructed. OnClosing must be called to
    ''' stop it.
    ''' </summary>
    Public Sub New(ByRef frmMDI As MDI)

        Try
            m_frmMeMDI = frmMDI
            m_bPanelBusquedaVisible = False
            m_oControladorToken = New GestorToken()
            m_oControladorToken.IniciarComprobacion()

        Catch exLog As LogSavedException

            ' An already logged error is passed on unchanged, so it is not logged twice.
            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Tag is set to "Close" before the checker is stopped, so the marker is on the form even if
    ''' TerminarComprobacion throws.
    ''' </summary>
    Friend Sub OnClosing()

        Try
            m_frmMeMDI.Tag = "Close"
            m_oControladorToken.TerminarComprobacion()

        Catch exLog As LogSavedException

            Throw exLog

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Métodos generados por el asistente de objetos "
    ''' <summary>
    ''' Each call creates new menu item instances and replaces the ones stored on the form. It then
    ''' nests the items and assigns the finished tree as the form's menu.
    ''' </summary>
    Friend Sub ConstruyeMenu()

        Try
            ' menu del Form

            m_frmMeMDI.MenuPrincipal = New WinMainMenu
            ' Every item is created before any nesting, because AddRange below needs the instances
            ' to exist.
            m_frmMeMDI.MenuArchivo = New WinMenuItem
            m_frmMeMDI.MenuEnviarRecibir = New WinMenuItem
            m_frmMeMDI.MenuImportarExpediente = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevo = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevoArquitecto = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevoExpediente = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevoPersona = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevoOrganismo = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevoBanco = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevoColegio = New WinMenuItem
            m_frmMeMDI.MenuArchivoNuevoRegistro = New WinMenuItem
            m_frmMeMDI.MenuArchivoBuscar = New WinMenuItem
            m_frmMeMDI.MenuArchivoBuscarArquitecto = New WinMenuItem
            m_frmMeMDI.MenuArchivoBuscarExpediente = New WinMenuItem
            m_frmMeMDI.MenuArchivoBuscarDocumento = New WinMenuItem
            m_frmMeMDI.MenuArchivoBuscarPersona = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarOrganismo = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarEncargante = New WinMenuItem
            m_frmMeMDI.MenuArchivoBuscarColegio = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarBanco = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarOficinaBancaria = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarRegistro = New WinMenuItem
            m_frmMeMDI.MenuArchivoColaVisado = New WinMenuItem
            m_frmMeMDI.MenuArchivoSalir = New WinMenuItem()

            m_frmMeMDI.MenuWebTORTAFEN = New WinMenuItem
            m_frmMeMDI.MenuInformes = New WinMenuItem
            m_frmMeMDI.MenuInformesSolicitar = New WinMenuItem
            m_frmMeMDI.MenuInformesMisInformes = New WinMenuItem
            m_frmMeMDI.MenuHerramientas = New WinMenuItem
            m_frmMeMDI.MenuHerramientasEditorHTML = New WinMenuItem
            m_frmMeMDI.MenuHerramientasRTFVisor = New WinMenuItem
            m_frmMeMDI.MenuHerramientasLogin = New WinMenuItem
            m_frmMeMDI.MenuHerramientasSincronizaTablaCertificados = New WinMenuItem
            m_frmMeMDI.MenuHerramientasCompruebaNuevaVersion = New WinMenuItem
            m_frmMeMDI.MenuHerramientasAltaAutorizado = New WinMenuItem
            m_frmMeMDI.MenuHerramientasGestionAutorizados = New WinMenuItem
            m_frmMeMDI.MenuHerramientasCambiarIdioma = New WinMenuItem
            m_frmMeMDI.MenuHerramientasBackup = New WinMenuItem
            m_frmMeMDI.MenuHerramientasRestore = New WinMenuItem
            m_frmMeMDI.MenuHerramientasValoresUsuario = New WinMenuItem
            m_frmMeMDI.MenuHerramientasRenuevaCertificado = New WinMenuItem
            m_frmMeMDI.MenuHerramientasRotarPdfs = New WinMenuItem
            m_frmMeMDI.MenuHerramientasRegistrarCapicom = New WinMenuItem
            m_frmMeMDI.MenuVerExplorardorExpedientes = New WinMenuItem
            m_frmMeMDI.MenuHerramientasColoresUsuario = New WinMenuItem
            m_frmMeMDI.MenuAdministracion = New WinMenuItem
            m_frmMeMDI.MenuAdministracionPermisos = New WinMenuItem
            m_frmMeMDI.MenuAdministracionAutenticacion = New WinMenuItem()

            m_frmMeMDI.MenuAdministracionProteccionContrasena = New WinMenuItem
            m_frmMeMDI.MenuAdministracionArqAutorizados = New WinMenuItem
            m_frmMeMDI.MenuAdministracionCertificados = New WinMenuItem
            m_frmMeMDI.MenuAyuda = New WinMenuItem
            m_frmMeMDI.MenuAyudaFAQ = New WinMenuItem
            m_frmMeMDI.MenuAyudaAcercaDe = New WinMenuItem
            m_frmMeMDI.MenuAyudaOnline = New WinMenuItem
            m_frmMeMDI.MenuAyudaContenidos = New WinMenuItem
            m_frmMeMDI.MenuVentana = New WinMenuItem
            m_frmMeMDI.MenuVacio = New WinMenuItem()

            ' The top-level order is Archivo, Herramientas, Administracion, Ventana, Ayuda, and
            ' then the empty placeholder MenuVacio.
            m_frmMeMDI.MenuPrincipal.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivo, m_frmMeMDI.MenuHerramientas, m_frmMeMDI.MenuAdministracion, m_frmMeMDI.MenuVentana, m_frmMeMDI.MenuAyuda, m_frmMeMDI.MenuVacio})

            '
            'MenuArchivo
            '
            m_frmMeMDI.MenuArchivo.Index = 0
            m_frmMeMDI.MenuArchivo.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivoNuevo, m_frmMeMDI.MenuArchivoBuscar, m_frmMeMDI.MenuEnviarRecibir, m_frmMeMDI.MenuArchivoColaVisado, m_frmMeMDI.MenuVerExplorardorExpedientes, m_frmMeMDI.MenuArchivoSalir})
            m_frmMeMDI.MenuArchivo.Text = ""

            m_frmMeMDI.MenuVerExplorardorExpedientes.Text = ""
            ' F11 opens the record explorer entry, which sits under Archivo.
            m_frmMeMDI.MenuVerExplorardorExpedientes.Shortcut = Shortcut.F11

            '
            'MenuArchivoNuevo
            '
            m_frmMeMDI.MenuArchivoNuevo.Index = 0
            ' The Nuevo submenu holds only three of the "new" items created above.
            m_frmMeMDI.MenuArchivoNuevo.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivoNuevoExpediente, m_frmMeMDI.MenuArchivoNuevoPersona, m_frmMeMDI.MenuArchivoNuevoOrganismo})
            m_frmMeMDI.MenuArchivoNuevo.Text = ""

            '
            'MenuArchivoNuevoExpediente
            '
            m_frmMeMDI.MenuArchivoNuevoExpediente.Shortcut = Shortcut.CtrlE
            '
            'MenuArchivoBuscar
            '
            m_frmMeMDI.MenuArchivoBuscar.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivoBuscarArquitecto, m_frmMeMDI.MenuArchivoBuscarExpediente, m_frmMeMDI.MenuArchivoBuscarDocumento, m_frmMeMDI.MenuArchivoBuscarPersona, m_frmMeMDI.MenuArchivoBuscarOrganismo, m_frmMeMDI.MenuArchivoBuscarEncargante})
            ' No Index is set here, so this entry's position comes from its place in the AddRange
            ' call on MenuArchivo: second, after Nuevo.
            m_frmMeMDI.MenuArchivoBuscar.Text = ""

            '
            'MenuArchivoColaVisado
            '
            m_frmMeMDI.MenuArchivoColaVisado.Text = "Cola Visado"

            '
            'MenuArchivoColaEnviarRecibir
            '
            m_frmMeMDI.MenuEnviarRecibir.Text = "Enviar/Recibir"

            '
            'MenuHerramientas
            '
            m_frmMeMDI.MenuHerramientas.Index = 1
            ' Nine entries are placed under Herramientas. MenuHerramientasValoresUsuario goes
            ' under Administracion instead.
            m_frmMeMDI.MenuHerramientas.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuHerramientasAltaAutorizado, m_frmMeMDI.MenuHerramientasCambiarIdioma, m_frmMeMDI.MenuHerramientasLogin, m_frmMeMDI.MenuHerramientasBackup, m_frmMeMDI.MenuHerramientasRestore, m_frmMeMDI.MenuHerramientasRotarPdfs, m_frmMeMDI.MenuHerramientasCompruebaNuevaVersion, m_frmMeMDI.MenuHerramientasSincronizaTablaCertificados, m_frmMeMDI.MenuHerramientasRenuevaCertificado})
            m_frmMeMDI.MenuHerramientas.Text = ""
            m_frmMeMDI.MenuHerramientasCambiarIdioma.Text = ""
            ' F12 triggers the change-language entry.
            m_frmMeMDI.MenuHerramientasCambiarIdioma.Shortcut = Shortcut.F12

            '
            'MenuAdministracion
            '
            If CStr(EstadoDeUsuario.UsuarioConectado).ToLower <> "userwebcall" Then
                ' Permisos para todos los usuarios, no solo colegios
                m_frmMeMDI.MenuAdministracion.Index = 2
                ' Any connected user whose name, in lower case, is not "userwebcall" gets three
                ' Administracion entries.
                m_frmMeMDI.MenuAdministracion.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuHerramientasValoresUsuario, m_frmMeMDI.MenuAdministracionAutenticacion, m_frmMeMDI.MenuAdministracionArqAutorizados})
                m_frmMeMDI.MenuAdministracion.Text = ""
            Else
                m_frmMeMDI.MenuAdministracion.Index = 2
                ' The "userwebcall" user also gets the certificates entry as a fourth item. The
                ' name is matched in lower case, so "UserWebCall" matches too.
                m_frmMeMDI.MenuAdministracion.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuHerramientasValoresUsuario, m_frmMeMDI.MenuAdministracionAutenticacion, m_frmMeMDI.MenuAdministracionArqAutorizados, m_frmMeMDI.MenuAdministracionCertificados})
                m_frmMeMDI.MenuAdministracion.Text = ""
            End If

            ' The authentication entry is enabled in both branches.
            m_frmMeMDI.MenuAdministracionAutenticacion.Enabled = True

            '
            'MenuVentana
            '
            m_frmMeMDI.MenuVentana.Index = 3
            m_frmMeMDI.MenuVentana.Text = ""

            '
            'MenuAyuda
            '
            m_frmMeMDI.MenuAyuda.Index = 4
            ' The explicit Index values set below (0, 1, 2) match the order of this AddRange call.
            m_frmMeMDI.MenuAyuda.MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuAyudaOnline, m_frmMeMDI.MenuAyudaFAQ, m_frmMeMDI.MenuAyudaAcercaDe})
            m_frmMeMDI.MenuAyuda.Text = ""
            m_frmMeMDI.MenuAyudaOnline.Index = 0
            m_frmMeMDI.MenuAyudaOnline.Text = ""
            m_frmMeMDI.MenuAyudaFAQ.Index = 1
            m_frmMeMDI.MenuAyudaFAQ.Text = ""
            m_frmMeMDI.MenuAyudaAcercaDe.Index = 2
            m_frmMeMDI.MenuAyudaAcercaDe.Text = ""

            ' The menu is assigned only after all nesting is done, so the form receives the
            ' complete tree.
            m_frmMeMDI.Menu = m_frmMeMDI.MenuPrincipal
            m_frmMeMDI.MenuVacio.Text = ""
            ' The trailing placeholder is disabled and has an empty caption.
            m_frmMeMDI.MenuVacio.Enabled = False
        Catch exLog As LogSavedException
            ' Al ser un componente, ya hemos registrado el error.

            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            ' Unlike the other members, this method shows the error to the user and does not
            ' rethrow it. Form loading can go on with whatever part of the menu was already built.
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCargarMenu"))

        End Try
    End Sub

#End Region

End Class
