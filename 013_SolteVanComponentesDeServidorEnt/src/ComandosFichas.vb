Imports Generic.Databases

''' <summary>
''' The commands the entities' fichas (Persona, Organismo, Banco, OficinaBanco, Colegio, Delegacion,
''' Encargante) run on DBCentral: their values go as parameters, marked {0}, {1}... in the text.
''' </summary>
Friend Module ComandosFichas

    Friend Function Comando(ByVal sQuery As String, ByVal ParamArray aoValores() As Object) As IDbCommand
        Dim oDatabase As DBProvider = Database.Item("DBCentral")
        Dim dbCmd As IDbCommand = oDatabase.NewCommand()
        Dim asMarcas(aoValores.Length - 1) As Object
        For i As Integer = 0 To aoValores.Length - 1
            Dim dbParam As IDbDataParameter = dbCmd.CreateParameter()
            dbParam.ParameterName = "@p" & i
            dbParam.Value = If(aoValores(i), DBNull.Value)
            dbCmd.Parameters.Add(dbParam)
            asMarcas(i) = If(oDatabase.CurrentDBProvider = Database.SupportedDBProviders.OleDB, "?", "@p" & i)
        Next
        dbCmd.CommandText = String.Format(sQuery, asMarcas)
        Return dbCmd
    End Function

    ''' <summary>Adds the rows of the query to dSet as table sTabla.</summary>
    Friend Sub Leer(ByVal dSet As DataSet, ByVal sTabla As String, ByVal sQuery As String, ByVal ParamArray aoValores() As Object)
        Using dbCmd As IDbCommand = Comando(sQuery, aoValores)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, sTabla)
        End Using
    End Sub

    Friend Function Escalar(ByVal sQuery As String, ByVal ParamArray aoValores() As Object) As Object
        Using dbCmd As IDbCommand = Comando(sQuery, aoValores)
            Return Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        End Using
    End Function

    ''' <summary>Runs the commands in one transaction.</summary>
    Friend Sub Ejecutar(ByVal ParamArray dbCmds() As IDbCommand)
        Try
            Database.Item("DBCentral").ExecuteTransaction(dbCmds)
        Finally
            For Each dbCmd As IDbCommand In dbCmds
                dbCmd.Dispose()
            Next
        End Try
    End Sub

    ''' <summary>A date the form leaves empty (Nothing) goes to the database as NULL.</summary>
    Friend Function Fecha(ByVal dtFecha As DateTime) As Object
        If dtFecha = DateTime.MinValue Then Return DBNull.Value
        Return dtFecha
    End Function

End Module
