''' <summary>
''' A work-queue form for sealing documents that hands nearly all of its behavior to a companion
''' FormColaTrabajoSelladoCopiasCode object, which is built with a reference to this form. The
''' constructor builds a context menu whose items (seal, select all, go to document, refresh) call
''' handlers here. Grid, load and closing events are forwarded to that same companion object. Every
''' event and menu handler wraps its forwarded call in one pattern: a LogSavedException shows the
''' default error with its message, while any other exception is written to the remote log and then
''' shown with only the default error text. When the companion raises FormShow, the form passes it
''' on to the inherited OnFormShow.
''' </summary>
Public Class FormColaTrabajoSelladoCopias
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

#Region "Declaraciones"

    ''' <summary>
    ''' Built only by InitWXPContextMenu, which the constructor calls, and exposed through
    ''' WinContextMenu; before that call it is Nothing.
    ''' </summary>
    Private m_WXPcontextMenu As Gui.Forms.WinXPContextMenuGroup
    ''' <summary>
    ''' Field initializers run before the constructor body, so the companion already exists, holding
    ''' this form, when InitializeComponent runs; WithEvents is what lets the FormShow handler below
    ''' bind with a Handles clause.
    ''' </summary>
    Friend WithEvents m_oMeFormColaTrabajoSelladoCode As FormColaTrabajoSelladoCopiasCode = New FormColaTrabajoSelladoCopiasCode(Me)

    '   Estados del documento y proceso
    Friend m_iEstado As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Sellado
    ''' <summary>
    ''' Both fields start at Sellado and are Friend, so the companion in the same assembly can read
    ''' them; SetResourceKeys branches on m_iProceso to choose the form's text key.
    ''' </summary>
    Friend m_iProceso As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Sellado

#End Region

#Region "Contextual Menu Item"
    ''' <summary>
    ''' Gets the form's context menu group
    ''' </summary>
    ''' <returns>Group of context menu for the form</returns>
    ''' <remarks>
    ''' Recomended items:
    '''  Add
    '''  Remove
    '''  Update
    '''  Save
    '''  Close
    ''' </remarks>
    ''' 
    Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds one group holding a single menu whose title key is TextVacio; each item is registered
    ''' by resource key with a delegate to a handler of this form, so menu clicks take the same
    ''' error-handling path as grid events.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
        Dim newContextMenu As Gui.Forms.WinXPContextMenu

        newContextMenu = New Gui.Forms.WinXPContextMenu()
        newContextMenu.ResourceKeyForText = "TextVacio"
        ' The seal entry runs procesar, which stores the new state and then reloads the queue.
        newContextMenu.AddMenuItem("TextSellar", New System.EventHandler(AddressOf procesar))
        newContextMenu.AddMenuItem("TextSeleccionarTodos", New System.EventHandler(AddressOf SeleccionarDocumentos))
        Dim oItemIrADoc As Gui.Forms.WinXPContextMenuItem
        ' AddMenuItem returns the created item, so its picture key and visibility can be set after
        ' it is added.
        oItemIrADoc = newContextMenu.AddMenuItem("TextIrADocumento", New System.EventHandler(AddressOf IrADocumento))
        oItemIrADoc.ResourceKeyForPicture = "imgPequeDocumento"
        oItemIrADoc.PictureVisible = True
        Dim oItemRef As Gui.Forms.WinXPContextMenuItem
        ' AddressOf resolves to the Refrescar overload with the (sender, e) signature that matches
        ' EventHandler, not to the parameterless one.
        oItemRef = newContextMenu.AddMenuItem("TextRefrescar", New System.EventHandler(AddressOf Refrescar))
        oItemRef.ResourceKeyForPicture = "imgRefrescar"
        oItemRef.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(newContextMenu)

    End Sub

#End Region

