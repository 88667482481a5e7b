' Stand-in for SqlConnection (SQL Server) and OleDbConnection (the Access/Jet file): opens the SQLite
' file its connection string names: AttachDbFilename for SQL Server, Data Source for the Access file,
' with |DataDirectory| read from the application domain. All the open connections of one file in the
' process share one SQLite connection, and their transactions nest on it as savepoints, so that one
' connection can write while another one's transaction is open, as on the servers. A connection goes on
' with the file that stands at its path: when another file takes its place (a copy put back where the file
' was deleted), it lets go of the one it held and opens that one.
Imports System.Collections.Generic
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Class StandInConnection
    Inherits DbConnection

    Private ReadOnly m_eDialect As SqlDialect
    Private m_sConnectionString As String = ""
    Private m_oFile As SharedFile
    Private ReadOnly m_oTransactions As New List(Of StandInTransaction)

    Friend Sub New(ByVal eDialect As SqlDialect)
        m_eDialect = eDialect
    End Sub

    Friend ReadOnly Property Dialect() As SqlDialect
        Get
            Return m_eDialect
        End Get
    End Property

    Friend ReadOnly Property File() As SharedFile
        Get
            If m_oFile Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
            If m_oTransactions.Count = 0 AndAlso m_oFile.Moved() Then
                m_oFile.Release()
                m_oFile = SharedFile.Open(FilePath)
            End If
            Return m_oFile
        End Get
    End Property

    Public Overrides Property ConnectionString() As String
        Get
            Return m_sConnectionString
        End Get
        Set(ByVal value As String)
            m_sConnectionString = If(value, "")
        End Set
    End Property

    ''' <summary>The path of the SQLite file the connection string names.</summary>
    Public ReadOnly Property FilePath() As String
        Get
            Dim oBuilder As New DbConnectionStringBuilder()
            oBuilder.ConnectionString = m_sConnectionString
            Dim sKey As String = If(m_eDialect = SqlDialect.SqlServer, "AttachDbFilename", "Data Source")
            If Not oBuilder.ContainsKey(sKey) Then
                Throw New ArgumentException("The connection string names no file (" & sKey & "): " & m_sConnectionString)
            End If
            Dim sPath As String = CStr(oBuilder(sKey))
            Dim sDataDirectory As String = TryCast(AppDomain.CurrentDomain.GetData("DataDirectory"), String)
            If sDataDirectory Is Nothing Then sDataDirectory = AppDomain.CurrentDomain.BaseDirectory
            sPath = sPath.Replace("|DataDirectory|", sDataDirectory.TrimEnd("\"c, "/"c) & IO.Path.DirectorySeparatorChar)
            Return IO.Path.GetFullPath(sPath.Replace("\"c, IO.Path.DirectorySeparatorChar))
        End Get
    End Property

    Public Overrides ReadOnly Property Database() As String
        Get
            Return IO.Path.GetFileNameWithoutExtension(FilePath)
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource() As String
        Get
            Return FilePath
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion() As String
        Get
            Return "SQLite " & SqliteConnection.SQLiteVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State() As ConnectionState
        Get
            Return If(m_oFile Is Nothing, ConnectionState.Closed, ConnectionState.Open)
        End Get
    End Property

    Public Overrides Sub Open()
        If Not m_oFile Is Nothing Then Return
        m_oFile = SharedFile.Open(FilePath)
    End Sub

    ''' <summary>Rolls back what its transactions left open and lets go of the shared file.</summary>
    Public Overrides Sub Close()
        If m_oFile Is Nothing Then Return
        For Each oTransaction As StandInTransaction In m_oTransactions.ToArray()
            oTransaction.Dispose()
        Next
        m_oFile.Release()
        m_oFile = Nothing
    End Sub

    Protected Overrides Function BeginDbTransaction(ByVal eIsolationLevel As IsolationLevel) As DbTransaction
        Dim oTransaction As New StandInTransaction(Me, eIsolationLevel)
        m_oTransactions.Add(oTransaction)
        Return oTransaction
    End Function

    Friend Sub Ended(ByVal oTransaction As StandInTransaction)
        m_oTransactions.Remove(oTransaction)
    End Sub

    Public Overrides Sub ChangeDatabase(ByVal sDatabaseName As String)
        Throw New NotSupportedException()
    End Sub

    Protected Overrides Function CreateDbCommand() As DbCommand
        Dim oCommand As New StandInCommand(m_eDialect)
        oCommand.Connection = Me
        Return oCommand
    End Function

    Protected Overrides Sub Dispose(ByVal bDisposing As Boolean)
        If bDisposing Then Close()
        MyBase.Dispose(bDisposing)
    End Sub

End Class

''' <summary>
''' One SQLite file open in the process: its connection, how many stand-in connections use it, and the
''' savepoints of their open transactions, innermost last.
''' </summary>
Friend Class SharedFile

    Private Shared ReadOnly s_oFiles As New Dictionary(Of String, SharedFile)(StringComparer.Ordinal)

    Public ReadOnly Path As String
    Public ReadOnly Connection As SqliteConnection
    Public ReadOnly Savepoints As New List(Of String)
    ''' <summary>The thread whose transactions are open.</summary>
    Public Owner As Threading.Thread
    Private m_iUsers As Integer
    Private Shared s_iSavepoint As Integer
    ''' <summary>The file's inode: another file put at its path has another one.</summary>
    Private ReadOnly m_lInode As Long

    Private Sub New(ByVal sPath As String)
        Path = sPath
        Functions.Register()
        Connection = New SqliteConnection("Data Source=" & sPath & ";Version=3;")
        Connection.Open()
        Using oPragma As New SqliteCommand("PRAGMA foreign_keys = ON", Connection)
            oPragma.ExecuteNonQuery()
        End Using
        m_lInode = Inode(sPath)
    End Sub

    Private Shared Function Inode(ByVal sPath As String) As Long
        Dim oFichero As New Mono.Unix.UnixFileInfo(sPath)
        Return If(oFichero.Exists, oFichero.Inode, -1)
    End Function

    ''' <summary>True when another file stands at the path (none standing there, the one held stays).</summary>
    Public Function Moved() As Boolean
        Dim lInode As Long = Inode(Path)
        Return lInode <> -1 AndAlso lInode <> m_lInode
    End Function

    Public Shared Function Open(ByVal sPath As String) As SharedFile
        SyncLock s_oFiles
            Dim oFile As SharedFile = Nothing
            ' the one held by the connections still open on it stays theirs until they move on
            If s_oFiles.TryGetValue(sPath, oFile) AndAlso oFile.Moved() Then s_oFiles.Remove(sPath)
            If Not s_oFiles.TryGetValue(sPath, oFile) Then
                oFile = New SharedFile(sPath)
                s_oFiles.Add(sPath, oFile)
            End If
            oFile.m_iUsers += 1
            Return oFile
        End SyncLock
    End Function

    Public Sub Release()
        SyncLock s_oFiles
            m_iUsers -= 1
            If m_iUsers = 0 Then
                If s_oFiles.ContainsKey(Path) AndAlso s_oFiles(Path) Is Me Then s_oFiles.Remove(Path)
                Connection.Close()
                Connection.Dispose()
            End If
        End SyncLock
    End Sub

    Public Function NewSavepoint() As String
        SyncLock s_oFiles
            s_iSavepoint += 1
            Return "standin_" & s_iSavepoint
        End SyncLock
    End Function

    Public Sub Execute(ByVal sSql As String)
        SyncLock Me
            Using oCommand As New SqliteCommand(sSql, Connection)
                oCommand.ExecuteNonQuery()
            End Using
        End SyncLock
    End Sub

End Class
