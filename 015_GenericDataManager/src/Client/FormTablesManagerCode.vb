' Drives a table-editing form: it binds a table manager's rows to a paged grid, checks edits as
' the user types, and saves, rejects or pages through changes. Loading runs LoadGrid, then
' LoadData, then ConfigurateDataGrid. Cell validation writes "row,col" keys into the form's
' m_ErrorCells, which PrepareViewStyleInfo paints red and btSave_Click checks before calling
' DoSave. DoSave runs CheckDates, then ActualizaDatosTabla, then SaveTable, and puts rows that
' failed to save into m_ErrorRows. Page changes first go through HasPendingChanges, which asks the
' user to save, reject or cancel. Most methods log unexpected exceptions remotely and rethrow them
' as LogSavedException.
Imports Generic.DataManager.Server
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Log
Imports Gui.Forms
Namespace Client
Friend Class FormTablesManagerCode
#Region "Declaraciones"
    Private Const m_MESSAGE_SAVE_CHANGES_OK_KEY As String = "TextMessageSaveChangesOk"
    ''' <summary>
    ''' Resource key for the message DoSave shows when SaveTable returns any errors.
    ''' </summary>
    Private Const m_MESSAGE_ERROR_PKS_KEY As String = "TextErrorPks"
    ''' <summary>
    ''' Resource key for the message CheckDates shows when a deleted row's end date is earlier than
    ''' its start date.
    ''' </summary>
    Private Const m_MESSAGE_DATE_ERROR As String = "TextDateReplaced"
    ''' <summary>
    ''' Owning form, set once in the constructor. This class reads and writes its controls and its
    ''' shared state: m_ErrorCells, m_ErrorRows and m_oTablesManager.
    ''' </summary>
    Private m_form As FormTablesManager
    ''' <summary>
    ''' The two app-settings keys under which the start and end date column names are configured.
    ''' </summary>
    Private Const KEY_START_DATE_COL As String = "StartDateColumn"
    Private Const KEY_END_DATE_COL As String = "EndDateColumn"
    ''' <summary>
    ''' Column names looked up by CheckDates. A missing settings key gives Nothing, which matches no
    ''' named column, so the date rules are then skipped.
    ''' </summary>
    Private m_START_DATE_COL As String
    Private m_END_DATE_COL As String
#End Region
#Region "Constructor"
    Friend Sub New(ByVal form As FormTablesManager)
        MyBase.New()
        m_form = form
        ' The settings are read only once here, so changing the configuration later does not
        ' affect this instance.
        m_START_DATE_COL = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_START_DATE_COL)
        m_END_DATE_COL = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_END_DATE_COL)
    End Sub
#End Region
#Region "Traduccion"
    ''' <summary>
    ''' Only resource keys are assigned here, for the texts, the pager captions and the
    ''' expand/collapse button images. The actual lookup of each text or image is left to the
    ''' control that owns the key.
    ''' </summary>
    Friend Sub SetResourceKeys()
        Try
            m_form.btSave.ResourceKeyForText = "TextSaveChanges"
            m_form.btRejectChanges.ResourceKeyForText = "TextRejectChanges"
            m_form.btCancel.ResourceKeyForText = "TextCancel"
            m_form.btRestore.ResourceKeyForText = "TextRestore"
            m_form.btDelete.ResourceKeyForText = "TextDelete"
            m_form.radioShowDeleted.ResourceKeyForText = "TextShowDeleted"
            m_form.radioShowCurrent.ResourceKeyForText = "TextShowCurrent"
            m_form.oWinDataGrid.ResourceKeyForNextButton = "TextNext"
            m_form.oWinDataGrid.ResourceKeyForOfText = "TextOf"
            m_form.oWinDataGrid.ResourceKeyForPageText = "TextPage"
            m_form.oWinDataGrid.ResourceKeyForPreviousButtonText = "TextPrevious"
            m_form.oWinDataGrid.ResourceKeyForRegistersText = "TextRegisters"

            m_form.btExpand.ResourceKeyForImage = "ImageExpand"
            m_form.btExpand.ResourceKeyForImageOver = "ImageExpandOver"
            m_form.btExpand.ResourceKeyForImageDown = "ImageExpandDown"
            m_form.btCollapse.ResourceKeyForImage = "ImageCollapse"
            m_form.btCollapse.ResourceKeyForImageOver = "ImageCollapseOver"
            m_form.btCollapse.ResourceKeyForImageDown = "ImageCollapseDown"

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#Region "Eventos"

#Region "btRejectChanges_Click"
    ''' <summary>
    ''' Rolls back every edit in the manager's table. For tables with logical delete, it then
    ''' rebuilds the deleted and current views and rebinds whichever one the radio buttons select.
    ''' HasPendingChanges reaches this path when the user picks Reject.
    ''' </summary>
    Friend Sub RejectChanges_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Changes are rejected before UpdateDataViews, so the views are rebuilt from the
            ' restored rows rather than the edited ones.
            m_form.m_oTablesManager.oTablesManagerData.dTable.RejectChanges()
            ' Error keys point at cells whose edited values no longer exist after the rollback, so
            ' they are dropped.
            m_form.ClearErrors()
            If m_form.m_oTablesManager.HasLogicDelete Then
                m_form.m_oTablesManager.UpdateDataViews()
                If Not m_form.radioShowDeleted Is Nothing AndAlso m_form.radioShowDeleted.Checked Then
                    m_form.oGrid.DataSource = m_form.m_oTablesManager.m_dTableDeletedRows
                Else
                    m_form.oGrid.DataSource = m_form.m_oTablesManager.m_dTableCurrentRows
                End If
                ' Formatting is applied after the DataSource is reassigned, so it acts on the
                ' newly bound table.
                m_form.m_oTablesManager.FormatColumns()
            End If
            If m_form.m_oTablesManager.HasPagination Then
                m_form.oWinDataGrid.Refresh()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region

