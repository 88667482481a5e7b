Imports Generic.Databases

''' <summary>
''' A new database for a test: a fresh folder becomes |DataDirectory|, and the schema script of the
''' logical database's dialect (schema/Servidor.sql for SQL Server, schema/TorneRa.sql for the Access
''' file) is run on it through Generic.Databases, on the stand-in the configuration names.
''' </summary>
Public Module StandInDatabase

    Public Function Create(ByVal sLogicalDB As String) As DBProvider
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "TorneRa.Tests", "db-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sFolder)
        AppDomain.CurrentDomain.SetData("DataDirectory", sFolder)
        Dim oDatabase As DBProvider = Database.Item(sLogicalDB)
        Dim sScript As String = If(oDatabase.CurrentDBProvider = Database.SupportedDBProviders.OleDB, "TorneRa.sql", "Servidor.sql")
        Run(oDatabase, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema", sScript)))
        Return oDatabase
    End Function

    ''' <summary>Runs each statement of the script, those ending with ';' at the end of a line.</summary>
    Public Sub Run(ByVal oDatabase As DBProvider, ByVal sScript As String)
        Dim sStatement As New Text.StringBuilder
        For Each sLine As String In sScript.Split(New String() {vbLf}, StringSplitOptions.None)
            If sLine.TrimStart().StartsWith("--") Then Continue For
            sStatement.AppendLine(sLine)
            If sLine.TrimEnd().EndsWith(";") Then
                Using dbCmd As IDbCommand = oDatabase.NewCommand(sStatement.ToString().TrimEnd().TrimEnd(";"c))
                    oDatabase.ExecuteQuery(dbCmd)
                End Using
                sStatement.Clear()
            End If
        Next
    End Sub

End Module
