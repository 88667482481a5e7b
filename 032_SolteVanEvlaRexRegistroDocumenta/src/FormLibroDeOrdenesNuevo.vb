' Drives the form for one expediente's libro de órdenes, either to enter a new one or to view one
' already stored. The form holds only identifiers, the permission flag and the context-menu items.
' Every load and action is handed to a FormLibroDeOrdenesNuevoCode instance, created in the
' constructor and given the form itself. Each event handler wraps its call the same way: a
' LogSavedException shows its own message, and any other exception is saved to the remote log and
' then shown as the default error. A first-load flag links Load, Activated and ChangeLanguage so
' the data is not loaded a second time when the form first opens.
Imports Generic.Resources
Imports Gui.Forms
Imports Gui
Imports System.Windows.Forms
Imports Generic.Security
Imports Generic.DataManager
Imports System.Drawing.Printing
Imports System.Drawing
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports System.Data
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Avisos
Imports Gui.FormsC
Imports SolteVan.EvlaRex.Arquitectos

Partial Public Class FormLibroDeOrdenesNuevo : Inherits WinForm : Implements IResourceKeys, IContextMenuProvider

#Region " Windows Form Designer generated code "
#Region "Member variables"
#Region "Members of construction"
    ''' <summary>
    ''' Identifier of the expediente the book belongs to, set by both data constructors before
    ''' InitializeComponent.
    ''' </summary>
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer
    ''' <summary>
    ''' Appended to the window text and to FormId. For example, code "E-1" gives FormId
    ''' "TextLibroOrdenes E-1".
    ''' </summary>
    Private m_sCodigoExpediente As String
    Private m_sCodigoArchivoExpediente As String
    ''' <summary>
    ''' Menu group returned through IContextMenuProvider. It stays Nothing until InitWXPContextMenu
    ''' runs, and the parameterless constructor never calls that method.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup
#End Region

#Region "Members of methods"
    ''' <summary>
    ''' Helper that holds the form's logic. It is declared WithEvents so its FormShow event reaches
    ''' the handler near the end of this class. Every handler here dereferences it, so it must exist
    ''' before any event fires.
    ''' </summary>
    Friend WithEvents m_oMeFormLibroDeOrdenesCode As FormLibroDeOrdenesNuevoCode
    ''' <summary>
    ''' Defaults to False, and stays False if CargarPermisos fails before assigning it.
    ''' </summary>
    Private m_bPermiso As Boolean
    Private m_sSituacion As String
#End Region


#End Region
#End Region

#Region "Menus contextuales propiedades"

    ''' <summary>
    ''' Menu items are kept as fields rather than locals, so they stay reachable from subclasses and
    ''' from the same assembly after the menu is built. WinMenuVerTodos stays Nothing for a new
    ''' entry.
    ''' </summary>
    Protected Friend WinMenuIrAExpediente As WinXPContextMenuItem
    Protected Friend WinMenuIrADocumento As WinXPContextMenuItem
    Protected Friend WinMenuEditarDatos As WinXPContextMenuItem
    Protected Friend WinMenuEliminar As WinXPContextMenuItem

    Protected Friend WinMenuImprimirPegatinas As WinXPContextMenuItem

    Protected Friend WinMenuNuevo As WinXPContextMenuItem
    Protected Friend WinMenuVerTodos As WinXPContextMenuItem
    Protected Friend WinMenuRefrescar As WinXPContextMenuItem

    ''' <summary>
    ''' Tramitación and libro de órdenes items, which InitWXPContextMenu creates whatever the
    ''' document state.
    ''' </summary>
    Protected Friend WinMenuRevisionAdm As WinXPContextMenuItem
    Protected Friend WinMenuAprobadoTecnico As WinXPContextMenuItem
    Protected Friend WinMenuEditar As WinXPContextMenuItem
    Protected Friend WinMenuAnular As WinXPContextMenuItem
    Protected Friend WinMenuRecepcionar As WinXPContextMenuItem
    Protected Friend WinMenuMarcarImpreso As WinXPContextMenuItem

#End Region

