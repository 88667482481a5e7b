' Runs one workflow action. It gathers the action's stored parameter values for this method and
' process, placed after the transaction and object id, and has StoredMembersManager invoke the
' method by its id. Errors are logged once and surface as LogSavedException.
Imports Generic.Databases
Imports Generic.Log

Public Class Actions

    Enum ActionTypes
        [In] = 1
        Out = 2
        Rollback = 3
    End Enum

    Public MethodId As Integer
    Public ProcessId As Integer

    Public Sub New(iMethodId As Integer, iProcessId As Integer)
        MethodId = iMethodId
        ProcessId = iProcessId
    End Sub

    Public Sub RunAction(ByVal dbTrans As System.Data.IDbTransaction,
                         ByVal iIdObject As Integer)
        Dim MethodInvoker As StoredMembersManager
        Dim oParamMethodConstructor As ParamMethodConstructor
        Dim oArrayParam()   As Object
        Try
            ' ProcessId fills ValueId, so the stored values are picked by process.
            oParamMethodConstructor = New ParamMethodConstructor(ParamMethodConstructor.SourceParameter.ParameterAction, MethodId, ProcessId)
            oArrayParam = oParamMethodConstructor.ConstructParamArrayWithObject(dbtrans, iIdObject)
            MethodInvoker = New StoredMembersManager(WorkFlowEngine.dbProvider)
            ' The invoked method's return value is not used, so only an exception signals failure.
            Dim Result = MethodInvoker.InvokeMethod(MethodId, oArrayParam)
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            MethodInvoker = Nothing
            oParamMethodConstructor = Nothing
        End Try
    End Sub
End Class
