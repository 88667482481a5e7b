Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

''' <summary>
''' The college's services a member is subscribed to (the member's file lists them, and the experts'
''' web login passes their ids on). No file holds it, so it is written from its callers.
''' </summary>
Partial Public Class Arquitecto

    Private Const TABLA_SERVICIOS As String = "servicios"

    ''' <summary>
    ''' One row per service the member is subscribed to, in a table named "servicios": id_servicio,
    ''' grupo and servicio from the services table.
    ''' </summary>
    Public Function dSetDameServiciosSubscritos(ByVal iIdColegiado As Integer) As DataSet
        Dim dbCmd As IDbCommand = Nothing
        Dim dbParam As IDbDataParameter
        Dim dSet As New DataSet
        Try
            dbCmd = Database.Item("DBCentral").NewCommand()
            dbParam = dbCmd.CreateParameter()
            dbParam.ParameterName = "@IdColegiado"
            dbParam.Value = iIdColegiado
            dbCmd.Parameters.Add(dbParam)
            dbCmd.CommandText = "SELECT servicios.id_servicio, servicios.grupo, servicios.servicio " & _
                "FROM servicios INNER JOIN arq_colegiados_servicios ON servicios.id_servicio = arq_colegiados_servicios.id_servicio " & _
                "WHERE arq_colegiados_servicios.id_colegiado = " & _
                If(Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.OleDB, "?", "@IdColegiado") & _
                " ORDER BY servicios.grupo, servicios.servicio"
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_SERVICIOS)
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdColegiado)
            Throw New LogSavedException()
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function

End Class
