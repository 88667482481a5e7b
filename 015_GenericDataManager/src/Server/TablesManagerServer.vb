' Builds SQL text from table and column descriptors and runs it through the Databases provider
' chosen by a key, to read rows, count them, draw sequence numbers and save edited DataTables.
' Reads assemble SELECT, FROM, WHERE and ORDER BY pieces from the descriptors, with GetFrom and
' GetFilter shared by GetTable and GetNumberRowsOfTable, so both apply the same filter. SaveTable
' passes added, modified and deleted rows, in that order, to the Insert, Update and Delete
' routines. Those routines build per-table statements in StringBuilders keyed by table alias, run
' each row in its own transaction and clear the builders before the next row. Columns flagged
' GetValueInServer store an id taken from a lookup table; when no id is found, a sequence value is
' drawn and an INSERT of the lookup row is queued ahead of the main statement. Rows that fail with
' a unique-key or foreign-key violation are collected for the caller, while any other error is
' logged once and surfaces as LogSavedException.
Imports System.Text
Imports Generic.Log
Imports Generic.Databases

Namespace Server
''' <summary>
''' Derives from MarshalByRefObject so instances can be reached by reference across
''' application-domain or remoting boundaries. It has no fields, so each call works only from its
''' arguments and the Database.Item provider lookup.
''' </summary>
Public Class TablesManagerServer
    Inherits System.MarshalByRefObject

#Region " GetTable "

    ''' <summary>
    ''' Unpaged form: forwards to the paged overload with page size 0 and page number 1. How a size
    ''' of 0 is read is left to the provider's GetDataSetFromQuery.
    ''' </summary>
    Public Function GetTable(ByVal sDBProviderKey As String, ByVal sTableName As String, ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerTablesOnlyForFilter As System.Collections.ArrayList, ByVal oTablesManagerColumns As ArrayList, ByVal oTablesManagerColumnsOnlyForFilter As System.Collections.ArrayList) As DataTable
        Try
            Return GetTable(sDBProviderKey, sTableName, oTablesManagerTables, oTablesManagerTablesOnlyForFilter, oTablesManagerColumns, oTablesManagerColumnsOnlyForFilter, 0, 1)

        Catch ex As LogSavedException
            ' A LogSavedException means the error was already logged deeper down, so it is passed
            ' on untouched. Any other exception is logged here and replaced, which keeps each
            ' failure in the log once. Most methods below repeat this pattern.
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns one page of rows whose columns are named by each ColumnAlias, the same names the
    ''' save routines later read from DataRows. Only oTablesManagerColumns appear in the select
    ''' list; filter-only columns and tables feed FROM, WHERE and ORDER BY but are not returned.
    ''' oTablesManagerColumnsOnlyForFilter must not be Nothing because its Count is read directly,
    ''' while oTablesManagerTablesOnlyForFilter may be Nothing.
    ''' </summary>
    Public Function GetTable(ByVal sDBProviderKey As String, ByVal sTableName As String, ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerTablesOnlyForFilter As System.Collections.ArrayList, ByVal oTablesManagerColumns As ArrayList, ByVal oTablesManagerColumnsOnlyForFilter As System.Collections.ArrayList, ByVal iPageSize As Integer, ByVal iPageNum As Integer) As DataTable
        Dim oCmd As IDbCommand = Nothing
        Dim i As Integer
        Dim oDataSet As DataSet
        Try
            Dim oTablesManagerColumn As TablesManagerColumn
            Dim sQuery As New StringBuilder
            Dim sOrder As New StringBuilder

            ' Example: columns c.Id as Id and c.Name as Name, with OrderBy set on Name, give the
            ' select list 'c.Id as Id , c.Name as Name' and the order list 'c.Name'.
            For i = 0 To oTablesManagerColumns.Count - 1
                oTablesManagerColumn = oTablesManagerColumns(i)
                AddToString(sQuery, ",", oTablesManagerColumn.TableColumnName & " as " & oTablesManagerColumn.ColumnAlias)
                If oTablesManagerColumn.OrderBy Then
                    AddToString(sOrder, ",", oTablesManagerColumn.TableColumnName)
                End If
            Next
            ' Filter-only columns can still sort the result. Their sort keys follow those of the
            ' displayed columns, so list order sets sort priority.
            For i = 0 To oTablesManagerColumnsOnlyForFilter.Count - 1
                oTablesManagerColumn = oTablesManagerColumnsOnlyForFilter(i)
                If oTablesManagerColumn.OrderBy Then
                    AddToString(sOrder, ",", oTablesManagerColumn.TableColumnName)
                End If
            Next
            ' The keyword is inserted only after the list is built. AddToString adds a separator
            ' whenever the builder is non-empty, so putting ' Select ' in first would put a comma
            ' before the first column.
            sQuery.Insert(0, " Select ")
            sQuery.Append(GetFrom(oTablesManagerTables, oTablesManagerTablesOnlyForFilter))
            sQuery.Append(GetFilter(oTablesManagerColumns, oTablesManagerColumnsOnlyForFilter))
            If sOrder.Length > 0 Then
                sQuery.Append(" ORDER BY ")
                sQuery.Append(sOrder.ToString)
            End If

            oCmd = Database.Item(sDBProviderKey).NewCommand(sQuery.ToString)
            oDataSet = New DataSet
            ' Paging is left to the provider, which receives iPageNum and iPageSize as given; the
            ' query text itself has no paging clause.
            Database.Item(sDBProviderKey).GetDataSetFromQuery(oCmd, iPageNum, iPageSize, oDataSet, sTableName)

            ' Only the first table of the DataSet is returned, as a copy that is separate from the
            ' local DataSet. A DataSet with no tables would throw here and end as
            ' LogSavedException.
            Return oDataSet.Tables(0).Copy
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is disposed on every path, failures included.
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
            End If
        End Try
    End Function

#End Region

