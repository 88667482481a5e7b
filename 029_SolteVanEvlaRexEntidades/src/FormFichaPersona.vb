' Builds a WinForms person card window that hands nearly all of its work to a FormFichaPersonaCode
' instance. Each constructor creates that instance with a reference to the form, sets IdEntidad,
' FormId and any mode fields, and then calls DoInit. DoInit loads the controls, reads
' administrator rights, applies resource keys and builds the context menu groups. Which groups
' appear depends on ComponentesDeServidor.Constantes.TORNERA and on those rights. Load, button,
' menu and language events all use the same wrapper: call the matching code method, show the
' message of a LogSavedException, or send any other exception to the remote log and show a generic
' error. On close, child controls are disposed once and the form is tagged as closed.
Imports SolteVan.EvlaRex.Seguridad
Imports System.Windows.Forms

Imports SolteVan.ComponentesDeServidor
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms

''' <summary>
''' Exposes its context menu group through IContextMenuProvider and passes search selections on
''' through the IBuscador event. The base form reads the title through FormTitle, which
''' EstablecerTitulo fills.
''' </summary>
Public Class FormFichaPersona
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys _
                , Gui.Forms.IContextMenuProvider _
                , IBuscador


#Region " Control de las acciones en el formulario "

    Protected Friend m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup

    Private m_oMeFormFichaPersonaCode As FormFichaPersonaCode
    ''' <summary>
    ''' With no arguments the card opens on ID_ENTIDAD_FICTICIA, so FormId becomes "Persona-1". The
    ''' code object is created before DoInit because the Load handler and every menu handler call
    ''' into it.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        m_oMeFormFichaPersonaCode = New FormFichaPersonaCode(Me)

        IdEntidad = ID_ENTIDAD_FICTICIA
        Me.FormId = "Persona" & IdEntidad

        DoInit()

    End Sub
    Public Sub New(ByVal iId_Entidad As Integer)
        MyBase.New()

        m_oMeFormFichaPersonaCode = New FormFichaPersonaCode(Me)

        IdEntidad = iId_Entidad
        Me.FormId = "Persona" & IdEntidad

        DoInit()
    End Sub

    ''' <summary>
    ''' The document code must be stored before DoInit, because InitWXPContextMenu reads it to
    ''' decide whether the edit items are disabled in TORNERA mode.
    ''' </summary>
    Public Sub New(ByVal iId_Entidad As Integer, ByVal sDocumentoCodigo As String)
        MyBase.New()

        m_oMeFormFichaPersonaCode = New FormFichaPersonaCode(Me)

        IdEntidad = iId_Entidad
        Me.FormId = "Persona" & IdEntidad

        m_sDocumentoCodigo = sDocumentoCodigo

        DoInit()
    End Sub

    Private m_iIdEntidad As Integer
    ''' <summary>
    ''' Holds the text that FormTitle returns; it is Nothing until EstablecerTitulo is called.
    ''' </summary>
    Private m_sTitulo As String
    Private m_sDocumentoCodigo As String
    ''' <summary>
    ''' Stays False unless CargarPermisos finds the AdministradorGlobal right, and also stays False
    ''' if that check throws.
    ''' </summary>
    Private m_bPermisosAdministrador As Boolean

    ''' <summary>
    ''' Marks a card opened without an entity id, as the parameterless and user-creation
    ''' constructors do.
    ''' </summary>
    Friend Const ID_ENTIDAD_FICTICIA As Integer = -1

    ''' <summary>
    ''' The user-creation flag is set before DoInit, in the same way the document code is in the
    ''' other constructor.
    ''' </summary>
    Public Sub New(ByVal bModoAltaUsuario As Boolean)
        MyBase.New()

        m_oMeFormFichaPersonaCode = New FormFichaPersonaCode(Me)

        IdEntidad = ID_ENTIDAD_FICTICIA
        Me.FormId = "Persona" & IdEntidad

        Me.m_bModoAltaUsuario = bModoAltaUsuario

        DoInit()
    End Sub

    Friend m_bModoAltaUsuario As Boolean

    ''' <summary>
    ''' The order matters. The controls must exist before resource keys are applied to the buttons,
    ''' and CargarPermisos must run before InitWXPContextMenu, because the administration groups are
    ''' built only when m_bPermisosAdministrador is already True.
    ''' </summary>
    Private Sub DoInit()
        InitializeComponent()
        CargarPermisos()
        Me.SetResourceKeys()
        InitWXPContextMenu()
    End Sub

#End Region

#Region " Carga de recursos idiomáticos "

    ''' <summary>
    ''' Only the two buttons get keys here; menu items receive theirs through AddMenuItem and the
    ''' groups' ResourceKeyForText.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        WinButtonAceptar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancel"

    End Sub

#End Region

