' Stand-in for the ADO.NET factories System.Data.SqlClient.SqlClientFactory (SQL Server) and
' System.Data.OleDb.OleDbFactory (the Access/Jet file). The configuration's DbProviderFactories name
' SqlServerFactory or JetFactory under the invariant name of the provider they stand in for.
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

''' <summary>Stand-in for SqlDataAdapter and OleDbDataAdapter: fills tables from the stand-in's readers.</summary>
Public Class StandInDataAdapter
    Inherits DbDataAdapter
End Class