#Region "Propiedades"

    '''<summary>
    '''Obtiene si el usuario tiene permiso para usar la funcionalidad
    '''</summary>
    Public ReadOnly Property bPermiso() As Boolean
        Get
            ' Read only; its value is fixed by CargarPermisos during construction.
            Return m_bPermiso
        End Get
    End Property


    ''' <summary>
    ''' Plain accessors over the construction fields. The constructors mostly write the fields
    ''' directly, which has the same effect as going through these properties.
    ''' </summary>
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

#Region "Constructores"
    ''' <summary>
    ''' True until the first Activated after Load. It gates both the reload in Activated and the
    ''' helper's language refresh in ChangeLanguage.
    ''' </summary>
    Dim m_bPrimeraCarga As Boolean = True

    '' <summary>Constructor para nuevas entradas</summary>
    ''
    Public Sub New()
        ' The parameterless constructor only builds the designer controls and resource keys. It
        ' creates neither the helper nor the context menu, and leaves the ids at zero.
        MyBase.New()

        InitializeComponent()
        SetResourceKeys()

    End Sub

    '' <summary>Constructor para nuevas entradas</summary>
    '''
    Public Sub New(ByVal iIdExpediente As Integer, ByVal CodigoExpediente As String, ByVal CodigoArchivoExpediente As String, _
                   ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable, ByVal sTitulo As String, ByVal sSituacion As String)
        ' New-entry constructor. It passes the colegiados and encargantes tables, the title and
        ' the situation to the helper, and marks the document as not yet stored.
        MyBase.New()
        ' The helper is created before InitializeComponent, so the handlers, which all dereference
        ' it, find it even if a control raises an event while the designer code runs.
        m_oMeFormLibroDeOrdenesCode = New FormLibroDeOrdenesNuevoCode(Me, dTableColegiados, dTableEncargantes, sTitulo, sSituacion)
        Me.IdExpediente = iIdExpediente
        Me.m_iIdDocumento = -1
        Me.m_sCodigoExpediente = CodigoExpediente
        Me.m_sCodigoArchivoExpediente = CodigoArchivoExpediente
        ' FormId is built from the resource key rather than the translated text, so it is the same
        ' in every language. ChangeLanguage rebuilds it the same way.
        Me.FormId = "TextLibroOrdenes" & " " & Me.m_sCodigoExpediente

        InitializeComponent()

        ' Permissions load after the controls exist and before the menu is built. A failure is
        ' reported to the user and leaves bPermiso False.
        Me.CargarPermisos()

        SetResourceKeys()
        ' Must follow the id assignments, because the menu layout depends on IdDocumento.
        InitWXPContextMenu()

    End Sub

    '' <summary>Constructor para la consulta de las entradas ya introducidas en la BD</summary>
    ''
    Public Sub New(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sCodigoExpedienteDocumento As String)
        ' Consult constructor for a stored entry. The helper is created with only the form, and
        ' the ids given here identify the record to show.
        MyBase.New()
        m_oMeFormLibroDeOrdenesCode = New FormLibroDeOrdenesNuevoCode(Me)

        Me.IdExpediente = iIdExpediente
        Me.m_iIdDocumento = iIdDocumento
        Me.m_sCodigoExpediente = sCodigoExpedienteDocumento

        Me.FormId = "TextLibroOrdenes" & " " & Me.m_sCodigoExpediente

        InitializeComponent()

        CargarPermisos()

        SetResourceKeys()
        InitWXPContextMenu()
    End Sub

