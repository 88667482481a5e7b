' Windows form for the order book of one file (expediente), given the file's id, codes, two data
' tables, a title and a situation. The form itself only builds the context menu, loads the user's
' permission and sets resource keys. It forwards load, button clicks, record navigation, menu
' actions and language changes to a FormLibroDeOrdenesCode helper. Every forwarded call is wrapped
' in the same handler, so no exception leaves the form. A LogSavedException shows its own message,
' and any other exception is passed to SaveErrorInRemoteLogFile before a generic error is shown.
' Only the parameterized constructor creates the helper and the context menu.
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log.Client.LogClient
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.Seguridad
''' <summary>
'''   Formulario libro de órdenes
''' </summary>
Public Class FormLibroDeOrdenes
    Implements Generic.Resources.IResourceKeys
    Implements IContextMenuProvider

#Region " Miembros "
    ''' <summary>
    ''' Numeric id of the file. It is only stored and exposed here, through IdExpediente.
    ''' </summary>
    Private m_iIdExpediente As Integer
    ''' <summary>
    ''' Code of the file. It is appended after a space to both the caption and FormId, so each file
    ''' gets its own form identity.
    ''' </summary>
    Private m_sCodigoExpediente As String
    Private m_sCodigoArchivoExpediente As String

    'Menú contextual
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    ''' <summary>
    ''' Receives every event of this form. It exists only when the parameterized constructor was
    ''' used.
    ''' </summary>
    Private m_oMeFormLibroDeOrdenesCode As FormLibroDeOrdenesCode
    ''' <summary>
    ''' Stays False unless CargarPermisos sets it, including when CargarPermisos fails before
    ''' assigning it.
    ''' </summary>
    Private m_bPermiso As Boolean

    Private m_sSituacion As String

    ''' <summary>
    ''' The edit and delete items are kept in fields because AddMenuItem returns them. The print
    ''' item is added the same way but its return value is not stored.
    ''' </summary>
    Protected Friend WinMenuEditarDatos As Gui.Forms.WinXPContextMenuItem
    Protected Friend WinMenuEliminar As Gui.Forms.WinXPContextMenuItem
#End Region

#Region "Propiedades"
    ''' <summary>
    ''' Read-only view of the permission computed once in the constructor. It is not refreshed if
    ''' the user's permissions change later.
    ''' </summary>
    Public ReadOnly Property bPermiso() As Boolean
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
#Region " Constructores "

    ''' <summary>
    ''' Parameterless constructor for the designer. It creates no helper and no context menu, so
    ''' m_oMeFormLibroDeOrdenesCode and WinContextMenu stay Nothing.
    ''' </summary>
    Public Sub New()

        MyBase.new()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

        'Establecemos las keys para los recursos
        SetResourceKeys()

    End Sub
    Public Sub New(ByVal iIdExpediente As Integer, ByVal CodigoExpediente As String, ByVal CodigoArchivoExpediente As String _
                   , ByVal dTableColegiados As DataTable, ByVal dTableEncargantes As DataTable, _
                   ByVal sTitulo As String, ByVal sSituacion As String)
        MyBase.New()
        ' The helper is built before InitializeComponent. Its constructor therefore receives a
        ' form whose designer controls are not yet created.
        m_oMeFormLibroDeOrdenesCode = New FormLibroDeOrdenesCode(Me, dTableColegiados, dTableEncargantes, sTitulo, sSituacion)
        IdExpediente = iIdExpediente
        m_sCodigoExpediente = CodigoExpediente
        m_sCodigoArchivoExpediente = CodigoArchivoExpediente
        ' With code "A1", FormId becomes "TextLibroOrdenes A1". ChangeLanguage rebuilds the same
        ' value.
        Me.FormId = "TextLibroOrdenes" & " " & m_sCodigoExpediente
        'El Diseñador de Windows Forms requiere esta llamada.
        Me.InitializeComponent()

        'cargamos los permisos de usuario
        CargarPermisos()

        'Establecemos las keys para los recursos
        SetResourceKeys()
        'Inicializamos el menú contextual
        InitWXPContextMenu()
    End Sub

#End Region


