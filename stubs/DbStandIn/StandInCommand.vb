' Stand-in for SqlCommand (SQL Server) and OleDbCommand (the Access/Jet file): runs its text, rewritten
' from the dialect into SQLite's (Dialect.vb), on the shared SQLite connection of its connection's file.
' Parameters go by name for SQL Server (@name) and by position for OleDb (?).
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Class StandInCommand
    Inherits DbCommand

    Private ReadOnly m_eDialect As SqlDialect
    ' holds the parameters; it is never run
    Private ReadOnly m_oParameters As New SqliteCommand()
    Private m_sCommandText As String = ""
    Private m_oConnection As StandInConnection
    ''' <summary>
    ''' The transaction given here is stored but never checked, so this stub runs the command on any
    ''' connection. SqlCommand throws when its connection has a pending local transaction that the
    ''' command was not given.
    ''' </summary>
    Private m_oTransaction As StandInTransaction
    Private m_iTimeout As Integer = 30
    Private m_eCommandType As CommandType = CommandType.Text

    Friend Sub New(ByVal eDialect As SqlDialect)
        m_eDialect = eDialect
    End Sub

    Public Overrides Property CommandText() As String
        Get
            Return m_sCommandText
        End Get
        Set(ByVal value As String)
            m_sCommandText = If(value, "")
        End Set
    End Property

    Public Overrides Property CommandTimeout() As Integer
        Get
            Return m_iTimeout
        End Get
        Set(ByVal value As Integer)
            ' Any value is kept, negatives included, while SqlCommand throws ArgumentException for
            ' a negative timeout.
            m_iTimeout = value
        End Set
    End Property

    Public Overrides Property CommandType() As CommandType
        Get
            Return m_eCommandType
        End Get
        Set(ByVal value As CommandType)
            ' Only Text is accepted in this stub, while SqlCommand and OleDbCommand also take
            ' StoredProcedure.
            If value <> CommandType.Text Then Throw New NotSupportedException("The stand-in runs command text only.")
            m_eCommandType = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible() As Boolean

    Public Overrides Property UpdatedRowSource() As UpdateRowSource

    Protected Overrides Property DbConnection() As DbConnection
        Get
            Return m_oConnection
        End Get
        Set(ByVal value As DbConnection)
            m_oConnection = CType(value, StandInConnection)
        End Set
    End Property

    Protected Overrides Property DbTransaction() As DbTransaction
        Get
            Return m_oTransaction
        End Get
        Set(ByVal value As DbTransaction)
            m_oTransaction = CType(value, StandInTransaction)
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection() As DbParameterCollection
        Get
            Return m_oParameters.Parameters
        End Get
    End Property

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return New SqliteParameter()
    End Function

    ''' <summary>
    ''' This does nothing in this stub, where SqlCommand prepares the statement on the server.
    ''' </summary>
    Public Overrides Sub Prepare()
    End Sub

    ''' <summary>
    ''' This does nothing in this stub, where SqlCommand attempts to cancel the command that is
    ''' running.
    ''' </summary>
    Public Overrides Sub Cancel()
    End Sub

    ''' <summary>The SQLite command that does this command's work.</summary>
    Private Function SqliteCommand() As SqliteCommand
        If m_oConnection Is Nothing OrElse m_oConnection.State <> ConnectionState.Open Then
            Throw New InvalidOperationException("ExecuteReader requires an open and available Connection.")
        End If
        Dim sSql As String = m_sCommandText
        Dim oConnection As SqliteConnection = m_oConnection.File.Connection
        If m_eDialect = SqlDialect.Jet Then sSql = JetStarColumns.Expand(sSql, oConnection)
        Dim oCommand As New SqliteCommand(Dialect.ToSqlite(sSql, m_eDialect), oConnection)
        oCommand.CommandTimeout = m_iTimeout
        For i As Integer = 0 To m_oParameters.Parameters.Count - 1
            Dim oParameter As SqliteParameter = m_oParameters.Parameters(i)
            Dim sName As String = If(m_eDialect = SqlDialect.Jet, Dialect.PositionalParameter(i), oParameter.ParameterName)
            If Not sName.StartsWith("@") AndAlso Not sName.StartsWith(":") AndAlso Not sName.StartsWith("$") Then sName = "@" & sName
            Dim oValue As Object = oParameter.Value
            If TypeOf oValue Is Date Then oValue = Functions.DateText(CDate(oValue))
            If oValue Is Nothing Then oValue = DBNull.Value
            oCommand.Parameters.Add(New SqliteParameter(sName, oValue))
        Next
        Return oCommand
    End Function

    Public Overrides Function ExecuteNonQuery() As Integer
        SyncLock m_oConnection.File
            Using oCommand As SqliteCommand = SqliteCommand()
                Try
                    Return oCommand.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New StandInException(m_eDialect, ex, oCommand.CommandText)
                End Try
            End Using
        End SyncLock
    End Function

    Public Overrides Function ExecuteScalar() As Object
        SyncLock m_oConnection.File
            Using oCommand As SqliteCommand = SqliteCommand()
                Try
                    Return oCommand.ExecuteScalar()
                Catch ex As SqliteException
                    Throw New StandInException(m_eDialect, ex, oCommand.CommandText)
                End Try
            End Using
        End SyncLock
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal eBehavior As CommandBehavior) As DbDataReader
        SyncLock m_oConnection.File
            Dim oCommand As SqliteCommand = SqliteCommand()
            Try
                ' the SQLite connection is shared: the reader must not close it
                Return oCommand.ExecuteReader(eBehavior And Not CommandBehavior.CloseConnection)
            Catch ex As SqliteException
                Throw New StandInException(m_eDialect, ex, oCommand.CommandText)
            End Try
        End SyncLock
    End Function

End Class