#Region " Carga de permisos en componentes "

    Protected Overridable Sub CargarPermisos()
        Try

            If Not Permisos.PermisosUsuario Is Nothing Then

                m_bPermisosAdministrador = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.AdministradorGlobal)

            Else
                'Permitir el acceso al formulario pero son sólo permisos de consulta.
                m_bPermisosAdministrador = False

            End If

        Catch ex As LogSavedException

            ' After either failure the flag keeps its default False, so InitWXPContextMenu builds
            ' neither the administration group nor the delete group.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception

            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region

#Region " Personalización de los menú contextuales "
    ''' <summary>
    ''' Filled by InitWXPContextMenu during construction, so callers get the group built there, with
    ''' only the groups that the mode and rights allowed.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    Protected Friend WithEvents WinMenuEditarDatos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarDirecciones As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarTelefonos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuEditarMails As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuCambioNif As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuCrearUsuario As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerDocumentos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerExpedientes As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerDocumentosDelegacion As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuVerExpedientesDelegacion As Gui.Forms.WinXPContextMenuItem
    Protected Friend m_oWinMenuBorrar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents m_oWinMenuConvertirAOrganismo As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuRefrescar As Gui.Forms.WinXPContextMenuItem
    Protected Friend WithEvents WinMenuImprimirSobres As Gui.Forms.WinXPContextMenuItem

    ''' <summary>
    ''' Which groups exist depends on ComponentesDeServidor.Constantes.TORNERA and on administrator rights, so
    ''' several menu item fields stay Nothing. Any code that touches them must check for Nothing
    ''' first.
    ''' </summary>
    Protected Overridable Sub InitWXPContextMenu()

        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup

        Dim WinXPContextMenu1 As New Gui.Forms.WinXPContextMenu
        WinXPContextMenu1.ResourceKeyForText = "TextOrganismo"
        ' AddMenuItem takes a resource key and a handler. The returned items are kept so their
        ' Enabled state can be changed further down.
        WinMenuEditarDatos = WinXPContextMenu1.AddMenuItem("TextEditarDatos", AddressOf MenuEditarDatosPersonales)
        WinMenuEditarDirecciones = WinXPContextMenu1.AddMenuItem("TextEditarDir", AddressOf MenuEditarDirecciones)
        WinMenuEditarTelefonos = WinXPContextMenu1.AddMenuItem("TextEditarTel", AddressOf MenuEditarTelefonos)
        WinMenuEditarMails = WinXPContextMenu1.AddMenuItem("TextEditarMail", AddressOf MenuEditarMails)
        WinMenuCambioNif = WinXPContextMenu1.AddMenuItem("TextCambioNif", AddressOf MenuCambioNif)
        m_WXPcontextMenu.AddContextMenu(WinXPContextMenu1)

        Dim WinXPContextMenu2 As New Gui.Forms.WinXPContextMenu
        WinXPContextMenu2.ResourceKeyForText = "TextVacio"
        WinMenuVerExpedientes = WinXPContextMenu2.AddMenuItem("TextVerExpedientes", AddressOf MenuVerExpedientes)
        WinMenuVerDocumentos = WinXPContextMenu2.AddMenuItem("TextVerDocumentos", AddressOf MenuVerDocumentos)
        ' Pictures are assigned only after both items in the group have been created.
        WinMenuVerExpedientes.ResourceKeyForPicture = "imgPequeExpediente"
        WinMenuVerExpedientes.PictureVisible = True
        WinMenuVerDocumentos.ResourceKeyForPicture = "imgPequeDocumento"
        WinMenuVerDocumentos.PictureVisible = True

        m_WXPcontextMenu.AddContextMenu(WinXPContextMenu2)

        ' The delegation groups are built only outside TORNERA mode. In that mode
        ' WinMenuVerExpedientesDelegacion and WinMenuVerDocumentosDelegacion stay Nothing.
        If Not ComponentesDeServidor.Constantes.TORNERA Then
            Dim WinXPContextMenu6 As New Gui.Forms.WinXPContextMenu
            WinXPContextMenu6.ResourceKeyForText = "TextVacio"
            WinMenuVerExpedientesDelegacion = WinXPContextMenu6.AddMenuItem("TextVerExpedientesDelegacion", AddressOf MenuVerExpedientesDelegacion)
            WinMenuVerDocumentosDelegacion = WinXPContextMenu6.AddMenuItem("TextVerDocumentosDelegacion", AddressOf MenuVerDocumentosDelegacion)

            m_WXPcontextMenu.AddContextMenu(WinXPContextMenu6)

        End If

        ' In TORNERA mode, opening the card with a document code makes it read-only for
        ' data, addresses, phones, e-mails and tax ID. A Nothing code compares equal to "" in
        ' Visual Basic, so the constructors that don't set it leave the items enabled. Outside
        ' this mode the items are never disabled here.
        If ComponentesDeServidor.Constantes.TORNERA And m_sDocumentoCodigo <> "" Then

            WinMenuEditarDatos.Enabled = False
            WinMenuEditarDirecciones.Enabled = False
            WinMenuEditarTelefonos.Enabled = False
            WinMenuEditarMails.Enabled = False
            WinMenuCambioNif.Enabled = False

        End If

        ' WinMenuImprimirSobres and WinMenuRefrescar exist only outside TORNERA mode.
        If Not ComponentesDeServidor.Constantes.TORNERA Then

            Dim WinXPContextMenu3 As New Gui.Forms.WinXPContextMenu
            WinXPContextMenu3.ResourceKeyForText = "TextOtros"
            WinMenuImprimirSobres = WinXPContextMenu3.AddMenuItem("TextImprimirSobres", AddressOf MenuImprimirSobres)
            WinMenuRefrescar = WinXPContextMenu3.AddMenuItem("TextRefrescar", AddressOf MenuRefrescar)
            WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
            WinMenuRefrescar.PictureVisible = True

            m_WXPcontextMenu.AddContextMenu(WinXPContextMenu3)

        End If

        ' The administration group and the separate delete group both appear only for
        ' administrators; for everyone else WinMenuCrearUsuario stays Nothing.
        If m_bPermisosAdministrador Then

            Dim WinXPContextMenuAdmin As Gui.Forms.WinXPContextMenu
            WinXPContextMenuAdmin = New Gui.Forms.WinXPContextMenu
            WinXPContextMenuAdmin.ResourceKeyForText = "TextMenuAdministracion"
            WinMenuCrearUsuario = WinXPContextMenuAdmin.AddMenuItem("TextCrearUsuario", AddressOf MenuCrearUsuarioDelSistema)

            ' The conversion item is also left out in TORNERA mode, even for
            ' administrators.
            If Not ComponentesDeServidor.Constantes.TORNERA Then m_oWinMenuConvertirAOrganismo = WinXPContextMenuAdmin.AddMenuItem("TextConvertirAOrganismo", AddressOf MenuConvertirAOrganismo)

            m_WXPcontextMenu.AddContextMenu(WinXPContextMenuAdmin)

            Dim WinXPContextMenu4 As New Gui.Forms.WinXPContextMenu
            WinXPContextMenu4.ResourceKeyForText = "TextVacio"
            ' The delete item is not kept in a field, so it cannot later be disabled the way the
            ' edit items are.
            WinXPContextMenu4.AddMenuItem("TextEliminar", AddressOf MenuEliminar)
            m_WXPcontextMenu.AddContextMenu(WinXPContextMenu4)


        End If

    End Sub