#Region "Designer"
    ''' <summary>
    ''' The order matters: InitializeComponent must create the labels before SetResourceKeys assigns
    ''' their keys, and the menu must exist before WinContextMenu is read.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
        Me.SetResourceKeys()
        InitWXPContextMenu()
        ' Me.Text is assigned after SetResourceKeys, so the visible caption is the TextSellado
        ' string whatever key SetResourceKeys chose.
        Me.FormId = "ColaSellado"
        Me.Text = Generic.Resources.ResourcesPool.GetString("TextSellado")
    End Sub

#End Region

#Region "KeyResources"
    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' m_iProceso is already set by its field initializer at this point. Any value other than
        ' PendienteSellar or PendienteSellarCopiaColegial falls through to TextProcesar.
        If m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PendienteSellar Then
            Me.ResourceKeyForText = "TextSellado"
        Else
            If m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PendienteSellarCopiaColegial Then
                Me.ResourceKeyForText = "TextSelladoColegial"
            Else
                Me.ResourceKeyForText = "TextProcesar"
            End If
        End If


        ' These labels are created by InitializeComponent, which is why the constructor calls this
        ' method only after it.
        Me.LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        Me.LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        Me.Labelnumeroregistros.ResourceKeyForText = "TextRegistros"
        Me.WinLabelFechaEntrada.ResourceKeyForText = "TextDocumentosEntrada"
    End Sub
#End Region

#Region "Form Creation"
    Protected Friend Overridable Sub InicializarTimer()
        Try

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#Region "Button Sellar"

    ''' <summary>
    ''' Bound to the go-to-document menu entry; the work itself happens in the companion's
    ''' IraDocumento.
    ''' </summary>
    Private Sub IrADocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            '   Al ir a documento está pensado que solo funcione para registros documentales
            Me.m_oMeFormColaTrabajoSelladoCode.IraDocumento()

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
            Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
            Generic.Resources.ResourcesPool.DefaultError)

        End Try

    End Sub


    ''' <summary>
    ''' Parameterless overload for derived or same-assembly callers; it does the same work as the
    ''' event-signature overload below.
    ''' </summary>
    Protected Friend Overridable Sub Refrescar()

        Try
            m_oMeFormColaTrabajoSelladoCode.Refrescar()
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)

        End Try

    End Sub

    ''' <summary>
    ''' Event-signature overload used by the refresh menu entry and by RefrescarPantalla.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.Refrescar()

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)

        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Runs when the form is loaded and shown the first time, after the constructor has set up the
    ''' companion.
    ''' </summary>
    Private Sub FormColaTrabajoSellado_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            '   Ejecuta código del tipo rellenar combos y preselecciones
            Me.m_oMeFormColaTrabajoSelladoCode.FormColaTrabajoSellado_Load()

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The grid raises this event for each cell as it is drawn, and the companion receives the
    ''' event args so it can change that cell's style before painting.
    ''' </summary>
    Private Sub GridColaSellado_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridColaSellado.PrepareViewStyleInfo
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.GridColaSellado_PrepareViewStyleInfo(e)

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The companion's closed hook runs before the base OnClosing; if the hook throws, the base
    ''' call is skipped, so Closing subscribers are not notified, and e.Cancel is left unchanged.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.FormColaTrabajoSellado_Closed()
            MyBase.OnClosing(e)

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The grid reports the clicked DataRow, and it is passed to the overridable rowClick so that
    ''' derived forms decide what a row click does.
    ''' </summary>
    Private Sub GridColaSellado_RowClick(ByVal sender As Object, ByVal dRow As Data.DataRow) Handles GridColaSellado.RowClick
        Try
            rowClick(dRow)

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' The select-all menu entry; the argument 1 is passed as is, and the companion's
    ''' SeleccionarDocumentos defines what it means.
    ''' </summary>
    Private Sub SeleccionarDocumentos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.SeleccionarDocumentos(1)
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' InsertarEstado runs first so the refresh shows the newly stored states; if it throws, the
    ''' refresh is skipped and the grid keeps its old rows.
    ''' </summary>
    Private Sub procesar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.InsertarEstado()
            Me.m_oMeFormColaTrabajoSelladoCode.Refrescar()
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub
    ''' <summary>
    ''' Raised by the companion when it has a form to open; the form and the has-children flag go
    ''' unchanged to the inherited OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormColaTrabajoSelladoCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Empty by default, so a row click does nothing unless a derived form overrides this method.
    ''' </summary>
    Protected Overridable Overloads Sub rowClick(ByVal dRow As System.Data.DataRow)

    End Sub

    ''' <summary>
    ''' Lets the companion react each time the grid's current cell moves, whether by keyboard or by
    ''' mouse.
    ''' </summary>
    Private Sub GridColaSellado_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridColaSellado.CurrentCellChanged
        Try

            Me.m_oMeFormColaTrabajoSelladoCode.GridColaSellado_CurrentCellChanged()

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Despite its name, this handler is bound to CellDoubleClick, so only double clicks reach the
    ''' companion's GridColaSellado_Cellclick.
    ''' </summary>
    Private Sub GridColaSellado_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) _
    Handles GridColaSellado.CellDoubleClick

        Try

            Me.m_oMeFormColaTrabajoSelladoCode.GridColaSellado_Cellclick(sender, e)

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' Override of the base form's screen refresh; the Finally block restores the default cursor
    ''' even when the refresh fails. The inner Refrescar catches its own exceptions, so these outer
    ''' handlers only see errors that come from showing the message.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor

            Refrescar(sender, e)

        Catch exLog As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError, exLog.Message)

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError( _
                Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