#Region " GetNumberRowsOfTable "

    ''' <summary>
    ''' Counts rows under the same FROM and WHERE text that GetTable builds from the same
    ''' descriptors, without ORDER BY. The SQL COUNT is taken over the first display column, so only
    ''' that column's non-null values are counted. An empty oTablesManagerColumns list throws on the
    ''' index and ends as LogSavedException.
    ''' </summary>
    Public Function GetNumberRowsOfTable(ByVal sDBProviderKey As String, ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerTablesOnlyForFilter As System.Collections.ArrayList, ByVal oTablesManagerColumns As System.Collections.ArrayList, ByVal oTablesManagerColumnsOnlyForFilter As System.Collections.ArrayList) As Integer
        Dim iRowsCount As Integer
        Dim oCmd As IDbCommand = Nothing
        Try
            Dim sQuery As New StringBuilder
            Dim oDataSet As DataSet
            sQuery.Append(" Select count(" & oTablesManagerColumns(0).TableColumnName & ")")
            sQuery.Append(GetFrom(oTablesManagerTables, oTablesManagerTablesOnlyForFilter))
            sQuery.Append(GetFilter(oTablesManagerColumns, oTablesManagerColumnsOnlyForFilter))

            oCmd = Database.Item(sDBProviderKey).NewCommand(sQuery.ToString)
            oDataSet = New DataSet
            ' The count is read back through ExecuteQueryReturnIdentity. If that call throws, the
            ' catch blocks rethrow, so iRowsCount is never returned.
            iRowsCount = Database.Item(sDBProviderKey).ExecuteQueryReturnIdentity(oCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
            End If
        End Try
        Return iRowsCount
    End Function

#End Region

#Region " GetNextSequence "

    ''' <summary>
    ''' Passes straight through to the provider's sequence generator inside the usual logging
    ''' wrapper. AddColumnValueServer draws lookup ids from the same generator.
    ''' </summary>
    Public Function GetNextSequence(ByVal sDBProviderKey As String, ByVal sSequenceName As String) As Integer
        Try
            Return Database.Item(sDBProviderKey).Sequences.GetNextSequence(sSequenceName)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region " SaveTable "

    ''' <summary>
    ''' Saves one edit set and returns only the rows that could not be saved, or Nothing when every
    ''' row went through. Inserts run first, then updates, then deletes; any table that is Nothing
    ''' or empty is skipped. Each row commits or rolls back on its own, so earlier rows stay saved
    ''' when a later one fails. An error that is neither a unique-key nor a foreign-key violation
    ''' ends the whole call with LogSavedException, after earlier rows have already been committed.
    ''' </summary>
    Public Function SaveTable(ByVal sDbProviderKey As String, ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerColumns As ArrayList, ByVal dTableAdded As DataTable, ByVal dTableModified As DataTable, ByVal dTableDeleted As DataTable, ByVal oAuditValues() As Object) As TablesManagerReturnData
        Dim oTablesManagerReturnData As TablesManagerReturnData
        Try
            Dim sAppendAudiInsert As String = ""
            Dim sAppendAudiInsertValues As String = ""
            Dim sAppendAudiUpdate As String = ""

            ' Without audit columns the three fragments stay empty and add nothing. They are
            ' appended straight after the last column, value or SET item, with no separator added
            ' here, so each fragment must bring its own leading comma.
            If Audit.IsAuditColumnsPresent() Then
                sAppendAudiInsert = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAppendAudiInsertValues = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
                sAppendAudiUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' Shared by the three routines below, which add failed rows to it through
            ' SaveFailedRows.
            oTablesManagerReturnData = New TablesManagerReturnData
            'inserto los nuevos items
            If dTableAdded IsNot Nothing AndAlso dTableAdded.Rows.Count > 0 Then
                InsertRowsInTable(sDbProviderKey, oTablesManagerTables, oTablesManagerColumns, dTableAdded, oTablesManagerReturnData, sAppendAudiInsert, sAppendAudiInsertValues)
            End If
            'actualizo los items que se modificaron
            If dTableModified IsNot Nothing AndAlso dTableModified.Rows.Count > 0 Then
                UpdateRowsFromTable(sDbProviderKey, oTablesManagerTables, oTablesManagerColumns, dTableModified, oTablesManagerReturnData, sAppendAudiUpdate, sAppendAudiInsert, sAppendAudiInsertValues)
            End If
            'borro los items que marco el usuario como eliminados
            If dTableDeleted IsNot Nothing AndAlso dTableDeleted.Rows.Count > 0 Then
                DeleteRowsFromTable(sDbProviderKey, oTablesManagerTables, oTablesManagerColumns, dTableDeleted, oTablesManagerReturnData)
            End If

            'si el objeto no contiene registros lo seteo en nulo
            If oTablesManagerReturnData.IsEmpty Then
                ' Nothing tells the caller that no row failed.
                oTablesManagerReturnData = Nothing
            End If

            Return oTablesManagerReturnData
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function


#Region " Update "

    ''' <summary>
    ''' Updates each modified row. For every managed column, hQueries collects 'column = current
    ''' value' items for its table's SET clause, and hQueriesSelect collects 'column = original
    ''' value' conditions from key columns for the WHERE clause; both are keyed by table alias. Join
    ''' columns copy the same item into each joined table being saved. The WHERE uses original
    ''' values so that a row whose key was edited is still found by its stored key.
    ''' </summary>
    Private Sub UpdateRowsFromTable(ByVal sDBProviderKey As String, ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerColumns As System.Collections.ArrayList, ByVal dTable As DataTable, ByVal oTablesManagerReturnData As TablesManagerReturnData, ByVal sAuditUpdate As String, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String)
        Dim oCmd As IDbCommand = Nothing
        Try
            ' One command is reused for every statement of every row; only its CommandText and
            ' Transaction change.
            oCmd = Database.Item(sDBProviderKey).NewCommand()
            Dim oQuerys1NInsert As New ArrayList
            Dim oQuerys1NDelete As New ArrayList
            ' Two separate sets of builders: hQueries receives the SET items and hQueriesSelect
            ' the key conditions. A column's TableName or GetValueInServerTableTo must equal one
            ' of the aliases used as keys. Otherwise the lookup yields Nothing, and appending to
            ' it ends as LogSavedException.
            Dim hQueries As System.Collections.Hashtable = GetHashTableOfQueries(oTablesManagerTables)
            Dim hQueriesSelect As System.Collections.Hashtable = GetHashTableOfQueries(oTablesManagerTables)

            For Each oRowModified As DataRow In dTable.Rows
                For Each oTablesManagerColumn As TablesManagerColumn In oTablesManagerColumns

                    ' IsNotManage columns are left out of both SET and WHERE.
                    If Not oTablesManagerColumn.IsNotManage Then

                        If oTablesManagerColumn.GetValueInServer Then
                            ' For a server-valued column, the SET item is the id found for the
                            ' current value. If none is found, a new id is drawn and an INSERT for
                            ' the lookup table is queued in oQuerys1NInsert.
                            AddColumnValueServer(sDBProviderKey, False, oRowModified, oTablesManagerColumn, DirectCast(hQueries(oTablesManagerColumn.GetValueInServerTableTo), StringBuilder), oQuerys1NInsert, Nothing, sAuditInsertInto, sAuditInsertValues, ",", True)
                        Else
                            AddColumn(sDBProviderKey, False, oRowModified, oTablesManagerColumn, DirectCast(hQueries(oTablesManagerColumn.TableName), StringBuilder), ",", True)
                        End If
                        ' Key columns also go into the WHERE, joined with AND. For a server-valued
                        ' key, the id of the original value is used, and when the value changed, a
                        ' DELETE of the old lookup row is queued in oQuerys1NDelete.
                        If oTablesManagerColumn.IsPK Then
                            If oTablesManagerColumn.GetValueInServer Then
                                AddColumnValueServer(sDBProviderKey, True, oRowModified, oTablesManagerColumn, DirectCast(hQueriesSelect(oTablesManagerColumn.GetValueInServerTableTo), StringBuilder), Nothing, oQuerys1NDelete, sAuditInsertInto, sAuditInsertValues, "AND", True)
                            Else
                                AddColumn(sDBProviderKey, True, oRowModified, oTablesManagerColumn, DirectCast(hQueriesSelect(oTablesManagerColumn.TableName), StringBuilder), "AND", True)
                            End If

                            ' Copies the original key condition to joined tables, so each table's
                            ' UPDATE targets the matching row.
                            AddJoinColumns(sDBProviderKey, True, oRowModified, oTablesManagerColumn, hQueriesSelect, "AND", True)
                        End If
                        ' The SET item is copied to joined tables as well.
                        AddJoinColumns(sDBProviderKey, False, oRowModified, oTablesManagerColumn, hQueries, ",", True)
                    End If
                Next

                Dim oTransaction As IDbTransaction
                Dim oConnection As IDbConnection
                Try
                    ' A transaction is opened for each row, so a failure rolls back only this
                    ' row's lookup inserts, updates and lookup deletes.
                    oTransaction = Database.Item(sDBProviderKey).OpenTransaction()
                    oConnection = oTransaction.Connection
                    oCmd.Transaction = oTransaction
                    Dim i As Integer
                    ' Queued lookup inserts run first, so the new ids exist before the UPDATE
                    ' statements refer to them.
                    For i = 0 To oQuerys1NInsert.Count - 1
                        oCmd.CommandText = oQuerys1NInsert.Item(i)
                        Database.Item(sDBProviderKey).ExecuteQuery(oCmd)
                    Next

                    ' One UPDATE per table, in the SortedList's key order, e.g. ' UPDATE Customers
                    ' SET Name = <literal> WHERE Id = <literal> '. Every listed table gets a
                    ' statement, so each needs at least one SET item and one key condition.
                    For Each oTableManagerTable As TablesManagerTable In oTablesManagerTables.Values
                        Dim sSet As StringBuilder = DirectCast(hQueries.Item(oTableManagerTable.TableAlias), StringBuilder)
                        ' The prefix is inserted into the builder itself; ResetHashTableOfQueries
                        ' clears it together with the items before the next row.
                        sSet.Insert(0, " UPDATE " & oTableManagerTable.TableName & " SET ")
                        sSet.Append(sAuditUpdate)
                        sSet.Append(" WHERE ")
                        oCmd.CommandText = sSet.ToString & DirectCast(hQueriesSelect.Item(oTableManagerTable.TableAlias), StringBuilder).ToString
                        Database.Item(sDBProviderKey).ExecuteQuery(oCmd)
                    Next

                    ' Old lookup rows are deleted only after the UPDATE statements have moved this
                    ' row off them.
                    For i = 0 To oQuerys1NDelete.Count - 1
                        oCmd.CommandText = oQuerys1NDelete.Item(i)
                        Try
                            Database.Item(sDBProviderKey).ExecuteQuery(oCmd)
                        Catch ex As Exception
                            ' A foreign-key violation here means another row still uses the old
                            ' lookup entry, so that entry is kept. Any other error goes to the
                            ' outer catch and rolls back the row.
                            If Not Database.Item(sDBProviderKey).CheckErrorNumber(ex, Databases.DBProvider.ErrorTypes.ForeignKeyViolation) Then
                                Throw ex
                            End If
                            'Si la exception es por borrar un valor que está siendo usado por otra tabla, no hago nada, omito la fila para proximos intentos.
                        End Try
                    Next
                    oTransaction.Commit()

                Catch ex As Exception
                    If oTransaction IsNot Nothing Then
                        oTransaction.Rollback()
                    End If
                    ' Rolls back, then files the row as a PK or FK failure, or logs the error and
                    ' throws LogSavedException, which stops the remaining rows.
                    SaveFailedRows(sDBProviderKey, oTablesManagerReturnData, ex, dTable, oRowModified)
                Finally
                    ' Closing runs whether the row committed or failed.
                    Database.Item(sDBProviderKey).CloseTransaction(oTransaction)
                    Database.Item(sDBProviderKey).CloseConnection(oConnection)
                End Try
                ' Builders and queues are cleared in place after every row, success or failure, so
                ' the next row starts from empty statements.
                ResetHashTableOfQueries(hQueries)
                ResetHashTableOfQueries(hQueriesSelect)
                oQuerys1NInsert.Clear()
                oQuerys1NDelete.Clear()
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unexpected failures are logged with the DataTable's name as extra context.
            Dim asAdditionalInfo(0) As String
            asAdditionalInfo(0) = dTable.TableName
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, asAdditionalInfo)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
            End If
        End Try

    End Sub

