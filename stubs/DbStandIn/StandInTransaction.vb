' Stand-in for SqlTransaction and OleDbTransaction: a savepoint on the SQLite connection that the
' connections of one file share (see StandInConnection). Commit releases it, Rollback undoes what was
' done since it began; one neither committed nor rolled back is rolled back when it is disposed.
' While one thread's transactions are open, another thread's transaction waits for them to end.
Imports System.Data.Common

Public Class StandInTransaction
    Inherits DbTransaction

    Private ReadOnly m_oConnection As StandInConnection
    Private ReadOnly m_eIsolationLevel As IsolationLevel
    Private ReadOnly m_sSavepoint As String
    Private m_bEnded As Boolean

    Friend Sub New(ByVal oConnection As StandInConnection, ByVal eIsolationLevel As IsolationLevel)
        m_oConnection = oConnection
        m_eIsolationLevel = eIsolationLevel
        Dim oFile As SharedFile = oConnection.File
        m_sSavepoint = oFile.NewSavepoint()
        SyncLock oFile
            ' another thread's transaction holds the file, as a server's locks would: wait for its end
            While oFile.Savepoints.Count > 0 AndAlso Not oFile.Owner Is Threading.Thread.CurrentThread
                If Not Threading.Monitor.Wait(oFile, TimeSpan.FromSeconds(oConnection.ConnectionTimeout)) Then
                    Throw New TimeoutException("Lock request time out period exceeded.")
                End If
            End While
            oFile.Owner = Threading.Thread.CurrentThread
            oFile.Execute("SAVEPOINT " & m_sSavepoint)
            oFile.Savepoints.Add(m_sSavepoint)
        End SyncLock
    End Sub

    Protected Overrides ReadOnly Property DbConnection() As DbConnection
        Get
            Return If(m_bEnded, Nothing, m_oConnection)
        End Get
    End Property

    Public Overrides ReadOnly Property IsolationLevel() As IsolationLevel
        Get
            Return m_eIsolationLevel
        End Get
    End Property

    Public Overrides Sub Commit()
        [End]("RELEASE " & m_sSavepoint)
    End Sub

    Public Overrides Sub Rollback()
        [End]("ROLLBACK TO " & m_sSavepoint & "; RELEASE " & m_sSavepoint)
    End Sub

    ''' <summary>Runs the statement if the savepoint still stands, and forgets it and those inside it.</summary>
    Private Sub [End](ByVal sSql As String)
        If m_bEnded Then Throw New InvalidOperationException("The transaction has already been committed or rolled back.")
        Dim oFile As SharedFile = m_oConnection.File
        SyncLock oFile
            Dim iIndex As Integer = oFile.Savepoints.IndexOf(m_sSavepoint)
            If iIndex >= 0 Then
                oFile.Execute(sSql)
                oFile.Savepoints.RemoveRange(iIndex, oFile.Savepoints.Count - iIndex)
                If oFile.Savepoints.Count = 0 Then
                    oFile.Owner = Nothing
                    Threading.Monitor.PulseAll(oFile)
                End If
            End If
        End SyncLock
        m_bEnded = True
        m_oConnection.Ended(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal bDisposing As Boolean)
        If bDisposing AndAlso Not m_bEnded AndAlso m_oConnection.State = ConnectionState.Open Then Rollback()
        MyBase.Dispose(bDisposing)
    End Sub

End Class
