' Windows form shell for the visado management grid that forwards grid clicks and context-menu
' actions to a FormGestionVisadoCode instance, which holds the logic, and passes that helper's
' FormShow event on to the base OnFormShow. Every handler follows the same error pattern. A
' LogSavedException has already been logged, so only its message is shown. Any other exception is
' saved to the remote log and the default error is shown.
Imports Gui.Forms
Imports System.ComponentModel
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Log
Imports Generic.Resources
Imports Syncfusion.Windows.Forms
Imports System.ComponentModel.Design
Imports Soltevan.TorneRa.RegistroDocumental

Partial Public Class FormGestionVisado

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Declaraciones"
    ''' <summary>
    ''' Created with this form as its owner, so the helper reads GridGestionVisado through it;
    ''' WithEvents lets the FormShow handler below receive the document forms the helper builds.
    ''' </summary>
    Friend WithEvents ofrmCode As New SolteVan.TorneRa.ColasTrabajo.FormGestionVisadoCode(Me)
#End Region

#Region "Procedimientos Públicos"
#End Region

#Region "Procedimientos Privados"
    'Inicializa el contextmenu
    Protected Overrides Sub InitWXPContextMenu()
        Try
            ' Builds a fresh menu group holding one menu, titled by the TextUltimosDocumentos
            ' resource, whose only item (resource key Textrefrescar) runs MenuRefrescar.
            m_WXPcontextMenu = New Gui.Forms.WinXPContextMenuGroup
            Dim Menu As WinXPContextMenu
            'Añadimos la primera opción del menu
            Menu = New WinXPContextMenu
            Menu.ResourceKeyForText = "TextUltimosDocumentos"
            'Añadimos los elementos del contextmenu
            Menu.AddMenuItem("Textrefrescar", AddressOf MenuRefrescar)

            ' The menu only becomes part of the group once it is added here, after its item has
            ' been registered.
            m_WXPcontextMenu.AddContextMenu(Menu)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    '''<summary>
    ''' Procedimiento cuando se hace clic en una celda
    ''' </summary>
    Protected Overrides Sub GridGestionVisado_CellClick(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellClickEventArgs) Handles GridGestionVisado.CellClick
        Try
            ofrmCode.GridGestionVisado_CellClick(sender, e)
        Catch ex As LogSavedException
            ' The cursor is reset here as well, because the helper may have switched it to the
            ' wait cursor before the exception reached this handler.
            Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Cursor = Cursors.Default
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    '''<summary>
    ''' Procedimiento cuan elijes Ir al documento
    ''' </summary>
    Private Sub MenuIrAFicha(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Delegates to the helper, which opens the document of the current grid row only if
            ' the grid has records and a data row is current.
            ofrmCode.IrAlDocumento()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Procedimiento cuando elijes refrescar
    ''' </summary>
    Private Overloads Sub MenuRefrescar(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Runs the form's refresh with the menu's sender and arguments, so a failure appears
            ' as an error dialog instead of leaving the menu callback.
            Refrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles ofrmCode.FormShow
        Try
            ' Receives the FormDocumento built by IrAlDocumento together with its flag and hands
            ' both to the base OnFormShow.
            MyBase.OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

End Class
