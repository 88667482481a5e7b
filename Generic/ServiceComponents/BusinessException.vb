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

        Public ReadOnly Property MessageForLog() As String
            Get
                Return m_sMessageForLog
            End Get
        End Property

    End Class

End Namespace
