' Stand-in for SqlException and OleDbException: the error SQLite raised, with the number the server
' would give it (SQL Server 547 and 2627, Jet 3201 and 3022 for a broken foreign or unique key).
Imports System.Data.Common
Imports Mono.Data.Sqlite

<Serializable>
Public Class StandInException
    Inherits DbException

    Private ReadOnly m_iNumber As Integer

    Friend Sub New(ByVal eDialect As SqlDialect, ByVal ex As SqliteException, ByVal sSql As String)
        MyBase.New(ex.Message & " [" & sSql & "]", ex)
        Dim sMessage As String = ex.Message.ToUpperInvariant()
        If sMessage.Contains("FOREIGN KEY") Then
            m_iNumber = If(eDialect = SqlDialect.SqlServer, 547, 3201)
        ElseIf sMessage.Contains("UNIQUE") OrElse sMessage.Contains("PRIMARY KEY") Then
            m_iNumber = If(eDialect = SqlDialect.SqlServer, 2627, 3022)
        Else
            m_iNumber = CInt(ex.ErrorCode)
        End If
    End Sub

    Public ReadOnly Property Number() As Integer
        Get
            Return m_iNumber
        End Get
    End Property

End Class