#Region "btExpand_Click, btCollapse_Click"
    Friend Sub btExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Grid column 0 is the row header, so data columns run from 1 to the binder's column
            ' count. Other handlers subtract 1 from a grid column to index the manager's Columns.
            ' Expand applies the m_bVisibleAll flags and then shows only the Collapse button.
            m_form.oDataGrid.SetColHidden(1, CType(CType(m_form.oDataGrid, WinDataGrid).Binder.InternalColumns, BaseCollection).Count, m_form.m_oTablesManager.m_bVisibleAll)
            m_form.btCollapse.Visible = True
            m_form.btExpand.Visible = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
    Friend Sub btCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' Mirror of btExpand_Click: it applies the m_bHiddens flags and shows only the Expand
            ' button.
            m_form.oDataGrid.SetColHidden(1, CType(CType(m_form.oDataGrid, WinDataGrid).Binder.InternalColumns, BaseCollection).Count, m_form.m_oTablesManager.m_bHiddens)
            m_form.btCollapse.Visible = False
            m_form.btExpand.Visible = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region

#Region "btSave_Click"
    ''' <summary>
    ''' Top-level save handler. It refuses to save while any cell error is recorded. On a successful
    ''' DoSave it clears errors and closes and disposes the form. On a failed save the form stays
    ''' open with its failing rows marked. Unlike the other handlers, exceptions end here as a
    ''' message box instead of being rethrown, and the cursor is restored on every path.
    ''' </summary>
    Friend Sub btSave_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If m_form.m_ErrorCells.Count = 0 Then
                m_form.Cursor = Cursors.WaitCursor
                ' The form is repainted so the wait cursor shows before the save runs on the UI
                ' thread.
                m_form.Refresh()
                If (Me.DoSave()) Then
                    m_form.ClearErrors()
                    m_form.Refresh()
                    m_form.Cursor = Cursors.Default
                    m_form.Close()
                    m_form.Dispose()
                Else
                    m_form.Cursor = Cursors.Default
                End If
            Else
                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, Resources.ResourcesPool.GetString("TextCellErrorMessage"))
            End If
        Catch ex As LogSavedException
            m_form.Cursor = Cursors.Default
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            m_form.Cursor = Cursors.Default
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub
#End Region

#Region "btCancel_Click"
    ''' <summary>
    ''' Disposes the form straight away without calling HasPendingChanges, so any unsaved edits are
    ''' dropped.
    ''' </summary>
    Friend Function btCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            m_form.Dispose()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function
#End Region