#End Region

    ''' <summary>
    ''' Exposes the menu group to the host as a WinPanel; it returns Nothing if InitWXPContextMenu
    ''' has not run.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds three menu groups in order: navigation, tramitación and libro de órdenes. Each
    ''' AddMenuItem call takes a resource key for the caption and a handler bound with AddressOf,
    ''' and each returned item is kept in its field.
    ''' </summary>
    Private Sub InitWXPContextMenu()

        'Menu Expedientes
        Me.m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
        Dim oWinXPContextMenu As New WinXPContextMenu
        ' The first group's caption uses the "TextVacio" key rather than a title key.
        oWinXPContextMenu.ResourceKeyForText = "TextVacio"

        WinMenuIrAExpediente = oWinXPContextMenu.AddMenuItem("TextIraExpediente", AddressOf MenuMostrarExpediente)
        WinMenuIrAExpediente.ResourceKeyForPicture = "imgPequeExpediente"
        WinMenuIrAExpediente.PictureVisible = True

        WinMenuIrADocumento = oWinXPContextMenu.AddMenuItem("TextIrADocumento", AddressOf MenuIrADocumento)
        WinMenuIrADocumento.ResourceKeyForPicture = "imgPequeDocumento"
        WinMenuIrADocumento.PictureVisible = True

        WinMenuRefrescar = oWinXPContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        WinMenuRefrescar.ResourceKeyForPicture = "imgRefrescar"
        WinMenuRefrescar.PictureVisible = True

        ' Example: the new-entry constructor sets IdDocumento to -1, so this group gets three
        ' items. The consult constructor with a stored id gives four.
        If Me.IdDocumento <> -1 Then
            WinMenuVerTodos = oWinXPContextMenu.AddMenuItem("TextVerTodos", AddressOf Me.MenuVerTodos)
        End If


        Me.m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        'Menu Tramitacio0n
        oWinXPContextMenu = New WinXPContextMenu
        oWinXPContextMenu.ResourceKeyForText = "TextMenuTramitacion"

        WinMenuRevisionAdm = oWinXPContextMenu.AddMenuItem("TextRevisionAdm", AddressOf Me.MenuConfirmarRevAdm)
        WinMenuRevisionAdm.Enabled = True
        WinMenuRevisionAdm.ResourceKeyForPicture = "Imgcorrectomenu"
        ' Both tramitación items carry the "Imgcorrectomenu" picture key but start with the
        ' picture hidden.
        WinMenuRevisionAdm.PictureVisible = False

        WinMenuAprobadoTecnico = oWinXPContextMenu.AddMenuItem("TextAprobadoTecnico", AddressOf Me.MenuAprobadoTecnico)
        WinMenuAprobadoTecnico.Enabled = True
        WinMenuAprobadoTecnico.ResourceKeyForPicture = "Imgcorrectomenu"
        WinMenuAprobadoTecnico.PictureVisible = False

        Me.m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        'Menu Libro de Ordenes
        oWinXPContextMenu = New WinXPContextMenu
        oWinXPContextMenu.ResourceKeyForText = "TextLibroOrdenes"

        ' Items in this group get no picture keys.
        WinMenuEditar = oWinXPContextMenu.AddMenuItem("TextEditar", AddressOf Me.MenuEditar)

        WinMenuRecepcionar = oWinXPContextMenu.AddMenuItem("TextRecepcionar", AddressOf Me.MenuRecepcionar)

        WinMenuAnular = oWinXPContextMenu.AddMenuItem("TextAnular", AddressOf Me.MenuAnular)

        WinMenuEliminar = oWinXPContextMenu.AddMenuItem("TextEliminar", AddressOf Me.Eliminar)
        WinMenuImprimirPegatinas = oWinXPContextMenu.AddMenuItem("TextImpresionPegatinas", AddressOf Me.Imprimir)

        WinMenuMarcarImpreso = oWinXPContextMenu.AddMenuItem("TextMarcarImpreso", AddressOf Me.MenuMarcarImpreso)

        Me.m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)
    End Sub

    ''' <summary>
    ''' Carga los permisos con respecto al control de la licencia de SolteVan
    ''' </summary>
    Private Sub CargarPermisos()

        ' Any exception here is shown to the user rather than rethrown, so construction continues
        ' with m_bPermiso unchanged.
        Try

            ' When no user permissions are loaded, the check is skipped and access is granted.
            ' Otherwise, the GestionYRegistroDeDocumentos functionality decides.
            If Seguridad.Permisos.PermisosUsuario IsNot Nothing Then
                Me.m_bPermiso = Seguridad.Permisos.PermisosUsuario.TienePermisosPara(Seguridad.Permisos.Funcionalidades.GestionYRegistroDeDocumentos)
            Else
                Me.m_bPermiso = True
            End If


        Catch oEx As LogSavedException
            ' A LogSavedException has already been logged, so only its message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            ' Any other exception is saved to the remote log first, then shown with only the
            ' default error text.
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    '''<summary>Establece los keys de recursos en los controles</summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys


        ' Only resource keys are assigned here, not texts; several labels and the situation value
        ' get the "TextVacio" key.
        LabelNumero.ResourceKeyForText = "TextNumeroOrdenAnual"
        LabelNumeroOrden.ResourceKeyForText = "TextNumeroOrdenLibro"
        LabelFormato.ResourceKeyForText = "TextFormato"
        LabelTitulo.ResourceKeyForText = "TextObra"
        LabelFExpedicion.ResourceKeyForText = "TextFechaExpedicion"
        LabelFInicio.ResourceKeyForText = "TextFechaInicioObra"
        LabelAparejador.ResourceKeyForText = "TextDirectorEjecucion"
        LabelArquitecto.ResourceKeyForText = "TextDirectorObra"
        LabelConstructor.ResourceKeyForText = "TextConstructores"
        LabelPropietario.ResourceKeyForText = "TextPromotor"
        WinButtonGuardar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancelar"
        WinLabelSituacionDato.ResourceKeyForText = "TextVacio"
        WinLabelSituacion.ResourceKeyForText = "TextSituacionEtiquetasExpediente"
        checkBoxImpreso.ResourceKeyForText = "TextImpreso"
        grpDatosLibro.ResourceKeyForText = "TextDatosLibro"
        grpDatosGestion.ResourceKeyForText = "TextDatosGestion"
        LabelFRecepcionTORTAFEN.ResourceKeyForText = "TextFechaRecepcion"
        LabelEstatus.ResourceKeyForText = "TextEstado"
        LabelNumeroLibrosGenerados.ResourceKeyForText = "TextVacio"
        LabelMotivoSolicitud.ResourceKeyForText = "TextMotivoSolicitud"
        labelMotivoAnulacion.ResourceKeyForText = "TextMotivoAnulacion"
        LabelEnlaceArchivo.ResourceKeyForText = "TextVacio"
        LabelFFinalizacion.ResourceKeyForText = "TextVacio"
        LabelFLicencia.ResourceKeyForText = "TextVacio"
        LabelCoordinadorSS.ResourceKeyForText = "TextCoordinadorSS"
        labelAdvertencia.ResourceKeyForText = "TextAvisoLibroOrdenes"
        labelProyectista.ResourceKeyForText = "TextProyectista"

        picIconoPdf.ResourceKeyForImage = "imgIconoPdf_24"
        buttonTextoLOIxmevio.ResourceKeyForText = "TextTextoLOCSCAE"
        buttonSolicitarLOCSCAE.ResourceKeyForText = "TextSolicitarLOCSCAE"
    End Sub

    Private Sub FormLibroDeOrdenesNuevo_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated

        Try


            ' VB And evaluates both sides, so the helper's state is read even on the first
            ' activation. After that, returning to the form reloads the data only while the helper
            ' is in Consulta state; in any other state the form keeps what it shows.
            If (Not m_bPrimeraCarga) And (m_oMeFormLibroDeOrdenesCode.m_iEstadoForm = FormLibroDeOrdenesNuevoCode.TiposEstadosForm.Consulta) Then
                m_oMeFormLibroDeOrdenesCode.FormLibroDeOrdenes_Load()
            Else
                ' This is the first activation after Load, which has just loaded the data, so only
                ' the flag is cleared. Trace: opening the form, Load sets the flag True and loads;
                ' Activated clears it. Leaving and coming back in Consulta state, Activated
                ' reloads.
                m_bPrimeraCarga = False
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub FormLibroDeOrdenes_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Reset to True so the Activated that follows skips a second load.
            m_bPrimeraCarga = True

            m_oMeFormLibroDeOrdenesCode.FormLibroDeOrdenes_Load()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormLibroDeOrdenesCode.WinButtonCancelar_Click()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonGuardar.Click

        Try

            m_oMeFormLibroDeOrdenesCode.WinButtonGuardar_Click()


        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Nuevo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_oMeFormLibroDeOrdenesCode.MenuNuevo()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuEditar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            m_oMeFormLibroDeOrdenesCode.MenuEditar()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuRecepcionar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            m_oMeFormLibroDeOrdenesCode.MenuRecepcionar()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuAnular(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            m_oMeFormLibroDeOrdenesCode.MenuAnular()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Bound to the Eliminar item; the helper's MenuEliminar does the work.
    ''' </summary>
    Private Sub Eliminar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            m_oMeFormLibroDeOrdenesCode.MenuEliminar()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Bound to the Imprimir pegatinas item of the libro de órdenes group.
    ''' </summary>
    Private Sub Imprimir(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeOrdenesCode.ImprimirPegatinas()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub MenuMarcarImpreso(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            m_oMeFormLibroDeOrdenesCode.MenuMarcarImpreso()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeOrdenesCode.Refrescar()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuMostrarExpediente(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeOrdenesCode.MostrarExpediente()
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuIrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormLibroDeOrdenesCode.MenuIrADocumento()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Refresh invoked by the host. The inner Try reports errors, and the outer Finally restores
    ''' the default cursor whether or not the refresh or its error reporting fails.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Try
                m_oMeFormLibroDeOrdenesCode.Refrescar()

            Catch oEx As LogSavedException
                WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
            Catch oEx As Exception
                LogClient.SaveErrorInRemoteLogFile(oEx)
                WinMsgForm.ShowError(ResourcesPool.DefaultError)
            End Try
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try


            ' The window text is the translated caption plus the expediente code, while FormId
            ' keeps the untranslated key.
            Me.Text = ResourcesPool.GetString("TextLibroOrdenes") & " " & Me.m_sCodigoExpediente
            Me.FormId = "TextLibroOrdenes" & " " & Me.m_sCodigoExpediente

            MyBase.ChangeLanguage(oMultiLanguage)
            ' The helper's own language refresh runs only after the first activation has cleared
            ' the flag.
            If Not m_bPrimeraCarga Then
                m_oMeFormLibroDeOrdenesCode.ChangeLanguage()
            End If

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridLibros_RowHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles GridLibros.RowHeaderMouseClick
        Try


            m_oMeFormLibroDeOrdenesCode.GridLibros_RowHeaderMouseClick()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub LabelEnlaceArchivo_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LabelEnlaceArchivo.LinkClicked
        Try


            m_oMeFormLibroDeOrdenesCode.LabelEnlaceArchivo_LinkClicked()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridLibros_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridLibros.SelectionChanged
        Try
            ' Clicking any cell selects its whole row, then runs the same helper routine as a row
            ' header click. With no selected cell, nothing happens. Example: clicking a cell in
            ' row 3 selects row 3 and handles it as if its header had been clicked.
            If Me.GridLibros.SelectedCells.Count > 0 Then
                ' When several cells are selected, only the row of the first cell in SelectedCells
                ' is used.
                Me.GridLibros.Rows(Me.GridLibros.SelectedCells(0).RowIndex).Selected = True
                m_oMeFormLibroDeOrdenesCode.GridLibros_RowHeaderMouseClick()
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub

    Private Sub cmbEstatus_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEstatus.SelectedIndexChanged
        Try


            m_oMeFormLibroDeOrdenesCode.cmbEstatus_SelectedIndexChanged()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    '''<summary>Un formulario se ha mostrado</summary>
    ''' 
    Protected Overridable Sub m_oMeFormLibroDeOrdenesCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormLibroDeOrdenesCode.FormShow
        ' Forwards the helper's FormShow event, with the shown form and its child flag, to the
        ' base OnFormShow.
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' These handlers are Overridable, so a subclass can replace them. The menu items bound with
    ''' AddressOf Me in InitWXPContextMenu then call the override.
    ''' </summary>
    Protected Overridable Sub MenuConfirmarRevAdm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            ' The menu item always passes True to the helper's confirmation routine.
            m_oMeFormLibroDeOrdenesCode.ConfirmarRevAdm(True)

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuAprobadoTecnico(ByVal sender As Object, ByVal e As System.EventArgs)
        Try


            m_oMeFormLibroDeOrdenesCode.AprobadoTecnico()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overridable Sub MenuVerTodos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_oMeFormLibroDeOrdenesCode.MenuVerTodos()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The two LOCSCAE-captioned buttons delegate to the helper just like the menu handlers.
    ''' </summary>
    Private Sub LOIxmevio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonTextoLOIxmevio.Click
        Try
            m_oMeFormLibroDeOrdenesCode.buttonLOIxmevio()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub SolicitarIXMEVIO_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonSolicitarLOCSCAE.Click
        Try
            ' Failures are handled with the same pattern as the other handlers of this form.
            m_oMeFormLibroDeOrdenesCode.SolicitarIxmevio()

        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
