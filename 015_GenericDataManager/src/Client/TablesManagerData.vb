' Keeps the client-side description of one editable data set (the DataTable being edited, the
' tables it comes from ordered by an integer key, its columns, and extra tables and columns used
' only for filtering) and sends its pending edits to Server.TablesManagerServer. Callers fill the
' lists through the Add methods, set dTable and optionally AuditDBValues, then call SaveTable.
' Every Add call re-runs SetColumnsTableName, so columns without a table name get the alias of the
' lowest-ordered table. Each member rethrows Log.LogSavedException as is and logs any other
' exception remotely before replacing it with a new LogSavedException, so an error is logged once
' however deep it arose.
Imports System.Data
Imports System.Collections
Imports System.ComponentModel

Namespace Client
    Public Class TablesManagerData
        Private m_dTable As DataTable
        ''' <summary>
        ''' Keyed by the order number given to AddTable, so index 0 of this sorted list is always
        ''' the table with the lowest order, whatever order the tables were added in.
        ''' </summary>
        Private m_Tables As SortedList
        Private m_Columns As ArrayList
        ''' <summary>
        ''' Filter-only tables and columns are kept apart from m_Tables and m_Columns and are not
        ''' passed to SaveTable.
        ''' </summary>
        Private m_TablesOnlyForFilter As ArrayList
        Private m_ColumnsOnlyForFilter As ArrayList
        Private m_oTablesManagerServer As Server.TablesManagerServer

        ''' <summary>
        ''' Passed as it is to the server SaveTable call; Reset leaves it untouched.
        ''' </summary>
        <Category("TablesManager Configuration"), _
            Description("Sets values for audit fields")> _
        Public Property AuditDBValues() As Object()
            Get
                Return m_oAuditDBValues
            End Get
            Set(ByVal Value As Object())
                m_oAuditDBValues = Value
            End Set
        End Property
        Private m_oAuditDBValues As Object()

        ''' <summary>
        ''' Must be set before NumberRowsChanged or SaveTable is used; Reset does not clear it.
        ''' </summary>
        Public Property dTable() As DataTable
            Get
                Return m_dTable
            End Get
            Set(ByVal Value As DataTable)
                m_dTable = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the live list, so a caller holding it sees later AddColumn calls, and sees it
        ''' emptied by Reset.
        ''' </summary>
        Public ReadOnly Property Columns() As ArrayList
            Get
                Return m_Columns
            End Get
        End Property

        Public ReadOnly Property ColumnsOnlyForFilter() As ArrayList
            Get
                Return m_ColumnsOnlyForFilter
            End Get
        End Property

        Public ReadOnly Property TablesOnlyForFilter() As ArrayList
            Get
                Return m_TablesOnlyForFilter
            End Get
        End Property

        Public ReadOnly Property Tables() As SortedList
            Get
                Return m_Tables
            End Get
        End Property

        ''' <summary>
        ''' GetChanges returns Nothing when no row is added, modified or deleted, which is reported
        ''' as 0; otherwise the count covers all three kinds of change.
        ''' </summary>
        Public ReadOnly Property NumberRowsChanged() As Integer
            Get
                Try
                    Dim oDataTableChanges As DataTable = dTable.GetChanges()
                    If Not oDataTableChanges Is Nothing Then
                        Return oDataTableChanges.Rows.Count
                    Else
                        Return 0
                    End If
                Catch ex As Log.LogSavedException
                    Throw ex
                Catch ex As Exception
                    Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                    Throw New Log.LogSavedException()
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Running Reset here means the four collections are never Nothing after construction.
        ''' </summary>
        Public Sub New()
            Try
                Reset()
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' Old collections are emptied before being replaced, so any reference a caller took
        ''' through the read-only properties becomes an empty list no longer tied to this object.
        ''' </summary>
        Public Sub Reset()
            Try
                If Not m_Tables Is Nothing Then
                    m_Tables.Clear()
                End If
                m_Tables = New SortedList()

                If Not m_TablesOnlyForFilter Is Nothing Then
                    m_TablesOnlyForFilter.Clear()
                End If
                m_TablesOnlyForFilter = New ArrayList()

                If Not m_Columns Is Nothing Then
                    m_Columns.Clear()
                End If
                m_Columns = New ArrayList()

                If Not m_ColumnsOnlyForFilter Is Nothing Then
                    m_ColumnsOnlyForFilter.Clear()
                End If
                m_ColumnsOnlyForFilter = New ArrayList()
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' Filter-only columns are not given a table name by SetColumnsTableName, which only walks
        ''' m_Columns.
        ''' </summary>
        Public Sub AddColumnOnlyForFilter(ByVal oTablesManagerColumn As TablesManagerColumn)
            Try
                m_ColumnsOnlyForFilter.Add(oTablesManagerColumn)
                SetColumnsTableName()
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, oTablesManagerColumn.ColumnName)
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' If the column has no TableName and no table has been added yet, SetColumnsTableName
        ''' fails on GetByIndex(0); the column stays in the list and the error surfaces as
        ''' LogSavedException. Tables should therefore be added first.
        ''' </summary>
        Public Sub AddColumn(ByVal oTablesManagerColumn As TablesManagerColumn)
            Try
                m_Columns.Add(oTablesManagerColumn)
                SetColumnsTableName()
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, oTablesManagerColumn.ColumnName)
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' Filter-only tables have no order and are kept in insertion order.
        ''' </summary>
        Public Sub AddTableOnlyForFilter(ByVal sTableName As String, ByVal sTableAlias As String)
            Try
                Dim oTablesManagerTable As TablesManagerTable = New TablesManagerTable()
                oTablesManagerTable.TableAlias = sTableAlias
                oTablesManagerTable.TableName = sTableName
                m_TablesOnlyForFilter.Add(oTablesManagerTable)
                SetColumnsTableName()
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sTableName, sTableAlias)
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' Tables are sorted by iTablesManagerOrder, which must be unique: SortedList.Add throws on
        ''' a repeated key, and that surfaces as a logged LogSavedException.
        ''' </summary>
        Public Sub AddTable(ByVal sTableName As String, ByVal sTableAlias As String, _
                            ByVal iTablesManagerOrder As Integer)
            Try
                Dim oTablesManagerTable As TablesManagerTable = New TablesManagerTable()
                oTablesManagerTable.TablesManagerOrder = iTablesManagerOrder
                oTablesManagerTable.TableAlias = sTableAlias
                oTablesManagerTable.TableName = sTableName
                m_Tables.Add(iTablesManagerOrder, oTablesManagerTable)
                SetColumnsTableName()
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sTableName, sTableAlias, CStr(iTablesManagerOrder))
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' Uses the table name as its own alias.
        ''' </summary>
        Public Sub AddTable(ByVal sTableName As String, _
                            ByVal iTablesManagerOrder As Integer)
            Try
                AddTable(sTableName, sTableName, iTablesManagerOrder)
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex, sTableName, CStr(iTablesManagerOrder))
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' Fills only empty table names and never overwrites one. Example: adding table "B" with
        ''' order 2, then a column, gives that column "B"; adding table "A" with order 1 afterwards
        ''' leaves it on "B".
        ''' </summary>
        Private Sub SetColumnsTableName()
            Try
                If Not m_Columns Is Nothing Then
                    Dim oColumn As TablesManagerColumn

                    For Each oColumn In m_Columns
                        If Not oColumn Is Nothing Then
                            If oColumn.TableName Is Nothing OrElse oColumn.TableName = "" Then
                                ' GetByIndex(0) is the lowest-ordered table; with no tables it
                                ' throws ArgumentOutOfRangeException.
                                oColumn.TableName = CType(m_Tables.GetByIndex(0), TablesManagerTable).TableAlias
                            End If
                        End If
                    Next
                End If
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        End Sub

        ''' <summary>
        ''' Returns Nothing when dTable has no pending changes, an empty list when the server
        ''' reports no errors, and otherwise the 1-based positions of rows the server rejected for
        ''' key errors.
        ''' </summary>
        Public Function SaveTable(ByVal sDBProviderKey As String) As ArrayList
            Try
                Dim alBadRows As ArrayList = Nothing
                Dim oDataTable As DataTable = m_dTable
                If Not oDataTable.GetChanges() Is Nothing Then
                    alBadRows = New ArrayList()
                    Dim TMS As Server.TablesManagerServer = New Server.TablesManagerServer()
                    ' Added, modified and deleted rows are sent as three separate change sets,
                    ' each of which may be Nothing when that kind of change is absent.
                    Dim TMRData As Server.TablesManagerReturnData = TMS.SaveTable( _
                        sDBProviderKey, m_Tables, m_Columns, _
                        oDataTable.GetChanges(DataRowState.Added), _
                        oDataTable.GetChanges(DataRowState.Modified), _
                        oDataTable.GetChanges(DataRowState.Deleted), _
                        AuditDBValues)
                    ' A Nothing result is taken as full success, so every change is committed
                    ' locally at once.
                    If TMRData Is Nothing Then
                        oDataTable.AcceptChanges()
                    Else
                        Dim oFKErrorTable As System.Data.DataTable = Nothing
                        Dim oPKErrorTable As System.Data.DataTable = Nothing

                        ' Only the first table of each error DataSet is consulted.
                        If TMRData.dSetErrorFKs.Tables.Count > 0 Then
                            oFKErrorTable = TMRData.dSetErrorFKs.Tables(0)
                        End If
                        If TMRData.dSetErrorPKs.Tables.Count > 0 Then
                            oPKErrorTable = TMRData.dSetErrorPKs.Tables(0)
                        End If

                        ' One key buffer sized to the primary key is reused and overwritten for
                        ' each changed row.
                        Dim arKey(oDataTable.PrimaryKey.Length - 1) As Object
                        Dim iNumRows As Integer = oDataTable.Rows.Count
                        Dim i As Integer = 0
                        ' A While loop is used instead of For because accepting a deleted row
                        ' removes it and shrinks the row count mid-loop.
                        While i < iNumRows
                            If oDataTable.Rows(i).RowState <> DataRowState.Unchanged Then
                                Dim j As Integer
                                For j = 0 To oDataTable.PrimaryKey.Length - 1
                                    ' A deleted row only exposes its values through the Original
                                    ' version; reading the current version would throw
                                    ' DeletedRowInaccessibleException.
                                    If oDataTable.Rows(i).RowState = DataRowState.Deleted Then
                                        arKey(j) = oDataTable.Rows(i).Item( _
                                            oDataTable.PrimaryKey(j).ColumnName, _
                                            DataRowVersion.Original)
                                    Else
                                        arKey(j) = oDataTable.Rows(i).Item( _
                                            oDataTable.PrimaryKey(j).ColumnName)
                                    End If
                                Next j
                                ' Rows.Contains looks rows up by primary key, so the error tables
                                ' need a primary key whose columns match dTable's key columns in
                                ' the same order.
                                If (Not oPKErrorTable Is Nothing AndAlso _
                                    oPKErrorTable.Rows.Contains(arKey)) OrElse _
                                    (Not oFKErrorTable Is Nothing AndAlso _
                                    oFKErrorTable.Rows.Contains(arKey)) Then
                                    ' Positions are counted after earlier deletions have been
                                    ' committed and removed. Example: if row 1 is a deleted row
                                    ' that succeeds and row 2 fails, the failure is reported as 1.
                                    alBadRows.Add((i + 1))
                                    If oDataTable.Rows(i).RowState = DataRowState.Deleted Then
                                        ' A failed delete is undone so the row is visible again,
                                        ' while failed inserts and edits keep their pending state.
                                        oDataTable.Rows(i).RejectChanges()
                                    End If
                                Else
                                    'Cuando se elimina una fila la lanzamos dos veces porque la primera vez se borra de la tabla mantenimientos, y la siguiente de la 
                                    'tabla de la sessio
                                    Dim bEliminado As Boolean
                                    If oDataTable.Rows(i).RowState = DataRowState.Deleted Then
                                        bEliminado = True
                                    Else
                                        bEliminado = False
                                    End If
                                    ' Added and modified rows become Unchanged; a deleted row is
                                    ' removed from the Rows collection, so the next row moves into
                                    ' position i.
                                    oDataTable.Rows(i).AcceptChanges()
                                    If bEliminado Then
                                        ' Steps back so that the i += 1 below lands on the row
                                        ' that just moved up. Example: with three rows and row 1
                                        ' deleted, i goes to 0 and then back to 1, which now holds
                                        ' the old row 2, and iNumRows drops to 2.
                                        i -= 1
                                        iNumRows -= 1
                                    End If
                                End If
                            End If
                            i += 1
                        End While
                    End If
                End If
                Return alBadRows
            Catch ex As Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New Log.LogSavedException()
            End Try
        End Function

    End Class
End Namespace
