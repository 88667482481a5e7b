' Shows the work queue of withdrawn documents as a grid form, with almost all of its behaviour in
' a FormColaTrabajoRetiradoCode object that the constructor builds with a reference back to the
' form. Every grid event, key press, load, close and context-menu click lands in a small handler
' here that forwards to one method of that object. Each handler wraps that call in the same error
' pattern: a LogSavedException shows the default error with its message, and any other exception
' is written to the remote log file and then reported with only the default error text. The code
' object talks back through its FormShow event, which this form passes on to the base OnFormShow.
' Three action handlers show a wait cursor, run a state change and then refresh the grid,
' restoring the cursor in Finally.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.GestionEconomica
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log

''' <summary>
''' Grid form for the withdrawn queue. It implements IResourceKeys so that SetResourceKeys supplies
''' its label keys, and IContextMenuProvider so that callers of that interface can fetch the menus
''' built in InitWXPContextMenu.
''' </summary>
Public Class FormColaTrabajoRetirado

#Region "Declarations"

    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' Holds both menu groups. It is Nothing until InitWXPContextMenu runs in the constructor, so
    ''' WinContextMenu returns Nothing if it is read before then.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            ' Returns the group typed as WinPanel, because that is the type the interface property
            ' requires.
            Return m_WXPcontextMenu
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Builds two menus whose titles and captions are resource keys rather than literal text. Each
    ''' AddMenuItem binds a key to a handler in this form, so renaming a handler means changing its
    ''' AddressOf here as well.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup()

        Dim aXPContextMenu As WinXPContextMenu
        aXPContextMenu = New WinXPContextMenu()
        ' First group, titled by TextColaRetirado, holds the queue's own actions.
        aXPContextMenu.ResourceKeyForText = "TextColaRetirado"

        aXPContextMenu.AddMenuItem("TextAceptarRetirar", New EventHandler(AddressOf AceptarRetirar))
        aXPContextMenu.AddMenuItem("TextRegistrarAcepta", New EventHandler(AddressOf InsertarAceptadoNavision))
        ' The TextRetirar item runs procesar, which inserts the withdrawn state.
        aXPContextMenu.AddMenuItem("TextRetirar", New EventHandler(AddressOf procesar))
        ' Undo reuses the accept-insert path and passes SinDefinir instead of Aceptado; see
        ' DeshacerAceptadoNavision.
        aXPContextMenu.AddMenuItem("TextAnularAceptar", New EventHandler(AddressOf DeshacerAceptadoNavision))
        ' Ver and Imprimir both call the code object's Imprimir and differ only in the Boolean
        ' they pass.
        aXPContextMenu.AddMenuItem("TextVerAcepta", New EventHandler(AddressOf Ver))
        aXPContextMenu.AddMenuItem("TextImprimirAcepta", New EventHandler(AddressOf Imprimir))

        m_WXPcontextMenu.AddContextMenu(aXPContextMenu)

        aXPContextMenu = New WinXPContextMenu()
        ' Second group, titled by TextGeneral, holds selection, navigation and refresh items.
        aXPContextMenu.ResourceKeyForText = "TextGeneral"
        aXPContextMenu.AddMenuItem("TextSeleccionarDocsDeColegiado", New EventHandler(AddressOf SeleccionarDocumentosDeColegiado))
        aXPContextMenu.AddMenuItem("TextSeleccionarTodos", New EventHandler(AddressOf SeleccionarDocumentos))

        Dim oItem As WinXPContextMenuItem
        ' AddMenuItem returns the item it created, which lets this item and the refresh item get
        ' an icon resource key and have PictureVisible set.
        oItem = aXPContextMenu.AddMenuItem("TextIrADocumento", New EventHandler(AddressOf IrADocumento))
        oItem.ResourceKeyForPicture = "imgPequeDocumento"
        oItem.PictureVisible = True

        Dim oItemRefrescar As WinXPContextMenuItem
        ' This binds to the Refrescar overload that takes sender and e, because that overload is
        ' the exact EventHandler signature.
        oItemRefrescar = aXPContextMenu.AddMenuItem("TextRefrescar", New EventHandler(AddressOf Refrescar))
        oItemRefrescar.ResourceKeyForPicture = "imgRefrescar"
        oItemRefrescar.PictureVisible = True

        m_WXPcontextMenu.AddContextMenu(aXPContextMenu)
    End Sub

    ''' <summary>
    ''' Owns the form's logic. WithEvents lets m_frmFormCode_FormShow handle its FormShow event. It
    ''' is assigned first in the constructor, before InitializeComponent, so any forwarding handler
    ''' finds it already set.
    ''' </summary>
    Friend WithEvents m_oMeFormColaTrabajoRetiradoCode As FormColaTrabajoRetiradoCode
    ''' <summary>
    ''' Document state this queue works on. The constructor sets it to Retirado. It is Friend, so
    ''' other code in the assembly can read it.
    ''' </summary>
    Friend m_iEstado As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento
    ''' <summary>
    ''' Workflow step of this queue. The constructor sets it to ColaRetirado, and SetResourceKeys
    ''' reads it to choose the title key.
    ''' </summary>
    Friend m_iProceso As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow

    ''' <summary>
    ''' Order matters here. m_iProceso must be assigned before SetResourceKeys, which picks the
    ''' title key from it. SetResourceKeys must run after InitializeComponent, because it sets keys
    ''' on designer labels that do not exist earlier.
    ''' </summary>
    Sub New()
        m_oMeFormColaTrabajoRetiradoCode = New FormColaTrabajoRetiradoCode(Me)
        m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.ColaRetirado
        m_iEstado = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Retirado

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        SetResourceKeys()
        InitWXPContextMenu()

        Me.FormId = "ColaRetirado"

        ' Resolves the same key that SetResourceKeys assigns in the ColaRetirado case, so the
        ' caption text and the stored resource key agree.
        Me.Text = ResourcesPool.GetString("TextColaRetirado")

    End Sub

