' A form that shows a work-queue grid and hands nearly all of its work to a companion
' FormColaTrabajoVisadosCode object, which the constructor creates. The form's own job is
' plumbing: the load, closing, grid-style and row-click events and five context-menu actions are
' each forwarded to that object or to an overridable hook. Each forward uses the same error
' handling. The companion object can raise FormShow back to the form, and the form passes it on to
' OnFormShow.
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports Generic.Log.Client
Imports Generic.Log

Partial Public Class FormColaTrabajoVisados
    Implements Generic.Resources.IResourceKeys, Gui.Forms.IContextMenuProvider

    ''' <summary>
    ''' Declared WithEvents so that the FormShow event raised by this object reaches
    ''' m_frmFormCode_FormShow. The object is given this form in its constructor and lives as long
    ''' as the form does.
    ''' </summary>
    Friend WithEvents m_oMeFormColaTrabajoVisadosCode As FormColaTrabajoVisadosCode

#Region " Windows Form Designer generated code "
    ''' <summary>
    ''' Stays Nothing until InitWXPContextMenu runs in the constructor, so WinContextMenu returns
    ''' Nothing before then.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup
	Public ReadOnly Property WinContextMenu() As Gui.Forms.WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
		Get
			Return m_WXPcontextMenu
		End Get
	End Property

	''' <summary>
	''' Builds one menu with five items, all named by resource keys rather than literal text. Each
	''' item is bound to one of the private forwarding handlers below, and only the go-to-document
	''' and refresh items get a picture.
	''' </summary>
	Private Sub InitWXPContextMenu()
		m_WXPcontextMenu = New WinXPContextMenuGroup
		Dim objWinXPContextMenu As WinXPContextMenu

        Dim objWinXPContextMenuItemIraDocumento As WinXPContextMenuItem

		objWinXPContextMenu = New WinXPContextMenu

		objWinXPContextMenu.ResourceKeyForText = "TextColaVisados"

		objWinXPContextMenu.AddMenuItem("TextRevisionAdm", AddressOf ConfirmarRevAdm)
        objWinXPContextMenu.AddMenuItem("TextVisar", AddressOf Visar)
		objWinXPContextMenu.AddMenuItem("TextSeleccionarTodos", AddressOf SeleccionarDocumentos)
		
		' The returned item is kept so that its picture can be set after the refresh item has been
		' added.
		objWinXPContextMenuItemIraDocumento = objWinXPContextMenu.AddMenuItem("TextIrADocumento", AddressOf IrADocumento)
        Dim objWinXPContextMenuItemRefrescar As WinXPContextMenuItem
        objWinXPContextMenuItemRefrescar = objWinXPContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        objWinXPContextMenuItemRefrescar.ResourceKeyForPicture = "imgRefrescar"
        objWinXPContextMenuItemRefrescar.PictureVisible = True
		objWinXPContextMenuItemIraDocumento.ResourceKeyForPicture = "imgPequeDocumento"
		objWinXPContextMenuItemIraDocumento.PictureVisible = True

		m_WXPcontextMenu.AddContextMenu(objWinXPContextMenu)
	End Sub

	Public Sub New()
        MyBase.New()
        ' Created before InitializeComponent and before any handler can fire, so every forwarding
        ' method below finds the companion already set.
        m_oMeFormColaTrabajoVisadosCode = New FormColaTrabajoVisadosCode(Me)

        'This call is required by the Windows Form Designer.
		InitializeComponent()

		'Add any initialization after the InitializeComponent() call

		SetResourceKeys()
		' Runs after SetResourceKeys, once per form instance, so the menu group is built exactly
		' once.
		InitWXPContextMenu()
		FormId = "ColaVisados"
		' FormId and the caption are set last, after the designer and resource setup, so these
		' values are not overwritten by the earlier steps.
		Text = ResourcesPool.GetString("TextColaVisados")

    End Sub

#End Region

	''' <summary>
	''' Only assigns resource keys to the form and its labels. The constructor calls it once, after
	''' InitializeComponent has created the labels it touches.
	''' </summary>
	Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
		ResourceKeyForText = "TextColaVisados"
		LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
		LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
		WinLabelFechaEntrada.ResourceKeyForText = "TextDocumentosEntrada"
		Labelnumeroregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
	End Sub

    ''' <summary>
    ''' All forwarding handlers share this pattern. A LogSavedException has already been logged, so
    ''' its message is only shown. Any other exception is first sent to the remote log and then
    ''' shown as the default error without detail, and nothing is rethrown.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaTrabajoVisadosCode.MenuRefrescar(sender, e)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

	Private Sub FormColaTrabajoVisados_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			m_oMeFormColaTrabajoVisadosCode.FormColaTrabajoVisados_Load()
		Catch ex As Generic.Log.LogSavedException
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
		Catch exc As Exception
			Client.LogClient.SaveErrorInRemoteLogFile(exc)
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
		End Try
	End Sub

	Private Sub GridColaVisados_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridColaVisados.PrepareViewStyleInfo
		Try
			m_oMeFormColaTrabajoVisadosCode.GridColaVisados_PrepareViewStyleInfo(sender, e)
		Catch ex As Generic.Log.LogSavedException
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
		Catch exc As Exception
			Client.LogClient.SaveErrorInRemoteLogFile(exc)
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
		End Try
	End Sub

	''' <summary>
	''' The companion's closing routine runs before the base call. If it throws, MyBase.OnClosing is
	''' skipped, so Closing subscribers are not notified. The error is still shown, and e.Cancel is
	''' never set here, so the error does not itself cancel the close.
	''' </summary>
	Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
		Try
			m_oMeFormColaTrabajoVisadosCode.FormColaTrabajoVisados_Closed()
			MyBase.OnClosing(e)
		Catch ex As Generic.Log.LogSavedException
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
		Catch exc As Exception
			Client.LogClient.SaveErrorInRemoteLogFile(exc)
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
		End Try
	End Sub

    ''' <summary>
    ''' The clicked DataRow goes to rowClick, which does nothing in this class, so a row click has
    ''' no effect unless a derived class overrides it.
    ''' </summary>
    Private Sub GridColaVisados_RowClick(ByVal sender As Object, ByVal dRow As System.Data.DataRow) Handles GridColaVisados.RowClick
		Try
			rowClick(dRow)
		Catch ex As Generic.Log.LogSavedException
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
		Catch exc As Exception
			Client.LogClient.SaveErrorInRemoteLogFile(exc)
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
		End Try
	End Sub

	' recoge el menu contextual IraDocumento y lanza el metodo correspondiente en el code
	Private Sub IrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
		Try
			m_oMeFormColaTrabajoVisadosCode.IraDocumento()
		Catch ex As Generic.Log.LogSavedException
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
		Catch exc As Exception
			Client.LogClient.SaveErrorInRemoteLogFile(exc)
			WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
		End Try
	End Sub
    
    ' recoge el menu contextual Visar y lanza el metodo correspondiente en el code
    Private Sub Visar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaTrabajoVisadosCode.Visar()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ' recoge el menu contextual ConfirmarRevAdm y lanza el metodo correspondiente en el code
    Private Sub ConfirmarRevAdm(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaTrabajoVisadosCode.ConfirmarRevAdm()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ' recoge el menu contextual SeleccionarDocumento y lanza el metodo correspondiente en el code
    Private Sub SeleccionarDocumentos(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaTrabajoVisadosCode.SeleccionarDocumentos()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

	End Sub

    ''' <summary>
    ''' Handles the companion's FormShow event and passes the form to open, along with its child
    ''' flag, unchanged to OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormColaTrabajoVisadosCode.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

	''' <summary>
	''' Empty hook that derived forms override to react to a row click. Exceptions thrown from an
	''' override are caught by GridColaVisados_RowClick.
	''' </summary>
	Protected Overridable Sub rowClick(ByVal dRow As System.Data.DataRow)

	End Sub
    ''' <summary>
    ''' Shows the wait cursor while refreshing. Refrescar already catches its own exceptions, so the
    ''' catches here mostly cover the cursor change, and the Finally restores the default cursor
    ''' whatever happens.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Refrescar(sender, e)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub
End Class
