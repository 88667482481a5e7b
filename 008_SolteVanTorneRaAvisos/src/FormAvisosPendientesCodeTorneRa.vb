' Binds to a FormAvisosPendientes and, when constructed, makes its pending grid a read-only,
' unsortable list. The list has no grid lines, no cell activation and a hand cursor, and its first
' columns are hidden. It declares the FormShow event that the form forwards to WinForm.OnFormShow.
' Failures are logged remotely once and rethrown as LogSavedException.
Imports Generic.Log.Client
Imports Generic.Log
Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor.Constantes


Public Class FormAvisosPendientesCodeTorneRa

    Private m_frmMeFormAvisosPendientes As FormAvisosPendientes

    Public Event FormShow(ByVal frm As Gui.Forms.WinForm, ByVal bTieneHijos As Boolean)

    Public Sub New(ByRef frmFormAvisosPendientes As FormAvisosPendientes)
        Try
            Me.m_frmMeFormAvisosPendientes = frmFormAvisosPendientes
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Model.ReadOnly = True
            ' Hides columns 0 to 1 inclusive.
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.SetColHidden(0, 1, True)
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Model.Properties.DisplayHorzLines = False
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.Model.Properties.DisplayVertLines = False
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.SortBehavior = GridSortBehavior.None
            ' With activation off and the border always visible, a click moves the current-cell
            ' highlight without opening a cell editor.
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.ActivateCurrentCellBehavior = GridCellActivateAction.None
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.ShowCurrentCellBorderBehavior = GridShowCurrentCellBorder.AlwaysVisible
            Me.m_frmMeFormAvisosPendientes.WinDataGridAvisosPendientes.ShowHandCursor = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex) : Throw New LogSavedException
        End Try
    End Sub


End Class
