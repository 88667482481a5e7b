' Presents a table editor form that hands every grid, button and radio event to a
' FormTablesManagerCode helper built with a reference to the form. Each handler wraps that call in
' the same two-tier error handling: a LogSavedException only shows its message, and any other
' exception is first sent to the remote log. The TablesManager passed in decides the button
' permissions, the grid's display mode and whether the plain grid or the paged grid receives the
' oDataGrid events. The helper must exist before InitializeComponent and CommonInit run, because
' CommonInit sets resource keys through it.
Imports Generic.Log.Client.LogClient
Imports Generic.Log
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports Syncfusion.Windows
Imports Syncfusion.Windows.Forms
Imports Generic.ServiceComponents.Utilities

Namespace Client
    Partial Friend Class FormTablesManager
      Implements IResourceKeys

      ''' <summary>
      ''' Built in the parameterized constructor with Me. Every event handler and Friend entry point
      ''' below delegates its work to it.
      ''' </summary>
      Private m_oFormTablesManagerCode As FormTablesManagerCode

      ''' <summary>
      ''' Set True only around InitializeComponent in the parameterized constructor, so it marks
      ''' designer setup. The parameterless constructor never sets it.
      ''' </summary>
      Friend m_bInitializing As Boolean
      ''' <summary>
      ''' Supplies the CanModify and CanDelete permissions, the HasPagination switch, and the
      ''' delegates used by the delete and restore buttons.
      ''' </summary>
      Friend m_oTablesManager As TablesManager
      ''' <summary>
      ''' Both error lists start empty in the parameterized constructor. The parameterless
      ''' constructor leaves them Nothing.
      ''' </summary>
      Friend m_ErrorRows As ArrayList
      Friend m_ErrorCells As ArrayList

      ''' <summary>
      ''' Declared WithEvents so the Handles oDataGrid clauses follow whichever grid is assigned.
      ''' Assigning a new grid detaches the handlers from the old one and attaches them to the new
      ''' one.
      ''' </summary>
      Friend WithEvents oDataGrid As WinDataGrid
      ''' <summary>
      ''' Set by ApplyStyle, and only after the base class has applied the style.
      ''' </summary>
      Friend m_oStyle As Gui.Forms.WinStyle

      Public Sub New(ByVal oTablesManager As TablesManager)
        MyBase.New()

        Try
          m_oTablesManager = oTablesManager
          m_ErrorRows = New ArrayList()
          m_ErrorCells = New ArrayList()
          ' Created before InitializeComponent and CommonInit because CommonInit calls
          ' IResourceKeys_SetResourceKeys, which forwards to this helper.
          m_oFormTablesManagerCode = New FormTablesManagerCode(Me)

          m_bInitializing = True
          'This call is required by the Windows Form Designer.
          InitializeComponent()
          m_bInitializing = False

          ' Runs after InitializeComponent because both oGrid and oWinDataGrid are created there.
          ' Without pagination the standalone grid gets the events; otherwise the grid inside the
          ' paging control does.
          If Not oTablesManager.HasPagination Then
            oDataGrid = oGrid
          Else
            oDataGrid = Me.oWinDataGrid.Grid
          End If

          'Add any initialization after the InitializeComponent() call
          CommonInit()


        Catch oEx As LogSavedException
          ' A LogSavedException shows its own message. Other exceptions are logged remotely and
          ' show only the default error, without exception details.
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub

      ''' <summary>
      ''' Applies permissions and display mode and refreshes resource keys. Both constructors call
      ''' it after InitializeComponent.
      ''' </summary>
      Private Sub CommonInit()

        Try
          ' Turns off sorting on the paged control's inner grid whatever HasPagination says.
          Me.oWinDataGrid.Grid.SortBehavior = Syncfusion.Windows.Forms.Grid.GridSortBehavior.None
          Me.btSave.Enabled = m_oTablesManager.CanModify
          Me.btDelete.Enabled = m_oTablesManager.CanDelete
          ' Restore is gated by CanDelete, the same permission as Delete, not by its own flag.
          Me.btRestore.Enabled = m_oTablesManager.CanDelete

          'Force setting the resource keys with the right values.
          IResourceKeys_SetResourceKeys()
          ' Without modify rights the grid is read-only (View mode). Otherwise it opens in Edit
          ' mode.
          If Not m_oTablesManager.CanModify Then
            oDataGrid.ChangeDisplayMode(Gui.DisplayModes.View)
          Else

            oDataGrid.ChangeDisplayMode(Gui.DisplayModes.Edit)

          End If

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub
      ''' <summary>
      ''' Satisfies IResourceKeys by forwarding to the helper, so external callers and CommonInit
      ''' take the same path.
      ''' </summary>
      Private Sub IResourceKeys_SetResourceKeys() Implements Resources.IResourceKeys.SetResourceKeys

        Try
          'Force setting the resource keys with the right values.
          m_oFormTablesManagerCode.SetResourceKeys()

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub

      ''' <summary>
      ''' Builds the form without a TablesManager: only designer setup and CommonInit run, so the
      ''' fields set by the other constructor keep their defaults.
      ''' </summary>
      Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        CommonInit()
      End Sub

      ''' <summary>
      ''' Unlike the constructor, the button handlers pass oEx.Message to the dialog for non-logged
      ''' exceptions as well.
      ''' </summary>
      Protected Friend Overridable Sub btRejectChanges_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRejectChanges.Click

        Try
          m_oFormTablesManagerCode.RejectChanges_Click(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try

      End Sub

      Protected Overridable Sub btExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btExpand.Click

        Try

          Me.m_oFormTablesManagerCode.btExpand_Click(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try

      End Sub

      Protected Overridable Sub btCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCollapse.Click

        Try
          Me.m_oFormTablesManagerCode.btCollapse_Click(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try

      End Sub

      Protected Overridable Sub btSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btSave.Click

        Try
          Me.m_oFormTablesManagerCode.btSave_Click(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try
      End Sub


      Protected Overridable Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btCancel.Click

        Try
          Me.m_oFormTablesManagerCode.btCancel_Click(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try

      End Sub

      ''' <summary>
      ''' Returns at once when the manager has no pagination. The ordering column and direction from
      ''' the event are not passed on. The helper receives the control's current RowsPerPage and the
      ''' requested page number.
      ''' </summary>
      Private Sub oWinDataGrid_NextPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As Generic.ServiceComponents.Utilities.DataOrdering) Handles oWinDataGrid.NextPage

        Try
          If Not Me.m_oTablesManager.HasPagination Then
            Return
          End If
          m_oFormTablesManagerCode.oWinDataGrid_NextPage(Me.oWinDataGrid.RowsPerPage, iPageNum)

        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          ' The page number is passed with the exception so the remote log records which page
          ' failed.
          SaveErrorInRemoteLogFile(oEx, iPageNum)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try
      End Sub
      
      ''' <summary>
      ''' Mirrors NextPage: same pagination guard, and the same rows-per-page and page-number
      ''' arguments sent to the helper's previous-page routine.
      ''' </summary>
      Private Sub oWinDataGrid_PreviousPage(ByVal sender As Object, ByVal iPageNum As Integer, ByVal iOrderingColumn As Integer, ByVal iOrderingDirection As DataOrdering) Handles oWinDataGrid.PreviousPage

        Try
          If Not Me.m_oTablesManager.HasPagination Then
            Return
          End If
          Me.m_oFormTablesManagerCode.oWinDataGrid_PreviousPage(Me.oWinDataGrid.RowsPerPage, iPageNum)

        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx, iPageNum)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try
      End Sub

      ''' <summary>
      ''' Sends the helper both the control's RowsPerPage property and the value carried by the
      ''' event, so it can compare or use either.
      ''' </summary>
      Private Sub oWinDataGrid_RowsPerPageChanged(ByVal sender As Object, ByVal iRowsPerPage As Integer) Handles oWinDataGrid.RowsPerPageChanged

        Try
          If Not Me.m_oTablesManager.HasPagination Then
            Return
          End If
          m_oFormTablesManagerCode.oWinDataGrid_RowsPerPageChanged(Me.oWinDataGrid.RowsPerPage, iRowsPerPage)

        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx, iRowsPerPage)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try
      End Sub

      ''' <summary>
      ''' Raised for cell drawing, and the helper decides the cell's appearance, for example using
      ''' the error rows and cells collected on this form.
      ''' </summary>
      Private Sub oDataGrid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs) Handles oDataGrid.PrepareViewStyleInfo
        Try
          m_oFormTablesManagerCode.oDataGrid_PrepareViewStyleInfo(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try
      End Sub

      ''' <summary>
      ''' Forwards focus loss from the current cell's editing control so the helper can react when
      ''' editing of that cell ends.
      ''' </summary>
      Private Sub oDataGrid_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles oDataGrid.CurrentCellControlLostFocus
        Try
          m_oFormTablesManagerCode.oDataGrid_CurrentCellControlLostFocus(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try
      End Sub

      ''' <summary>
      ''' The grid is loaded each time the form becomes visible rather than in the constructor.
      ''' Hiding the form triggers nothing.
      ''' </summary>
      Private Sub FormTablesManager_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        Try
          If Me.Visible Then
            Me.m_oFormTablesManagerCode.LoadGrid()
          End If
        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub

      ''' <summary>
      ''' Forwards row insertion on the active grid, which is the paged or unpaged grid chosen in
      ''' the constructor.
      ''' </summary>
      Private Sub oDataGrid_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs) Handles oDataGrid.RowInserting

        Try
          m_oFormTablesManagerCode.oDataGrid_RowInserting(sender, e)

        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub

      ''' <summary>
      ''' Switching radio buttons raises CheckedChanged on both the one being cleared and the one
      ''' being set, so this handler and ShowCurrent_CheckedChanged both run on each switch.
      ''' </summary>
      Private Sub ShowDeleted_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioShowDeleted.CheckedChanged

        Try
          m_oFormTablesManagerCode.CheckDeleted()

        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub

      Private Sub ShowCurrent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radioShowCurrent.CheckedChanged
        Try
          m_oFormTablesManagerCode.CheckCurrent()

        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub

      ''' <summary>
      ''' Restore and Delete share DeleteRestoreRow. Only the TablesManager delegate passed in
      ''' differs.
      ''' </summary>
      Protected Overridable Sub btRestore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btRestore.Click
        Try
          m_oFormTablesManagerCode.DeleteRestoreRow(Me.m_oTablesManager.RestoreRowDelegate)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
      End Sub

      Protected Overridable Sub btDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btDelete.Click
        Try
          m_oFormTablesManagerCode.DeleteRestoreRow(Me.m_oTablesManager.DeleteRowDelegate)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
      End Sub

      ''' <summary>
      ''' Forwards the grid's filter-string query so the helper can supply or adjust the filter
      ''' text.
      ''' </summary>
      Private Sub oDataGrid_QueryFilterString(ByVal sender As System.Object, ByVal e As WinGridQueryFilterStringEventArgs) Handles oDataGrid.QueryFilterString
        Try
          m_oFormTablesManagerCode.oDataGrid_QueryFilterString(sender, e)

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub


      ''' <summary>
      ''' Friend wrapper so other code can clear the error markers through the helper under the
      ''' form's error handling.
      ''' </summary>
      Friend Sub ClearErrors()
        Try
          m_oFormTablesManagerCode.ClearErrors()

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
      End Sub

      ''' <summary>
      ''' Returns the helper's result. If an exception is caught, the function ends without a
      ''' Return, so VB yields False and the caller sees the save as not done.
      ''' </summary>
      Friend Function DoSave() As Boolean

        Try
          Return m_oFormTablesManagerCode.DoSave()
        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Function

      ''' <summary>
      ''' On a caught exception this also falls through to the Boolean default, so the caller sees
      ''' False, meaning no pending changes.
      ''' </summary>
      Friend Function HasPendingChanges() As Boolean

        Try
          Return m_oFormTablesManagerCode.HasPendingChanges()
        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Function

      ''' <summary>
      ''' Carries no Handles clause, so it runs only when attached from elsewhere. Escape is treated
      ''' as pressing Cancel, and other keys are ignored.
      ''' </summary>
      Friend Sub FormTablesManager_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Try
          If e.KeyCode = Keys.Escape Then
            btCancel_Click(sender, New EventArgs())
          End If

        Catch oEx As LogSavedException
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

      End Sub
      ''' <summary>
      ''' If the base ApplyStyle throws, m_oStyle keeps its previous value because the assignment
      ''' comes after the base call.
      ''' </summary>
      Public Overrides Sub ApplyStyle(ByVal oStyle As WinStyle)

        Try
          MyBase.ApplyStyle(oStyle)
          m_oStyle = oStyle

        Catch oEx As LogSavedException
           WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
          SaveErrorInRemoteLogFile(oEx)
          WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        End Try

      End Sub

    End Class

End Namespace
