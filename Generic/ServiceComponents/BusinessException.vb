Namespace Generic.ServiceComponents

    ''' <summary>
    ''' An error of the business rules: MessageForUser is shown to the user as it is; the second text,
    ''' when given, tells what happened for the log.
    ''' </summary>
    <Serializable()> _
    Public Class BusinessException
        Inherits ApplicationException

        Private m_sMessageForUser As String
        Private m_sMessageForLog As String

        Public Sub New(ByVal sMessageForUser As String)
            MyBase.New(sMessageForUser)
            m_sMessageForUser = sMessageForUser
        End Sub

        Public Sub New(ByVal sMessageForUser As String, ByVal sMessageForLog As String)
            MyBase.New(sMessageForUser)
            m_sMessageForUser = sMessageForUser
            m_sMessageForLog = sMessageForLog
        End Sub

        Public ReadOnly Property MessageForUser() As String
            Get
                Return m_sMessageForUser
            End Get
        End Property

        ''' <summary>The text for the log given with the message; Nothing when none was.</summary>
        Public ReadOnly Property MessageForLog() As String
            Get
                Return m_sMessageForLog
            End Get
        End Property

        ''' <summary>The usual text of the exception, with the text for the log when there is one.</summary>
        Public Overrides Function ToString() As String
            If m_sMessageForLog Is Nothing OrElse m_sMessageForLog = "" Then Return MyBase.ToString()
            Return m_sMessageForLog & Environment.NewLine & MyBase.ToString()
        End Function

    End Class

End Namespace