#Region "oWinDataGrid_NextPage, oWinDataGrid_PreviousPage"
    ''' <summary>
    ''' iPageNum is the page the pager has already moved to. If HasPendingChanges says to stay,
    ''' because the user cancelled or the save failed, the pager is stepped back one page; for
    ''' example, a move from page 3 to page 4 becomes page 3 again. Otherwise that page is reloaded
    ''' with the current rows-per-page. HasPendingChanges may save or reject changes as a side
    ''' effect.
    ''' </summary>
    Friend Sub oWinDataGrid_NextPage(ByVal sender As Object, ByVal iPageNum As Integer)
        Try
            If Not m_form.HasPendingChanges() Then
                m_form.m_oTablesManager.ConfigurateDataGrid(m_form.oWinDataGrid.RowsPerPage, iPageNum)
            Else
                m_form.oWinDataGrid.CurrentPage = iPageNum - 1
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {iPageNum})
            Throw (New LogSavedException)
        End Try
    End Sub
    ''' <summary>
    ''' Same as oWinDataGrid_NextPage, but it undoes a backward move by adding 1; for example, a
    ''' move from page 4 to page 3 is restored to page 4.
    ''' </summary>
    Friend Sub oWinDataGrid_PreviousPage(ByVal sender As Object, ByVal iPageNum As Integer)
        Try
            If Not m_form.HasPendingChanges Then
                m_form.m_oTablesManager.ConfigurateDataGrid(m_form.oWinDataGrid.RowsPerPage, iPageNum)
            Else
                m_form.oWinDataGrid.CurrentPage = iPageNum + 1
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {iPageNum})
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#Region "oWinDataGrid_RowsPerPageChanged"
    ''' <summary>
    ''' Ignored while the form is initializing, so setting up the pager does not trigger a reload.
    ''' Otherwise, when no changes are pending, the grid is reloaded from page 1 at the new size.
    ''' The buttons are reset to the collapsed state, because reconfiguring rebuilds the columns.
    ''' </summary>
    Friend Sub oWinDataGrid_RowsPerPageChanged(ByVal sender As Object, ByVal iRowsPerPage As Integer)
        Try
            If Not m_form.m_bInitializing Then
                If Not m_form.HasPendingChanges Then
                    m_form.btCollapse.Visible = False
                    m_form.btExpand.Visible = True
                    m_form.m_oTablesManager.ConfigurateDataGrid(iRowsPerPage, 1)
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, New String() {iRowsPerPage})
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#Region "oDataGrid_PrepareViewStyleInfo"
    ''' <summary>
    ''' Called for each cell as it is painted. A cell is red when its whole row is in m_ErrorRows
    ''' (save failures) or its own key is in m_ErrorCells (validation failures). For example, the
    ''' cell at row 5, column 2 is looked up as "5,2", the same key that
    ''' oDataGrid_CurrentCellControlLostFocus builds.
    ''' </summary>
    Friend Sub oDataGrid_PrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Dim dTable As DataTable
        Try
            If m_form.m_ErrorRows.Contains(e.RowIndex) OrElse m_form.m_ErrorCells.Contains(e.RowIndex & "," & e.ColIndex) Then
                e.Style.BackColor = Color.Red
            End If
            If e.Style.ReadOnly Then
                ' Read-only cells still get their buttons drawn.
                e.Style.ShowButtons = Syncfusion.Windows.Forms.Grid.GridShowButtons.Show
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region

