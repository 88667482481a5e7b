' Provides the window that shows and handles the incidence books of one expediente, while most of
' the behaviour lives in a FormLibroDeIncidenciasNuevoCode object that the form creates and hands
' itself to. The form keeps the expediente and document identifiers and codes, reads the user's
' permission and builds the right-click menu. Nearly every control event and menu click is
' forwarded to the matching method on that object, inside a try block that turns a failure into an
' error dialog. The object's FormShow event is relayed to OnFormShow. The constructors must set
' the document id before InitWXPContextMenu runs, because the menu layout depends on it.
#Region " Imports "

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad

Imports Generic.Resources
Imports Generic.DataBases
Imports Generic.Log
Imports Generic.UtilityForms

Imports Gui.Forms
Imports SolteVan.EvlaRex.Arquitectos


#End Region

''' <summary>
''' The form is mostly a thin view: controls, menu items and the flags below are read or driven by
''' m_oMeFormLibroDeIncidenciasCode, which receives Me in its constructor.
''' </summary>
Public Class FormLibroDeIncidenciasNuevo

    Inherits WinForm
    Implements IResourceKeys, Gui.Forms.IContextMenuProvider


#Region " Declaraciones "

    ''' <summary>
    ''' Identifier of the expediente the books belong to; it is set by both parameterised
    ''' constructors before the controller is used by any form event.
    ''' </summary>
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' Document identifier, where -1 marks the constructor that takes the colegiados and
    ''' encargantes tables; InitWXPContextMenu reads it to decide whether to add the "see all" item.
    ''' </summary>
    Private m_iIdDocumento As Integer

    ''' <summary>
    ''' Expediente code; it is shown in the window title and becomes part of FormId, both in the
    ''' constructors and again in ChangeLanguage.
    ''' </summary>
    Private m_sCodigoExpediente As String
    ''' <summary>
    ''' Only the constructor with the data tables sets this, so after the document-id constructor it
    ''' stays Nothing.
    ''' </summary>
    Private m_sCodigoArchivoExpediente As String
    ''' <summary>
    ''' Right-click menu group built by InitWXPContextMenu and handed out through WinContextMenu; it
    ''' stays Nothing after the parameterless constructor.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Declared WithEvents so that assigning it in a constructor also wires its FormShow event to
    ''' m_oMeFormLibroDeIncidenciasCode_FormShow.
    ''' </summary>
    Friend WithEvents m_oMeFormLibroDeIncidenciasCode As FormLibroDeIncidenciasNuevoCode

    ''' <summary>
    ''' Result of CargarPermisos; it keeps its default False if the permission check throws.
    ''' </summary>
    Private m_bPermiso As Boolean

    Private m_sSituacion As String

#End Region

