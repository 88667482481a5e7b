' Renders a text-box grid cell with a "..." button that opens a borderless multiline popup editor
' under the cell. Clicking the button makes the cell current, copies the cell's text, colors and
' font into the popup text box and shows the popup below the cell. Closing the popup with Done or
' by deactivation writes the text back into the cell's text box, and deactivating the cell hides
' the popup. Every method logs unexpected exceptions remotely and rethrows them as
' LogSavedException.
Imports Syncfusion.Windows.Forms.Grid
Imports System.Windows.Forms
Imports System.Drawing

Public Class WinGridExtendedTextCellRenderer
    Inherits GridTextBoxCellRenderer

    Private WithEvents m_oPopup As GridDropDownContainer
    Private m_textPop As System.Windows.Forms.TextBox
    Private WithEvents m_buttonDropDown As GridCellButton

    Public Sub New(ByVal grid As GridControlBase, ByVal cellModel As GridCellModelBase)
        MyBase.New(grid, cellModel)
        Try
            m_oPopup = New GridDropDownContainer
            m_oPopup.Visible = False
            ' The popup is parented to the grid and stays hidden until the button is clicked.
            m_oPopup.Parent = grid
            m_oPopup.BackColor = grid.BackColor
            m_oPopup.BorderStyle = System.Windows.Forms.BorderStyle.None
            m_textPop = New System.Windows.Forms.TextBox
            m_textPop.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
            m_textPop.BackColor = m_oPopup.BackColor
            m_oPopup.Controls.Add(m_textPop)
            m_textPop.Multiline = True
            ' Docking fills the whole popup with the text box, so the popup's size sets the
            ' editing area.
            m_textPop.Dock = DockStyle.Fill

            m_buttonDropDown = New GridCellButton(Me)
            m_buttonDropDown.Text = "..."
            ' Registering the button places it in the cell's button bar, which the model sizes to
            ' 18 by 16.
            AddButton(m_buttonDropDown)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub 'New

    Protected Overrides Sub OnDeactived(ByVal rowIndex As Integer, ByVal colIndex As Integer)
        Try
            ' The popup is hidden before the base deactivation so it does not stay open once the
            ' cell is no longer current.
            m_oPopup.HidePopup()
            MyBase.OnDeactived(rowIndex, colIndex)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub m_oPopup_CloseUp(ByVal sender As Object, ByVal args As Syncfusion.Windows.Forms.PopupClosedEventArgs) Handles m_oPopup.CloseUp
        Try
            ' Any other close type leaves the cell's text unchanged, which drops edits made in the
            ' popup.
            If args.PopupCloseType = Syncfusion.Windows.Forms.PopupCloseType.Done OrElse args.PopupCloseType = Syncfusion.Windows.Forms.PopupCloseType.Deactivated Then
                TextBox.Text = m_textPop.Text
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Private Sub m_buttonDropDown_Clicked(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridCellEventArgs) Handles m_buttonDropDown.Clicked
        Try
            ' The cell is made current first so that Control and TextBox refer to this cell's
            ' editor before their values are copied.
            CurrentCell.MoveTo(e.RowIndex, e.ColIndex, GridSetCurrentCellOptions.SetFocus, True)
            m_oPopup.ParentControl = Control
            Dim r As Rectangle = GetCellBoundsCore(e.RowIndex, e.ColIndex)

            m_textPop.Text = TextBox.Text
            m_textPop.BackColor = Control.BackColor
            m_textPop.ForeColor = Control.ForeColor
            m_textPop.Font = Control.Font
            ' The popup opens at the cell's lower-left corner in screen coordinates; for bounds
            ' (40, 20, 100, 18) it opens at grid point (40, 38).
            m_oPopup.ShowPopup(Grid.PointToScreen(New Point(r.X, r.Y + r.Height)))

            m_textPop.Focus()
            ' The popup text box follows the cell's read-only state.
            m_textPop.ReadOnly = IsReadOnly()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
End Class
