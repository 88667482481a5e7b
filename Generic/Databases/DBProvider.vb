Imports System.Data.Common

Namespace Generic.Databases

    ''' <summary>
    ''' One logical database: makes its commands, connections and transactions through the ADO.NET
    ''' provider its configuration names, and runs the queries. A command without a connection runs on
    ''' the connection of its transaction, or else on a connection of its own opened for that call.
    ''' </summary>
    Public Class DBProvider

        ''' <summary>The database errors callers tell apart (037's Documento names a broken unique key by its value, 0).</summary>
        Public Enum ErrorTypes
            UniqueKeyViolated
            ForeignKeyViolation
        End Enum

        Private ReadOnly m_sName As String
        Private ReadOnly m_sConnectionString As String
        Private ReadOnly m_oFactory As DbProviderFactory
        Private ReadOnly m_eDBProvider As Database.SupportedDBProviders
        Private ReadOnly m_oQueryLiteral As QueryLiteral
        Private ReadOnly m_oSequences As Sequences

        Friend Sub New(ByVal sName As String, ByVal sConnectionString As String, ByVal sProviderName As String)
            m_sName = sName
            m_sConnectionString = sConnectionString
            m_oFactory = DbProviderFactories.GetFactory(sProviderName)
            m_eDBProvider = DialectOf(sProviderName)
            m_oQueryLiteral = New QueryLiteral(m_eDBProvider)
            m_oSequences = New Sequences(Me)
        End Sub

        ''' <summary>
        ''' The dialect a provider's invariant name names: one holding OleDb (System.Data.OleDb) is the
        ''' Access file's, one holding Oracle Oracle's, any other (System.Data.SqlClient) SQL Server's.
        ''' </summary>
        Private Shared Function DialectOf(ByVal sProviderName As String) As Database.SupportedDBProviders
            If sProviderName.IndexOf("OleDb", StringComparison.OrdinalIgnoreCase) >= 0 Then Return Database.SupportedDBProviders.OleDB
            If sProviderName.IndexOf("Oracle", StringComparison.OrdinalIgnoreCase) >= 0 Then Return Database.SupportedDBProviders.Oracle
            Return Database.SupportedDBProviders.SqlServer
        End Function

        Public ReadOnly Property Name() As String
            Get
                Return m_sName
            End Get
        End Property

        Public ReadOnly Property CurrentDBProvider() As Database.SupportedDBProviders
            Get
                Return m_eDBProvider
            End Get
        End Property

        Public ReadOnly Property QueryLiteral() As QueryLiteral
            Get
                Return m_oQueryLiteral
            End Get
        End Property

        Public ReadOnly Property Sequences() As Sequences
            Get
                Return m_oSequences
            End Get
        End Property

#Region "Commands and connections"

        Public Function NewCommand() As IDbCommand
            Return m_oFactory.CreateCommand()
        End Function

        Public Function NewCommand(ByVal sQuery As String) As IDbCommand
            Dim dbCmd As IDbCommand = m_oFactory.CreateCommand()
            dbCmd.CommandText = sQuery
            Return dbCmd
        End Function

        Public Function OpenConnection() As IDbConnection
            Dim dbConn As IDbConnection = m_oFactory.CreateConnection()
            dbConn.ConnectionString = m_sConnectionString
            dbConn.Open()
            Return dbConn
        End Function

        Public Function OpenTransaction() As IDbTransaction
            Return OpenConnection().BeginTransaction()
        End Function

        Public Function OpenTransaction(ByVal eIsolationLevel As IsolationLevel) As IDbTransaction
            Return OpenConnection().BeginTransaction(eIsolationLevel)
        End Function

        ''' <summary>Ends a transaction that may be Nothing; one neither committed nor rolled back is rolled back.</summary>
        Public Sub CloseTransaction(ByVal dbTrans As IDbTransaction)
            If Not dbTrans Is Nothing Then dbTrans.Dispose()
        End Sub

        Public Sub CloseConnection(ByVal dbConn As IDbConnection)
            If Not dbConn Is Nothing Then
                dbConn.Close()
                dbConn.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Gives the command a connection: its transaction's, one it already has, or a new one (True
        ''' then, and the caller closes it).
        ''' </summary>
        Private Function Connect(ByVal dbCmd As IDbCommand) As Boolean
            If Not dbCmd.Transaction Is Nothing Then
                dbCmd.Connection = dbCmd.Transaction.Connection
                Return False
            End If
            If Not dbCmd.Connection Is Nothing AndAlso dbCmd.Connection.State = ConnectionState.Open Then Return False
            dbCmd.Connection = OpenConnection()
            Return True
        End Function

        Private Sub Disconnect(ByVal dbCmd As IDbCommand, ByVal bOwnConnection As Boolean)
            If bOwnConnection Then
                CloseConnection(dbCmd.Connection)
                dbCmd.Connection = Nothing
            End If
        End Sub

#End Region

#Region "Queries"

        ''' <summary>Runs the command and returns the rows it affected.</summary>
        Public Function ExecuteQuery(ByVal dbCmd As IDbCommand) As Integer
            Dim bOwn As Boolean = Connect(dbCmd)
            Try
                Return dbCmd.ExecuteNonQuery()
            Finally
                Disconnect(dbCmd, bOwn)
            End Try
        End Function

        ''' <summary>Runs an insert and returns the identity it generated.</summary>
        Public Function ExecuteQueryReturnIdentity(ByVal dbCmd As IDbCommand) As Integer
            Dim bOwn As Boolean = Connect(dbCmd)
            Try
                dbCmd.ExecuteNonQuery()
                Using dbIdentity As IDbCommand = NewCommand("SELECT @@IDENTITY")
                    dbIdentity.Connection = dbCmd.Connection
                    dbIdentity.Transaction = dbCmd.Transaction
                    Return CInt(dbIdentity.ExecuteScalar())
                End Using
            Finally
                Disconnect(dbCmd, bOwn)
            End Try
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row.</summary>
        Public Function GetScalarFromQuery(ByVal dbCmd As IDbCommand) As Object
            Dim bOwn As Boolean = Connect(dbCmd)
            Try
                Return dbCmd.ExecuteScalar()
            Finally
                Disconnect(dbCmd, bOwn)
            End Try
        End Function

        ''' <summary>
        ''' Fills the data set's table of this name with the rows of the select. A table filled again takes the rows by the
        ''' select's key (those of its columns that the table holds): a row of the same key completes the one there.
        ''' </summary>
        Public Sub GetDataSetFromQuery(ByVal dbCmd As IDbCommand, ByVal dsData As DataSet, ByVal sTableName As String)
            Dim bOwn As Boolean = Connect(dbCmd)
            Try
                Dim dbAdapter As DbDataAdapter = m_oFactory.CreateDataAdapter()
                dbAdapter.SelectCommand = CType(dbCmd, DbCommand)
                Dim dtTable As DataTable = dsData.Tables(sTableName)
                If dtTable IsNot Nothing AndAlso dtTable.Rows.Count > 0 AndAlso dtTable.PrimaryKey.Length = 0 Then
                    Dim aoKey() As DataColumn = Array.FindAll(dbAdapter.FillSchema(New DataTable(), SchemaType.Source).PrimaryKey, Function(c) dtTable.Columns.Contains(c.ColumnName))
                    If aoKey.Length > 0 Then
                        Dim dtRows As New DataTable()
                        dbAdapter.Fill(dtRows)
                        dtTable.PrimaryKey = Array.ConvertAll(aoKey, Function(c) dtTable.Columns(c.ColumnName))
                        dtTable.Merge(dtRows, False, MissingSchemaAction.Add)
                        Return
                    End If
                End If
                dbAdapter.Fill(dsData, sTableName)
            Finally
                Disconnect(dbCmd, bOwn)
            End Try
        End Sub

        ''' <summary>Fills the table with one page of the select's rows: page iPageNum (from 1) of iPageSize rows.</summary>
        Public Sub GetDataSetFromQuery(ByVal dbCmd As IDbCommand, ByVal iPageNum As Integer, ByVal iPageSize As Integer, ByVal dsData As DataSet, ByVal sTableName As String)
            Dim bOwn As Boolean = Connect(dbCmd)
            Try
                Dim dbAdapter As DbDataAdapter = m_oFactory.CreateDataAdapter()
                dbAdapter.SelectCommand = CType(dbCmd, DbCommand)
                dbAdapter.Fill(dsData, Math.Max(0, iPageNum - 1) * iPageSize, iPageSize, sTableName)
            Finally
                Disconnect(dbCmd, bOwn)
            End Try
        End Sub

        ''' <summary>
        ''' As above for a long select: the command waits up to iTimeout milliseconds (0: no limit), and with
        ''' bAddWithKey the table also takes the select's primary key and column lengths.
        ''' </summary>
        Public Sub GetDataSetFromQuery(ByVal dbCmd As IDbCommand, ByVal dsData As DataSet, ByVal sTableName As String, ByVal bAddWithKey As Boolean, ByVal iTimeout As Integer)
            dbCmd.CommandTimeout = iTimeout \ 1000
            Dim bOwn As Boolean = Connect(dbCmd)
            Try
                Dim dbAdapter As DbDataAdapter = m_oFactory.CreateDataAdapter()
                dbAdapter.SelectCommand = CType(dbCmd, DbCommand)
                If bAddWithKey Then dbAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey
                dbAdapter.Fill(dsData, sTableName)
            Finally
                Disconnect(dbCmd, bOwn)
            End Try
        End Sub

        ''' <summary>Runs the commands in order in one transaction: all of them or none.</summary>
        Public Sub ExecuteTransaction(ByVal dbCmds() As IDbCommand)
            Dim dbTrans As IDbTransaction = OpenTransaction()
            Dim dbConn As IDbConnection = dbTrans.Connection
            Try
                For Each dbCmd As IDbCommand In dbCmds
                    dbCmd.Transaction = dbTrans
                    ExecuteQuery(dbCmd)
                Next
                dbTrans.Commit()
            Finally
                CloseTransaction(dbTrans)
                CloseConnection(dbConn)
            End Try
        End Sub

#End Region

#Region "Errors"

        ''' <summary>
        ''' True when the exception is the database's error of this kind: SQL Server's error number, or
        ''' for the Access file the Jet error code.
        ''' </summary>
        Public Function CheckErrorNumber(ByVal ex As Exception, ByVal eErrorType As ErrorTypes) As Boolean
            Dim aiNumbers() As Integer
            If m_eDBProvider = Database.SupportedDBProviders.OleDB Then
                aiNumbers = If(eErrorType = ErrorTypes.ForeignKeyViolation, New Integer() {3200, 3201}, New Integer() {3022})
            Else
                aiNumbers = If(eErrorType = ErrorTypes.ForeignKeyViolation, New Integer() {547}, New Integer() {2601, 2627})
            End If
            Return Array.IndexOf(aiNumbers, ErrorNumber(ex)) >= 0
        End Function

        ''' <summary>Rethrows the exception unless the database raised it.</summary>
        Public Sub CheckExceptionType(ByVal ex As Exception)
            If Not TypeOf ex Is DbException Then Throw ex
        End Sub

        ''' <summary>SqlException.Number, OleDbException.Errors(0).NativeError, or else the provider's ErrorCode.</summary>
        Private Shared Function ErrorNumber(ByVal ex As Exception) As Integer
            Dim oNumber As Reflection.PropertyInfo = ex.GetType().GetProperty("Number")
            If Not oNumber Is Nothing Then Return CInt(oNumber.GetValue(ex, Nothing))
            Dim oErrors As Reflection.PropertyInfo = ex.GetType().GetProperty("Errors")
            If Not oErrors Is Nothing Then
                Dim oList As IList = TryCast(oErrors.GetValue(ex, Nothing), IList)
                If Not oList Is Nothing AndAlso oList.Count > 0 Then
                    Dim oNative As Reflection.PropertyInfo = oList(0).GetType().GetProperty("NativeError")
                    If Not oNative Is Nothing Then Return CInt(oNative.GetValue(oList(0), Nothing))
                End If
            End If
            If TypeOf ex Is DbException Then Return CType(ex, DbException).ErrorCode
            Return 0
        End Function

#End Region

    End Class

End Namespace
