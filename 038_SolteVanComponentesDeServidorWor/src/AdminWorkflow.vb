' Reads and updates the processing mark on documents' open workflow process rows in the DBCentral
' database, using commands built in Consultas. Deriving from MarshalByRefObject lets callers in
' another application domain use an instance by reference. Each method logs an unexpected error
' once and rethrows it as LogSavedException, while a LogSavedException from below is passed on as
' is.
Imports Generic.Databases.Database
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Public Class AdminWorkflow
    Inherits System.MarshalByRefObject
    Public Function DameDocsEnWorkflow(ByVal dtFechaEntradaIni As Date, ByVal dtFechaEntradaFin As Date) As DataSet

        Dim dbCmd As IDbCommand

        Try

            Dim dsDatos As DataSet = New DataSet
            ' Both dates become short date strings that the query builder parses back with CDate;
            ' a Date never yields an empty string, so both bounds are always applied.
            dbCmd = dbCmdSelectDocumentosEnProceso(ProcesamientoWorkflow.Procesables, dtFechaEntradaIni.ToShortDateString, dtFechaEntradaFin.ToShortDateString)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDatos, "Procesables")
            Return dsDatos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    Public Function DameDocsFueraDeWorkflow() As DataSet

        Dim dbCmd As IDbCommand

        Try

            Dim dsDatos As DataSet = New DataSet
            dbCmd = dbCmdSelectDocumentosEnProceso(ProcesamientoWorkflow.NoProcesables)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dsDatos, "NoProcesables")
            Return dsDatos

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Item i of alIdObjetos pairs with item i of alIdProcesos, so the second list needs at least
    ''' as many items. Each pair gets its own UPDATE, and an error stops the loop with the earlier
    ''' pairs already executed.
    ''' </summary>
    Public Sub ActualizaDocsEnWorkFlow(ByVal alIdObjetos As ArrayList, ByVal alIdProcesos As ArrayList, _
                                        ByVal iProcesar As Integer, ByVal sUsuarioConectado As String)

        Dim dbCmd As IDbCommand
        Dim iPos As Integer
        Dim oAuditValues() As Object = New Object() {sUsuarioConectado}

        Try

            For iPos = 0 To alIdObjetos.Count - 1
                dbCmd = dbCmdUpdateCambiarEstadoProcesamientoDoc(CInt(alIdObjetos(iPos)), CInt(alIdProcesos(iPos)), iProcesar, oAuditValues)
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

End Class