#Region "oDataGrid_CurrentCellControlLostFocus"
    ''' <summary>
    ''' Validates the cell being left and records the result. bError adds the cell's "row,col" key
    ''' and bNoError removes it; when neither is set, the cell's previous state is kept. For
    ''' example, an empty key cell in an existing row sets bError. A non-empty value that its
    ''' column's ValidateFunction accepts sets bNoError, and one it rejects sets bError.
    ''' </summary>
    Friend Sub oDataGrid_CurrentCellControlLostFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs)
        Dim bNoError As Boolean = False
        Dim bError As Boolean = False
        Dim oTMColumn As TablesManagerColumn
        Dim oGrid As WinDataGrid
        Try
            oGrid = m_form.oDataGrid
            If Not oGrid.CurrentCell Is Nothing Then
                ' Grid column indexes are offset by the row-header column, so ColIndex 3 maps to
                ' manager column 2.
                oTMColumn = CType(m_form.m_oTablesManager.Columns(oGrid.CurrentCell.ColIndex - 1), TablesManagerColumn)
                If oTMColumn.IsPK Then
                    If oGrid.CurrentCell.Renderer.Control.Text = "" Then
                        ' An empty key cell in an existing row is an error
                        If oGrid.CurrentCell.RowIndex <= CType(oGrid.DataSource, DataTable).Rows.Count Then
                            bError = True
                        End If
                    End If
                End If

                ' Empty text is never passed to ValidateFunction. An empty cell in a non-key
                ' column counts as valid, while an empty key cell keeps whatever the check above
                ' decided.
                If Not oTMColumn.ValidateFunction Is Nothing AndAlso Not oGrid.CurrentCell.Renderer.Control Is Nothing Then
                    If oGrid.CurrentCell.Renderer.Control.Text <> "" Then
                        If Not oTMColumn.ValidateFunction(oGrid.CurrentCell.Renderer.Control.Text) Then
                            bError = True
                        Else
                            bNoError = True
                        End If
                    ElseIf Not oTMColumn.IsPK Then
                        bNoError = True
                    End If
                ElseIf Not oTMColumn.IsPK Then
                    bNoError = True
                End If

            End If
            If bError Then
                ' The Contains check keeps a key from being stored twice, so a single Remove
                ' clears it.
                If Not m_form.m_ErrorCells.Contains(oGrid.CurrentCell.RowIndex & "," & oGrid.CurrentCell.ColIndex) Then
                    m_form.m_ErrorCells.Add(oGrid.CurrentCell.RowIndex & "," & oGrid.CurrentCell.ColIndex)
                End If
                ' The cell is refreshed so oDataGrid_PrepareViewStyleInfo repaints it with or
                ' without the red background.
                oGrid.CurrentCell.Refresh()
            ElseIf bNoError Then
                m_form.m_ErrorCells.Remove(oGrid.CurrentCell.RowIndex & "," & oGrid.CurrentCell.ColIndex)
                oGrid.CurrentCell.Refresh()
            End If
            ' Runs after every validation, so the delete/restore controls always follow the
            ' current error count.
            deshabilitaSiError()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub

    ''' <summary>
    ''' Applies only to tables with logical delete. While any cell error is recorded, it disables
    ''' view switching and the Delete and Restore buttons, and it re-enables them once no errors
    ''' remain. It changes only whether controls are enabled; visibility is set by CheckShowDeleted.
    ''' </summary>
    Private Sub deshabilitaSiError()

        If m_form.m_oTablesManager.HasLogicDelete Then
            If m_form.m_ErrorCells.Count > 0 Then
                m_form.radioShowDeleted.Enabled = False
                m_form.radioShowCurrent.Enabled = False
                m_form.btDelete.Enabled = False
                m_form.btRestore.Enabled = False
            Else
                m_form.radioShowDeleted.Enabled = True
                m_form.radioShowCurrent.Enabled = True
                m_form.btRestore.Enabled = True
                m_form.btDelete.Enabled = True
            End If
        End If

    End Sub
#End Region

#Region "oDataGrid_QueryFilterString"
    ''' <summary>
    ''' Fills a row the grid is inserting. Each copy-values column with an empty cell gets that
    ''' column's DefaultValue. Each identity column with an empty cell gets the next value of its
    ''' sequence from the server, which costs one server call per identity column per inserted row.
    ''' The index lists hold 0-based manager columns, hence the +1 to reach the grid column. Cells
    ''' the user already filled are left as they are.
    ''' </summary>
    Friend Function oDataGrid_RowInserting(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridRowEventArgs)
        Dim nI As Integer
        Dim sDefaultValue As String
        Dim sSequence As String
        Dim dataServer As TablesManagerServer
        Try
            Try
                dataServer = New TablesManagerServer
                For nI = 0 To m_form.m_oTablesManager.m_CopyValuesColumns.Count - 1
                    sDefaultValue = CType(m_form.m_oTablesManager.Columns(CType(m_form.m_oTablesManager.m_CopyValuesColumns(nI), Integer)), TablesManagerColumn).DefaultValue
                    If m_form.oDataGrid.Item(e.RowIndex, m_form.m_oTablesManager.m_CopyValuesColumns(nI) + 1).Text = "" Then
                        m_form.oDataGrid.Item(e.RowIndex, m_form.m_oTablesManager.m_CopyValuesColumns(nI) + 1).Text = sDefaultValue
                    End If
                Next

                For nI = 0 To m_form.m_oTablesManager.m_IdentityColumns.Count - 1
                    sSequence = CType(m_form.m_oTablesManager.Columns(CType(m_form.m_oTablesManager.m_IdentityColumns(nI), Integer)), TablesManagerColumn).SequenceName
                    If m_form.oDataGrid.Item(e.RowIndex, m_form.m_oTablesManager.m_IdentityColumns(nI) + 1).Text = "" Then
                        m_form.oDataGrid.Item(e.RowIndex, m_form.m_oTablesManager.m_IdentityColumns(nI) + 1).Text = dataServer.GetNextSequence(m_form.m_oTablesManager.DBProviderKey, sSequence)
                    End If
                Next
            Catch ex As LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw (New LogSavedException)
            End Try
        Finally
            ' The Finally block only drops the reference to the server object, on both success and
            ' failure.
            dataServer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the lookup filter for columns whose combo reloads by another column's value in the same
    ''' row. For example, a filter column named CountryId whose source cell holds 34 gives
    ''' "CountryId = 34", and an empty or DBNull source cell gives "CountryId = null ". Grid column
    ''' 0 gives nIndex -1 and is skipped along with any column beyond the manager's list.
    ''' ComboReloadFilterColumnValueIndex is used as a grid column directly, without the +1 offset.
    ''' </summary>
    Friend Sub oDataGrid_QueryFilterString(ByVal sender As Object, ByVal e As Gui.Forms.WinGridQueryFilterStringEventArgs)
        Dim nIndex As Integer
        Dim oTableManagerColumn As TablesManagerColumn
        Dim oValue As Object
        Try
            nIndex = e.Column - 1
            If nIndex > -1 AndAlso nIndex < m_form.m_oTablesManager.Columns.Count Then
                oTableManagerColumn = CType(m_form.m_oTablesManager.Columns(e.Column - 1), TablesManagerColumn)
                If Not oTableManagerColumn.ComboReloadFilterColumnName Is Nothing Then
                    oValue = m_form.oDataGrid.Item(e.Row, oTableManagerColumn.ComboReloadFilterColumnValueIndex).CellValue
                    If oValue.Equals("") OrElse oValue Is DBNull.Value Then
                        e.FilterString = oTableManagerColumn.ComboReloadFilterColumnName & " = null "
                    Else
                        e.FilterString = oTableManagerColumn.ComboReloadFilterColumnName & " = " & m_form.oDataGrid.Item(e.Row, oTableManagerColumn.ComboReloadFilterColumnValueIndex).CellValue
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region

#End Region
#Region "Funciones"

#Region "LoadGrid"
    ''' <summary>
    ''' Loads the first page and, for tables with logical delete, binds the deleted or current view
    ''' to match the radio buttons.
    ''' </summary>
    Friend Function LoadGrid()
        Try
            LoadData()

            If m_form.m_oTablesManager.HasLogicDelete Then
                CheckShowDeleted()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function
#Region "LoadData"
    ''' <summary>
    ''' A page size of 0 is passed when the table has no pagination. Loading always starts at page
    ''' 1, and the border and white background are set only after the grid is configured.
    ''' </summary>
    Friend Sub LoadData()
        Dim nPageSize As Integer
        Try
            If Not m_form.m_oTablesManager.HasPagination Then
                nPageSize = 0
            Else
                nPageSize = m_form.oWinDataGrid.RowsPerPage
            End If
            m_form.m_oTablesManager.ConfigurateDataGrid(nPageSize, 1)
            CType(m_form.oGrid, Syncfusion.Windows.Forms.ScrollControl).BorderStyle = BorderStyle.FixedSingle
            m_form.oGrid.BackColor = Color.White
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region
#End Region
#Region "ClearErrors"
    ''' <summary>
    ''' Empties both error collections without repainting; callers refresh the grid when they need
    ''' the red cells cleared.
    ''' </summary>
    Friend Sub ClearErrors()
        Try
            m_form.m_ErrorRows.Clear()
            m_form.m_ErrorCells.Clear()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region

#Region "DoSave"
    ''' <summary>
    ''' Returns True only when the dates pass and SaveTable reports no errors. The changed-row count
    ''' is taken before ActualizaDatosTabla runs, and ActualizaDatosTabla runs before SaveTable. On
    ''' failure, errors are marked only for tables without logical delete. If there are fewer errors
    ''' than changed rows, some rows did save, so m_bHasChanged is set. For example, 5 changed rows
    ''' with 2 errors sets it, while 5 errors out of 5 does not. deshabilitaSiError runs on every
    ''' path that does not throw.
    ''' </summary>
    Friend Function DoSave() As Boolean
        Dim nI As Integer
        Dim oErrorsArray As ArrayList
        Dim nChangesCountDataTable As Integer

        Try
            DoSave = True
            If CheckDates() Then
                nChangesCountDataTable = m_form.m_oTablesManager.oTablesManagerData.NumberRowsChanged
                m_form.m_oTablesManager.ActualizaDatosTabla()

                oErrorsArray = m_form.m_oTablesManager.oTablesManagerData.SaveTable(m_form.m_oTablesManager.DBProviderKey)
                If oErrorsArray Is Nothing OrElse oErrorsArray.Count = 0 Then
                    m_form.m_oTablesManager.m_bHasChanged = True
                    ' AcceptChanges runs only after a fully successful save, so after a failure
                    ' the row states remain available for another attempt.
                    m_form.m_oTablesManager.oTablesManagerData.dTable.AcceptChanges()

                    If m_form.m_oTablesManager.HasPagination Then
                        ' The pager total is taken from the binder's record count, so inserted and
                        ' deleted rows are counted.
                        m_form.oWinDataGrid.RegisterCount = CType(m_form.oWinDataGrid.Grid, Syncfusion.Windows.Forms.Grid.GridDataBoundGrid).Binder.RecordCount
                    End If

                    If m_form.m_oTablesManager.HasLogicDelete Then
                        m_form.m_oTablesManager.UpdateDataViews()
                    End If
                Else
                    If Not m_form.m_oTablesManager.HasLogicDelete Then
                        For nI = 0 To oErrorsArray.Count - 1
                            m_form.m_ErrorRows.Add(oErrorsArray(nI))
                        Next
                    End If
                    If oErrorsArray.Count < nChangesCountDataTable Then
                        m_form.m_oTablesManager.m_bHasChanged = True
                    End If
                    Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.DefaultError, Resources.ResourcesPool.GetString(m_MESSAGE_ERROR_PKS_KEY))
                    DoSave = False
                End If

                m_form.m_oTablesManager.FormatColumns()
            Else
                DoSave = False
            End If
            deshabilitaSiError()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

#End Region
#Region "HasPendingChanges"
    ''' <summary>
    ''' Returns True when the caller must not go on. If the table has no changes, it returns False
    ''' without showing a dialog. Otherwise the user chooses: Accept saves and returns True only if
    ''' the save fails; Reject rolls everything back and returns False; Cancel returns True. Any
    ''' other ReturnValue leaves the result False.
    ''' </summary>
    Friend Function HasPendingChanges() As Boolean
        Dim dTableChanged As DataTable
        Dim oDoSaveForm As FormDoUndoCancel
        Try
            HasPendingChanges = False
            If Not m_form.m_oTablesManager.oTablesManagerData.dTable Is Nothing Then
                dTableChanged = m_form.m_oTablesManager.oTablesManagerData.dTable.GetChanges()
            End If
            If Not dTableChanged Is Nothing AndAlso dTableChanged.Rows.Count > 0 Then
                oDoSaveForm = New FormDoUndoCancel(Resources.ResourcesPool.GetString(""))
                If Not m_form.m_oStyle Is Nothing Then
                    oDoSaveForm.ApplyStyle(m_form.m_oStyle)
                End If
                oDoSaveForm.ShowDialog()
                If oDoSaveForm.ReturnValue = FormDoUndoCancel.ReturnType.Accept Then
                    If Not m_form.DoSave() Then
                        HasPendingChanges = True
                    End If
                ElseIf oDoSaveForm.ReturnValue = FormDoUndoCancel.ReturnType.Reject Then
                    m_form.btRejectChanges_Click(Me, Nothing)
                    HasPendingChanges = False
                ElseIf oDoSaveForm.ReturnValue = FormDoUndoCancel.ReturnType.Cancel Then
                    HasPendingChanges = True
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function
#End Region
#Region "DeleteRestoreRow"
    ''' <summary>
    ''' Applies the given delegate to every data row selected in the grid. Each selected grid row up
    ''' to the binder's record count is turned back into a DataRow by reading its primary key cells
    ''' (grid column = Ordinal + 1) and calling Rows.Find; for example, a selection of rows 2–4 with
    ''' 3 records yields rows 2 and 3. Rows.Find requires the table to define a primary key. The
    ''' views are then rebuilt and rebound to match the radio buttons.
    ''' </summary>
    Friend Function DeleteRestoreRow(ByVal oDeleteRestoreRow As TablesManager.DeleteRestoreRow)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim oRowsArray As ArrayList
        Dim oForFinds() As Object
        Dim oSelectedRowsInfoList As Syncfusion.Windows.Forms.Grid.GridRangeInfoList
        Try
            ' Runs ActualizaDatosTabla before the key values are read from the grid.
            m_form.m_oTablesManager.ActualizaDatosTabla()
            oRowsArray = New ArrayList
            ReDim oForFinds(m_form.m_oTablesManager.oTablesManagerData.dTable.PrimaryKey.Length - 1)
            oSelectedRowsInfoList = m_form.oDataGrid.Selections.GetSelectedRows(True, False)
            ' The selection is cleared only after its ranges have been copied into
            ' oSelectedRowsInfoList.
            m_form.oDataGrid.Selections.Clear()
            For i = 0 To oSelectedRowsInfoList.Count - 1
                Dim nTopi As Integer = oSelectedRowsInfoList(i).Top
                Dim nBottomi As Integer = oSelectedRowsInfoList(i).Bottom
                For j = nTopi To nBottomi
                    If j <= CType(m_form.oDataGrid, WinDataGrid).Binder.RecordCount Then
                        For k = 0 To m_form.m_oTablesManager.oTablesManagerData.dTable.PrimaryKey.Length - 1
                            oForFinds(k) = CType(m_form.oDataGrid, WinDataGrid).Item(j, m_form.m_oTablesManager.oTablesManagerData.dTable.PrimaryKey(k).Ordinal + 1).CellValue
                        Next
                        oRowsArray.Add(m_form.m_oTablesManager.oTablesManagerData.dTable.Rows.Find(oForFinds))
                    End If
                Next j
            Next i
            ' Every row is looked up before any delegate call, so all the grid positions read
            ' above refer to the same, unchanged state.
            For i = 0 To oRowsArray.Count - 1
                oDeleteRestoreRow(CType(oRowsArray(i), DataRow))
            Next i
            m_form.m_oTablesManager.UpdateDataViews()
            If Not m_form.radioShowDeleted Is Nothing AndAlso m_form.radioShowDeleted.Checked Then
                m_form.oGrid.DataSource = m_form.m_oTablesManager.m_dTableDeletedRows
            Else
                m_form.oGrid.DataSource = m_form.m_oTablesManager.m_dTableCurrentRows
            End If
            m_form.m_oTablesManager.FormatColumns()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function
