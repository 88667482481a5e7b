' Shows pending notices in a grid and passes every user action to a FormAvisosPendientesCode
' object that is built with this form as its argument; the form's own methods only forward the
' call and report failures. The context menu is assembled once in the constructor, and each menu
' item points at one of the forwarding handlers below. Every forwarding handler follows one error
' pattern: a LogSavedException shows its message with the default error text, while any other
' exception is first saved to the remote log and then reported with the default error text alone.
' The code object's FormShow event is relayed to OnFormShow through the WithEvents field.
Imports System.ComponentModel
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.Seguridad.Permisos
Imports Generic.Log
Imports Generic.Log.Client

Partial Public Class FormAvisosPendientes
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Holds the menu groups built by InitWXPContextMenu; it stays Nothing until the constructor
    ''' runs that method.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Exposes the menu groups to the IContextMenuProvider interface, so the host sees whatever
    ''' InitWXPContextMenu put together.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds two or three menu groups: the main group with seven items, an optional group for
    ''' ColegioProf permission holders, and a group for the acknowledgement-of-receipt status.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup()

        Dim oContextMenu As WinXPContextMenu = New WinXPContextMenu()
        oContextMenu.ResourceKeyForText = "TextGenerarAvisos"
        ' Each AddMenuItem pairs a resource key for the caption with a handler in this form; the
        ' handler then forwards to the code object.
        oContextMenu.AddMenuItem("TextImprimir", AddressOf ImprimirAvisos)
        oContextMenu.AddMenuItem("TextConfirmarAviso", AddressOf ConfirmarAvisos)
        oContextMenu.AddMenuItem("TextBorrarAviso", AddressOf BorrarAvisos)
        oContextMenu.AddMenuItem("TextSeleccionarTodos", AddressOf SeleccionarAvisos)
        oContextMenu.AddMenuItem("TextVerAviso", AddressOf VerAviso)
        oContextMenu.AddMenuItem("TextImprimirEtiquetas", AddressOf ImprimirEtiquetas)
        Dim oWICRefresh As WinXPContextMenuItem
        ' The refresh item is kept in a variable because, unlike the others, it also gets a
        ' picture.
        oWICRefresh = oContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        oWICRefresh.ResourceKeyForPicture = "imgRefrescar"
        oWICRefresh.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(oContextMenu)

        ' The permission is read only once, while the form is being built, so a permission change
        ' made while the form is open does not add or remove this group.
        If PermisosUsuario.TienePermisosPara(Funcionalidades.ColegioProf) Then
            oContextMenu = New WinXPContextMenu()
            oContextMenu.ResourceKeyForText = "TextVacio"
            ' RefrescarColegio reloads with -1 in place of the user's delegation code that the
            ' normal refresh uses.
            oContextMenu.AddMenuItem("TextColegio", AddressOf RefrescarColegio)
            m_WXPcontextMenu.AddContextMenu(oContextMenu)
        End If

        oContextMenu = New WinXPContextMenu()
        oContextMenu.ResourceKeyForText = "TextVacio"
        oContextMenu.AddMenuItem("TextEstadoAcuseRecibo", AddressOf EstadoAcuseRecibo)
        m_WXPcontextMenu.AddContextMenu(oContextMenu)
    End Sub

    ''' <summary>
    ''' The field initializer runs before the constructor body, so the code object receives this
    ''' form before InitializeComponent has created its controls. WithEvents is what allows
    ''' m_frmFormCode_FormShow to handle its FormShow event.
    ''' </summary>
    Friend WithEvents m_oMeFormAvisosPendientesCode As New FormAvisosPendientesCode(Me)
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Call SetResourceKeys()

        ' Runs after SetResourceKeys. It must finish before WinContextMenu is read, or that
        ' property returns Nothing.
        InitWXPContextMenu()
        ' FormId identifies this form to the WinForm base class.
        FormId = "AvisosPendientes"

        'Cargamos el texto desde el fichero de recursos
        Me.Text = ResourcesPool.GetString("TextNombreFormularioAvisosPendientes")
    End Sub

#Region "IResourceKeys - SetText"
    'Asignación de recursos a los controles
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' Besides this key, the constructor also sets Me.Text directly from the same resource, so
        ' the caption is set twice from one source.
        Me.ResourceKeyForText = "TextNombreFormularioAvisosPendientes"
        Me.WinLabelCanal.ResourceKeyForText = "TextCanal"
        Me.WinLabelSerie.ResourceKeyForText = "TextSerie"
    End Sub
#End Region

