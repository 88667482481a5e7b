Imports System.Collections.Specialized
Imports System.Configuration
Imports System.Net

Namespace Generic.ServiceComponents

    ''' <summary>
    ''' Sends a text message through the SMS gateway whose address is the "UrlEnvioSMS" setting: the
    ''' login, password, number and text are posted to it as a form (login, password, to, message).
    ''' </summary>
    Public Class Sms

        Private Const CLAVE_URL_PASARELA As String = "UrlEnvioSMS"

        Private m_sTargetPhoneNumber As String
        Private m_sMessage As String
        Private m_sLogin As String
        Private m_sPassword As String

        Public Property TargetPhoneNumber() As String
            Get
                Return m_sTargetPhoneNumber
            End Get
            Set(ByVal Value As String)
                m_sTargetPhoneNumber = Value
            End Set
        End Property

        Public Property Message() As String
            Get
                Return m_sMessage
            End Get
            Set(ByVal Value As String)
                m_sMessage = Value
            End Set
        End Property

        Public Property Login() As String
            Get
                Return m_sLogin
            End Get
            Set(ByVal Value As String)
                m_sLogin = Value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return m_sPassword
            End Get
            Set(ByVal Value As String)
                m_sPassword = Value
            End Set
        End Property

        ''' <summary>Posts the message to the gateway; an error answer of the gateway is raised as WebException.</summary>
        Public Sub Send()
            Dim sUrl As String = ConfigurationManager.AppSettings(CLAVE_URL_PASARELA)
            If sUrl Is Nothing OrElse sUrl.Trim() = "" Then
                Throw New ConfigurationErrorsException("Falta la clave " & CLAVE_URL_PASARELA & " en la configuración.")
            End If
            Dim oCampos As New NameValueCollection()
            oCampos.Add("login", m_sLogin)
            oCampos.Add("password", m_sPassword)
            oCampos.Add("to", m_sTargetPhoneNumber)
            oCampos.Add("message", m_sMessage)
            Using oCliente As New WebClient()
                oCliente.Encoding = Text.Encoding.UTF8
                oCliente.UploadValues(sUrl, "POST", oCampos)
            End Using
        End Sub

    End Class

End Namespace
