''' <summary>
''' Carries the process id of a failed workflow step so the testing thread can mark that process
''' NoProcess.
''' </summary>
Friend Class WorkFlowException
    Inherits ApplicationException

    Private m_iProcessId As Integer
    Public Sub New(ByVal iProcessId As Integer)
        m_iProcessId = iProcessId
    End Sub

    Public ReadOnly Property ProcessId() As Integer
        Get
            Return m_iProcessId
        End Get
    End Property

End Class