#Region " Menú Contextual "

    ''' <summary>
    ''' Returns the menu group as a WinPanel. It is Nothing until InitWXPContextMenu runs.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property
    Private Sub InitWXPContextMenu()

        'Creamos el grupo
        m_WXPcontextMenu = New WinXPContextMenuGroup

        'Ahora creamos el menu contextual que irá en dicho grupo
        Dim oContextMenu As New Gui.Forms.WinXPContextMenu

        ' Resource key for the menu's title; it matches the one used for the form caption.
        oContextMenu.ResourceKeyForText = "TextLibroOrdenes"

        'Añadimos los elementos del menú
        WinMenuEditarDatos = oContextMenu.AddMenuItem("TextEditarDatos", AddressOf EditarDatos)
        ' Each item pairs a resource key for its text with the handler run on click. Each handler
        ' forwards to the helper.
        oContextMenu.AddMenuItem("TextImpresionPegatinas", AddressOf Imprimir)
        WinMenuEliminar = oContextMenu.AddMenuItem("TextEliminar", AddressOf Eliminar)

        'Lo añadimos al grupo de menus
        m_WXPcontextMenu.AddContextMenu(oContextMenu)

    End Sub

#End Region

#Region " Permisos "

    ''' <summary>
    ''' Permission comes from the global user permissions for document management. It is computed
    ''' once, from the constructor.
    ''' </summary>
    Private Sub CargarPermisos()
        Try
            If Not Permisos.PermisosUsuario Is Nothing Then
                m_bPermiso = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionYRegistroDeDocumentos)
            Else
                ' When no user permissions are loaded, access is granted rather than denied.
                m_bPermiso = True
            End If
        Catch oExcept As Generic.Log.LogSavedException
            ' Errors are reported but not rethrown, so construction continues with m_bPermiso left
            ' at its last value.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "MultiIdioma"

    ''' <summary>
    ''' Only assigns keys; the texts themselves are resolved from these keys. It must run after
    ''' InitializeComponent, because it touches controls the designer creates.
    ''' </summary>
    Public Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        LabelNumero.ResourceKeyForText = "TextNumeroOrden"
        LabelTitulo.ResourceKeyForText = "TextObra"
        LabelFExpedicion.ResourceKeyForText = "TextFechaExpedicion"
        LabelFInicio.ResourceKeyForText = "TextFechaInicioObra"
        LabelAparejador.ResourceKeyForText = "TextAparejador"
        LabelArquitecto.ResourceKeyForText = "TextArquitecto"
        LabelCodigoExpediente.ResourceKeyForText = "TextExpediente"
        LabelConstructor.ResourceKeyForText = "TextConstructor"
        LabelPropietario.ResourceKeyForText = "TextPropietario"
        WinButtonGuardar.ResourceKeyForText = "TextAceptar"
        WinButtonCancelar.ResourceKeyForText = "TextCancelar"
        ' The situation value label starts with the "TextVacio" key until the helper fills it.
        WinLabelSituacionDato.ResourceKeyForText = "TextVacio"
        WinLabelSituacion.ResourceKeyForText = "TextSituacionEtiquetasExpediente"
        checkBoxImpreso.ResourceKeyForText = "TextImpreso"
    End Sub


#End Region

#Region " Eventos "

    ''' <summary>
    ''' Loading is done entirely by the helper. A failure is reported and the form still opens.
    ''' </summary>
    Private Sub FormLibroDeOrdenes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_oMeFormLibroDeOrdenesCode.FormLibroDeOrdenes_Load()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click
        Try
            m_oMeFormLibroDeOrdenesCode.WinButtonCancelar_Click()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub WinButtonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonGuardar.Click
        Try
            m_oMeFormLibroDeOrdenesCode.WinButtonGuardar_Click()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the navigation event arguments unchanged so the helper can see the new current
    ''' record.
    ''' </summary>
    Private Sub RecordNavigationControlLOrdenes_CurrentRecordChanged(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.CurrentRecordEventArgs) Handles RecordNavigationControlLOrdenes.CurrentRecordChanged
        Try
            m_oMeFormLibroDeOrdenesCode.RecordNavigationControlLOrdenes_CurrentRecordChanged(e)
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Handler for the edit menu item; the signature matches what AddMenuItem expects.
    ''' </summary>
    Private Sub EditarDatos(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormLibroDeOrdenesCode.Editar_Click()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub Eliminar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormLibroDeOrdenesCode.Eliminar()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub Imprimir(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_oMeFormLibroDeOrdenesCode.Imprimir()
        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region " Overrides "

    ''' <summary>
    ''' Caption is the localized "TextLibroOrdenes" text plus a space and the file code. The
    ''' helper's ChangeLanguage runs after the base class, so its changes are applied last.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)
        Try
            Me.Text = Generic.Resources.ResourcesPool.GetString("TextLibroOrdenes") & " " & m_sCodigoExpediente
            Me.FormId = "TextLibroOrdenes" & " " & m_sCodigoExpediente
            MyBase.ChangeLanguage(oMultiLanguage)
            m_oMeFormLibroDeOrdenesCode.ChangeLanguage()

        Catch oExcept As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oExcept.Message)
        Catch oExcept As Exception
            SaveErrorInRemoteLogFile(oExcept)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
