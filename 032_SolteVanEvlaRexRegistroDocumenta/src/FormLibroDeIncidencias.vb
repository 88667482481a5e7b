' A Windows form for one expediente's incident book that keeps no business logic of its own and
' passes every load, menu, button, navigation and language event to a FormLibroDeIncidenciasCode
' instance built from the constructor arguments. Construction sets the expediente fields, creates
' that helper, builds the designer controls, then runs CommonInit to assign resource keys, read
' the user's permission and build the context menu. Every event handler wraps its forwarded call
' the same way: a Log.LogSavedException shows its own message, and any other exception is saved to
' the remote log and shown as the default error.
Imports Gui.Forms
Imports System.ComponentModel
Imports Generic
Imports Generic.Resources
Imports Gui
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Seguridad

Public Class FormLibroDeIncidencias
    Inherits WinForm
    Implements IResourceKeys
    Implements IContextMenuProvider

    ''' <summary>
    ''' Group returned through IContextMenuProvider.WinContextMenu; it stays Nothing until
    ''' InitWXPContextMenu runs inside CommonInit.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

#Region "Propiedades"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Id del expediente con el que trabaja el formulario
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Property IdExpediente() As Integer
        Get
            Return m_iIdExpediente
        End Get
        Set(ByVal Value As Integer)
            m_iIdExpediente = Value
        End Set
    End Property
    Private m_iIdExpediente As Integer

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Código del expediente con el que trabaja el formulario
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Property CodigoExpediente() As String
        Get
            Return m_sExpediente
        End Get
        Set(ByVal Value As String)
            m_sExpediente = Value
        End Set
    End Property
    Private m_sExpediente As String


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Código del archivo del expediente
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Property CodigoArchivoExpediente() As String
        Get
            Return m_sExpedienteCodigoArchivo
        End Get
        Set(ByVal Value As String)
            m_sExpedienteCodigoArchivo = Value
        End Set
    End Property
    Private m_sExpedienteCodigoArchivo As String

#End Region

#Region "Variables privadas"

    ''' <summary>
    ''' Helper that receives every forwarded event; only the parameterized constructor assigns it.
    ''' </summary>
    Private m_oMeFormLibroDeIncidenciasCode As FormLibroDeIncidenciasCode
    ''' <summary>
    ''' Filled by CargarPermisos and read by InitWXPContextMenu to enable the edit item, so it must
    ''' be set before the menu is built.
    ''' </summary>
    Private m_bPermisoGestionYRegistroDeDocumentos As Boolean
    ''' <summary>
    ''' Kept as fields, unlike the print item, so other code can reach these two items after the
    ''' menu is built.
    ''' </summary>
    Protected Friend WinMenuEditarDatos As WinXPContextMenuItem
    Protected Friend WinMenuEliminar As WinXPContextMenuItem

