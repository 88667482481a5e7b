Imports System.Collections.Generic
Imports System.Configuration

Namespace Generic.Databases

    ''' <summary>
    ''' The program's logical databases ("DBCentral", "DBCache", "DBCentralNavision", ...). Each one is an
    ''' entry of the configuration's connectionStrings: its name, its connection string and its providerName,
    ''' the invariant name of an ADO.NET provider (System.Data.SqlClient, System.Data.OleDb, ...) that
    ''' DbProviderFactories resolves, so the configuration alone decides which provider serves it.
    ''' </summary>
    Public NotInheritable Class Database

        ''' <summary>The SQL dialects the queries are written for.</summary>
        Public Enum SupportedDBProviders
            SqlServer = 0
            OleDB = 1
            Oracle = 2
            ''' <summary>SqlServer under the name of its ADO.NET provider.</summary>
            SqlClient = SqlServer
        End Enum

        ''' <summary>Database.Audit reaches the same audit columns as Generic.Databases.Audit.</summary>
        Public Class Audit
            Inherits Databases.Audit
        End Class

        Private Shared ReadOnly m_oDatabases As New Dictionary(Of String, DBProvider)(StringComparer.OrdinalIgnoreCase)

        Private Sub New()
        End Sub

        ''' <summary>The one instance that the global Database property hands out (see DatabaseAccess.vb).</summary>
        Friend Shared ReadOnly Instance As New Database()

        ''' <summary>Database("DBCentral"): the logical database configured under this name, as Item.</summary>
        Default Public ReadOnly Property LogicalDB(ByVal sName As String) As DBProvider
            Get
                Return Item(sName)
            End Get
        End Property

        ''' <summary>The logical database configured under this name.</summary>
        Public Shared ReadOnly Property Item(ByVal sName As String) As DBProvider
            Get
                SyncLock m_oDatabases
                    Dim oDatabase As DBProvider = Nothing
                    If Not m_oDatabases.TryGetValue(sName, oDatabase) Then
                        Dim oSettings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings(sName)
                        If oSettings Is Nothing Then
                            Throw New ConfigurationErrorsException("No connection string is configured for the logical database '" & sName & "'.")
                        End If
                        oDatabase = New DBProvider(oSettings.Name, oSettings.ConnectionString, oSettings.ProviderName)
                        m_oDatabases.Add(sName, oDatabase)
                    End If
                    Return oDatabase
                End SyncLock
            End Get
        End Property

        ''' <summary>The logical database at this position among the program's connection strings (0 is the first).</summary>
        Public Shared ReadOnly Property Item(ByVal iIndex As Integer) As DBProvider
            Get
                Return Item(LogicalDBNames()(iIndex))
            End Get
        End Property

        Public Shared ReadOnly Property LogicalDBs(ByVal sName As String) As DBProvider
            Get
                Return Item(sName)
            End Get
        End Property

        Public Shared ReadOnly Property Databases(ByVal sName As String) As DBProvider
            Get
                Return Item(sName)
            End Get
        End Property

        Public Shared Function GetDatabase(ByVal sName As String) As DBProvider
            Return Item(sName)
        End Function

        Public Shared ReadOnly Property DBCentral() As DBProvider
            Get
                Return Item("DBCentral")
            End Get
        End Property

        ''' <summary>Literals of the program's first logical database.</summary>
        Public Shared ReadOnly Property QueryLiteral() As QueryLiteral
            Get
                Return Item(0).QueryLiteral
            End Get
        End Property

        ''' <summary>A command of the program's first logical database.</summary>
        Public Shared Function NewCommand(ByVal sQuery As String) As IDbCommand
            Return Item(0).NewCommand(sQuery)
        End Function

        ''' <summary>
        ''' Names of the connection strings the program's own configuration declares, in order; those
        ''' inherited from machine.config are left out.
        ''' </summary>
        Private Shared Function LogicalDBNames() As List(Of String)
            Dim oMachine As ConnectionStringSettingsCollection = ConfigurationManager.OpenMachineConfiguration().ConnectionStrings.ConnectionStrings
            Dim oNames As New List(Of String)
            For Each oSettings As ConnectionStringSettings In ConfigurationManager.ConnectionStrings
                If oMachine(oSettings.Name) Is Nothing Then oNames.Add(oSettings.Name)
            Next
            Return oNames
        End Function

    End Class

End Namespace
