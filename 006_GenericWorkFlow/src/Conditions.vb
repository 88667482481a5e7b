' Evaluates one transition condition. It invokes a stored method with the transaction, the object
' id and the values stored for that method and transition, then converts the method's result to
' Boolean. Failures inside the Try are logged with the object id and rethrown as
' LogSavedException.
Imports Generic.Databases
Imports Generic.Log

Public Class Conditions

    Public TransitionId As Integer
    Public MethodId As Integer

    Public Sub New(iTransitionId As Integer, iMethodId As Integer)
        TransitionId = iTransitionId
        MethodId = iMethodId
    End Sub

    Public Function TestCondition(ByVal dbTrans As System.Data.IDbTransaction,
                                  ByVal iIdObject As Integer) As Boolean
        Dim MethodInvoker As StoredMembersManager
        Dim oParamMethodConstructor As ParamMethodConstructor
        Dim oArrayParam()   As Object
        Dim Result  As Object
        Try
            ' TransitionId fills ValueId, so the stored values are picked by transition.
            oParamMethodConstructor = New ParamMethodConstructor(ParamMethodConstructor.SourceParameter.ParameterCondition, MethodId, TransitionId)
            oArrayParam = oParamMethodConstructor.ConstructParamArrayWithObject(dbtrans, iIdObject)
            MethodInvoker = New StoredMembersManager(WorkFlowEngine.dbProvider)
            Result = MethodInvoker.InvokeMethod(MethodId, oArrayParam)
        Catch olse As LogSavedException
            Throw olse
        Catch ex As Exception
            Server.LogServer.SaveErrorInLogFile(ex, New String() {CStr(iIdObject)})
            Throw New LogSavedException()
        Finally
            oParamMethodConstructor = Nothing
            MethodInvoker = Nothing
        End Try
        ' CBool turns Nothing into False. A result that cannot convert throws here, outside the
        ' Try, so that error is not logged.
        Return CBool(Result)
    End Function
End Class