#End Region

    ''' <summary>
    ''' Parameterless constructor: it sets no expediente fields and creates no helper, so
    ''' m_sExpediente is Nothing when CommonInit builds FormId.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        CommonInit()
    End Sub

    ''' <summary>
    ''' Inicializa el formulario para el nuevo o edición de los datos del Libro de Incidencias
    ''' </summary>
    Public Sub New(ByVal iIdExpediente As Integer, ByVal sCodExpediente As String, ByVal sCodExpedienteArchivo As String, ByVal dTableEncargantes As DataTable,
                   ByVal sTitulo As String, ByVal sSituacion As String, ByVal sMunicipio As String)

        MyBase.New()

        ' The properties are set before CommonInit because the FormId it builds reads
        ' m_sExpediente.
        IdExpediente = iIdExpediente
        CodigoExpediente = sCodExpediente
        CodigoArchivoExpediente = sCodExpedienteArchivo

        ' The helper gets this form plus the encargantes table and the three text values; it is
        ' created before InitializeComponent, so the form's controls do not exist yet while its
        ' constructor runs.
        m_oMeFormLibroDeIncidenciasCode = New FormLibroDeIncidenciasCode(Me, dTableEncargantes, sTitulo, sSituacion, sMunicipio)

        InitializeComponent()
        CommonInit()

    End Sub
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Incializa las propiedades comunes del formulario
    ''' a los constructores
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Private Sub CommonInit()

        ' The order matters: CargarPermisos must run before InitWXPContextMenu, which copies the
        ' permission flag into the edit item's Enabled state.
        Try

            SetResourceKeys()

            CargarPermisos()

            InitWXPContextMenu()

            ' In VB, joining a string with Nothing yields the string unchanged, so code "E-12"
            ' gives "TextLibroIncidencias E-12" and a missing code gives "TextLibroIncidencias ".
            FormId = "TextLibroIncidencias " & m_sExpediente

        Catch eLog As Log.LogSavedException

            ' A LogSavedException shows its own message and is not logged again.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            ' Any other exception is written to the remote log first, and then only the generic
            ' error is shown.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Assigns the keys from which each label and button resolves its text; it only sets keys and
    ''' does not look up strings itself.
    ''' </summary>
    Public Overloads Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys

        WinLabelNumero.ResourceKeyForText = "TextNumeroLibroIncidencias"
        WinLabelTitulo.ResourceKeyForText = "TextObra"

        WinLabelFecha.ResourceKeyForText = "TextFechaLibro"
        WinLabelFPrestacion.ResourceKeyForText = "TextFechaPresentacion"
        WinLabelFAprobacion.ResourceKeyForText = "TextFechaAprobacion"

        WinLabelColegio.ResourceKeyForText = "TextColegioProfesional"
        WinLabelAutorPlanSeguridad.ResourceKeyForText = "TextAutorPlanSeguridad"

        WinLabelCoordinadorSS.ResourceKeyForText = "TextCoordinadorSS"
        WinLabelAutoridadLR.ResourceKeyForText = "TextAutoridadLR"
        WinLabelDireccionF.ResourceKeyForText = "TextDireccionFacultativa"
        WinLabelConstructor.ResourceKeyForText = "TextConstructor"
        WinLabelPropiedad.ResourceKeyForText = "TextPropietario"
        WinLabelOficina.ResourceKeyForText = "TextOficinaSupervision"

        WinLabelExpediente.ResourceKeyForText = "TextExpediente"
        WinLabelMunicipio.ResourceKeyForText = "TextMunicipio"
        WinLabelSituacion.ResourceKeyForText = "TextSituacionEtiquetasExpediente"

        ' The three value labels get the key "TextVacio" instead of a caption key, unlike the
        ' caption labels above them.
        WinLabelSituacionDato.ResourceKeyForText = "TextVacio"
        WinLabelMunicipioDato.ResourceKeyForText = "TextVacio"
        WinLabelExpedienteDato.ResourceKeyForText = "TextVacio"

        WinButtonGuardar.ResourceKeyForText = "TextGuardar"
        WinButtonCancelar.ResourceKeyForText = "TextCancel"

        checkBoxImpreso.ResourceKeyForText = "TextImpreso"

    End Sub

    ''' <summary>
    ''' Sets m_bPermisoGestionYRegistroDeDocumentos from the loaded user permissions; if an error
    ''' occurs, it is reported and the flag keeps its current value.
    ''' </summary>
    Private Sub CargarPermisos()

        Try
            ' When no permissions are loaded, the flag becomes True, so the edit item is enabled.
            If Not Permisos.PermisosUsuario Is Nothing Then
                m_bPermisoGestionYRegistroDeDocumentos = Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionYRegistroDeDocumentos)
            Else
                'Si no hay permisos cargados, sólo se puede entrar en modo administrador
                m_bPermisoGestionYRegistroDeDocumentos = True
            End If

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

#Region "WinMenu"

    ''' <summary>
    ''' The getter returns the field by assigning to the property name, so it yields Nothing until
    ''' InitWXPContextMenu has run.
    ''' </summary>
    ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            WinContextMenu = Me.m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds one menu titled "TextLibroIncidencias" with three items, each bound to a local
    ''' handler that forwards to the helper.
    ''' </summary>
    Private Sub InitWXPContextMenu()

        m_WXPcontextMenu = New WinXPContextMenuGroup

        Dim oMenuEdicion As WinXPContextMenu

        oMenuEdicion = New WinXPContextMenu()
        oMenuEdicion.ResourceKeyForText = "TextLibroIncidencias"

        WinMenuEditarDatos = oMenuEdicion.AddMenuItem("TextEditarDatos", New EventHandler(AddressOf EditarDatos))
        ' Of the three items, only the edit item is tied to the permission flag here; print and
        ' delete are left in their default state.
        WinMenuEditarDatos.Enabled = m_bPermisoGestionYRegistroDeDocumentos

        oMenuEdicion.AddMenuItem("TextImpresionPegatinas", New EventHandler(AddressOf Imprimir))

        WinMenuEliminar = oMenuEdicion.AddMenuItem("TextEliminar", New EventHandler(AddressOf Eliminar))

        Me.m_WXPcontextMenu.AddContextMenu(oMenuEdicion)

    End Sub


#End Region

    ''' <summary>
    ''' Load handler that gives the first data work to the helper, which by this time can use the
    ''' form's controls.
    ''' </summary>
    Private Sub FormLibroDeIncidencias_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            m_oMeFormLibroDeIncidenciasCode.FormLibroDeIncidencias_Load()

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Handler for the edit menu item.
    ''' </summary>
    Private Sub EditarDatos(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            Call m_oMeFormLibroDeIncidenciasCode.EditarDatos()

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Handler for the print menu item.
    ''' </summary>
    Private Sub Imprimir(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            Call m_oMeFormLibroDeIncidenciasCode.Imprimir()

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try


    End Sub

    ''' <summary>
    ''' Forwards the Cancel click to the helper; closing or discarding changes is left to the
    ''' helper.
    ''' </summary>
    Private Sub WinButtonCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonCancelar.Click

        Try

            Call m_oMeFormLibroDeIncidenciasCode.WinButtonCancelar_Click()

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Forwards the Save click to the helper; saving and any validation are left to the helper.
    ''' </summary>
    Private Sub WinButtonGuardar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WinButtonGuardar.Click

        Try

            Call m_oMeFormLibroDeIncidenciasCode.WinButtonGuardar_Click()

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Passes the Syncfusion CurrentRecordEventArgs through unchanged, so the helper can read which
    ''' record is now current.
    ''' </summary>
    Private Sub RecordNavigationControlIncidencias_CurrentRecordChanged(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.CurrentRecordEventArgs) Handles RecordNavigationControlIncidencias.CurrentRecordChanged
        Try

            Call m_oMeFormLibroDeIncidenciasCode.RecordNavigationControlIncidencias_CurrentRecordChanged(e)

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Handler for the delete menu item.
    ''' </summary>
    Private Sub Eliminar(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try

            Call m_oMeFormLibroDeIncidenciasCode.Eliminar()

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the caption and FormId for the new language, then lets the base class and the
    ''' helper update their own text.
    ''' </summary>
    Public Overrides Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try

            ' For code "E-12", the caption is the localized "TextLibroIncidencias" string, then a
            ' space, then "E-12".
            Text = ResourcesPool.GetString("TextLibroIncidencias") & " " & m_sExpediente
            ' Built with the same pattern as in CommonInit, so the form keeps the same FormId
            ' after a language change.
            FormId = "TextLibroIncidencias " & m_sExpediente
            MyBase.ChangeLanguage(oMultiLanguage)

            ' The helper is called last, after the base class has applied the new language.
            Call m_oMeFormLibroDeIncidenciasCode.ChangeLanguage()

        Catch eLog As Log.LogSavedException

            WinMsgForm.ShowError(ResourcesPool.DefaultError, eLog.Message)

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try

    End Sub

End Class