#End Region

#Region " Controles del formulario "

    ''' <summary>
    ''' The setter only stores the value. FormId is derived from IdEntidad only in the constructors,
    ''' so changing IdEntidad later leaves FormId as it was.
    ''' </summary>
    Public Property IdEntidad() As Integer
        Get
            Return m_iIdEntidad
        End Get
        Set(ByVal Value As Integer)

            m_iIdEntidad = Value

        End Set
    End Property

    ''' <summary>
    ''' The actual loading of the card is done by the code object.
    ''' </summary>
    Private Sub FormFichaPersona_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormFichaPersonaCode.FormFichaPersona_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The handler receives sender and e from the menu item but passes neither to the code object.
    ''' </summary>
    Protected Sub MenuEditarDatosPersonales(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuEditarDatosPersonales()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Protected Sub MenuEditarDirecciones(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuEditarDirecciones()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Protected Sub MenuEditarTelefonos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuEditarTelefonos()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Protected Sub MenuEditarMails(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuEditarMails()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Protected Sub MenuCambioNif(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuCambioNif()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Protected Sub MenuNuevo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuNuevo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Lanza una nueva ventana con el proceso de crear un usuario del sistema
    Protected Sub MenuCrearUsuarioDelSistema(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Goes through the overridable NuevoUsuarioSistema, so a subclass can replace how
            ' users are created. That method has its own error wrapper, so this outer one only
            ' catches what an override lets through.
            Me.NuevoUsuarioSistema()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Also reached from RefrescarPantalla, which passes on its own sender and event arguments.
    ''' </summary>
    Protected Sub MenuRefrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.Refrescar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonAceptar.Click
        Try
            ' The code object decides what accepting the card does, including whether the form
            ' closes.
            m_oMeFormFichaPersonaCode.WinButtonAceptar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub MenuEliminar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Reachable only from the administrators' delete group built in InitWXPContextMenu.
            m_oMeFormFichaPersonaCode.Eliminar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormFichaPersonaCode.WinButtonCancelar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormFicha_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            'Micro optimizacion que reduce el uso de memoria muy significativamente
            If Me.Tag = "" Then
                Dim oControl As Control
                ' Each collection is copied into a new ArrayList first, because disposing a
                ' WinForms control removes it from its parent's Controls, which would change the
                ' collection while it is being enumerated. The user control's children are
                ' disposed before the form's own controls.
                For Each oControl In New ArrayList(Me.UcDatosPersona.Controls)
                    If Not oControl Is Nothing Then
                        oControl.Dispose()
                        ' This only clears the loop variable; the entries in the copied list are
                        ' left as they are.
                        oControl = Nothing
                    End If
                Next
                For Each oControl In New ArrayList(Me.Controls)
                    If Not oControl Is Nothing Then
                        oControl.Dispose()
                        oControl = Nothing
                    End If
                Next

                ' A full collection is forced right after the disposes so the released controls
                ' are reclaimed at once rather than at the next automatic collection.
                System.GC.Collect()
            End If
            Me.Tag = "Closed"

        Catch ex As LogSavedException
            'No hay nada que hacer mas que evitar propagar el error al hilo principal.
        Catch ex As Exception
            ' Errors are logged and swallowed so that closing never throws to the caller.
            LogClient.SaveErrorInRemoteLogFile(ex)
            'No hay nada que hacer mas que evitar propagar el error al hilo principal.
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            ' The base class switches the resources first, and only then does the code object
            ' apply its own language changes.
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oMeFormFichaPersonaCode.ChangeLanguage()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub NuevoUsuarioSistema()
        Try
            m_oMeFormFichaPersonaCode.MenuCrearUsuarioDelSistema()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuVerDocumentos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Documents and case files use the same code methods for the plain and the delegation
            ' items; they differ only in the argument, which is 0 here and
            ' EstadoDeUsuario.CodigoDelegacion for the delegation handlers.
            m_oMeFormFichaPersonaCode.MenuVerDocumentos(0)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuVerExpedientes(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuVerExpedientes(0)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuVerDocumentosDelegacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' These handlers are wired only outside TORNERA mode, since only there are the
            ' delegation items created.
            m_oMeFormFichaPersonaCode.MenuVerDocumentos(EstadoDeUsuario.CodigoDelegacion)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuVerExpedientesDelegacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuVerExpedientes(EstadoDeUsuario.CodigoDelegacion)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Sub MenuImprimirSobres(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormFichaPersonaCode.MenuImprimirSobres()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " Funcionalidad del Buscador "

    ''' <summary>
    ''' Carries the searched entity type together with the selected rows, as an ArrayList, to
    ''' whoever subscribed.
    ''' </summary>
    Public Event ElementosSelecionados(ByVal iEntidadBuscada As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.ElementosSelecionados

    ''' <summary>
    ''' Friend entry point for raising the IBuscador event. An exception thrown by a subscriber is
    ''' caught here and shown, so it never reaches the caller.
    ''' </summary>
    Friend Sub LevantarElementosSeleccionados(ByVal iEntidadBuscada As ComponentesDeServidor.Constantes.TiposEntidadesBuscables, ByVal DataRowsCollection As ArrayList) Implements IBuscador.LevantarElementosSeleccionados
        Try
            RaiseEvent ElementosSelecionados(iEntidadBuscada, DataRowsCollection)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#Region "Titulo"

    Friend Sub EstablecerTitulo(ByVal sTitulo As String)
        Try
            ' FormTitle simply returns whatever was stored last, including Nothing or an empty
            ' string.
            m_sTitulo = sTitulo
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Public Overrides ReadOnly Property FormTitle() As String
        Get
            Return m_sTitulo
        End Get
    End Property
#End Region

    ''' <summary>
    ''' This refreshes only in Normal display mode. It calls MenuRefrescar directly, so it also
    ''' works in TORNERA mode, where no refresh menu item exists.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The refresh runs only in Gui.DisplayModes.View. In any other mode the method does
            ' nothing except reset the cursor in Finally, which runs on every path.
            If DisplayMode = Gui.DisplayModes.View Then
                Cursor = Cursors.WaitCursor
                Me.MenuRefrescar(sender, e)
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    Protected Sub MenuConvertirAOrganismo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try

            ' Nothing changes until the prompt is answered yes. The form closes and is disposed
            ' only after MenuConvertirAOrganismo returns, so if the conversion throws, the card
            ' stays open and the error is shown. Closing raises Closed, which runs the control
            ' cleanup in FormFicha_Closed before Dispose is called.
            If WinMsgForm.ShowQuestion("Estás completamente seguro de lo que vas a hacer? Comprueba si pertenece a algún documento visado.", MessageBoxButtons.YesNo) Then
                m_oMeFormFichaPersonaCode.MenuConvertirAOrganismo()
                Me.Close() : Me.Dispose()
            End If


        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub UcDatosPersona_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UcDatosPersona.Load

    End Sub
End Class
