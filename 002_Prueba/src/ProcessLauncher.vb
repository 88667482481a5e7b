''' <summary>
''' Starts external programs and returns their process ID. It either runs the program directly with
''' an argument string or runs it through cmd.exe with a working directory. Both methods map the
''' visibility flag to a Normal or Hidden window style, start the process, optionally block until it
''' exits, and then dispose the Process objects. The ID is captured at start and returned
''' afterwards.
''' </summary>
Public Class ProcessLauncher
    Public Shared Function ExecuteCommandLineAppWithArguments(ByVal sApplicationWithPath As String, ByVal bSincronous As Boolean, ByVal bVisible As Boolean, ByVal sArguments As String) As Integer
        Try
            Dim oProcessInfo As New ProcessStartInfo(sApplicationWithPath, sArguments)
            oProcessInfo.CreateNoWindow = False
            Select Case bVisible
                Case True
                    oProcessInfo.WindowStyle = ProcessWindowStyle.Normal
                Case False
                    oProcessInfo.WindowStyle = ProcessWindowStyle.Hidden
            End Select
            Dim oProcess As New Process()
            Dim oStartedProcess As Process = Process.Start(oProcessInfo)
            ' The Id is read here because the started Process is disposed before returning.
            Dim nProcessID As Integer = oStartedProcess.Id
            Select Case bSincronous
                Case True
                    ' When synchronous, the returned ID belongs to a process that has already
                    ' exited.
                    oStartedProcess.WaitForExit()
            End Select
            oStartedProcess.Dispose()
            oProcess.Dispose()
            Return nProcessID
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function
    Public Shared Function ExecuteCommandLineApp(ByVal sApplicationWithPath As String, ByVal bSincronous As Boolean, ByVal sWorkingDirectory As String, ByVal bVisible As Boolean) As Integer
        Try
            ' With /S, cmd strips only the outer quote pair, so the path stays quoted and spaces
            ' survive. For example, C:\My App\x.exe becomes /S /C ""C:\My App\x.exe"".
            Dim oProcessInfo As New ProcessStartInfo("cmd.exe", "/S /C " & """""" + sApplicationWithPath + """""")
            oProcessInfo.CreateNoWindow = False
            oProcessInfo.WorkingDirectory = sWorkingDirectory
            Select Case bVisible
                Case True
                    oProcessInfo.WindowStyle = ProcessWindowStyle.Normal
                Case False
                    oProcessInfo.WindowStyle = ProcessWindowStyle.Hidden
            End Select
            Dim oProcess As New Process()
            Dim oStartedProcess As Process = Process.Start(oProcessInfo)
            Dim nProcessID As Integer = oStartedProcess.Id
            Select Case bSincronous
                Case True
                    oStartedProcess.WaitForExit()
            End Select
            oStartedProcess.Dispose()
            oProcess.Dispose()
            Return nProcessID
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

End Class
