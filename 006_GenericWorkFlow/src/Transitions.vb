' Decides whether an object may pass one transition of the workflow graph. The ids of the
' transition's condition methods are read from WORKFLOW_Condiciones, and each is evaluated through
' Conditions.TestCondition inside the caller's transaction. The results are combined, so the
' object passes only if every condition holds.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Public Class Transitions

    ''' <summary>
    ''' Transition id used both to build the condition query and to construct each Conditions
    ''' object.
    ''' </summary>
    Public TransitionId As Integer

    Public Sub New(ByVal iTransitionId As Integer)
        TransitionId = iTransitionId
    End Sub

    'it runs each Condition related with the transition (TransitionId), to test the object wich goes to the next relation process
    Public Function bRunConditions(ByVal dbTrans As IDbTransaction, ByVal iIdObject As Integer) As Boolean
        Dim dbCmdSelect As IDbCommand = Nothing
        Dim ds As DataSet = Nothing
        Try

            ' Starts True, so a transition with no condition rows passes.
            Dim bRet As Boolean = True

            dbCmdSelect = dbCmdSelectCondition()
            ds = New DataSet

            Database.Item(WorkFlowEngine.dbProvider).GetDataSetFromQuery(dbCmdSelect, ds, "WORKFLOW_Condiciones")

            For Each row As DataRow In ds.Tables(0).Rows
                Dim objConditions As New Conditions(TransitionId, CInt(row(0)))
                ' And does not short-circuit, so every condition is still tested after one fails;
                ' the result stays True only when all of them pass.
                bRet = bRet And objConditions.TestCondition(dbTrans, iIdObject)
                objConditions = Nothing
            Next

            Return bRet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The integer ids are converted to strings for the log entry.
            LogServer.SaveErrorInLogFile(ex, New String() {TransitionId, iIdObject})
            Throw New LogSavedException()
        Finally
            If Not dbCmdSelect Is Nothing Then
                dbCmdSelect.Dispose()
                dbCmdSelect = Nothing
            End If

            If Not ds Is Nothing Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try

    End Function

    'Gets the current transition conditions
    Private Function dbCmdSelectCondition() As IDbCommand
        ' Returns a new command that the caller owns and must dispose, as bRunConditions does in
        ' its Finally. The id is concatenated into the SQL, so TransitionId 7 gives "... Where
        ' ID_Transicion = 7".
        Dim dbCmd As IDbCommand = Nothing
        Dim strSB As System.Text.StringBuilder

        Try

            strSB = New System.Text.StringBuilder(1)

            strSB.Append("SELECT Id_Metodo FROM  WORKFLOW_Condiciones Where ID_Transicion = " & TransitionId)

            dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(strSB.ToString())

            Return dbCmd

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' A command created before the failure is never returned, so it is disposed here.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex, New String() {TransitionId})
            Throw New LogSavedException()
        Finally
            strSB = Nothing
        End Try
    End Function



End Class
