Namespace Generic.Log.Client

    ''' <summary>
    ''' The client's side of the log: events and errors of the screens go to the same log files
    ''' that LogServer writes.
    ''' </summary>
    Public Module LogClient

        Public Sub SaveErrorInRemoteLogFile(ByVal oException As Exception, ByVal ParamArray asInfo() As Object)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oException, asInfo)
        End Sub

        Public Sub SaveErrorInRemoteLogFile(ByVal sMessage As String, ByVal ParamArray asInfo() As Object)
            Generic.Log.Server.LogServer.SaveErrorInLogFile(sMessage, asInfo)
        End Sub

        Public Sub SaveEventInRemoteLogFile(ByVal sMessage As String, ByVal ParamArray asInfo() As Object)
            Generic.Log.Server.LogServer.SaveEventInLogFile(sMessage, asInfo)
        End Sub

    End Module

End Namespace