#Region "Métodos del formulario"

    ''' <summary>
    ''' Only Sellado and ColaRetirado set a title key; any other m_iProceso value leaves
    ''' ResourceKeyForText unchanged. For example, with the constructor's ColaRetirado value the
    ''' form key becomes TextColaRetirado.
    ''' </summary>
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys


        If m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Sellado Then
            Me.ResourceKeyForText = "TextSellado"
        ElseIf m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.ColaRetirado Then
            Me.ResourceKeyForText = "TextColaRetirado"
        End If

        ' The label keys are set unconditionally and need every designer label to exist already.
        Me.LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.LabelCol.ResourceKeyForText = "TextColegiado"
        Me.lblAceptado.ResourceKeyForText = "TextLeyendaAceptado"
        Me.lblCobrado.ResourceKeyForText = "TextLeyendaCobrado"
        Me.lblFacturado.ResourceKeyForText = "TextLeyendaFacturado"
        Me.lblSatisfecho.ResourceKeyForText = "TextLeyendaSatisfechoEconomicamente"
        Me.Labelnumeroregistros.ResourceKeyForText = "TextRegistros"
        Me.WinLabelFechaEntrada.ResourceKeyForText = "TextDocumentosEntrada"

    End Sub

    Protected Friend Overridable Sub InicializarTimer()
        Try
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Menu target for TextIrADocumento; it forwards to the code object's IraDocumento.
    ''' </summary>
    Private Sub IrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormColaTrabajoRetiradoCode.IraDocumento()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless overload for callers that have no event arguments. Overriding it in a derived
    ''' form does not change the menu or RefrescarPantalla, because both of those call the private
    ''' event overload.
    ''' </summary>
    Protected Friend Overridable Sub Refrescar()
        Try
            Me.m_oMeFormColaTrabajoRetiradoCode.Refrescar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Event-handler overload used by the refresh menu item and by RefrescarPantalla. Its body is
    ''' the same as the parameterless overload.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormColaTrabajoRetiradoCode.Refrescar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


#End Region

