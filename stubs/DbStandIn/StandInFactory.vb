' Stand-in for the ADO.NET factories System.Data.SqlClient.SqlClientFactory (SQL Server) and
' System.Data.OleDb.OleDbFactory (the Access/Jet file). The configuration's DbProviderFactories name
' SqlServerFactory or JetFactory under the invariant name of the provider they stand in for.
Imports System.Collections.Generic
Imports System.Data.Common

Public MustInherit Class StandInFactory
    Inherits DbProviderFactory

    Private ReadOnly m_eDialect As SqlDialect

    Protected Sub New(ByVal eDialect As SqlDialect)
        m_eDialect = eDialect
    End Sub

    Public Overrides Function CreateConnection() As DbConnection
        Return New StandInConnection(m_eDialect)
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New StandInCommand(m_eDialect)
    End Function

    Public Overrides Function CreateParameter() As DbParameter
        Return New Mono.Data.Sqlite.SqliteParameter()
    End Function

    Public Overrides Function CreateDataAdapter() As DbDataAdapter
        Return New StandInDataAdapter()
    End Function

    Public Overrides Function CreateConnectionStringBuilder() As DbConnectionStringBuilder
        Return New DbConnectionStringBuilder()
    End Function

End Class

''' <summary>In place of System.Data.SqlClient.</summary>
Public NotInheritable Class SqlServerFactory
    Inherits StandInFactory

    Public Shared ReadOnly Instance As New SqlServerFactory()

    Private Sub New()
        MyBase.New(SqlDialect.SqlServer)
    End Sub

End Class

''' <summary>In place of System.Data.OleDb with the Jet provider.</summary>
Public NotInheritable Class JetFactory
    Inherits StandInFactory

    Public Shared ReadOnly Instance As New JetFactory()

    Private Sub New()
        MyBase.New(SqlDialect.Jet)
    End Sub

End Class

''' <summary>
''' Stand-in for SqlDataAdapter and OleDbDataAdapter: fills tables from the stand-in's readers. SQLite types a
''' column that is an expression by its first row's value, so with no rows a literal text column ('' AS name)
''' comes untyped: it is text, as the servers type it.
''' </summary>
Public Class StandInDataAdapter
    Inherits DbDataAdapter

    Protected Overrides Function Fill(ByVal dataSet As DataSet, ByVal startRecord As Integer, ByVal maxRecords As Integer, ByVal srcTable As String,
                                      ByVal command As IDbCommand, ByVal behavior As CommandBehavior) As Integer
        Dim iFilas As Integer = MyBase.Fill(dataSet, startRecord, maxRecords, srcTable, command, behavior)
        Dim dTable As DataTable = dataSet.Tables(srcTable)
        If dTable Is Nothing OrElse dTable.Rows.Count > 0 Then Return iFilas
        Dim oTokens As List(Of SqlToken) = SqlTokens.Split(command.CommandText, False).FindAll(Function(t) t.Kind <> TokenKind.Space)
        For i As Integer = 0 To oTokens.Count - 3
            Dim sNombre As String = oTokens(i + 2).Value.Trim("["c, "]"c, """"c)
            If oTokens(i).Kind = TokenKind.Text AndAlso oTokens(i + 1).IsWord("AS") AndAlso dTable.Columns.Contains(sNombre) Then
                If dTable.Columns(sNombre).DataType Is GetType(Object) Then dTable.Columns(sNombre).DataType = GetType(String)
            End If
        Next
        Return iFilas
    End Function

End Class