#End Region

#Region " Delete "

    ''' <summary>
    ''' Deletes each row by its original key values, which are the only values a DataRow in Deleted
    ''' state still exposes; reading its current version would throw. Only key columns are used, and
    ''' their conditions are joined with AND in one builder per table alias.
    ''' </summary>
    Private Sub DeleteRowsFromTable(ByVal sDBProviderKey As String, ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerColumns As System.Collections.ArrayList, ByVal dTable As DataTable, ByVal oTablesManagerReturnData As TablesManagerReturnData)
        Dim oCmd As IDbCommand = Nothing
        Try
            oCmd = Database.Item(sDBProviderKey).NewCommand()
            Dim oQuerys1NDelete As New ArrayList
            Dim sQuery As New StringBuilder
            Dim hQueries As System.Collections.Hashtable

            hQueries = GetHashTableOfQueries(oTablesManagerTables)

            For Each oRowModified As DataRow In dTable.Rows
                For Each oTablesManagerColumn As TablesManagerColumn In oTablesManagerColumns
                    If Not oTablesManagerColumn.IsNotManage Then
                        If oTablesManagerColumn.IsPK Then
                            If oTablesManagerColumn.GetValueInServer Then
                                ' For a server-valued key, the condition uses the id of the
                                ' original value. Because the row is Deleted, a DELETE of that
                                ' lookup row is always queued.
                                AddColumnValueServer(sDBProviderKey, True, oRowModified, oTablesManagerColumn, DirectCast(hQueries(oTablesManagerColumn.GetValueInServerTableTo), StringBuilder), Nothing, oQuerys1NDelete, Nothing, Nothing, "AND", True)
                            Else
                                AddColumn(sDBProviderKey, True, oRowModified, oTablesManagerColumn, DirectCast(hQueries(oTablesManagerColumn.TableName), StringBuilder), "AND", True)
                            End If
                            ' Joined tables get the same key condition, so their matching rows are
                            ' removed too.
                            AddJoinColumns(sDBProviderKey, True, oRowModified, oTablesManagerColumn, hQueries, "AND", True)
                        End If
                    End If
                Next

                Dim oTransaction As IDbTransaction
                Dim oConnection As IDbConnection
                Try
                    oTransaction = Database.Item(sDBProviderKey).OpenTransaction()
                    oConnection = oTransaction.Connection
                    Dim i As Integer
                    ' Tables are deleted in reverse SortedList order, the opposite of the order
                    ' inserts and updates use, so a table written later is emptied first. Each
                    ' statement reads like ' DELETE FROM Orders WHERE OrderId = <literal> '.
                    For i = oTablesManagerTables.Count - 1 To 0 Step -1
                        Dim oTablesManagerTable As TablesManagerTable = oTablesManagerTables.GetByIndex(i)
                        sQuery = DirectCast(hQueries.Item(oTablesManagerTable.TableAlias), StringBuilder)
                        sQuery.Insert(0, " DELETE FROM " & oTablesManagerTable.TableName & " WHERE ")
                        oCmd.CommandText = sQuery.ToString
                        oCmd.Transaction = oTransaction
                        Database.Item(sDBProviderKey).ExecuteQuery(oCmd)
                    Next

                    ' Lookup rows are removed only after the main rows. If another row still
                    ' references one, the foreign-key violation is ignored and the lookup row
                    ' stays.
                    For i = 0 To oQuerys1NDelete.Count - 1
                        oCmd.CommandText = oQuerys1NDelete.Item(i)
                        Try
                            Database.Item(sDBProviderKey).ExecuteQuery(oCmd)
                        Catch ex As Exception
                            If Not Database.Item(sDBProviderKey).CheckErrorNumber(ex, Databases.DBProvider.ErrorTypes.ForeignKeyViolation) Then
                                Throw ex
                            Else
                                'Si la exception es por borrar un valor que está siendo usado por otra tabla, no hago nada, omito la fila para proximos intentos.
                            End If
                        End Try
                    Next

                    oTransaction.Commit()
                Catch ex As Exception
                    If oTransaction IsNot Nothing Then
                        oTransaction.Rollback()
                    End If
                    SaveFailedRows(sDBProviderKey, oTablesManagerReturnData, ex, dTable, oRowModified)
                Finally
                    Database.Item(sDBProviderKey).CloseTransaction(oTransaction)
                    Database.Item(sDBProviderKey).CloseConnection(oConnection)
                End Try
                ' The DELETE prefix was inserted into these builders, so they are cleared before
                ' the next row.
                ResetHashTableOfQueries(hQueries)
                oQuerys1NDelete.Clear()
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim asAdditionalInfo(0) As String
            asAdditionalInfo(0) = dTable.TableName
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, asAdditionalInfo)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
            End If
        End Try
    End Sub

#End Region

#Region " Insert "

    ''' <summary>
    ''' Inserts each added row. Each table's column list and VALUES keyword are built once in
    ''' hQueries before the loop, while hQueriesSelect holds the values of the current row. Both
    ''' walk oTablesManagerColumns with the same IsNotManage, GetValueInServer and join branches, so
    ''' each value lines up with its column by position.
    ''' </summary>
    Private Sub InsertRowsInTable(ByVal sDBProviderKey As String, ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerColumns As System.Collections.ArrayList, ByVal dTable As DataTable, ByVal oTablesManagerReturnData As TablesManagerReturnData, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String)
        Dim oCmd As IDbCommand = Nothing
        Try
            Dim oQuerys1NInsert As New ArrayList
            oCmd = Database.Item(sDBProviderKey).NewCommand()
            Dim hQueries As System.Collections.Hashtable = GetHashTableOfQueries(oTablesManagerTables)
            Dim hQueriesSelect As System.Collections.Hashtable = GetHashTableOfQueries(oTablesManagerTables)
            ' The return value is not used; the call fills the hQueries builders, which are never
            ' reset because the header is the same for every row.
            sQueryInsertDataSet(oTablesManagerTables, oTablesManagerColumns, hQueries, sAuditInsertInto)
            For Each oRowAdded As DataRow In dTable.Rows
                For Each oTablesManagerColumn As TablesManagerColumn In oTablesManagerColumns
                    If Not oTablesManagerColumn.IsNotManage Then
                        If oTablesManagerColumn.GetValueInServer Then
                            ' For a server-valued column, the id of the current value is looked
                            ' up. When none is found, a sequence number is drawn and an INSERT for
                            ' the lookup table is queued. bColumnName is False, so only the value
                            ' is written.
                            AddColumnValueServer(sDBProviderKey, False, oRowAdded, oTablesManagerColumn, DirectCast(hQueriesSelect(oTablesManagerColumn.GetValueInServerTableTo), StringBuilder), oQuerys1NInsert, Nothing, sAuditInsertInto, sAuditInsertValues, ",", False)
                        Else
                            AddColumn(sDBProviderKey, False, oRowAdded, oTablesManagerColumn, DirectCast(hQueriesSelect(oTablesManagerColumn.TableName), StringBuilder), ",", False)
                        End If

                        AddJoinColumns(sDBProviderKey, False, oRowAdded, oTablesManagerColumn, hQueriesSelect, ",", False)
                    End If
                Next

                Dim oTransaction As IDbTransaction
                Dim oConnection As IDbConnection
                Try

                    oTransaction = Database.Item(sDBProviderKey).OpenTransaction()
                    oConnection = oTransaction.Connection
                    oCmd.Transaction = oTransaction
                    Dim i As Integer
                    ' Lookup rows go in first, so the ids chosen above exist before the main rows
                    ' refer to them.
                    For i = 0 To oQuerys1NInsert.Count - 1
                        oCmd.CommandText = oQuerys1NInsert.Item(i)
                        Database.Item(sDBProviderKey).ExecuteQuery(oCmd)
                    Next

                    For Each oTablesManagerTable As TablesManagerTable In oTablesManagerTables.Values
                        ' One statement per table, in SortedList order: the header plus ' ( values
                        ' audit ) ', giving roughly ' INSERT INTO Customers ( Id , Name ) VALUES (
                        ' 5 , <literal> ) '.
                        oCmd.CommandText = "" & DirectCast(hQueries.Item(oTablesManagerTable.TableAlias), StringBuilder).ToString & " ( " & DirectCast(hQueriesSelect.Item(oTablesManagerTable.TableAlias), StringBuilder).ToString & sAuditInsertValues & " ) "
                        Database.Item(sDBProviderKey).ExecuteQuery(oCmd)
                    Next

                    oTransaction.Commit()
                Catch ex As Exception
                    If oTransaction IsNot Nothing Then
                        oTransaction.Rollback()
                    End If
                    SaveFailedRows(sDBProviderKey, oTablesManagerReturnData, ex, dTable, oRowAdded)
                Finally
                    Database.Item(sDBProviderKey).CloseTransaction(oTransaction)
                    Database.Item(sDBProviderKey).CloseConnection(oConnection)
                End Try
                ' Only the value builders are cleared; the headers in hQueries are reused by the
                ' next row.
                ResetHashTableOfQueries(hQueriesSelect)
                oQuerys1NInsert.Clear()
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim asAdditionalInfo(0) As String
            asAdditionalInfo(0) = dTable.TableName
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, asAdditionalInfo)
            Throw New LogSavedException
        Finally
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
            End If
        End Try
    End Sub


#End Region


#Region " Utilities "

    ''' <summary>
    ''' Turns one cell value into SQL literal text by its runtime type name, padded with a space on
    ''' each side. Strings and DateTimes go through the provider's QueryLiteral, and a TimeSpan is
    ''' written as its string form. DBNull becomes ' null ', and every other type, Integer and
    ''' Boolean included, goes to FromNumber. A Nothing argument fails on GetType and ends as
    ''' LogSavedException.
    ''' </summary>
    Private Function GetCellTypedValueForQuery(ByVal sDBPRoviderKey As String, ByVal oCell As Object) As String
        Try
            Select Case oCell.GetType.ToString()
                Case "System.String"
                    Return " " & Database.Item(sDBPRoviderKey).QueryLiteral.FromString(oCell) & " "
                Case "System.DateTime"
                    Return " " & Database.Item(sDBPRoviderKey).QueryLiteral.FromDateTime(oCell) & " "
                Case "System.TimeSpan"
                    Return " " & Database.Item(sDBPRoviderKey).QueryLiteral.FromString(oCell.ToString()) & " "
                ' GetValueForColumn compares against this exact text to choose between '=' and
                ' 'is'.
                Case "System.DBNull"
                    Return " null "
                Case Else
                    Return " " & Database.Item(sDBPRoviderKey).QueryLiteral.FromNumber(oCell) & " "
            End Select
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Prepares each table's INSERT header for InsertRowsInTable, e.g. ' INSERT INTO Customers ( Id
    ''' , Name ) VALUES '. Its column order and branches match the value loop in InsertRowsInTable,
    ''' which keeps columns and values aligned. It is declared without a return type and returns no
    ''' value; it works only by changing the builders passed in.
    ''' </summary>
    Private Function sQueryInsertDataSet(ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerColumns As System.Collections.ArrayList, ByVal hQueriesInsert As System.Collections.Hashtable, ByVal sAuditInsertInto As String)
        Dim sQuery As StringBuilder
        Try
            For Each oTablesManagerColumn As TablesManagerColumn In oTablesManagerColumns
                If Not oTablesManagerColumn.IsNotManage Then
                    If oTablesManagerColumn.GetValueInServer Then
                        ' A server-valued column is written under GetValueInServerColumnTo in the
                        ' builder for GetValueInServerTableTo, the same place AddColumnValueServer
                        ' puts its id.
                        AddToString(DirectCast(hQueriesInsert(oTablesManagerColumn.GetValueInServerTableTo), StringBuilder), ",", " " & oTablesManagerColumn.GetValueInServerColumnTo & " ")
                    Else
                        AddToString(DirectCast(hQueriesInsert(oTablesManagerColumn.TableName), StringBuilder), ",", " " & oTablesManagerColumn.ColumnName & " ")
                    End If
                    ' Join targets get the column's own ColumnName, matching the values that
                    ' AddJoinColumns adds for each row.
                    AddJoinColumns(oTablesManagerColumn, hQueriesInsert, ",")
                End If
            Next
            For Each oTablesManagerTable As TablesManagerTable In oTablesManagerTables.Values
                sQuery = DirectCast(hQueriesInsert(oTablesManagerTable.TableAlias), StringBuilder)
                sQuery.Append(sAuditInsertInto)
                sQuery.Append(" ) ")
                sQuery.Append(" VALUES ")
                ' The prefix goes in last, so AddToString put no separator before the first
                ' column.
                sQuery.Insert(0, " INSERT INTO  " & oTablesManagerTable.TableName & " (")
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sorts a failed row by the provider's error classification. A unique-key violation files the
    ''' row and its DataTable under ErrorPK, and a foreign-key violation under ErrorFK. Any other
    ''' error is logged and rethrown as LogSavedException, which ends the save.
    ''' </summary>
    Private Sub SaveFailedRows(ByVal sDBProviderKey As String, ByVal oTablesManagerReturnData As TablesManagerReturnData, ByVal exc As Exception, ByVal dTable As DataTable, ByVal dRow As DataRow)
        Try
            If Database.Item(sDBProviderKey).CheckErrorNumber(exc, DBProvider.ErrorTypes.UniqueKeyViolated) Then
                oTablesManagerReturnData.AddTable(TablesManagerReturnData.TablesManagerDBErrorType.ErrorPK, dTable)
                oTablesManagerReturnData.AddRow(TablesManagerReturnData.TablesManagerDBErrorType.ErrorPK, dTable.TableName, dRow)
            ElseIf Database.Item(sDBProviderKey).CheckErrorNumber(exc, DBProvider.ErrorTypes.ForeignKeyViolation) Then
                oTablesManagerReturnData.AddTable(TablesManagerReturnData.TablesManagerDBErrorType.ErrorFK, dTable)
                oTablesManagerReturnData.AddRow(TablesManagerReturnData.TablesManagerDBErrorType.ErrorFK, dTable.TableName, dRow)
            Else
                Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
                Throw New LogSavedException
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim asAdditionalInfo(0) As String
            asAdditionalInfo(0) = ex.Message

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex, asAdditionalInfo)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Builds ' FROM Name Alias , Name Alias ...' from the saved tables in SortedList order,
    ''' followed by the select-only tables when that list is not Nothing. Two empty lists yield '
    ''' FROM ' alone.
    ''' </summary>
    Private Function GetFrom(ByVal oTablesManagerTables As System.Collections.SortedList, ByVal oTablesManagerTablesOnlyForSelect As System.Collections.ArrayList) As String
        Try
            Dim sbFrom As New Text.StringBuilder
            Dim i As Integer

            For i = 0 To oTablesManagerTables.Count - 1
                Dim oTablesManagerTable As TablesManagerTable = DirectCast(oTablesManagerTables.GetByIndex(i), TablesManagerTable)
                AddToString(sbFrom, ",", oTablesManagerTable.TableName & " " & oTablesManagerTable.TableAlias)
            Next
            If oTablesManagerTablesOnlyForSelect IsNot Nothing Then
                For i = 0 To oTablesManagerTablesOnlyForSelect.Count - 1
                    Dim oTablesManagerTable As TablesManagerTable = DirectCast(oTablesManagerTablesOnlyForSelect.Item(i), TablesManagerTable)
                    AddToString(sbFrom, ",", oTablesManagerTable.TableName & " " & oTablesManagerTable.TableAlias)
                Next
            End If

            Return " FROM " & sbFrom.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the WHERE text from both column lists. Each non-empty Filter is appended after its
    ''' TableColumnName, so it must start with the operator: c.Name with Filter "like 'A%'" gives
    ''' c.Name like 'A%'. Each join column adds an equality such as c.Id = o.CustomerId, and all
    ''' parts are joined with AND.
    ''' </summary>
    Private Function GetFilter(ByVal oTablesManagerColumns As ArrayList, ByVal oTablesManagerColumnsOnlyForFilter As System.Collections.ArrayList) As String
        Try
            Dim oTablesManagerColumn As TablesManagerColumn
            Dim i As Integer
            Dim k As Integer
            Dim oWhere As New System.Text.StringBuilder

            For i = 0 To oTablesManagerColumns.Count - 1
                oTablesManagerColumn = DirectCast(oTablesManagerColumns(i), TablesManagerColumn)

                If Not oTablesManagerColumn.Filter Is Nothing AndAlso oTablesManagerColumn.Filter.Length > 0 Then
                    AddToString(oWhere, "AND", oTablesManagerColumn.TableColumnName & " " & oTablesManagerColumn.Filter)
                End If
                If oTablesManagerColumn.JoinColumns IsNot Nothing AndAlso oTablesManagerColumn.JoinColumns.Count > 0 Then
                    For k = 0 To oTablesManagerColumn.JoinColumns.Count - 1
                        AddToString(oWhere, "AND", oTablesManagerColumn.TableColumnName & " = " & DirectCast(oTablesManagerColumn.JoinColumns.Item(k), TablesManagerJoinColumn).TableColumnName & "")
                    Next
                End If
            Next
            For i = 0 To oTablesManagerColumnsOnlyForFilter.Count - 1
                oTablesManagerColumn = DirectCast(oTablesManagerColumnsOnlyForFilter(i), TablesManagerColumn)

                If Not oTablesManagerColumn.Filter Is Nothing AndAlso oTablesManagerColumn.Filter.Length > 0 Then
                    AddToString(oWhere, "AND", oTablesManagerColumn.TableColumnName & " " & oTablesManagerColumn.Filter)
                End If
                If oTablesManagerColumn.JoinColumns IsNot Nothing AndAlso oTablesManagerColumn.JoinColumns.Count > 0 Then
                    For k = 0 To oTablesManagerColumn.JoinColumns.Count - 1
                        AddToString(oWhere, "AND", oTablesManagerColumn.TableColumnName & " = " & DirectCast(oTablesManagerColumn.JoinColumns.Item(k), TablesManagerJoinColumn).TableColumnName & "")
                    Next
                End If
            Next
            ' With no filters or joins, an empty string is returned and the caller's query has no
            ' WHERE.
            If oWhere.Length > 0 Then
                oWhere.Insert(0, " WHERE ")
            End If

            Return oWhere.ToString

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Creates one empty StringBuilder per table, keyed by TableAlias. The save routines index it
    ''' by column TableName, GetValueInServerTableTo and join TableName, so those must hold alias
    ''' values. A repeated alias makes Hashtable.Add throw.
    ''' </summary>
    Private Function GetHashTableOfQueries(ByVal oTablesManagerTables As System.Collections.SortedList) As System.Collections.Hashtable
        Dim hQueries As System.Collections.Hashtable
        Try
            hQueries = New System.Collections.Hashtable
            For Each oTablesManagerTable As TablesManagerTable In oTablesManagerTables.Values
                hQueries.Add(oTablesManagerTable.TableAlias, New System.Text.StringBuilder)
            Next
            Return hQueries
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Setting Length to 0 empties each builder while keeping the same instances in the table.
    ''' </summary>
    Private Function ResetHashTableOfQueries(ByVal hQuery As System.Collections.Hashtable)
        Try
            For Each sQuery As System.Text.StringBuilder In hQuery.Values
                sQuery.Length = 0
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Insert-header form: adds the column's ColumnName to the list of every joined table being
    ''' saved. Join columns whose TableName is not a key in hQueryValue are skipped. It has no catch
    ''' of its own, so errors reach the caller's handler.
    ''' </summary>
    Private Function AddJoinColumns(ByVal oTablesManagerColumn As TablesManagerColumn, ByVal hQueryValue As System.Collections.Hashtable, ByVal sSeparator As String)
        If oTablesManagerColumn.JoinColumns IsNot Nothing Then
            For Each oTablesManagerJoinColumn As TablesManagerJoinColumn In oTablesManagerColumn.JoinColumns
                If hQueryValue.Contains(oTablesManagerJoinColumn.TableName) Then
                    AddToString(DirectCast(hQueryValue(oTablesManagerJoinColumn.TableName), StringBuilder), sSeparator, oTablesManagerColumn.ColumnName)
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Row-value form used by insert, update and delete. For each joined table present in
    ''' hQueryValue, it adds the owning column's ColumnName and row value through AddColumn, so the
    ''' joined table is expected to use the same column name. Join targets outside the saved tables
    ''' are ignored.
    ''' </summary>
    Private Function AddJoinColumns(ByVal sDBProviderKey As String, ByVal bOriginalValue As Boolean, ByVal dRow As DataRow, ByVal oTablesManagerColumn As TablesManagerColumn, ByVal hQueryValue As System.Collections.Hashtable, ByVal sSeparator As String, ByVal bColumnName As Boolean)
        Try
            If oTablesManagerColumn.JoinColumns IsNot Nothing Then
                For Each oTablesManagerJoinColumn As TablesManagerJoinColumn In oTablesManagerColumn.JoinColumns
                    If hQueryValue.Contains(oTablesManagerJoinColumn.TableName) Then
                        AddColumn(sDBProviderKey, bOriginalValue, dRow, oTablesManagerColumn, DirectCast(hQueryValue(oTablesManagerJoinColumn.TableName), StringBuilder), sSeparator, bColumnName)
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Appends one item to sQuery: 'ColumnName = value' when bColumnName is True, for SET and
    ''' WHERE, or the bare value for INSERT. The value is read from the DataRow column named
    ''' ColumnAlias, in its Original version when bOriginalValue is True. Example: Name with value
    ''' Ann, added with AND to a builder holding 'Id = 5', gives 'Id = 5 AND Name = &lt;literal of
    ''' Ann&gt;'.
    ''' </summary>
    Private Function AddColumn(ByVal sDBProviderKey As String, ByVal bOriginalValue As Boolean, ByVal dRow As DataRow, ByVal oTablesManagerColumn As TablesManagerColumn, ByVal sQuery As Text.StringBuilder, ByVal sSeparator As String, ByVal bColumnName As Boolean)
        Try
            Dim sQueryValue As New StringBuilder
            If bColumnName Then
                sQueryValue.Append(oTablesManagerColumn.ColumnName & " = ")
            End If
            If bOriginalValue Then
                sQueryValue.Append(GetCellTypedValueForQuery(sDBProviderKey, dRow.Item(oTablesManagerColumn.ColumnAlias, DataRowVersion.Original)))
            Else
                sQueryValue.Append(GetCellTypedValueForQuery(sDBProviderKey, dRow.Item(oTablesManagerColumn.ColumnAlias)))
            End If
            AddToString(sQuery, sSeparator, sQueryValue.ToString)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Works like AddColumn for a column whose stored value is an id from a lookup table, written
    ''' as GetValueInServerColumnTo = id. With bOriginalValue, the id of the original value is used,
    ''' and a DELETE of that lookup row is queued when the row is Deleted or its lookup values
    ''' changed. Otherwise the id of the current value is used, and 0 counts as no match, so a new
    ''' sequence value is drawn and an INSERT of the lookup row is queued. The caller must pass the
    ''' list that matches the branch taken.
    ''' </summary>
    Private Function AddColumnValueServer(ByVal sDBProviderKey As String, ByVal bOriginalValue As Boolean, ByVal dRow As DataRow, ByVal oTablesManagerColumn As TablesManagerColumn, ByVal sQuery As StringBuilder, ByVal aQuerys1NInsert As ArrayList, ByVal aQuerys1NDelete As ArrayList, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String, ByVal sSeparator As String, ByVal bColumnName As Boolean)
        Try
            Dim sQueryValue As New StringBuilder
            Dim iIDRowCreated As Integer

            If bColumnName Then
                sQueryValue.Append(oTablesManagerColumn.GetValueInServerColumnTo & " = ")
            End If
            If bOriginalValue Then
                iIDRowCreated = GetValueForColumn(sDBProviderKey, oTablesManagerColumn, dRow, bOriginalValue)
                ' OrElse matters here: for a Deleted row, bComparePksValuesServer is never
                ' reached, because it reads the current version that a deleted DataRow no longer
                ' has. It returns True when a value changed.
                If dRow.RowState = DataRowState.Deleted OrElse bComparePksValuesServer(oTablesManagerColumn, dRow) Then
                    aQuerys1NDelete.Add(sQueryDelete1NRelation(sDBProviderKey, oTablesManagerColumn, iIDRowCreated))
                End If
                sQueryValue.Append(GetCellTypedValueForQuery(sDBProviderKey, iIDRowCreated))
            Else
                iIDRowCreated = GetValueForColumn(sDBProviderKey, oTablesManagerColumn, dRow, bOriginalValue)
                If iIDRowCreated = 0 Then
                    ' Example: a value with no lookup row gets the next number of
                    ' GetValueInServerSecuence, say 42. 42 goes into the main statement, and the
                    ' queued INSERT creates the lookup row with id 42.
                    iIDRowCreated = Database.Item(sDBProviderKey).Sequences.GetNextSequence(oTablesManagerColumn.GetValueInServerSecuence)
                    aQuerys1NInsert.Add(sQueryInsert1NRelation(sDBProviderKey, oTablesManagerColumn, iIDRowCreated, dRow, sAuditInsertInto, sAuditInsertValues))
                End If
                sQueryValue.Append(GetCellTypedValueForQuery(sDBProviderKey, iIDRowCreated))
            End If
            AddToString(sQuery, sSeparator, sQueryValue.ToString)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Appends sValue, preceded by ' sSeparator ' only when the builder already has text, so lists
    ''' never start with a separator. Adding 'a' then 'b' with ',' gives 'a , b'; with AND it gives
    ''' 'a AND b'. Callers that need a keyword before the list insert it at position 0 afterwards.
    ''' </summary>
    Private Function AddToString(ByVal sQuery As Text.StringBuilder, ByVal sSeparator As String, ByVal sValue As String)
        Try
            If sQuery.Length <> 0 Then
                sQuery.Append(" " & sSeparator & " ")
            End If
            sQuery.Append(sValue)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Finds the lookup id for a row's value with a query such as ' SELECT CityId FROM Cities WHERE
    ''' CityName = &lt;literal&gt;', plus one 'AND LTRIM(col) = &lt;literal&gt;' per
    ''' GetValueInServerBrotherPks column. Values come from the DataRow, in the Original version
    ''' when asked, and strings are trimmed first. The scalar is returned as Integer, and
    ''' AddColumnValueServer treats 0 as no match.
    ''' </summary>
    Private Function GetValueForColumn(ByVal sDBProviderKey As String, ByVal oTablesManagerColumn As TablesManagerColumn, ByVal dRow As DataRow, ByVal bOriginalValue As Boolean) As Integer
        Dim oCmd As IDbCommand = Nothing
        Try
            Dim oValue As Object
            Dim iValue As Integer
            Dim sQuery As New StringBuilder
            Dim sValue As String
            Dim sColumn As String

            sQuery.Append(" SELECT " & oTablesManagerColumn.GetValueInServerColumnFrom)
            sQuery.Append(" FROM " & oTablesManagerColumn.GetValueInServerTableFrom)
            sQuery.Append(" WHERE " & oTablesManagerColumn.GetValueInServerColumnValue & "")
            If bOriginalValue Then
                oValue = dRow.Item(oTablesManagerColumn.ColumnAlias, DataRowVersion.Original)
            Else
                oValue = dRow.Item(oTablesManagerColumn.ColumnAlias)
            End If

            If oValue.GetType.ToString = "System.String" Then
                oValue = oValue.Trim()
            End If

            sValue = GetCellTypedValueForQuery(sDBProviderKey, oValue)

            ' A null must be tested with 'is null', since '= null' never matches in SQL.
            If sValue.ToLower.Equals(" null ") Then
                sQuery.Append(" is " + sValue)
            Else
                sQuery.Append(" = " + sValue)
            End If

            ' Brother columns are read from the DataRow by their own names, so the edited table
            ' must contain columns with exactly those names.
            If Not oTablesManagerColumn.GetValueInServerBrotherPks Is Nothing Then
                For Each sColumn In oTablesManagerColumn.GetValueInServerBrotherPks
                    If bOriginalValue Then
                        oValue = dRow.Item(sColumn, DataRowVersion.Original)
                    Else
                        oValue = dRow.Item(sColumn)
                    End If

                    If oValue.GetType.ToString = "System.String" Then
                        oValue = oValue.Trim()
                    End If

                    sValue = GetCellTypedValueForQuery(sDBProviderKey, oValue)

                    If sValue.ToLower.Equals(" null ") Then
                        sQuery.Append(" AND LTRIM(" + sColumn + ") is " + sValue)
                    Else
                        sQuery.Append(" AND LTRIM(" + sColumn + ") = " + sValue)
                    End If
                Next
            End If
            oCmd = Database.Item(sDBProviderKey).NewCommand(sQuery.ToString)

            iValue = Database.Item(sDBProviderKey).GetScalarFromQuery(oCmd)

            Return iValue
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If oCmd IsNot Nothing Then
                oCmd.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds the INSERT that creates a missing lookup row. The new id goes into
    ''' GetValueInServerColumnFrom, the row's current value into the column named by ColumnName, and
    ''' each brother column's current value after it, followed by the audit fragments. Column and
    ''' value lists are written in the same order, which keeps them aligned.
    ''' </summary>
    Private Function sQueryInsert1NRelation(ByVal sDBProviderKey As String, ByVal oTablesManagerColumn As TablesManagerColumn, ByVal iValueSequence As Integer, ByVal dRow As DataRow, ByVal sAuditInsertInto As String, ByVal sAuditInsertValue As String) As String
        Try
            Dim sQuery As New StringBuilder
            Dim sValue As String

            sQuery.Append(" INSERT INTO  " & oTablesManagerColumn.GetValueInServerTableFrom & " (")
            sQuery.Append(oTablesManagerColumn.GetValueInServerColumnFrom & " , " & oTablesManagerColumn.ColumnName & " ")
            If oTablesManagerColumn.GetValueInServerBrotherPks IsNot Nothing Then
                For Each sColumn As String In oTablesManagerColumn.GetValueInServerBrotherPks
                    sQuery.Append(" , " & sColumn & " ")
                Next
            End If

            sQuery.Append(sAuditInsertInto)
            sQuery.Append(" ) ")
            sQuery.Append(" VALUES ")
            sQuery.Append(" ( " & Database.Item(sDBProviderKey).QueryLiteral.FromNumber(iValueSequence) & "," & GetCellTypedValueForQuery(sDBProviderKey, dRow.Item(oTablesManagerColumn.ColumnAlias)))

            If oTablesManagerColumn.GetValueInServerBrotherPks IsNot Nothing Then
                For Each sColumn As String In oTablesManagerColumn.GetValueInServerBrotherPks
                    sValue = GetCellTypedValueForQuery(sDBProviderKey, dRow.Item(sColumn))
                    sQuery.Append(" , " & sValue)
                Next
            End If

            sQuery.Append(sAuditInsertValue)
            sQuery.Append(" ) ")
            Return sQuery.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds ' DELETE FROM Table WHERE IdColumn = &lt;id&gt;' for a lookup row that is no longer
    ''' needed. Callers run it after the main statements and ignore a foreign-key violation.
    ''' </summary>
    Private Function sQueryDelete1NRelation(ByVal sDBProviderKey As String, ByVal oTablesManagerColumn As TablesManagerColumn, ByVal iValueSequence As Integer) As String
        Try
            Dim sQuery As New StringBuilder

            sQuery.Append(" DELETE FROM " & oTablesManagerColumn.GetValueInServerTableFrom & " ")
            sQuery.Append(" WHERE ")
            sQuery.Append(oTablesManagerColumn.GetValueInServerColumnFrom & " =  " & Database.Item(sDBProviderKey).QueryLiteral.FromNumber(iValueSequence))

            Return sQuery.ToString
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the values differ. It compares the key column and every brother column
    ''' between the Original and current versions; two DBNulls count as equal, and DBNull against a
    ''' value counts as different. Example: Original 'A' and current 'B' give bEqual False, so True
    ''' is returned and the old lookup row is queued for deletion. It is declared without a return
    ''' type, so the Boolean comes back as Object.
    ''' </summary>
    Private Function bComparePksValuesServer(ByVal oTablesManagerColumn As TablesManagerColumn, ByVal dRow As DataRow)
        Try
            Dim bEqual As Boolean
            If dRow.Item(oTablesManagerColumn.ColumnAlias, DataRowVersion.Original) Is DBNull.Value Then
                If dRow.Item(oTablesManagerColumn.ColumnAlias) Is DBNull.Value Then
                    bEqual = True
                Else
                    bEqual = False
                End If
            Else
                If dRow.Item(oTablesManagerColumn.ColumnAlias) Is DBNull.Value Then
                    bEqual = False
                Else
                    bEqual = dRow.Item(oTablesManagerColumn.ColumnAlias, DataRowVersion.Original) = dRow.Item(oTablesManagerColumn.ColumnAlias)
                End If
            End If
            If Not oTablesManagerColumn.GetValueInServerBrotherPks Is Nothing Then
                For Each sColumn As String In oTablesManagerColumn.GetValueInServerBrotherPks
                    If dRow.Item(sColumn, DataRowVersion.Original) Is DBNull.Value Then
                        If dRow.Item(sColumn) Is DBNull.Value Then
                            ' Leaves bEqual unchanged, because two DBNulls count as equal.
                            bEqual = bEqual AndAlso True
                        Else
                            bEqual = False
                        End If
                    Else
                        If dRow.Item(sColumn) Is DBNull.Value Then
                            bEqual = False
                        Else
                            bEqual = bEqual AndAlso dRow.Item(sColumn, DataRowVersion.Original) = dRow.Item(sColumn)
                        End If
                    End If
                Next
            End If
            Return Not bEqual
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#End Region

End Class
End Namespace
