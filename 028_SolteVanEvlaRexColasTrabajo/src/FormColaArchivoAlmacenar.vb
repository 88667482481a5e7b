' A Windows form that splits its work between this shell and a FormColaArchivoAlmacenarCode object
' each constructor creates with Me. The form keeps the controls, the context menu and the workflow
' process and document state, while its load and close steps, grid and key events and menu actions
' are forwarded to that object. Nearly every forwarding handler wraps its call in the same
' try/catch, so a failure shows an error dialog instead of escaping the event. The constructors
' must set m_iProceso before the resource keys and the context menu are built, because both branch
' on it. The code object can raise FormShow, which the form hands to OnFormShow.
Imports System.Windows.Forms
Imports Gui.Forms
Imports Generic.Resources

Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormColaArchivoAlmacenar
    Implements IResourceKeys, IContextMenuProvider
    ''' <summary>
    ''' Built once by InitWXPContextMenu during construction and returned by WinContextMenu, so it
    ''' is Nothing until the constructor reaches that call.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' Declared WithEvents so FormShow raised by the code object reaches m_frmFormCode_FormShow
    ''' through its Handles clause.
    ''' </summary>
    Friend WithEvents m_oMeFormColaArchivoAlmacenarCode As FormColaArchivoAlmacenarCode

    ''' <summary>
    ''' Process and document state fixed at construction; Friend, so other code in the assembly,
    ''' such as the code object that receives Me, can read them.
    ''' </summary>
    Friend m_iEstado As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento
    Friend m_iProceso As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Returns the menu group built in the constructor rather than building one per call.
    ''' </summary>
    Public ReadOnly Property WinContextMenu() As WinPanel Implements IContextMenuProvider.WinContextMenu

    Get
        Return m_WXPcontextMenu
    End Get

    End Property

    ''' <summary>
    ''' Builds two menu groups in order, ARCHIVO and then General. m_iProceso must already hold its
    ''' final value, because the ARCHIVO items are chosen from it.
    ''' </summary>
    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup()

        'Menu ARCHIVO
        Dim oWinXPContextMenu As WinXPContextMenu = New WinXPContextMenu
        oWinXPContextMenu.ResourceKeyForText = "TextMenuArchivo"

        ' EsperandoAAlmacenar adds an archive item and EsperandoARecuperarAlmacen a recover item. Both call procesar, so only the
        ' label differs. Any other value leaves the ARCHIVO menu added with no item.
        If m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.EsperandoAAlmacenar Then
            oWinXPContextMenu.AddMenuItem("TextArchivar", AddressOf procesar)

            ElseIf m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.EsperandoARecuperarAlmacen Then
                oWinXPContextMenu.AddMenuItem("TextRecuperar", AddressOf procesar)
            End If
        m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)

        'Meno General
        oWinXPContextMenu = New WinXPContextMenu
        ' The General group is the same for every process: select all, go to document and refresh.
        ' The last two also get an icon.
        oWinXPContextMenu.ResourceKeyForText = "TextGeneral"

        ' The menu item's arguments match the sender/EventArgs handler shape, which is why it
        ' points at the private SeleccionarDocumentos wrapper rather than the code object
        ' directly.
        oWinXPContextMenu.AddMenuItem("TextSeleccionarTodos", AddressOf SeleccionarDocumentos)

        Dim oWinXPContextMenuItem As WinXPContextMenuItem
        oWinXPContextMenuItem = oWinXPContextMenu.AddMenuItem("TextIrADocumento", AddressOf IrADocumento)
        oWinXPContextMenuItem.ResourceKeyForPicture = "imgPequeDocumento"
        oWinXPContextMenuItem.PictureVisible = True

        Dim oWinXPContextMenuItemRef As WinXPContextMenuItem
        oWinXPContextMenuItemRef = oWinXPContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        oWinXPContextMenuItemRef.ResourceKeyForPicture = "imgRefrescar"
        oWinXPContextMenuItemRef.PictureVisible = True
        m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)
    End Sub

    Sub New()
        MyBase.New()
        ' Created before anything else so event handlers wired by InitializeComponent have a
        ' target to forward to.
        m_oMeFormColaArchivoAlmacenarCode = New FormColaArchivoAlmacenarCode(Me)
        'Por defecto iProceso = EsperandoAAlmacenar (Coste Alta) e iEstado = 23 (Notificado)
        'Cuando se llama con New() se llama con iProceso = EsperandoAAlmacenar (Coste Alta)
        m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.EsperandoAAlmacenar
        m_iEstado = CType(23, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento)

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent, because it sets keys on labels that InitializeComponent
        ' creates, and after m_iProceso is set, because the form's title key depends on it.
        IResourceKeys_SetResourceKeys()
        InitWXPContextMenu()

        ' This id differs from the one the two-argument constructor gives for the same process EsperandoAAlmacenar.
        FormId = "ColaAlmacenado"
        Me.Text = ResourcesPool.GetString("TextColaArchivoAlmacenar")
    End Sub

    ''' <summary>
    ''' Lets the caller choose the process and document state. Otherwise it follows the same order
    ''' as the parameterless constructor: code object, then state, then controls, resource keys and
    ''' menu.
    ''' </summary>
    Sub New(ByVal iProceso As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow, ByVal iEstado As ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento)
        MyBase.New()
        m_oMeFormColaArchivoAlmacenarCode = New FormColaArchivoAlmacenarCode(Me)
        m_iEstado = iEstado
        m_iProceso = iProceso

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        IResourceKeys_SetResourceKeys()
        InitWXPContextMenu()

        ' The ElseIf condition is always true, so every process other than EsperandoAAlmacenar
        ' gets the ColaArchivoRecuperar id and the TextProcesos title, even values that
        ' SetResourceKeys and the ARCHIVO menu do not handle.
        If iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.EsperandoAAlmacenar Then
            FormId = "ColaArchivoAlmacenar"
            Me.Text = ResourcesPool.GetString("TextColaArchivoAlmacenar")

        ElseIf 27 = 27 Then
            FormId = "ColaArchivoRecuperar"
            Me.Text = ResourcesPool.GetString("TextProcesos")
        End If


    End Sub

    ''' <summary>
    ''' Sets the form's title key by process, then the fixed keys for the date, colegiado,
    ''' record-count and entry labels.
    ''' </summary>
    Private Sub IResourceKeys_SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        ' The title key follows the process, EsperandoAAlmacenar for archive and EsperandoARecuperarAlmacen for recover. Any other value
        ' leaves ResourceKeyForText as it was.
        If m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.EsperandoAAlmacenar Then
            Me.ResourceKeyForText = "TextColaArchivoAlmacenar"
        ElseIf m_iProceso = ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.EsperandoARecuperarAlmacen Then
            Me.ResourceKeyForText = "TextColaArchivoRecuperar"
        End If

        LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        LabelCol.ResourceKeyForText = "TextColegiado"
        Labelnumeroregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
        WinLabelFechaEntrada.ResourceKeyForText = "TextDocumentosEntrada"
    End Sub

    Protected Friend Overridable Sub InicializarTimer()
        Try


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try

    End Sub

    Private Sub IrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaArchivoAlmacenarCode.IraDocumento()

        Catch ex As Generic.Log.LogSavedException
            ' Shared handler pattern: a LogSavedException shows its own message, while any other
            ' exception is first sent to the remote log file and then shown as the default error.
            ' Either way the handler returns quietly.
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Parameterless overridable entry point for refreshing from code; the sender/EventArgs
    ''' overload below serves the menu item. Both end in the code object's Refrescar.
    ''' </summary>
    Protected Friend Overridable Sub Refrescar()
        Try
            m_oMeFormColaArchivoAlmacenarCode.Refrescar()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub

    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaArchivoAlmacenarCode.Refrescar()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try

    End Sub


    Private Sub FormColaArchivoAlmacenar_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If loading fails, the error dialog is shown but the form still opens.
            m_oMeFormColaArchivoAlmacenarCode.FormColaArchivoAlmacenar_Load()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try


    End Sub

    ''' <summary>
    ''' The code object's close step runs before MyBase.OnClosing. If it throws, MyBase.OnClosing is
    ''' skipped, so Closing handlers are not raised and e.Cancel stays unchanged.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try
            m_oMeFormColaArchivoAlmacenarCode.FormColaArchivoAlmacenar_Closed()
            MyBase.OnClosing(e)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Forwards the clicked DataRow to the overridable rowClick hook, not to the code object.
    ''' </summary>
    Private Sub GridColaRetirado_RowClick(ByVal sender As System.Object, ByVal dRow As System.Data.DataRow) Handles GridColaRetirado.RowClick
        Try
            rowClick(dRow)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub

    Private Sub SeleccionarDocumentos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Always passes the fixed argument 1; the menu offers no other choice.
            m_oMeFormColaArchivoAlmacenarCode.SeleccionarDocumentos(1)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub

    Private Sub SeleccionarDocumentosDeColegiado(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaArchivoAlmacenarCode.SeleccionarDocumentosDeColegiado()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub

    'Interacción con el servidor
    Private Sub procesar(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaArchivoAlmacenarCode.InsertarEstado()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try

    End Sub


    ''' <summary>
    ''' Raised by the code object with a form and a has-children flag, both passed unchanged to
    ''' OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormColaArchivoAlmacenarCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Does nothing here, so a row click has no effect unless a subclass overrides this hook.
    ''' </summary>
    Protected Overridable Sub rowClick(ByVal dRow As DataRow)

    End Sub

    Private Sub GridColaRetirado_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridColaRetirado.CurrentCellChanged
        Try
            m_oMeFormColaArchivoAlmacenarCode.GridColaRetirado_CurrentCellChanged()

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub

    ''' <summary>
    ''' Wired to CellDoubleClick, so it runs on a double-click only; sender and the Syncfusion args
    ''' go through unchanged.
    ''' </summary>
    Private Sub GridColaRetirado_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridColaRetirado.CellDoubleClick
        Try
            m_oMeFormColaArchivoAlmacenarCode.GridColaRetirado_Cellclick(sender, e)

        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub

    Private Sub FormColaArchivoAlmacenar_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Try


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub


    ''' <summary>
    ''' Passes sender and the key args as they are, so the code object sees the textbox and keys
    ''' directly.
    ''' </summary>
    Friend Sub textboxColegiado_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles textboxColegiado.KeyDown
        Try
            m_oMeFormColaArchivoAlmacenarCode.TextBox_KeyDown(sender, e)


        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Shows the wait cursor while refreshing, and Finally restores the default cursor whether or
    ''' not the refresh throws.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)

        Try
            Me.Cursor = Cursors.WaitCursor
            Refrescar(sender, e)

         Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            Exit Sub

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(ResourcesPool.DefaultError)
            Exit Sub

        Finally
            Me.Cursor = Cursors.Default

        End Try
    End Sub

End Class
