' Sends an HTML email through the SendMail component. The mail server, sender and BCC account come
' from application settings. Before sending, the body is rewritten so that an empty placeholder
' span holds a read-confirmation image and text. EnviaCorreoHtml configures the sender and calls
' PreparaMailAMandar to build the body. Both methods log unexpected errors and rethrow them as
' LogSavedException, and they pass an already-logged LogSavedException through unchanged, so each
' error is logged once.
Imports Generic.Log.Server
Imports Generic.ServiceComponents.Server.SendMail

Public Class EnvioCorreoHtml

    Private Const m_BCC_CUENTA_KEY As String = "CuentaCorreoBcc"
    Private Const m_FROM_CUENTA_KEY As String = "CuentaCorreoFrom"
    Private Const m_SERVIDOR_CORREO_KEY As String = "ServidorCorreo"
    Private Const m_TOKEN_HTML_MENSAJE_ABRIR As String = "<span id=""Receipt"">"
    Private Const m_TOKEN_HTML_MENSAJE_CERRAR As String = "</span>"
    ''' <summary>
    ''' Only this exact empty span is searched for; the opening and closing constants rebuild it
    ''' around the inserted content.
    ''' </summary>
    Private Const m_TOKEN_HTML_MENSAJE As String = "<span id=""Receipt""></span>"

    ''' <summary>
    ''' These fields are reloaded from settings on every send and keep only the values of the last
    ''' call.
    ''' </summary>
    Private m_CuentaBcc As String
    Private m_ServidorCorreo As String
    Private m_CuentaFrom As String

    Public Sub EnviaCorreoHtml(ByVal sMensajeHTML As String, _
                                    ByVal sPara As String, _
                                    ByVal iIdiomaEnElQueVieneElMensaje As Generic.Resources.LanguagesClass.Languages, _
                                    ByVal sUrlParaConfirmarLectura As String)
        Try
            Dim oMailSender As New Generic.ServiceComponents.Server.SendMail()

            Me.m_CuentaBcc = System.Configuration.ConfigurationSettings.AppSettings(m_BCC_CUENTA_KEY)
            Me.m_ServidorCorreo = System.Configuration.ConfigurationSettings.AppSettings(m_SERVIDOR_CORREO_KEY)
            Me.m_CuentaFrom = System.Configuration.ConfigurationSettings.AppSettings(m_FROM_CUENTA_KEY)

            ' A missing setting leaves the component's own value untouched instead of assigning
            ' Nothing.
            If Not Me.m_ServidorCorreo Is Nothing Then
                oMailSender.MailServer = Me.m_ServidorCorreo
            End If

            If Not Me.m_CuentaFrom Is Nothing Then
                oMailSender.From = Me.m_CuentaFrom
            End If

            If Not Me.m_CuentaBcc Is Nothing Then
                oMailSender.AddBccMail(Me.m_CuentaBcc)
            End If

            oMailSender.Message = PreparaMailAMandar(sMensajeHTML, _
                                                        iIdiomaEnElQueVieneElMensaje, _
                                                        sUrlParaConfirmarLectura)


            oMailSender.MessageType = Generic.ServiceComponents.Server.SendMail.MessageTypes.HTML
            oMailSender.ToPerson = sPara
            oMailSender.Send()

        Catch ex_logsaved As Generic.Log.LogSavedException
            Throw ex_logsaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub

    Private Function PreparaMailAMandar(ByVal sMensajeHTML As String, _
                                    ByVal iIdiomaEnElQueVieneElMensaje As Generic.Resources.LanguagesClass.Languages, _
                                    ByVal sUrlParaConfirmarLectura As String) As String
        Dim iIndexMensaje As Integer
        ' Starts as the original message, so a body without the placeholder is returned unchanged.
        Dim oStringReturn As System.Text.StringBuilder = New System.Text.StringBuilder(sMensajeHTML)
        Try
            ' Only the first occurrence of the placeholder is replaced.
            iIndexMensaje = sMensajeHTML.IndexOf(m_TOKEN_HTML_MENSAJE)

            If Not iIndexMensaje = -1 Then
                oStringReturn = New System.Text.StringBuilder()
                oStringReturn.Append(sMensajeHTML.Substring(0, iIndexMensaje))
                oStringReturn.Append(m_TOKEN_HTML_MENSAJE_ABRIR)
                ' The 1x0 image points at the confirmation URL, so a client that loads images
                ' requests that URL when the mail is displayed.
                oStringReturn.Append("<img width=1 height=0 src=" & """" & sUrlParaConfirmarLectura & """" & ">")


                ' Languages other than these two get no text, only the image and the URL.
                Select Case iIdiomaEnElQueVieneElMensaje
                    Case Generic.Resources.LanguagesClass.Languages.Spanish
                        oStringReturn.Append("Por favor, pulse aquí para confirmar la lectura de este correo")
                    Case Generic.Resources.LanguagesClass.Languages.Galician
                        oStringReturn.Append("(GALLEGO) Por favor, pulse aquí para confirmar la lectura de este correo")
                End Select


                oStringReturn.Append(" " & sUrlParaConfirmarLectura)
                oStringReturn.Append(m_TOKEN_HTML_MENSAJE_CERRAR)
                ' The token is 26 characters long. For "A" + token + "B", the index is 1 and the
                ' suffix starts at 27, which yields "B".
                oStringReturn.Append(sMensajeHTML.Substring(iIndexMensaje + m_TOKEN_HTML_MENSAJE.Length))
            End If

        Catch ex_logsaved As Generic.Log.LogSavedException
            Throw ex_logsaved
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
        Return oStringReturn.ToString()
    End Function
End Class
