' Undoes an object's progress along one rollback path. The path's process pairs are read from the
' database, and each process's rollback actions are run for the object inside one transaction from
' the configured provider. The constructor only stores the object and path ids, so Rollback can be
' called later. Failures follow the project's logging pattern: a LogSavedException has already
' been logged and is rethrown unchanged, while any other exception is logged once and replaced by
' a new LogSavedException.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Public Class Rollback


    ''' <summary>
    ''' Id of the object whose actions are undone; it is passed to every DoActions call.
    ''' </summary>
    Private m_iObjectId As Integer
    ''' <summary>
    ''' Id of the rollback path whose process rows are read by Rollback.
    ''' </summary>
    Private m_iRollbackPathId As Integer
    Public Sub New(ByVal iObjectId As Integer, ByVal iRollbackPathId As Integer)
        Try
            m_iObjectId = iObjectId
            m_iRollbackPathId = iRollbackPathId
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Sub

    Public Sub Rollback()
        Dim dbCmdRollbackPathProcesses As IDbCommand = Nothing
        Dim dbConnection As IDbConnection = Nothing
        Dim dbTrans As IDbTransaction = Nothing
        Dim dsRollbackPath As DataSet = Nothing

        Try
            dbCmdRollbackPathProcesses = Querys.dbCmdSelectRollbackPathProcesses(m_iRollbackPathId)

            dsRollbackPath = New DataSet()
            Database.Item(WorkFlowEngine.dbProvider).GetDataSetFromQuery(dbCmdRollbackPathProcesses, dsRollbackPath, "WORKFLOW_Caminos_Deshacer")

            ' The path rows are read before the transaction is opened, so the query is not part of
            ' it.
            dbTrans = Database.Item(WorkFlowEngine.dbProvider).OpenTransaction()
            dbConnection = dbTrans.Connection

            For i As Integer = 0 To dsRollbackPath.Tables("WORKFLOW_Caminos_Deshacer").Rows.Count - 1
                Dim drRollbackpath As DataRow = dsRollbackPath.Tables("WORKFLOW_Caminos_Deshacer").Rows(i)

                Dim objProcess As Process
                ' The first row's origin process is run once, before its destination. Later rows
                ' run only their destination, so rows A→B then B→C run rollback on A, B and C in
                ' the order the query returns them. An empty path runs nothing.
                If i = 0 Then
                    objProcess = New Process(CInt(drRollbackpath("Id_Proceso_Origen")))
                    objProcess.DoActions(dbTrans, m_iObjectId, Actions.ActionTypes.Rollback)
                End If

                objProcess = New Process(CInt(drRollbackpath("Id_Proceso_Destino")))
                objProcess.DoActions(dbTrans, m_iObjectId, Actions.ActionTypes.Rollback)
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally

            If Not dbCmdRollbackPathProcesses Is Nothing Then
                dbCmdRollbackPathProcesses.Dispose()
                dbCmdRollbackPathProcesses = Nothing
            End If

            ' Reached on success and failure alike, so the transaction and its connection are
            ' closed after every attempt.
            Database.Item(WorkFlowEngine.dbProvider).CloseTransaction(dbTrans)
            Database.Item(WorkFlowEngine.dbProvider).CloseConnection(dbConnection)

        End Try
    End Sub
End Class
