' Specializes EvlaRex.Avisos.FormAvisosPendientes. It adds a context menu whose one item calls the
' base Refrescar, and it leaves the base timer unstarted. It also creates a
' FormAvisosPendientesCodeTorneRa helper that sets up the grid, and the helper's FormShow event is
' forwarded to WinForm.OnFormShow. Every handler shows an error box rather than rethrowing. A
' LogSavedException shows its message, and any other exception is logged remotely first.
Imports Gui.Forms
Imports Generic.Log.Client
Imports Generic.Log
Imports Generic.Resources

Public Class FormAvisosPendientes
    Inherits EvlaRex.Avisos.FormAvisosPendientes

    ''' <summary>
    ''' WithEvents is required for the Handles clause on m_frmFormCode_FormShow to bind to the
    ''' helper's FormShow event.
    ''' </summary>
    Private WithEvents m_oMeFormAvisosPendientesCode As FormAvisosPendientesCodeTorneRa
    Private m_WXPcontextMenu As WinXPContextMenuGroup

    Public Sub New()
        MyBase.New()
        Me.InitWXPContextMenu()
        ' There is no InitializeComponent call here, yet the helper configures
        ' WinDataGridAvisosPendientes, so the grid must already exist once MyBase.New returns.
        Me.m_oMeFormAvisosPendientesCode = New FormAvisosPendientesCodeTorneRa(Me)
    End Sub

    Private Sub InitWXPContextMenu()
        m_WXPcontextMenu = New WinXPContextMenuGroup
        Dim oMenu As WinXPContextMenu = New WinXPContextMenu()
        oMenu.ResourceKeyForText = ""
        oMenu.AddMenuItem("TextRefrescar", AddressOf Refrescar)

        m_WXPcontextMenu.AddContextMenu(oMenu)

    End Sub

    Private Sub Refrescar(ByVal sender As Object, ByVal e As EventArgs)
        Try
            MyBase.Refrescar(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The body is empty so no timer is started. This form refreshes only through the context
    ''' menu's Refrescar item.
    ''' </summary>
    Protected Overrides Sub InicializarTimer()
        Try
            'NO TIMER

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub m_frmFormCode_FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean) Handles m_oMeFormAvisosPendientesCode.FormShow
        Try
            ' The cast reaches WinForm's OnFormShow, so the helper's FormShow is handled as if
            ' this form had raised it.
            CType(Me, Gui.Forms.WinForm).OnFormShow(frm, bTieneHijos)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
