' A Windows form that shows a work queue in a grid and hands its load, refresh, grid styling,
' close and go-to-document actions to a companion code object created together with the form. Each
' handler wraps its delegated call in the same way: an exception that has already been logged
' shows its own message in an error box, and any other exception is first saved to the remote log
' and then shown as the generic error. The constructor has to build the designer controls before
' it sets resource keys and the context menu, because both of those steps touch the controls. The
' code object raises FormShow, and the form passes it on to OnFormShow.
Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui


Partial Public Class FormColaTramitacionCFO
    Inherits WinForm
    Implements IResourceKeys, IContextMenuProvider

#Region " Variables y propiedades de los controles "
    ''' <summary>
    ''' Built by InitWXPContextMenu during construction and returned through WinContextMenu, so it
    ''' is Nothing until the constructor has run.
    ''' </summary>
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    ''' <summary>
    ''' The initializer passes Me so the code object can reach this form's controls. WithEvents is
    ''' needed for the FormShow handler below to bind.
    ''' </summary>
    Friend WithEvents m_oMeFormColaTramitacion As New FormColaTramitacionCFOCode(Me)
#End Region
    Public ReadOnly Property WinContextMenu() As WinPanel Implements Gui.Forms.IContextMenuProvider.WinContextMenu
        Get
            Return m_WXPcontextMenu
        End Get
    End Property

    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim oWinXPContextMenu As New WinXPContextMenu

        Dim oContextMenuItem As WinXPContextMenuItem = _
               oWinXPContextMenu.AddMenuItem("TextIrADocumento", AddressOf IrADocumento)

        ' The go-to-document item is added first and refresh second, which sets their order in the
        ' menu. Each item's picture key is set after it is added.
        Dim oContextMenuItemRefrescar As WinXPContextMenuItem = oWinXPContextMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)
        oContextMenuItemRefrescar.ResourceKeyForPicture = "imgRefrescar"
        oContextMenuItemRefrescar.PictureVisible = True

        oContextMenuItem.ResourceKeyForPicture = "imgPequeDocumento"
        oContextMenuItem.PictureVisible = True

        m_WXPcontextMenu.AddContextMenu(oWinXPContextMenu)
    End Sub

    Public Sub New()
        MyBase.New()

        'Llamada necesaria para el Diseñador de Windows Forms.
        InitializeComponent()
        ' Must follow InitializeComponent, because SetResourceKeys assigns keys to labels that
        ' exist only after it.
        SetResourceKeys()
        InitWXPContextMenu()
        Me.FormId = "ColaTramitacionCFO"

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.Text = ResourcesPool.GetString("TextColaCFO")

    End Sub

    Private Sub SetResourceKeys() Implements Generic.Resources.IResourceKeys.SetResourceKeys
        Me.ResourceKeyForText = "TextColaCFO"
        LabelFechaInicial.ResourceKeyForText = "TextFechaInicial"
        LabelFechaFinal.ResourceKeyForText = "TextFechaFinal"
        WinLabelFechaEntrada.ResourceKeyForText = "TextDocumentosEntrada"
        Labelnumeroregistros.ResourceKeyForText = "WebNumeroRegistrosEncontrados"
    End Sub

    ''' <summary>
    ''' Used both as the refresh menu action and by RefrescarPantalla.
    ''' </summary>
    Private Sub Refrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            m_oMeFormColaTramitacion.MenuRefrescar(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub FormColaTrabajoVisados_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            m_oMeFormColaTramitacion.FormColaTramitacion_Load()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    Private Sub GridColaVisados_PrepareViewStyleInfo(ByVal sender As System.Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles GridColaVisados.PrepareViewStyleInfo
        Try
            m_oMeFormColaTramitacion.GridColaVisados_PrepareViewStyleInfo(sender, e)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' The code object's close step runs before the base OnClosing. If it throws, the base call is
    ''' skipped and only the error box is shown.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Try

            m_oMeFormColaTramitacion.FormColaTramitacion_Closed()

            MyBase.OnClosing(e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the clicked row to the overridable rowClick, which does nothing here.
    ''' </summary>
    Private Sub GridColaVisados_RowClick(ByVal sender As System.Object, ByVal dRow As System.Data.DataRow) Handles GridColaVisados.RowClick
        Try
            Me.rowClick(dRow)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)

        End Try
    End Sub
    Private Sub IrADocumento(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            m_oMeFormColaTramitacion.IraDocumento()
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Relays the code object's request to show another form, together with its has-children flag,
    ''' to the inherited OnFormShow.
    ''' </summary>
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormColaTramitacion.FormShow
        Try
            OnFormShow(frm, bTieneHijos)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' An empty hook, so a row click has no effect unless a derived form overrides it.
    ''' </summary>
    Protected Overridable Sub rowClick(ByVal dRow As DataRow)

    End Sub

    ''' <summary>
    ''' The Finally block puts the default cursor back even if the refresh fails, so the wait cursor
    ''' never stays on.
    ''' </summary>
    Public Overrides Sub RefrescarPantalla(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.Cursor = Cursors.WaitCursor
            Me.Refrescar(sender, e)
        Catch ex As Generic.Log.LogSavedException
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

End Class
