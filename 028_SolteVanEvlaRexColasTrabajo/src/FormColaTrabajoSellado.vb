' Windows form that shows a grid of queued documents for sealing or for processing, depending on
' the workflow step passed to its constructor. Nearly all work is handed to a
' FormColaTrabajoSelladoCode object that each constructor creates. The form keeps the workflow
' step and document state in Friend fields. From the step it builds its context menu, resource
' keys, FormId and title, and it forwards load, close, grid and menu events to the code object.
' The code object raises FormShow back to the form when another form has to be opened.
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Resources
Imports Gui.Forms
Imports Gui
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormColaTrabajoSellado
    Inherits WinForm
    Implements IContextMenuProvider, IResourceKeys
    ''' <summary>
    ''' Built by InitWXPContextMenu and returned through WinContextMenu. It is Nothing until a
    ''' constructor has run.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

#Region "VARIABLES"
    ''' <summary>
    ''' Document state for this queue. It is Friend, so the code object in the same assembly can
    ''' read it. The parameterless constructor sets it to EnProceso.
    ''' </summary>
    Friend m_iEstado As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento
    ''' <summary>
    ''' Workflow step that selects the menu items, the resource keys, FormId and the title, and what
    ''' procesarII puts in the state combo.
    ''' </summary>
    Friend m_iProceso As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow
#End Region

#Region "Menus Contextuales"

    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    ''' <summary>
    ''' Builds one menu group whose first items depend on m_iProceso. SellarCopias gives Sellar;
    ''' Reprogramado gives Sellar copia colegial; any other step gives two process items. Every
    ''' variant ends with Select all, Go to document and Refresh. m_iProceso must therefore be
    ''' assigned before this runs.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim Menu1 As New WinXPContextMenu
        ' Primer grupo
        If Me.m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.SellarCopias Then
            Menu1.ResourceKeyForText = "TextSellado"
            Menu1.AddMenuItem("TextSellar", New EventHandler(AddressOf procesar))
            Menu1.AddMenuItem("TextSeleccionarTodos", New EventHandler(AddressOf SeleccionarDocumentos))
        Else
            If Me.m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Reprogramado Then
                Menu1.ResourceKeyForText = "TextVacio"
                Menu1.AddMenuItem("TextSellarCopiaColegial", New EventHandler(AddressOf procesar))
                Menu1.AddMenuItem("TextSeleccionarTodos", New EventHandler(AddressOf SeleccionarDocumentos))
            Else
                Menu1.ResourceKeyForText = "TextVacio"
                Menu1.AddMenuItem("TextProcesar", New EventHandler(AddressOf procesar))
                Menu1.AddMenuItem("TextProcesar - TextProcesar", New EventHandler(AddressOf procesarII))
                Menu1.AddMenuItem("TextSeleccionarTodos", New EventHandler(AddressOf SeleccionarDocumentos))
            End If
        End If
        ' Go to document and Refresh are added in all three branches, and only these two items
        ' carry pictures.
        Dim menuItem1 As WinXPContextMenuItem = Menu1.AddMenuItem("TextIrADocumento", New EventHandler(AddressOf IrADocumento))
        menuItem1.ResourceKeyForPicture = "imgPequeDocumento"
        menuItem1.PictureVisible = True
        Dim menuItemC As WinXPContextMenuItem = Menu1.AddMenuItem("TextRefrescar", New EventHandler(AddressOf Refrescar))
        menuItemC.ResourceKeyForPicture = "imgRefrescar"
        menuItemC.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(Menu1)
    End Sub
#End Region

    ''' <summary>
    ''' Order matters here. The code object and both fields are set before InitializeComponent.
    ''' SetResourceKeys reads m_iProceso and the labels, so it must follow InitializeComponent.
    ''' InitWXPContextMenu also reads m_iProceso.
    ''' </summary>
    Public Sub New(ByVal iProceso As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow, ByVal iEstado As SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento)
        MyBase.New()
        'Constructor de Gestión
        m_oMeFormColaTrabajoSelladoCode = New FormColaTrabajoSelladoCode(Me)
        m_iEstado = iEstado
        m_iProceso = iProceso
        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        SetResourceKeys()
        InitWXPContextMenu()

        ' Any step other than SellarCopias falls through to ColaProcesos. For example,
        ' Reprogramado gets ResourceKeyForText "TextSelladoColegial" from SetResourceKeys but is
        ' titled with "TextProcesos" here.
        If iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.SellarCopias Then
            Me.FormId = "ColaSellado"
            Me.Text = ResourcesPool.GetString("TextSellado")
        ElseIf True Then
            Me.FormId = "ColaProcesos"
            Me.Text = ResourcesPool.GetString("TextProcesos")
        End If
    End Sub
    ''' <summary>
    ''' Designer-friendly default: it behaves like New(SellarCopias, EnProceso).
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'Constructor de Gestión
        m_oMeFormColaTrabajoSelladoCode = New FormColaTrabajoSelladoCode(Me)
        m_iEstado = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.EnProceso
        m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.SellarCopias
        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()

        SetResourceKeys()
        InitWXPContextMenu()

        Me.FormId = "ColaSellado"
        Me.Text = ResourcesPool.GetString("TextSellado")
    End Sub
#Region "Controles"

    ''' <summary>
    ''' WithEvents lets m_frmFormCode_FormShow handle the code object's FormShow event.
    ''' </summary>
    Friend WithEvents m_oMeFormColaTrabajoSelladoCode As FormColaTrabajoSelladoCode

#End Region