#End Region

#Region "CheckShowDeleted"
    ''' <summary>
    ''' Binds the deleted or current view according to radioShowDeleted. Before switching, it calls
    ''' AcceptChanges on the view being left. It then shows Restore in the deleted view and Delete
    ''' in the current view, and formats the columns. The o stopwatch times the accept and bind
    ''' steps under the labels passed to Stop.
    ''' </summary>
    Friend Function CheckShowDeleted()
        Dim o As Stopwatch, osec As Stopwatch
        Try
            osec = New Stopwatch
            osec.Start()
            o = New Stopwatch
            If m_form.radioShowDeleted.Checked Then
                o.Start()
                If Not m_form.m_oTablesManager.m_dTableCurrentRows Is Nothing Then
                    m_form.m_oTablesManager.m_dTableCurrentRows.AcceptChanges()
                End If
                o.Stop("CheckShowDeleted - AcceptChanges")
                o.Start()
                If Not m_form.oGrid.DataSource Is Nothing Then
                    ' Setting DataSource to Nothing first forces a full rebind, even if the same
                    ' table object were assigned again. The grid is rebound only if something was
                    ' bound before.
                    m_form.oGrid.DataSource = Nothing
                    m_form.oGrid.DataSource = m_form.m_oTablesManager.m_dTableDeletedRows
                End If
                o.Stop("CheckShowDeleted - Setting DataSource")

                m_form.btRestore.Visible = True
                m_form.btDelete.Visible = False
                If Not m_form.m_oTablesManager Is Nothing Then
                    m_form.m_oTablesManager.FormatColumns()
                    If Not m_form.oGrid.DataSource Is Nothing Then
                        ' Hides a single grid column whose index equals the table's column count.
                        ' With the row-header offset this is the last data column; for example, 6
                        ' table columns hide grid column 6, which is table column 5.
                        m_form.oGrid.SetColHidden(CType(CType(m_form.oGrid, WinDataGrid).DataSource, DataTable).Columns.Count, CType(CType(m_form.oGrid, WinDataGrid).DataSource, DataTable).Columns.Count, True)
                    End If
                End If
            Else
                o.Start()
                If Not m_form.m_oTablesManager.m_dTableDeletedRows Is Nothing Then
                    m_form.m_oTablesManager.m_dTableDeletedRows.AcceptChanges()
                End If
                o.Stop("CheckShowDeleted - AcceptChanges")
                o.Start()
                If Not m_form.oGrid.DataSource Is Nothing Then
                    m_form.oGrid.DataSource = Nothing
                    m_form.oGrid.DataSource = m_form.m_oTablesManager.m_dTableCurrentRows
                End If
                o.Stop("CheckShowDeleted - Setting DataSource")
                m_form.btRestore.Visible = False
                m_form.btDelete.Visible = True
                If Not m_form.m_oTablesManager Is Nothing Then
                    m_form.m_oTablesManager.FormatColumns()
                    If Not m_form.oGrid.DataSource Is Nothing Then
                        m_form.oGrid.SetColHidden(CType(CType(m_form.oGrid, WinDataGrid).DataSource, DataTable).Columns.Count, CType(CType(m_form.oGrid, WinDataGrid).DataSource, DataTable).Columns.Count, True)
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

    ''' <summary>
    ''' Calls CheckShowDeleted only when the current-rows option is the checked one, so a change
    ''' event on an unchecked button does nothing.
    ''' </summary>
    Friend Sub CheckCurrent()
        Try
            If m_form.radioShowCurrent.Checked Then
                CheckShowDeleted()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
    ''' <summary>
    ''' Counterpart of CheckCurrent for the deleted-rows option.
    ''' </summary>
    Friend Sub CheckDeleted()
        Try
            If m_form.radioShowDeleted.Checked Then
                CheckShowDeleted()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Applies only to tables with logical delete, and only when both configured date columns
    ''' exist. The column positions found in the deleted-rows table are reused for the current-rows
    ''' table. Rule one: a deleted row with an end date must not end before it starts. Rule two,
    ''' when CheckEndDate is set: at most one current row may have an empty end date. Each broken
    ''' rule shows its message and returns False. Layout is suspended while the checks run.
    ''' </summary>
    Private Function CheckDates() As Boolean
        Dim oChangesDeleted, oChangesCurrent As DataTable
        Dim i As Integer
        Dim oDateIni As Date
        Dim oDateEnd As Date
        Dim bHasDateIni As Boolean
        Dim bHasDateEnd As Boolean
        Dim nPosDateIni As Integer
        Dim nPosDateEnd As Integer
        Dim oTableRowNumber As ArrayList
        Dim bEndDateNull As Boolean
        Dim bEndDateNotNullNoValidDate As Boolean

        Try
            m_form.SuspendLayout()
            CheckDates = True
            If m_form.m_oTablesManager.HasLogicDelete Then
                oChangesDeleted = m_form.m_oTablesManager.m_dTableDeletedRows
                For i = 0 To oChangesDeleted.Columns.Count - 1
                    If oChangesDeleted.Columns(i).ColumnName = m_START_DATE_COL Then
                        bHasDateIni = True
                        nPosDateIni = i
                    End If
                    If oChangesDeleted.Columns(i).ColumnName = m_END_DATE_COL Then
                        bHasDateEnd = True
                        nPosDateEnd = i
                    End If
                Next
                If bHasDateIni And bHasDateEnd Then
                    oTableRowNumber = New ArrayList
                    For i = 0 To oChangesDeleted.Rows.Count - 1
                        oDateIni = oChangesDeleted.Rows(i).Item(nPosDateIni)
                        If Not oChangesDeleted.Rows(i).Item(nPosDateEnd) Is DBNull.Value Then
                            oDateEnd = oChangesDeleted.Rows(i).Item(nPosDateEnd)
                            ' A row whose end date is one day before its start date is collected
                            ' here; rows with a DBNull end date are never compared.
                            If oDateEnd < oDateIni Then
                                oTableRowNumber.Add(i)
                            End If
                        End If
                    Next
                    If oTableRowNumber.Count > 0 Then
                        CheckDates = False
                        Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString(m_MESSAGE_DATE_ERROR))
                        ' Selects the deleted-rows option, which is where the rows with bad dates
                        ' are.
                        m_form.radioShowDeleted.Checked = True
                    Else
                        If m_form.m_oTablesManager.CheckEndDate AndAlso bHasDateEnd Then
                            bEndDateNull = False
                            bEndDateNotNullNoValidDate = False
                            oChangesCurrent = m_form.m_oTablesManager.m_dTableCurrentRows
                            For i = 0 To oChangesCurrent.Rows.Count - 1
                                ' The first empty end date only sets bEndDateNull, and a second
                                ' one sets bEndDateNotNullNoValidDate. For example, end dates of
                                ' empty, set, empty across three rows fail on the third row.
                                If oChangesCurrent.Rows(i).Item(nPosDateEnd) Is DBNull.Value Then
                                    If bEndDateNull Then
                                        bEndDateNotNullNoValidDate = True
                                    Else
                                        bEndDateNull = True
                                    End If
                                End If
                            Next
                            If bEndDateNotNullNoValidDate Then
                                CheckDates = False
                                Gui.Forms.WinMsgForm.ShowError(Resources.ResourcesPool.GetString(m_form.m_oTablesManager.ResourceKeyForDateCheckError))
                            End If
                        End If
                    End If
                End If
            End If
            m_form.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New LogSavedException)
        End Try
    End Function

#End Region
End Class
End Namespace
