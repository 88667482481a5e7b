' Runs the workflow engine. Objects are placed in a starting process and queued in a database
' table, and a background thread takes queued objects in order and moves each through the graph.
' Per object, the thread uses one RepeatableRead transaction: it closes out processes without
' outgoing transitions, then tests each pending transition and inserts the object into every
' target process whose conditions pass. After that it deletes the queue row. All members share the
' static dbProvider key and the monitor on GetType(WorkFlowEngine), which inserts and EndThread
' pulse and the thread waits on.
Imports System.Threading

Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Public Class WorkFlowEngine

    ''' <summary>
    ''' Name of the database sequence that numbers the rows of the tested-objects queue.
    ''' </summary>
    Private Const SECUENCE_TESTED_OBJECTS As String = "WorkFlowComprobar"

    ''' <summary>
    ''' Provider key read by every Database.Item call in the engine, Rollback and Transitions, so it
    ''' has to be set before RunThread or any insert.
    ''' </summary>
    Private Shared m_sDBProvider As String

    Public Shared Property dbProvider() As String
        Get
            Return m_sDBProvider
        End Get
        Set(ByVal value As String)
            m_sDBProvider = value
        End Set
    End Property

    'Insert a new object position in the initial process and insert the object in the tested objects queue. Calls the testing thread to test the object position
    Public Sub InsertObjectInitialProcess(ByVal dbTrans As IDbTransaction, ByVal iIdObject As Integer, ByVal iProcessId As Integer, ByVal iGraphId As Integer)
        ' Runs inside the caller's transaction; nothing is committed here, and the caller decides
        ' whether the insert persists.
        Dim pProcess As Process = Nothing

        Try

            pProcess = New Process(iProcessId)
            pProcess.InsertObject(iGraphId, iIdObject, dbTrans)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iIdObject, iGraphId})
            Throw New LogSavedException()
        Finally
            pProcess = Nothing
        End Try

    End Sub

    Public Sub InsertObjectInitialProcess(ByVal iIdObject As Integer, ByVal iProcessId As Integer, ByVal iGraphId As Integer)
        ' Uses the Process.InsertObject overload without a transaction, so transaction handling is
        ' left to Process.
        Dim pProcess As Process = Nothing

        Try

            pProcess = New Process(iProcessId)
            pProcess.InsertObject(iGraphId, iIdObject)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iIdObject, iGraphId, iProcessId})
            Throw New LogSavedException()
        Finally
            pProcess = Nothing
        End Try

    End Sub

    'Insert new object in tested graph position
    Public Sub InsertObjectInTestedQueue(ByVal iIdObject As Integer, ByVal iGraphId As Integer)
        ' Wraps the transactional overload in a transaction of its own. It commits only when the
        ' insert and pulse succeed, and the Finally closes the transaction and connection either
        ' way.
        Dim dbConn As IDbConnection = Nothing
        Dim dbTrans As IDbTransaction = Nothing
        Try
            dbTrans = Database.Item(dbProvider).OpenTransaction()
            dbConn = dbTrans.Connection
            InsertObjectInTestedQueue(iIdObject, iGraphId, dbTrans)
            dbTrans.Commit()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iIdObject, iGraphId})
            Throw New LogSavedException()
        Finally
            Database.Item(dbProvider).CloseTransaction(dbTrans)
            Database.Item(dbProvider).CloseConnection(dbConn)
        End Try

    End Sub

    'Insert the object in the queue to test its progress through the work flow
    Public Sub InsertObjectInTestedQueue(ByVal iIdObject As Integer, ByVal iGraphId As Integer, ByVal dbTrans As IDbTransaction)
        Dim dbCmdInsert As IDbCommand = Nothing
        Dim dbCmdUpdate As IDbCommand = Nothing
        ' Ordering key of the new queue row; the testing thread reads the first object in queue
        ' order.
        Dim iSequence As Integer
        Try

            'Get next sequence
            iSequence = Database.Item(dbProvider).Sequences.GetNextSequence(SECUENCE_TESTED_OBJECTS)

            'creates the insert sentence
            dbCmdInsert = Querys.dbCmdInsertObjectInGraph(iIdObject, iGraphId, iSequence)
            ' Attaching the caller's transaction makes the queue row commit or roll back with the
            ' caller's other work. The pulse below is sent before that commit happens.
            dbCmdInsert.Transaction = dbTrans
            'execute query
            Database.Item(dbProvider).ExecuteQuery(dbCmdInsert)

            'wake up de testing thread
            SyncLock GetType(WorkFlowEngine)
                ' A pulse only reaches a thread already in Monitor.Wait, so the insert is also
                ' recorded in bQueueChanged, which the testing thread checks before it waits.
                bQueueChanged = True
                Monitor.PulseAll(GetType(WorkFlowEngine))
            End SyncLock


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iIdObject, iGraphId})
            Throw New LogSavedException()
        Finally
            If Not dbCmdInsert Is Nothing Then
                dbCmdInsert.Dispose()
                dbCmdInsert = Nothing
            End If
            If Not dbCmdUpdate Is Nothing Then
                dbCmdUpdate.Dispose()
                dbCmdUpdate = Nothing
            End If
        End Try

    End Sub

    'Set the object to the no process status so it is not tested again
    Public Shared Sub UpdateObjectToNOProcessStatus(ByVal iIdObject As Integer, ByVal iProcessId As Integer)
        Dim dbCmdDelete As IDbCommand = Nothing
        Try

            dbCmdDelete = Querys.dbCmdUpdateNoProcessObject(iProcessId, iIdObject)
            Database.Item(dbProvider).ExecuteQuery(dbCmdDelete)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iIdObject, iProcessId})
            Throw New LogSavedException()
        Finally
            If Not dbCmdDelete Is Nothing Then
                dbCmdDelete.Dispose()
                dbCmdDelete = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Each call starts another thread. IsBackground lets the host process exit while the thread is
    ''' still looping or waiting.
    ''' </summary>
    Public Shared Function RunThread()
        Try

            Dim testThread As New Thread(AddressOf TestingThread)
            testThread.IsBackground = True
            testThread.Start()

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Read without the lock at the top of each loop turn; once set, the thread stops after
    ''' finishing its current turn.
    ''' </summary>
    Private Shared bEndTestingThread As Boolean = False
    ' Set under the monitor by InsertObjectInTestedQueue and cleared by the testing thread.
    Private Shared bQueueChanged As Boolean = False
    Public Shared Sub EndThread()
        Try

            ' The flag is set before the pulse, so a thread woken by the pulse sees it when it
            ' returns to the loop test.
            bEndTestingThread = True

            SyncLock GetType(WorkFlowEngine)
                ' Also wakes a thread that is waiting with no timeout after an error.
                Monitor.PulseAll(GetType(WorkFlowEngine))
            End SyncLock

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    'Check movments
    Private Shared Sub TestingThread()
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim dbCmdDelete As IDbCommand = Nothing
        Dim dbConn As IDbConnection = Nothing
        Dim dbTrans As IDbTransaction = Nothing
        Dim dsObjectsToTest As DataSet = Nothing

        ' Each turn handles at most one queued object, or waits when none is found.
        Do While Not bEndTestingThread
            Try

                dbCmdSelect = Querys.dbCmdSelectFirsObjectInGraph()

                dsObjectsToTest = New DataSet()

                'Gets first order object
                Database.Item(dbProvider).GetDataSetFromQuery(dbCmdSelect, dsObjectsToTest, "WORKFLOW_Objetos_A_Comprobar")

                ' Only exactly one row counts as an object to test; any other count is treated as
                ' an empty queue.
                If dsObjectsToTest.Tables(0).Rows.Count = 1 Then 'an object to test is found.

                    Dim iObjectId As Integer = CInt(dsObjectsToTest.Tables("WORKFLOW_Objetos_A_Comprobar").Rows(0)("Id_Objeto"))
                    Dim iGraphId As Integer = CInt(dsObjectsToTest.Tables("WORKFLOW_Objetos_A_Comprobar").Rows(0)("Id_Grafo"))
                    Dim iOrderProcess As Integer = CInt(dsObjectsToTest.Tables("WORKFLOW_Objetos_A_Comprobar").Rows(0)("Id_Orden_Proceso"))

                    Try
                        ' RepeatableRead keeps the rows read by the two steps unchanged by others
                        ' until the commit.
                        dbTrans = Database.Item(dbProvider).OpenTransaction(IsolationLevel.RepeatableRead)
                        dbConn = dbTrans.Connection

                        'finish the movement of elements in final processes
                        UpdateFinalProcesses(dbTrans, iObjectId, iGraphId)

                        'go threw the object processes and run coditions to update to the next processes
                        CheckTransitionProcesses(dbTrans, iObjectId, iGraphId)

                        dbTrans.Commit()

                    Catch ex As WorkFlowException
                        If Not dbTrans Is Nothing Then
                            dbTrans.Rollback()
                        End If

                        Try
                            'Update to a NoProcess status to no test again until user correct the problem
                            UpdateObjectToNOProcessStatus(iObjectId, ex.ProcessId)
                        Catch exIn As Exception
                            'Ignore error
                        End Try

                    Catch ex As Exception
                        ' Other failures are rolled back without changing the object's status.
                        If Not dbTrans Is Nothing Then
                            dbTrans.Rollback()
                        End If

                    Finally
                        Database.Item(dbProvider).CloseTransaction(dbTrans)
                        Database.Item(dbProvider).CloseConnection(dbConn)
                    End Try

                    ' The queue row is deleted whether the transaction committed or rolled back,
                    ' and outside any transaction. An object that failed therefore leaves the
                    ' queue and is not tested again from this row.
                    dbCmdDelete = Querys.dbCmdDeleteObjectInGraph(iOrderProcess)

                    'delete the processed object from de queue
                    Database.Item(dbProvider).ExecuteQuery(dbCmdDelete)

                Else 'Wait until new objects are increased in the queue
                    'wait until objects are increased
                    SyncLock GetType(WorkFlowEngine)
                        ' Empty queue: sleep until InsertObjectInTestedQueue or EndThread
                        ' pulses, unless an insert was recorded since the last wait. The pulse
                        ' comes before the inserting transaction commits, so the queue is
                        ' read again after 5 seconds at most.
                        If Not bQueueChanged Then
                            Monitor.Wait(GetType(WorkFlowEngine), TimeSpan.FromSeconds(5))
                        End If
                        bQueueChanged = False
                    End SyncLock
                End If

            Catch ex As LogSavedException
                ' The wait has no timeout; the thread resumes only on the next PulseAll from an
                ' insert or EndThread.
                SyncLock GetType(WorkFlowEngine)
                    Monitor.Wait(GetType(WorkFlowEngine))
                End SyncLock
            Catch ex As Exception
                ' Errors not yet logged are logged here before the same indefinite wait.
                LogServer.SaveErrorInLogFile(ex)
                SyncLock GetType(WorkFlowEngine)
                    Monitor.Wait(GetType(WorkFlowEngine))
                End SyncLock
            Finally
                ' Resetting each reference to Nothing keeps the next turn's Finally from disposing
                ' an object a second time.
                If Not dsObjectsToTest Is Nothing Then
                    dsObjectsToTest.Dispose()
                    dsObjectsToTest = Nothing
                End If
                If Not dbCmdSelect Is Nothing Then
                    dbCmdSelect.Dispose()
                    dbCmdSelect = Nothing
                End If
                If Not dbCmdDelete Is Nothing Then
                    dbCmdDelete.Dispose()
                    dbCmdDelete = Nothing
                End If
            End Try
        Loop

    End Sub

    ''' <summary>
    ''' Reads the object's pending transitions in the graph. Each row gives a transition id (column
    ''' 0), a process value written as the object's new process status when the transition passes
    ''' (column 1), and a target process id (column 2). The target process receives the object
    ''' unless it already holds it.
    ''' </summary>
    Private Shared Function CheckTransitionProcesses(ByVal dbTransaction As IDbTransaction, ByVal iObjectId As Integer, ByVal iGraphId As Integer)
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim dbCmdUpdate As IDbCommand = Nothing
        ' Stays -1 until the first row is read. Before that, failures surface as
        ' LogSavedException; afterwards they surface as WorkFlowException carrying the process
        ' status value of the row being handled.
        Dim iObjectProcessStatus As Integer = -1
        Try

            Dim dsProcessToTest As New DataSet

            dbCmdSelect = Querys.dbCmdSelectProcessInGraph(iObjectId, iGraphId)
            dbCmdSelect.Transaction = dbTransaction

            Database.Item(dbProvider).GetDataSetFromQuery(dbCmdSelect, dsProcessToTest, "WORKFLOW_Procesos_Objetos")

            Dim bRet As Boolean

            For Each row As DataRow In dsProcessToTest.Tables("WORKFLOW_Procesos_Objetos").Rows

                ' Assigned before anything else in the row, so an error while testing this row's
                ' conditions is reported with this row's value.
                iObjectProcessStatus = CInt(row.Item(1))

                Dim iIdProcess As Integer = CInt(row.Item(2))

                Dim objTransitions As New Transitions(CInt(row.Item(0)))

                'check transition conditions

                bRet = objTransitions.bRunConditions(dbTransaction, iObjectId)

                If bRet Then
                    'update object process status
                    dbCmdUpdate = Querys.dbCmdUpdateProcessStatusObject(iObjectProcessStatus, iObjectId)
                    dbCmdUpdate.Transaction = dbTransaction
                    Database.Item(dbProvider).ExecuteQuery(dbCmdUpdate)


                    'check whether the object was alredy set to the process
                    If Not CheckExistingProcess(iObjectId, iIdProcess, dbTransaction) Then
                        Dim objProcess As New Process(iIdProcess)
                        objProcess.InsertObject(iGraphId, iObjectId, dbTransaction)
                        objProcess = Nothing
                    End If


                End If

                objTransitions = Nothing

            Next

        Catch ex As LogSavedException
            ' An exception already logged is not logged again; it is only converted when a row was
            ' being handled.
            If iObjectProcessStatus = -1 Then
                Throw ex
            Else
                Throw New WorkFlowException(iObjectProcessStatus)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iObjectId, iGraphId})
            If iObjectProcessStatus = -1 Then
                Throw New LogSavedException()
            Else
                Throw New WorkFlowException(iObjectProcessStatus)
            End If
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            If Not dbCmdUpdate Is Nothing Then
                dbCmdUpdate.Dispose()
                dbCmdUpdate = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' True when the scalar count of existing assignments of the object to the process is above
    ''' zero; 0 means not assigned.
    ''' </summary>
    Private Shared Function CheckExistingProcess(ByVal iIdObject As Integer, ByVal iIdProcess As Integer, ByVal dbTrans As IDbTransaction) As Boolean
        Dim bRet As Boolean
        Dim dbCmdSelect As IDbCommand = Nothing

        Try

            bRet = False

            'Setup dbCmd to test whether there is another process alredy assigend to an object
            dbCmdSelect = Querys.dbCmdSelectExistingProcess(iIdObject, iIdProcess)
            dbCmdSelect.Transaction = dbTrans


            Dim iProcessAssigned As Integer = CInt(Database.Item(dbProvider).GetScalarFromQuery(dbCmdSelect))

            If iProcessAssigned > 0 Then
                bRet = True
            End If

            Return bRet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iIdObject, iIdProcess})
            Throw New LogSavedException
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
        End Try
    End Function


    'these porcess has no transitions and should no generate any action. JUST UPDATE the object process relation status to the new process
    Private Shared Function UpdateProcessesStatus(ByVal iObjectId As Integer, ByVal iGraphId As Integer)
        ' Same updates as UpdateFinalProcesses, but each query runs on its own without a
        ' transaction, and every failure surfaces as LogSavedException.
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim dbCmdUpdate As IDbCommand = Nothing
        Try

            Dim ds As New DataSet

            dbCmdSelect = Querys.dbCmdSelectProcessWithOutTransition(iObjectId, iGraphId)

            Database.Item(dbProvider).GetDataSetFromQuery(dbCmdSelect, ds, "WORKFLOW_Procesos_Objetos")

            For Each row As DataRow In ds.Tables("WORKFLOW_Procesos_Objetos").Rows

                dbCmdUpdate = Querys.dbCmdUpdateProcessStatusObject(CInt(row.Item(0)), iObjectId)
                Database.Item(dbProvider).ExecuteQuery(dbCmdUpdate)

            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iObjectId, iGraphId})
            Throw New LogSavedException()
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            If Not dbCmdUpdate Is Nothing Then
                dbCmdUpdate.Dispose()
                dbCmdUpdate = Nothing
            End If
        End Try
    End Function

    'these porcess has no transitions and should no generate any action. JUST UPDATE the object process relation status to the new process
    Private Shared Function UpdateFinalProcesses(ByVal dbTrans As IDbTransaction, ByVal iObjectId As Integer, ByVal iGraphId As Integer)
        ' Every process without a transition has the object's status set to that process id, all
        ' inside dbTrans. Once a row has been read, a failure is reported as WorkFlowException
        ' with that row's process id, so the caller can mark that process.
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim dbCmdUpdate As IDbCommand = Nothing
        Dim iProcessId As Integer = -1
        Try

            Dim ds As New DataSet

            dbCmdSelect = Querys.dbCmdSelectProcessWithOutTransition(iObjectId, iGraphId)
            dbCmdSelect.Transaction = dbTrans

            Database.Item(dbProvider).GetDataSetFromQuery(dbCmdSelect, ds, "WORKFLOW_Procesos_Objetos")

            For Each row As DataRow In ds.Tables("WORKFLOW_Procesos_Objetos").Rows
                iProcessId = CInt(row.Item(0))
                dbCmdUpdate = Querys.dbCmdUpdateProcessStatusObject(iProcessId, iObjectId)
                dbCmdUpdate.Transaction = dbTrans
                Database.Item(dbProvider).ExecuteQuery(dbCmdUpdate)
            Next

        Catch ex As LogSavedException
            If iProcessId = -1 Then
                Throw ex
            Else
                Throw New WorkFlowException(iProcessId)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, New String() {iObjectId, iGraphId})
            If iProcessId = -1 Then
                Throw New LogSavedException()
            Else
                Throw New WorkFlowException(iProcessId)
            End If
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If
            If Not dbCmdUpdate Is Nothing Then
                dbCmdUpdate.Dispose()
                dbCmdUpdate = Nothing
            End If
        End Try
    End Function
End Class