#Region " Propiedades "

    ''' <summary>
    ''' Exposes the permission read at construction; nothing in this form recalculates it later.
    ''' </summary>
    Public ReadOnly Property [bPermiso]() As Boolean
        Get
            Return m_bPermiso
        End Get
    End Property

    Friend Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property

    Friend Property IdDocumento() As Integer
        Get
            Return m_iIdDocumento
        End Get
        Set(ByVal Value As Integer)
            m_iIdDocumento = Value
        End Set
    End Property

    Friend Property CodigoExpediente() As String
        Get
            Return m_sCodigoExpediente
        End Get
        Set(ByVal Value As String)
            m_sCodigoExpediente = Value
        End Set
    End Property
    Friend Property CodigoArchivoExpediente() As String
        Get
            Return m_sCodigoArchivoExpediente
        End Get
        Set(ByVal Value As String)
            m_sCodigoArchivoExpediente = Value
        End Set
    End Property

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Parameterless constructor: it only builds the controls and sets resource keys, with no
    ''' controller, permission check or context menu, so WinContextMenu returns Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        SetResourceKeys()


    End Sub

    ''' <summary>
    ''' Constructor that takes the colegiados and encargantes tables, a title and a situation and
    ''' passes them on to the controller; it marks the form as having no document by setting the
    ''' document id to -1.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal CodigoExpediente As String, ByVal CodigoArchivoExpediente As String, ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable, ByVal sTitulo As String, ByVal sSituacion As String)
        MyBase.New()

        ' The controller is created first, so the WithEvents wiring is active before the controls
        ' exist and before any later step can raise FormShow.
        m_oMeFormLibroDeIncidenciasCode = New FormLibroDeIncidenciasNuevoCode(Me, dTableColegiados, dTableEncargantes, sTitulo, sSituacion)

        Me.IdExpediente = iIdExpediente
        ' Setting -1 here, before InitWXPContextMenu, keeps the "see all" item out of the menu for
        ' this constructor.
        Me.m_iIdDocumento = -1

        Me.m_sCodigoExpediente = CodigoExpediente
        Me.m_sCodigoArchivoExpediente = CodigoArchivoExpediente

        ' FormId combines a fixed resource key with the expediente code, e.g. code "E-12" gives
        ' "TextLibroIncidencias E-12"; ChangeLanguage rebuilds it the same way.
        Me.FormId = "TextLibroIncidencias " & Me.m_sCodigoExpediente

        InitializeComponent()

        ' Permission is read after the controls exist and before the menu is built, so bPermiso is
        ' ready for whatever code reads it afterwards.
        CargarPermisos()

        SetResourceKeys()

        'Monta las opciones que salen al pulsar el botón derecho del mouse
        InitWXPContextMenu()


    End Sub

    ''' <summary>
    ''' Constructor for an existing document: the controller gets only the form, and the given code
    ''' is stored as the expediente code used in the title and FormId.
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodigoExpedienteDocumento As String)
        MyBase.New()

        ' Unlike the other constructor, the controller is built without tables, title or
        ' situation.
        m_oMeFormLibroDeIncidenciasCode = New FormLibroDeIncidenciasNuevoCode(Me)

        Me.IdExpediente = iIdExpediente
        ' Any value other than -1 here makes InitWXPContextMenu add the "see all" item.
        Me.m_iIdDocumento = iIdDocumento

        Me.m_sCodigoExpediente = sCodigoExpedienteDocumento

        Me.FormId = "TextLibroIncidencias " & Me.m_sCodigoExpediente

        InitializeComponent()

        CargarPermisos()

        SetResourceKeys()

        'Monta las opciones que salen al pulsar el botón derecho del mouse
        InitWXPContextMenu()

    End Sub

#End Region

#Region " Context Menu "

    ''' <summary>
    ''' Returns the group built by InitWXPContextMenu, typed as the base WinPanel that
    ''' IContextMenuProvider expects.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
        Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Menu items are Protected Friend so that the controller and derived forms can enable, disable
    ''' or mark them after InitWXPContextMenu has created them.
    ''' </summary>
    Protected Friend WinMenuIrAExpediente As WinXPContextMenuItem
    Protected Friend WinMenuIrADocumento As WinXPContextMenuItem
    Protected Friend WinMenuEditarDatos As WinXPContextMenuItem
    Protected Friend WinMenuEliminar As WinXPContextMenuItem
    Protected Friend WinMenuImprimirPegatinas As WinXPContextMenuItem
    Protected Friend WinMenuNuevo As WinXPContextMenuItem
    Protected Friend WinMenuVerTodos As WinXPContextMenuItem
    Protected Friend WinMenuRefrescar As WinXPContextMenuItem
    Protected Friend WinMenuRevisionAdm As WinXPContextMenuItem
    Protected Friend WinMenuAprobadoTecnico As WinXPContextMenuItem
    Protected Friend WinMenuEditar As WinXPContextMenuItem
    Protected Friend WinMenuAnular As WinXPContextMenuItem
    Protected Friend WinMenuRecepcionar As WinXPContextMenuItem
    Protected Friend WinMenuMarcarImpreso As WinXPContextMenuItem

    ''' <summary>
    ''' Builds three menu groups in a fixed order: navigation and refresh, processing steps, and
    ''' book actions. Each AddMenuItem call binds a resource key for the text to a handler in this
    ''' form, and each returned item is stored in its field. Items that are never added here,
    ''' including WinMenuVerTodos when the document id is -1, stay Nothing.
    ''' </summary>
    Private Sub InitWXPContextMenu()

        m_WXPcontextMenu = New WinXPContextMenuGroup()

        Dim oContextMenu As WinXPContextMenu = Nothing

        '-------------------------------------------------
        'Menu Mostrar
        '-------------------------------------------------
        oContextMenu = New WinXPContextMenu()
        ' The first group gets the empty-text key, so it shows no visible caption.
        oContextMenu.ResourceKeyForText = "TextVacio"

        Me.WinMenuIrAExpediente = oContextMenu.AddMenuItem("TextIraExpediente", AddressOf MenuMostrarExpediente)
        Me.WinMenuIrAExpediente.ResourceKeyForPicture = "imgPequeExpediente"
        Me.WinMenuIrAExpediente.PictureVisible = True

        Me.WinMenuIrADocumento = oContextMenu.AddMenuItem("TextIrADocumento", AddressOf Me.MenuIrADocumento)
        Me.WinMenuIrADocumento.ResourceKeyForPicture = "imgPequeDocumento"
        Me.WinMenuIrADocumento.PictureVisible = True

        Me.WinMenuRefrescar = oContextMenu.AddMenuItem("TextRefrescar", AddressOf Me.Refrescar)
        Me.WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        Me.WinMenuRefrescar.PictureVisible = True

        ' With the document-id constructor (any id except -1), the "see all" item is offered;
        ' after the tables constructor, WinMenuVerTodos stays Nothing.
        If Me.IdDocumento <> -1 Then

            Me.WinMenuVerTodos = oContextMenu.AddMenuItem("TextVerTodos", AddressOf Me.MenuVerTodos)

        End If

        ' Groups appear in the order they are added to m_WXPcontextMenu.
        m_WXPcontextMenu.AddContextMenu(oContextMenu)

        '----------------------------------------------------
        'Tramitación
        '----------------------------------------------------
        oContextMenu = New WinXPContextMenu()
        oContextMenu.ResourceKeyForText = "TextMenuTramitacion"

        ' Both processing items start enabled, with the check-mark picture assigned but hidden; it
        ' appears only if other code sets PictureVisible.
        Me.WinMenuRevisionAdm = oContextMenu.AddMenuItem("TextRevisionAdm", AddressOf Me.MenuConfirmarRevAdm)
        Me.WinMenuRevisionAdm.Enabled = True
        Me.WinMenuRevisionAdm.ResourceKeyForPicture = "imgcorrectomenu"
        Me.WinMenuRevisionAdm.PictureVisible = False

        Me.WinMenuAprobadoTecnico = oContextMenu.AddMenuItem("TextAprobadoTecnico", AddressOf Me.MenuAprobadoTecnico)
        Me.WinMenuAprobadoTecnico.Enabled = True
        Me.WinMenuAprobadoTecnico.ResourceKeyForPicture = "imgcorrectomenu"
        Me.WinMenuAprobadoTecnico.PictureVisible = False

        m_WXPcontextMenu.AddContextMenu(oContextMenu)


        '-------------------------------------------------
        'Menu Libro Incidencias
        '-------------------------------------------------
        oContextMenu = New WinXPContextMenu()
        oContextMenu.ResourceKeyForText = "TextLibroIncidencias"

        ' The book actions get no pictures; Eliminar and Imprimir are bound to the form's own
        ' wrappers, which call MenuEliminar and ImprimirPegatinas on the controller.
        Me.WinMenuEditar = oContextMenu.AddMenuItem("TextEditar", AddressOf Me.MenuEditar)

        Me.WinMenuRecepcionar = oContextMenu.AddMenuItem("TextRecepcionar", AddressOf Me.MenuRecepcionar)

        Me.WinMenuAnular = oContextMenu.AddMenuItem("TextAnular", AddressOf Me.MenuAnular)

        Me.WinMenuEliminar = oContextMenu.AddMenuItem("TextEliminar", AddressOf Me.Eliminar)

        Me.WinMenuImprimirPegatinas = oContextMenu.AddMenuItem("TextImpresionPegatinas", AddressOf Me.Imprimir)

        Me.WinMenuMarcarImpreso = oContextMenu.AddMenuItem("TextMarcarImpreso", AddressOf Me.MenuMarcarImpreso)

        m_WXPcontextMenu.AddContextMenu(oContextMenu)

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Reads the user's right for document management and registration into m_bPermiso. When there
    ''' is no user permission object at all, access is granted.
    ''' </summary>
    Private Sub CargarPermisos()

        Try

            ' Without a loaded permission object the check cannot run, and the Else branch grants
            ' access.
            If Not Permisos.PermisosUsuario Is Nothing Then
                m_bPermiso = Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionYRegistroDeDocumentos)
            Else
                m_bPermiso = True
            End If

        Catch ex1 As LogSavedException
            ' A LogSavedException shows its own message with the default error title; any other
            ' exception is first saved to the remote log and then shown with only the default
            ' error text. Every handler below uses this same pattern.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region " IResourceKeys Members "

    ''' <summary>
    ''' Binds each label, button, group and picture to a resource key so that the base form can fill
    ''' in texts in the current language; several labels use TextVacio, which leaves room for data
    ''' written at runtime.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        Me.LabelNumeroanual.ResourceKeyForText = "TextNumeroOrdenAnualIncidencias"
        Me.LabelNumeroOrden.ResourceKeyForText = "TextNumeroLibroIncidencias"
        Me.LabelFormato.ResourceKeyForText = "TextFormato"
        Me.LabelTitulo.ResourceKeyForText = "TextObra"
        Me.WinLabelFAprobacion.ResourceKeyForText = "textfechaaprobacion"
        Me.WinLabelFPrestacion.ResourceKeyForText = "TextFechapresentacion"
        Me.WinLabelConstructor.ResourceKeyForText = "TextConstructores"
        Me.WinLabelPropiedad.ResourceKeyForText = "TextPromotor"
        Me.WinButtonGuardar.ResourceKeyForText = "TextAceptar"
        Me.WinButtonCancelar.ResourceKeyForText = "TextCancelar"
        Me.WinLabelSituacionDato.ResourceKeyForText = "TextVacio"
        Me.WinLabelSituacion.ResourceKeyForText = "TextSituacionEtiquetasExpediente"
        Me.checkBoxImpreso.ResourceKeyForText = "TextImpreso"
        Me.grpDatosLibro.ResourceKeyForText = "TextDatosLibro"
        Me.grpDatosGestion.ResourceKeyForText = "TextDatosGestion"
        Me.LabelEstatus.ResourceKeyForText = "TextEstado"
        Me.LabelNumeroLibrosGenerados.ResourceKeyForText = "TextVacio"
        Me.LabelMotivoSolicitud.ResourceKeyForText = "TextMotivoSolicitud"
        Me.labelMotivoAnulacion.ResourceKeyForText = "TextMotivoAnulacion"
        Me.LabelEnlaceArchivo.ResourceKeyForText = "TextVacio"
        Me.WinLabelCoordinadorSSObra.ResourceKeyForText = "TextCoordinadorSS"
        Me.labelAdvertencia.ResourceKeyForText = "TextAvisoLibroIncidencias"
        Me.labelProyectista.ResourceKeyForText = "TextProyectista"
        Me.LabelAparejador.ResourceKeyForText = "TextDirectorEjecucion"
        Me.WinLabelColegio.ResourceKeyForText = "Textlabelcolegio"
        Me.WinLabelAutoridadLR.ResourceKeyForText = "TextAutoridadLaboral"
        Me.WinLabelAutorPlanSeguridad.ResourceKeyForText = "TextAutorPlanSeguridad"
        Me.WinLabelExpediente.ResourceKeyForText = "TextExpediente"
        Me.WinLabelExpedienteDato.ResourceKeyForText = "TextVacio"
        Me.WinLabelFecha.ResourceKeyForText = "TextFecha"
        Me.WinLabelDireccionF.ResourceKeyForText = "TextDirectorObra"
        Me.WinLabelCoordinadorSSProyecto.ResourceKeyForText = "TextCoordinadorSSProyecto"
        Me.WinLabelAutorEssProyecto.ResourceKeyForText = "TextautorSSProyecto"
        Me.WinLabelOficina.ResourceKeyForText = "TextOficina"


        ' The PDF icon is bound to an image key rather than a text key.
        Me.picIconoPdf.ResourceKeyForImage = "imgIconoPdf_24"

    End Sub

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Set to True by Load and cleared by the first Activated after it, so both the reload on
    ''' activation and the language refresh in the controller are skipped until the form has been
    ''' shown once.
    ''' </summary>
    Private m_bPrimeraCarga As Boolean = True
    Private Sub FormLibroDeIncidenciasNuevo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        '''<pre>
        '''Si:
        '''    No es la primera carga y es el estado de consulta.
        '''Se comprueba que el libro de incidencias no se ha actualizado y se cargan los nuevos datos.
        '''
        '''No recibe parametros.
        '''
        '''No devuelve nada.
        '''<pre>

        Try
            'Si no es la primera carga y estamos en consulta, comprobamos si ha sido actualizada la ficha 
            'ya que podría haber sido retransmitido por el Gestor de Cambios
            If Not m_bPrimeraCarga And _
                m_oMeFormLibroDeIncidenciasCode.m_iEstadoForm = FormLibroDeIncidenciasNuevoCode.TiposEstadosForm.Consulta Then

                ' Reload runs only when the controller reports the Consulta state; in any other
                ' state activation leaves the screen unchanged, so values being entered are not
                ' replaced.
                m_oMeFormLibroDeIncidenciasCode.FormLibroDeIncidencias_Load()
            Else
                ' The first activation, which follows Load, only clears the flag; the data were
                ' already loaded there.
                m_bPrimeraCarga = False
            End If

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormLibroDeIncidencias_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '''<pre>
        '''Inicaliza la pantalla.
        '''
        '''No recibe parametros.
        '''
        '''No devuelve nada.
        '''<pre>

        Try

            ' The flag is reset here, so the Activated event that follows this load does not load
            ' the data a second time.
            m_bPrimeraCarga = True

            m_oMeFormLibroDeIncidenciasCode.FormLibroDeIncidencias_Load()

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        '''<pre>
        '''Cancela las modificaciónes realizadas.
        '''
        '''No recibe parametros.
        '''
        '''No devuelve nada.
        '''<pre>

        Try
            ' Cancel and save keep no state in the form; the controller decides what to discard or
            ' store.
            m_oMeFormLibroDeIncidenciasCode.WinButtonCancelar_Click()

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonGuardar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinButtonGuardar.Click
        Try
            m_oMeFormLibroDeIncidenciasCode.WinButtonGuardar_Click()

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Forwards to the controller's MenuNuevo; InitWXPContextMenu does not bind it to any menu
    ''' item.
    ''' </summary>
    Private Sub Nuevo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.MenuNuevo()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.MenuEditar()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuRecepcionar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.MenuRecepcionar()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuAnular(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.MenuAnular()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Eliminar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.MenuEliminar()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Imprimir(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.ImprimirPegatinas()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuMarcarImpreso(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.MenuMarcarImpreso()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.Refrescar()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This and the other Protected Overridable menu handlers can be overridden by a derived form
    ''' to change what a menu item does.
    ''' </summary>
    Protected Overridable Sub MenuMostrarExpediente(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormLibroDeIncidenciasCode.MostrarExpediente()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuIrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            m_oMeFormLibroDeIncidenciasCode.MenuIrADocumento()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Override called by the base form to refresh the display; it runs the same controller refresh
    ''' as the menu item.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)

        '
        '   Actualiza la pantalla
        '
        Try

            Try
                m_oMeFormLibroDeIncidenciasCode.Refrescar()
            Catch ex1 As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
            Catch ex As Exception
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try

        Finally
            ' The Finally block puts the default cursor back even when the refresh fails.
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        '''<pre>
        '''Cambia el lenguaje de la pantalla.
        ''' 
        ''' Recibe:
        '''     El control ResourcesPool.
        '''
        '''No devuleve nada.
        '''<pre>

        Try
            ' Title and FormId are rebuilt from the resource text and the expediente code before
            ' the base class changes the control texts.
            Me.Text = ResourcesPool.GetString("TextLibroIncidencias") & " " & m_sCodigoExpediente
            Me.FormId = "TextLibroIncidencias " & m_sCodigoExpediente

            MyBase.ChangeLanguage(oMultiLanguage)

            ' The controller's own language update runs only after the first activation; earlier,
            ' the data it translates have not been shown yet.
            If Not m_bPrimeraCarga Then m_oMeFormLibroDeIncidenciasCode.ChangeLanguage()

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking a row header hands the choice to the controller, which reads the current selection
    ''' from the grid.
    ''' </summary>
    Private Sub GridLibros_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GridLibros.RowHeaderMouseClick
        Try
            m_oMeFormLibroDeIncidenciasCode.GridLibros_RowHeaderMouseClick()

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub LabelEnlaceArchivo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LabelEnlaceArchivo.LinkClicked


        Try

            m_oMeFormLibroDeIncidenciasCode.LabelEnlaceArchivo_LinkClicked()

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Selecting any cell widens the selection to the whole row of the first selected cell and then
    ''' runs the same controller method as a row-header click, so both ways of choosing a book
    ''' behave alike.
    ''' </summary>
    Private Sub GridLibros_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridLibros.SelectionChanged
        Try

            ' With no selected cells, for example while the grid is being cleared, nothing is
            ' forwarded.
            If Me.GridLibros.SelectedCells.Count > 0 Then
                Me.GridLibros.Rows(Me.GridLibros.SelectedCells(0).RowIndex).Selected = True
                m_oMeFormLibroDeIncidenciasCode.GridLibros_RowHeaderMouseClick()
            End If

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Changes of the status combo are passed on to the controller.
    ''' </summary>
    Private Sub cmbEstatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEstatus.SelectedIndexChanged

        Try
            m_oMeFormLibroDeIncidenciasCode.cmbEstatus_SelectedIndexChanged()

        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Raised by the controller when it wants another form shown; the form passes the form and the
    ''' flag on to the base OnFormShow.
    ''' </summary>
    Protected Overridable Sub m_oMeFormLibroDeIncidenciasCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormLibroDeIncidenciasCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    Protected Overridable Sub MenuConfirmarRevAdm(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            ' The administrative review item always passes True to the controller.
            m_oMeFormLibroDeIncidenciasCode.ConfirmarRevAdm(True)
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuAprobadoTecnico(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.AprobadoTecnico()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Reached only through the "see all" item, which InitWXPContextMenu adds only when the
    ''' document id is not -1.
    ''' </summary>
    Protected Overridable Sub MenuVerTodos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeIncidenciasCode.MenuVerTodos()
        Catch ex1 As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex1.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
