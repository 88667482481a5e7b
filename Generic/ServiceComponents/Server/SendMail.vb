' Collects the parts of a mail in properties and list fields, then builds and sends it only when
' Send is called, so everything must be set before that. Send splits the recipient text and each
' blind-copy entry into separate addresses through Direcciones, and sets UTF-8 for subject and
' body. It attaches each listed file by path and hands the message to an SmtpClient that Cliente
' builds from MailServer. The message and client are disposed after each send, but the lists stay
' on the instance, so a second Send repeats the same attachments and blind copies.
Imports System.Net.Mail

Namespace Generic.ServiceComponents.Server

    ''' <summary>
    ''' Sends one mail through the SMTP server MailServer ("host" or "host:port"). ToPerson may hold
    ''' several addresses separated by ";" or ",".
    ''' </summary>
    Public Class SendMail

        Public Enum MessageTypes
            Text = 0
            ''' <summary>
            ''' IdFormatHTML shares this value 1, so either name makes Send produce an HTML body.
            ''' </summary>
            HTML = 1
            ''' <summary>HTML under the name the avisos give it.</summary>
            IdFormatHTML = HTML
        End Enum

        Private Const PUERTO_SMTP As Integer = 25

        Private m_sFrom As String
        Private m_sToPerson As String
        Private m_sSubject As String
        Private m_sMessage As String
        Private m_sMailServer As String
        Private m_iMessageType As MessageTypes = MessageTypes.Text
        ''' <summary>
        ''' Paths of files to attach; each file is opened only when Send runs.
        ''' </summary>
        Private ReadOnly m_oAdjuntos As New List(Of String)
        ''' <summary>
        ''' Blind-copy entries; each entry may itself hold several addresses separated by ";" or
        ''' ",".
        ''' </summary>
        Private ReadOnly m_oOcultos As New List(Of String)

        Public Property From() As String
            Get
                Return m_sFrom
            End Get
            Set(ByVal Value As String)
                m_sFrom = Value
            End Set
        End Property

        Public Property ToPerson() As String
            Get
                Return m_sToPerson
            End Get
            Set(ByVal Value As String)
                m_sToPerson = Value
            End Set
        End Property

        Public Property Subject() As String
            Get
                Return m_sSubject
            End Get
            Set(ByVal Value As String)
                m_sSubject = Value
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

        Public Property MailServer() As String
            Get
                Return m_sMailServer
            End Get
            Set(ByVal Value As String)
                m_sMailServer = Value
            End Set
        End Property

        Public Property MessageType() As MessageTypes
            Get
                Return m_iMessageType
            End Get
            Set(ByVal Value As MessageTypes)
                m_iMessageType = Value
            End Set
        End Property

        Public Sub AddAttachment(ByVal sRutaFichero As String)
            m_oAdjuntos.Add(sRutaFichero)
        End Sub

        ''' <summary>Adds a blind copy address.</summary>
        Public Sub AddBccMail(ByVal sDireccion As String)
            m_oOcultos.Add(sDireccion)
        End Sub

        Public Sub Send()
            Using oMensaje As New MailMessage()
                ' MailAddress rejects a missing or malformed From with an exception before any
                ' recipient is added.
                oMensaje.From = New MailAddress(m_sFrom)
                For Each sDireccion As String In Direcciones(m_sToPerson)
                    oMensaje.To.Add(sDireccion)
                Next
                For Each sOculto As String In m_oOcultos
                    ' Each blind-copy entry is split like ToPerson, so AddBccMail("a@x;b@y") adds
                    ' two blind copies.
                    For Each sDireccion As String In Direcciones(sOculto)
                        oMensaje.Bcc.Add(sDireccion)
                    Next
                Next
                oMensaje.Subject = m_sSubject
                oMensaje.Body = m_sMessage
                ' Only the value 1 (HTML or IdFormatHTML) gives an HTML body; Text and any other
                ' value give plain text.
                oMensaje.IsBodyHtml = (m_iMessageType = MessageTypes.HTML)
                oMensaje.BodyEncoding = Text.Encoding.UTF8
                oMensaje.SubjectEncoding = Text.Encoding.UTF8
                For Each sAdjunto As String In m_oAdjuntos
                    ' The Attachment opens the file by its path here; disposing the message at the
                    ' end of the outer Using releases it.
                    oMensaje.Attachments.Add(New Attachment(sAdjunto))
                Next
                Using oCliente As SmtpClient = Cliente()
                    oCliente.Send(oMensaje)
                End Using
            End Using
        End Sub

        Private Function Cliente() As SmtpClient
            Dim sServidor As String = m_sMailServer
            Dim iPuerto As Integer = PUERTO_SMTP
            ' The last colon is taken, so "smtp.host:587" gives host "smtp.host" and port 587. A
            ' name without a colon, or with its only colon at position 0, keeps port 25, and a
            ' non-numeric port makes CInt throw.
            Dim iDosPuntos As Integer = sServidor.LastIndexOf(":"c)
            If iDosPuntos > 0 Then
                iPuerto = CInt(sServidor.Substring(iDosPuntos + 1))
                sServidor = sServidor.Substring(0, iDosPuntos)
            End If
            Return New SmtpClient(sServidor, iPuerto)
        End Function

        Private Shared Function Direcciones(ByVal sLista As String) As List(Of String)
            Dim oLista As New List(Of String)
            ' A Nothing list yields no addresses, so an unset ToPerson leaves only the blind
            ' copies as recipients.
            If sLista Is Nothing Then Return oLista
            ' Splitting on both separators and dropping blank pieces turns " a@x ; ,b@y" into
            ' "a@x" and "b@y". The lone space piece survives RemoveEmptyEntries but is skipped
            ' after trimming.
            For Each sDireccion As String In sLista.Split(New Char() {";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                If sDireccion.Trim() <> "" Then oLista.Add(sDireccion.Trim())
            Next
            Return oLista
        End Function

    End Class

End Namespace
