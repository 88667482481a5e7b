' Handles the edit form's date pictures, its add-to-grid buttons, clicks on the actions and
' responsible-users grids, and the duration spinner, passing each event to the m_frmCode object,
' which does the work. Every handler uses the same guard. A LogSavedException has its own message
' shown to the user, while any other exception is first sent to the remote log through LogClient
' and then reported with only the default error text. No handler rethrows, so control always
' returns to the form after a failure.
Imports Generic
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Imports Gui.Forms

Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.ColasTrabajo.GestionService

Imports Syncfusion.Windows.Forms.Tools
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormGCEdicion
Inherits WinForm
Implements IResourceKeys, IContextMenuProvider

    ''' <summary>
    ''' The order matters here. The end date is set to now, the picker is then marked checked so its
    ''' value counts as set, and only after that is the shared date-change logic run, so it sees
    ''' both the new value and the checked state.
    ''' </summary>
    Private Sub pictureFechaFinal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictureFechaFinal.Click
        Try
            m_frmCode.FechaFinalNow()
            dtPickerFechaFinal.Checked = True
            m_frmCode.dtPickerFechas_ValueChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the end-date handler, this one only sets the start date. It neither changes the
    ''' picker's checked state nor calls the date-change logic itself.
    ''' </summary>
    Private Sub pictureFechaInicial_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictureFechaInicial.Click
        Try
            m_frmCode.FechaInicialNow()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The add-to-grid buttons pass no arguments, so m_frmCode works from the form's own current
    ''' selection.
    ''' </summary>
    Private Sub buttonAccionToGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAccionToGrid.Click
        Try
            m_frmCode.AccionToGrid()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub buttonUsuarioToGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonUsuarioToGrid.Click
        Try
            m_frmCode.UsuarioToGrid()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is wired to CellClick, not DoubleClick, so it runs on a single click, and the
    ''' sender and cell arguments are passed on unchanged.
    ''' </summary>
    Private Sub GridAcciones_DoubleClick(ByVal sender As System.Object, ByVal e As GridCellClickEventArgs) Handles GridAcciones.CellClick
        Try
            m_frmCode.GridAcciones_DoubleClick(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is also wired to CellClick, but unlike the actions grid handler it passes no
    ''' arguments to m_frmCode.
    ''' </summary>
    Private Sub GridUsuariosResponsables_RowClick(ByVal sender As System.Object, ByVal e As GridCellClickEventArgs) Handles GridUsuariosResponsables.CellClick
        Try
            m_frmCode.GridUsuarios_DoubleClick()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler is attached to NUpDownduracion.ValueChanged.
    ''' </summary>
    Private Sub NUpDownXPegPorPag_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownduracion.ValueChanged
        Try
            m_frmCode.NUpDownXPegPorPag_ValueChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This handler calls the same method as the ValueChanged handler, so that method also runs
    ''' each time focus leaves the spinner, whether or not the value changed.
    ''' </summary>
    Private Sub NUpDownduracion_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NUpDownduracion.LostFocus
        Try
            m_frmCode.NUpDownXPegPorPag_ValueChanged()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