#Region "NO TOCAR AL HACER CAMBIOS, SE REGENERA AUTOMATICAMENTE LOS CODE"

    ''' <summary>
    ''' Procedimiento que trata el evento Load del formulario
    ''' </summary>
    ''' <param name="sender">Control que ha provocado el evento</param>
    ''' <param name="e">Parámetros del evento (Evento normal .net)</param>
    Private Sub FormColaTrabajoRetirado_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Initial loading is left to the code object and runs on Load, after the constructor
            ' has finished.
            Me.m_oMeFormColaTrabajoRetiradoCode.FormColaTrabajoretirado_Load()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub GridColaRetirado_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridColaRetirado.PrepareViewStyleInfo
        Try
            ' The code object decides the styling of each cell. This event is raised for each cell
            ' the grid prepares for display, so a failure here shows an error box every time it
            ' happens.
            Me.m_oMeFormColaTrabajoRetiradoCode.GridColaRetirado_PrepareViewStyleInfo(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            ' The code object's Closed method runs before MyBase.OnClosing raises the Closing
            ' event. If it throws, the catch takes over and the base call, and with it the Closing
            ' event, is skipped. e.Cancel is left untouched, so the form still closes.
            Me.m_oMeFormColaTrabajoRetiradoCode.FormColaTrabajoRetirado_Closed()
            MyBase.OnClosing(e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Clica en el grid para tratar el doble clic del grid.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="dRow">fila del grid clickada</param>
    Private Sub GridColaRetirado_RowClick(ByVal sender As Object, ByVal dRow As System.Data.DataRow) Handles GridColaRetirado.RowClick
        Try
            ' rowClick has an empty body in this class, so a row click does nothing unless a
            ' derived form overrides rowClick.
            rowClick(dRow)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Procedimiento que trata el evento click del mnuPersonalSelDocs
    ''' </summary>
    ''' <param name="sender">Control que ha provocado el evento</param>
    ''' <param name="e">Parámetros del evento (Evento normal .net)</param>
    Private Sub SeleccionarDocumentos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Menu target for TextSeleccionarTodos. It passes the fixed argument 1 to the code
            ' object unchanged.
            Me.m_oMeFormColaTrabajoRetiradoCode.SeleccionarDocumentos(1)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Procedimiento que trata el evento click del mnuSelDocsdeColegiado
    ''' </summary>
    ''' <param name="sender">Control que ha provocado el evento</param>
    ''' <param name="e">Parámetros del evento (Evento normal .net)</param>
    Private Sub SeleccionarDocumentosDeColegiado(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Menu target for TextSeleccionarDocsDeColegiado; it takes no arguments and leaves the
            ' choice of documents to the code object.
            Me.m_oMeFormColaTrabajoRetiradoCode.SeleccionarDocumentosDeColegiado()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub IraRegistrar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormColaTrabajoRetiradoCode.IraRegistrar()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub procesar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Target of TextRetirar. Unlike the accept handlers, it sets no wait cursor and calls
            ' no RefrescarGrid here.
            m_oMeFormColaTrabajoRetiradoCode.InsertarEstadoRetirado()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub AceptarRetirar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The cursor is reset in Finally, so it comes back even when the insert or the refresh
            ' fails.
            Me.Cursor = Cursors.WaitCursor
            Me.m_oMeFormColaTrabajoRetiradoCode.InsertarAceptadoYRetirar()
            ' RefrescarGrid runs only if the insert returned normally. An exception jumps straight
            ' to the catch and leaves the grid as it was.
            Me.m_oMeFormColaTrabajoRetiradoCode.RefrescarGrid()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    Private Sub Imprimir(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Passes True; Ver calls the same method with False, and that is the only difference
            ' between the two menu items.
            Me.m_oMeFormColaTrabajoRetiradoCode.Imprimir(True)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub Ver(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.m_oMeFormColaTrabajoRetiradoCode.Imprimir(False)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
    Private Sub InsertarAceptadoNavision(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Passes AceptadoSatisfecho.Aceptado to the code object, then refreshes the grid only
            ' if that call succeeded.
            Me.m_oMeFormColaTrabajoRetiradoCode.InsertarAceptadoNavision(ComponentesDeServidor.Constantes.AceptadoSatisfecho.Aceptado)
            Me.m_oMeFormColaTrabajoRetiradoCode.RefrescarGrid()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    Private Sub DeshacerAceptadoNavision(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            ' Undo writes AceptadoSatisfecho.SinDefinir through the same insert method that
            ' accepting uses, rather than through a separate call.
            Me.m_oMeFormColaTrabajoRetiradoCode.InsertarAceptadoNavision(ComponentesDeServidor.Constantes.AceptadoSatisfecho.SinDefinir)
            Me.m_oMeFormColaTrabajoRetiradoCode.RefrescarGrid()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormColaTrabajoRetiradoCode.FormShow
        Try
            ' Passes the form raised by the code object, together with bTieneHijos, unchanged to
            ' the base OnFormShow.
            OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Método que cuando se produce el dobleclick en algún row abrirá la ficha de edición correspondiente
    ''' </summary>
    ''' <param name="dRow">Datarow que corresponde a la fila en la que se ha producido el doble clic</param>
    ''' <remarks></remarks>
    Protected Overridable Sub rowClick(ByVal dRow As System.Data.DataRow)

    End Sub

    Private Sub GridColaRetirado_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridColaRetirado.CurrentCellChanged
        Try
            ' Runs each time the grid's current cell moves. The code object receives no arguments
            ' from this call.
            Me.m_oMeFormColaTrabajoRetiradoCode.GridColaRetirado_CurrentCellChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to CellDoubleClick despite its name, so a single click never reaches the code object's
    ''' GridColaRetirado_Cellclick.
    ''' </summary>
    Private Sub GridColaRetirado_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridColaRetirado.CellDoubleClick
        Try
            Me.m_oMeFormColaTrabajoRetiradoCode.GridColaRetirado_Cellclick(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub FormColaTrabajoRetirado_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown
        Try
            ' Forwards the sender and key arguments to the code object's general TextBox_KeyDown
            ' method.
            Me.m_oMeFormColaTrabajoRetiradoCode.TextBox_KeyDown(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Override of the base refresh entry point. It calls the event overload of Refrescar, which
    ''' catches its own errors, so a failed refresh is reported there rather than here. Finally
    ''' restores the cursor either way.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Refrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#End Region


End Class