#Region "IResourceKeys"
    ''' <summary>
    ''' Chooses the form's text key with the same three-way split on m_iProceso as the menu, then
    ''' assigns fixed keys to the labels. Those labels exist only after InitializeComponent.
    ''' </summary>
    Private Sub SetResourceKeys() Implements IResourceKeys.SetResourceKeys
        If m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.SellarCopias Then
            ResourceKeyForText = "TextSellado"
        ElseIf m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Reprogramado Then
            ResourceKeyForText = "TextSelladoColegial"
        Else
            ResourceKeyForText = "TextProcesar"
        End If
        labelProcesos.ResourceKeyForText = "TextProcesos"
        labelEstadoDocumentoInsertar.ResourceKeyForText = "TextEstadoInsertar"
        LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        labelEstadoDocumentoInsertarII.ResourceKeyForText = "TextEstadoInsertar"
        Labelnumeroregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        WinLabelFechaEntrada.ResourceKeyForText = "TextDocumentosEntrada"
    End Sub
#End Region

#Region "Init"

#Region "MessageHandles.RefeshTimer"

    Protected Friend Overridable Sub InicializarTimer()
        Try

        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub
#End Region

#End Region

#Region "Eventos Menu"

    ''' <summary>
    ''' Every handler below uses the same pattern. A LogSavedException shows its own message without
    ''' logging again. Any other exception is first sent to the remote log and then reported with
    ''' the default error text. Either way the exception does not leave the event.
    ''' </summary>
    Private Sub IrADocumento(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaTrabajoSelladoCode.IraDocumento()

        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Overridable parameterless overload for callers that have no event arguments. It does the
    ''' same as the menu handler below.
    ''' </summary>
    Protected Friend Overridable Sub Refrescar()
        Try
            m_oMeFormColaTrabajoSelladoCode.Refrescar()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Event-handler overload used by the Refresh menu item and by RefrescarPantalla.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaTrabajoSelladoCode.Refrescar()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Eventos Form"

    Private Sub FormColaTrabajoSellado_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.FormColaTrabajoSellado_Load()

        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Eventos GridColaSellado"

    Private Sub GridColaSellado_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As GridPrepareViewStyleInfoEventArgs) Handles GridColaSellado.PrepareViewStyleInfo
        Try

            Me.m_oMeFormColaTrabajoSelladoCode.GridColaSellado_PrepareViewStyleInfo(e)

        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try


    End Sub

    ''' <summary>
    ''' The code object is notified before the base OnClosing runs. Both calls share one Try, so if
    ''' the code object throws, MyBase.OnClosing is skipped and e is left unchanged.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)

        Try
            Me.m_oMeFormColaTrabajoSelladoCode.FormColaTrabajoSellado_Closed()
            MyBase.OnClosing(e)

        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The grid row goes to the overridable rowClick hook, so a derived form can react to row
    ''' clicks without rewiring the event.
    ''' </summary>
    Private Sub GridColaSellado_RowClick(ByVal sender As System.Object, ByVal dRow As System.Data.DataRow) Handles GridColaSellado.RowClick
        Try

            rowClick(dRow)

        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub SeleccionarDocumentos(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Passes the value 1 to the code object's SeleccionarDocumentos.
            Me.m_oMeFormColaTrabajoSelladoCode.SeleccionarDocumentos(1)

        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the second state combo before inserting, so InsertarEstado runs with no value there.
    ''' It then reloads the queue with Refrescar.
    ''' </summary>
    Private Sub procesar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            comboEstadoDocumentoInsertarII.SelectedValue = Nothing
            m_oMeFormColaTrabajoSelladoCode.InsertarEstado()
            m_oMeFormColaTrabajoSelladoCode.Refrescar()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the second state combo from the step: RegistradoDevuelto for SellarCopias, EnProceso
    ''' for Reprogramado. It then inserts the state and refreshes. For any other step the combo
    ''' keeps whatever value it already holds.
    ''' </summary>
    Private Sub procesarII(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.SellarCopias Then
                comboEstadoDocumentoInsertarII.SelectedValue = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.RegistradoDevuelto

            ElseIf m_iProceso = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.Reprogramado Then
                comboEstadoDocumentoInsertarII.SelectedValue = SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.EnProceso
            End If
            m_oMeFormColaTrabajoSelladoCode.InsertarEstado()
            m_oMeFormColaTrabajoSelladoCode.Refrescar()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Raised by the code object. The form and child flag are passed to OnFormShow, so the opening
    ''' is handled by the form and not by the code object.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormColaTrabajoSelladoCode.FormShow
        Try
            Me.OnFormShow(frm, bTieneHijos)
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Empty by default. Derived forms override it to act on the clicked row.
    ''' </summary>
    Protected Overridable Sub rowClick(ByVal dRow As System.Data.DataRow)
    End Sub

#Region "Colocar cursor espera"

    Private Sub GridColaSellado_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridColaSellado.CurrentCellChanged
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.GridColaSellado_CurrentCellChanged()
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Wired to CellDoubleClick, so it runs only on a double click, whatever its name says.
    ''' </summary>
    Private Sub GridColaSellado_CellClick(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridColaSellado.CellDoubleClick
        Try
            Me.m_oMeFormColaTrabajoSelladoCode.GridColaSellado_Cellclick(sender, e)
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the wait cursor during the refresh. Finally restores the default cursor even when
    ''' Refrescar reports an error.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Refrescar(sender, e)
        Catch exLog As Generic.Log.LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch Ex As Exception
            LogClient.SaveErrorInRemoteLogFile(Ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#End Region


End Class
