' Records an object's entry into one workflow process and runs that process's actions, all against
' the database chosen by WorkFlowEngine.dbProvider. The two-argument InsertObject owns a
' transaction and delegates to the three-argument overload. That overload closes any still-open
' row for the same object and process, inserts a fresh open row, and, if the insert reports a
' nonzero result, runs the In actions through DoActions and queues the object through
' WorkFlowEngine. Every method logs unexpected errors once and rethrows them as LogSavedException,
' so callers further up pass that type on without logging it again.
Imports System.Data
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases
Public Class Process

    ''' <summary>
    ''' Process key; it is written into every SQL statement and log call made by this instance.
    ''' </summary>
    Public Id As Int32

    Public Sub New(ByVal iId As Int32)
        Id = iId
    End Sub

    Public Sub InsertObject(ByVal iGraphId As Int32, ByVal iIdObject As Int32)

        Dim dbConn As IDbConnection
        Dim dbTrans As IDbTransaction
        Try
            ' The connection is taken from the transaction here so that the Finally block can
            ' close it after the transaction.
            dbTrans = Database.Item(WorkFlowEngine.dbProvider).OpenTransaction
            dbConn = dbTrans.Connection
            InsertObject(iGraphId, iIdObject, dbTrans)
            dbTrans.Commit()
        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, Id, iIdObject)
            Throw New LogSavedException
        Finally
            Database.Item(WorkFlowEngine.dbProvider).CloseTransaction(dbTrans)
            Database.Item(WorkFlowEngine.dbProvider).CloseConnection(dbConn)
        End Try
    End Sub
    ''' <summary>
    ''' The caller owns dbTrans; this overload neither commits nor closes it, so it can be combined
    ''' with other work in one unit.
    ''' </summary>
    Public Sub InsertObject(ByVal iGraphId As Int32, ByVal iIdObject As Int32, ByVal dbTrans As IDbTransaction)

        Dim dbCmd As IDbCommand
        Dim dbCmdProcesses As IDbCommand
        Dim dbCmdFinal As IDbCommand
        Dim idProcess As Int32
        Try

            dbCmd = dbCmdInsertObjectInProcess(iIdObject)
            dbCmd.Transaction = dbTrans

            ' Counts the rows for this object and process whose Fecha_Final is null, meaning the
            ' object is currently open in this process.
            dbCmdProcesses = dbCmdSelectIfExistProcess(iIdObject, Id)
            dbCmdProcesses.Transaction = dbTrans

            idProcess = Database.Item(WorkFlowEngine.dbProvider).GetScalarFromQuery(dbCmdProcesses)
            ' Closing the earlier open row before inserting keeps at most one open row per object
            ' and process; for example, if object 42 is already open in process 7, that row gets
            ' Fecha_Final = now and a new row is then added.
            If idProcess <> 0 Then
                dbCmdFinal = dbCmdUpdateFinalDateOnProcess(iIdObject, Id)
                dbCmdFinal.Transaction = dbTrans
                Database.Item(WorkFlowEngine.dbProvider).ExecuteQuery(dbCmdFinal)
            End If

            ' The insert command was built first but runs only after the earlier row is closed;
            ' ExecuteQuery's result is reused in idProcess to decide whether the follow-up steps
            ' run.
            idProcess = Database.Item(WorkFlowEngine.dbProvider).ExecuteQuery(dbCmd)
            If idProcess <> 0 Then

                'Hacer las acciones de tipo IN
                DoActions(dbTrans, iIdObject, Actions.ActionTypes.In)

                ' The queue insert receives no transaction argument, only the object and graph
                ' ids.
                Dim weObjWfEngine As New WorkFlowEngine
                weObjWfEngine.InsertObjectInTestedQueue(iIdObject, iGraphId)
                weObjWfEngine = Nothing
            End If

        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, Id, iIdObject)
            Throw New LogSavedException
        Finally
            If Not dbCmdFinal Is Nothing Then
                dbCmdFinal.Dispose()
                dbCmdFinal = Nothing
            End If
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If Not dbCmdProcesses Is Nothing Then
                dbCmdProcesses.Dispose()
                dbCmdProcesses = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Runs, in their Orden sequence, every method configured for this process and action type,
    ''' passing the caller's transaction to each.
    ''' </summary>
    Public Sub DoActions(ByVal dbTrans As IDbTransaction, ByVal iIdObject As Int32, ByVal iActionTypes As Actions.ActionTypes)

        Dim dbCmd As IDbCommand
        Dim weActions As Actions
        Dim dsActions As DataSet
        Try

            dbCmd = dbCmdSelectActionInProcess(iActionTypes)

            dsActions = New DataSet
            ' The table name given here only labels the DataSet table; the loop reads Tables(0) by
            ' position.
            Database.Item(WorkFlowEngine.dbProvider).GetDataSetFromQuery(dbCmd, dsActions, "WORKFLOW_Procesos")

            ' Column 0 is Id_Metodo; if no actions are configured the loop does nothing.
            For Each dr As DataRow In dsActions.Tables(0).Rows
                weActions = New Actions(CType(dr(0), Int32), Id)
                weActions.RunAction(dbTrans, iIdObject)
            Next

        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, Id)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Sub

#Region "Query"

    ''' <summary>
    ''' Builds the insert for a new open row: start date now, Fecha_Final null and Procesar 1, so
    ''' the queries in Querys pick it up as pending work.
    ''' </summary>
    Private Function dbCmdInsertObjectInProcess(ByVal iIdObject As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Dim vParams() As Object = {"WORKFLOW"}
        Dim sAuditColumns As String = ""
        Dim sAuditValues As String = ""
        Try

            ' Audit columns and values are appended only when the audit layer reports they exist;
            ' the column and value strings must match in count and order.
            If Audit.IsAuditColumnsPresent Then
                sAuditColumns = Audit.GetSqlInsertIntoStringForAuditColumns
                sAuditValues = Audit.GetSqlInsertValuesStringForAuditColumns(vParams)
            End If

            With New StringBuilder(3)
                .Append("INSERT INTO WORKFLOW_Procesos_Objetos (ID_objeto, ID_proceso,Fecha_Inicial,Fecha_Final,Procesar ")
                .Append(sAuditColumns)
                .Append(" ) VALUES (" & iIdObject)
                ' Id and the current time are formatted through the provider's literal helpers so
                ' the SQL matches that database's syntax.
                .Append(" , " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromNumber(Id) & ", " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromDateTime(DateTime.Now) & ",null," & 1)
                .Append(sAuditValues & ")")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With

        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        
            LogServer.SaveErrorInLogFile(ex, Id, iIdObject)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    Private Function dbCmdSelectActionInProcess(ByVal iActionType As Actions.ActionTypes) As IDbCommand

        Dim dbCmd As IDbCommand
        Try
            With New StringBuilder
                ' Id and the enum's integer value are concatenated directly into the filter.
                .Append("SELECT Id_Metodo FROM  WORKFLOW_Acciones Where ID_Proceso = " & Id)
                .Append(" AND ID_Tipo_Accion = " & CInt(iActionType))
                .Append(" ORDER BY Orden")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With
        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
          
            LogServer.SaveErrorInLogFile(ex, Id)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function
#End Region

#Region "PrepararQuerys"

    Private Function dbCmdSelectIfExistProcess(ByVal iObjectId As Int32, ByVal iProcessId As Int32) As IDbCommand

        Dim dbCmd As IDbCommand
        Try
            With New StringBuilder
                ' COUNT returns 0 rather than no row when nothing matches, so the caller's zero
                ' test covers the case where the object is not open.
                .Append("SELECT Count(ID_OBJETO) FROM  WORKFLOW_Procesos_Objetos Where ID_Proceso = " & iProcessId)
                .Append(" AND ID_OBJETO = " & iObjectId & " ")
                .Append(" AND FECHA_FINAL IS NULL ")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With
        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex, Id)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    Private Function dbCmdUpdateFinalDateOnProcess(ByVal iObjectId As Int32, ByVal iProcessId As Int32) As IDbCommand

        Dim dbCmd As IDbCommand
        Try
            With New StringBuilder
                ' Only rows still open (Fecha_Final null) are closed; rows that were closed
                ' earlier keep their original end date.
                .Append("UPDATE WORKFLOW_Procesos_Objetos set Fecha_Final = " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromDateTime(DateTime.Now) & "  Where ID_Proceso = " & iProcessId)
                .Append(" AND ID_OBJETO = " & iObjectId & " ")
                .Append(" AND FECHA_FINAL IS NULL ")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With
        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
          
            LogServer.SaveErrorInLogFile(ex, Id)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

#End Region


End Class