#Region " Eventos capturados desde el formulario "

    ''' <summary>
    ''' Overridable and visible to the assembly, so derived forms or other code can start the timer.
    ''' The timer logic itself belongs to the code object.
    ''' </summary>
    Protected Friend Overridable Sub InicializarTimer()
        Try
            m_oMeFormAvisosPendientesCode.InicializarTimer()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Refresca los datos del colegio
    Private Sub RefrescarColegio(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The only caller of Refrescar that passes -1; Refrescar itself passes
            ' EstadoDeUsuario.CodigoDelegacion.
            m_oMeFormAvisosPendientesCode.Refrescar(-1)
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Refresca los datos de la grid
    ' -------------------------------
    Protected Friend Overridable Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Reloads the grid for the delegation held in EstadoDeUsuario when the call is made.
            m_oMeFormAvisosPendientesCode.Refrescar(EstadoDeUsuario.CodigoDelegacion)
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Destruye el formulario
    ' -------------------------------
    Private Sub FormAvisosPendientes_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            ' Any exception raised while the code object cleans up is caught and discarded, so
            ' nothing is shown or logged while the form is going away.
            m_oMeFormAvisosPendientesCode.Disposed()
        Catch Ex As Exception

        End Try
    End Sub

    'Carga el formulario
    ' -------------------------------
    Private Sub FormAvisosPendientes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' All loading work happens in the code object; if it throws, the error is shown and
            ' the form stays open with whatever was already loaded.
            m_oMeFormAvisosPendientesCode.FormAvisosPendientes_Load()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Personaliza las celdas en la grid
    ' ----------------------------------------
    Private Sub WinDataGridAvisosPendientes_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles WinDataGridAvisosPendientes.PrepareViewStyleInfo
        Try
            ' Raised for every cell that is drawn, so a repeated fault here can produce one error
            ' dialog per cell drawn.
            m_oMeFormAvisosPendientesCode.WinDataGridAvisosPendientes_PrepareViewStyleInfo(sender, e)
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Doble click sobre una celda de la grid
    ' ----------------------------------------
    Private Sub WinDataGridAvisosPendientesCellDoubleClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles WinDataGridAvisosPendientes.CellDoubleClick
        Try
            ' The grid's event arguments are passed through unchanged, so the code object decides
            ' what a double click on a given cell does.
            m_oMeFormAvisosPendientesCode.WinDataGridAvisosPendientesCellDoubleClick(sender, e)
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards with no arguments; the code object has to read the grid's current cell itself.
    ''' </summary>
    Private Sub WinDataGridAvisosPendientes_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles WinDataGridAvisosPendientes.CurrentCellChanged
        Try
            m_oMeFormAvisosPendientesCode.WinDataGridAvisosPendientes_CurrentCellChanged()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ' Se libera la memoria de los objetos del formulario
    ' -------------------------------
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' The code object's cleanup runs before the base OnClosing. If that cleanup throws,
            ' MyBase.OnClosing is skipped, the error is shown, and the Closing event is not raised
            ' for this close.
            m_oMeFormAvisosPendientesCode.FormAvisosPendientes_Closed()
            MyBase.OnClosing(e)
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    Private Sub ImprimirAvisos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Prints the notices; the choice of which notices are printed is made by the code
            ' object.
            m_oMeFormAvisosPendientesCode.ImprimirAvisos()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ImprimirEtiquetas(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' The menu handler's name differs from the method it calls, MenuImprimirEtiquetas.
            m_oMeFormAvisosPendientesCode.MenuImprimirEtiquetas()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub SeleccionarAvisos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Bound to the select-all menu item; selection is handled by the code object.
            m_oMeFormAvisosPendientesCode.SeleccionarAvisos()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub ConfirmarAvisos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Confirms notices through the code object; the grid is not reloaded here.
            m_oMeFormAvisosPendientesCode.ConfirmarAvisos()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same forwarding pattern as the other handlers and calls ImprimirYConfirmarAviso
    ''' on the code object.
    ''' </summary>
    Private Sub ImprimirYConfirmar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormAvisosPendientesCode.ImprimirYConfirmarAviso()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub VerAviso(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Opens the notice chosen in the grid, using whatever selection the code object reads.
            m_oMeFormAvisosPendientesCode.VerAviso()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub EstadoAcuseRecibo(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Reached from the last menu group, which is added for every user without a permission
            ' check.
            m_oMeFormAvisosPendientesCode.EstadoAcuseRecibo()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Borra los avisos
    ' -------------------------------
    Private Sub BorrarAvisos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Deletes notices through the code object; confirmation and the choice of rows are
            ' left to that call.
            m_oMeFormAvisosPendientesCode.BorrarAvisos()
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#Region " Gestión del evento FormShow: lanzado al mostrar el formulario "

    ' El Evento FORMSHOW es lanzado al mostrar el formulario(estableciendo la
    ' propiedad VISIBLE a TRUE o llamando a su método SHOW
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormAvisosPendientesCode.FormShow
        Try
            ' Relays the code object's request, along with the flag that says whether the form has
            ' children, to the base class's OnFormShow.
            OnFormShow(frm, bTieneHijos)
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' An overridable hook that takes a DataRow and does nothing in this class.
    ''' </summary>
    Protected Overridable Sub rowClick(ByVal dRow As DataRow)
    End Sub
    ''' <summary>
    ''' Shows the wait cursor during the reload, and the Finally block always puts the default
    ''' cursor back, even if the refresh fails.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Refrescar has its own error handling, so errors raised during the reload are usually
            ' reported there and not by this method's catch blocks.
            Refrescar(sender, e)
        Catch Ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, Ex.Message)
        Catch generalException As Exception
            Call LogClient.SaveErrorInRemoteLogFile(generalException)
            Call WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
