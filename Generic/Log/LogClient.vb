Namespace Generic.Log.Client

    ''' <summary>
    ''' The client's side of the log: events and errors of the screens go to the same log files
    ''' that LogServer writes.
    ''' </summary>
    Public Class LogClient

        Public Shared Sub SaveErrorInRemoteLogFile(ByVal oException As Exception, ByVal ParamArray asInfo() As Object)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oException, asInfo)
        End Sub

        Public Shared Sub SaveErrorInRemoteLogFile(ByVal sMessage As String, ByVal ParamArray asInfo() As Object)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(sMessage, asInfo)
        End Sub

        Public Shared Sub SaveEventInRemoteLogFile(ByVal sMessage As String, ByVal ParamArray asInfo() As Object)
            Generic.Log.Server.LogServer.SaveEventInLogFile(sMessage, asInfo)
        End Sub

    End Class

End Namespace
