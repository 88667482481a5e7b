' Turns System.Net.WebExceptionStatus values, or their names as text, into localized messages
' taken from the resource pool, and tells whether a status name is one that has its own message.
' The two sWebErrorPersonalization overloads and bCombruebasiWebException cover the same fourteen
' statuses, so a name that yields True also has a dedicated message. Two further functions return
' fixed messages for exceeded send and receive attempts. Every function catches its own exceptions
' and logs them with SaveErrorInLogFile; after that it reaches its end without a Return, so the
' caller gets Nothing.
Imports Generic.Log.Server.LogServer
Imports System.Net.WebExceptionStatus
Imports Generic.Resources.ResourcesPool

Public Class ErrorPersonalization
    ''' <summary>
    ''' Retorna el Texto del error obtenido a partir del status 
    ''' </summary>
    ''' <param name="estado">Texto plano del status</param>
    ''' <returns>String</returns>
    Public Overloads Shared Function sWebErrorPersonalization(ByVal estado As System.Net.WebExceptionStatus)
        ' If GetString throws, the error is logged and the function returns Nothing, not a
        ' message.
        Try
            Dim sMensaje As String
            ' Each listed status has its own resource key, and every other status, Success
            ' included, falls back to TextWebExceptionElse. The key for ConnectionClosed is
            ' spelled TextWebExceptionConectionClosed and has to exist under that exact spelling.
            Select Case estado
                Case System.Net.WebExceptionStatus.ConnectFailure
                    sMensaje = GetString("TextWebExceptionConnectFailure")
                Case System.Net.WebExceptionStatus.ConnectionClosed
                    sMensaje = GetString("TextWebExceptionConectionClosed")
                Case System.Net.WebExceptionStatus.MessageLengthLimitExceeded
                    sMensaje = GetString("TextWebExceptionMessageLengthLimitExceeded")
                Case System.Net.WebExceptionStatus.NameResolutionFailure
                    sMensaje = GetString("TextWebExceptionNameResolutionFailure")
                Case System.Net.WebExceptionStatus.Pending
                    sMensaje = GetString("TextWebExceptionPending")
                Case System.Net.WebExceptionStatus.ProtocolError
                    sMensaje = GetString("TextWebExceptionProtocolError")
                Case System.Net.WebExceptionStatus.ProxyNameResolutionFailure
                    sMensaje = GetString("TextWebExceptionProxyNameResolutionFailure")
                Case System.Net.WebExceptionStatus.ReceiveFailure
                    sMensaje = GetString("TextWebExceptionReceiveFailure")
                Case System.Net.WebExceptionStatus.RequestCanceled
                    sMensaje = GetString("TextWebExceptionRequestCanceled")
                Case System.Net.WebExceptionStatus.SecureChannelFailure
                    sMensaje = GetString("TextWebExceptionSecureChannelFailure")
                Case System.Net.WebExceptionStatus.SendFailure
                    sMensaje = GetString("TextWebExceptionSendFailure")
                Case System.Net.WebExceptionStatus.ServerProtocolViolation
                    sMensaje = GetString("TextWebExceptionServerProtocolViolation")
                Case System.Net.WebExceptionStatus.Timeout
                    sMensaje = GetString("TextWebExceptionTimeout")
                Case System.Net.WebExceptionStatus.TrustFailure
                    sMensaje = GetString("TextWebExceptionTrustFailure")
                Case Else
                    sMensaje = GetString("TextWebExceptionElse")
            End Select
            Return sMensaje
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        End Try
    End Function

    ''' <summary>
    ''' Retorna el Texto del error obtenido a partir del status
    ''' </summary>
    ''' <param name="sEstado">Texto plano del status</param>
    ''' <returns>String</returns>
    Public Overloads Shared Function sWebErrorPersonalization(ByVal sEstado As String)
        Try
            Dim sMensaje As String
            ' The input is matched against the enum member names from ToString. For example,
            ' "Timeout" selects TextWebExceptionTimeout, while a numeric text such as "14" or any
            ' other unknown name ends in Case Else.
            Select Case sEstado
                Case System.Net.WebExceptionStatus.ConnectFailure.ToString
                    sMensaje = GetString("TextWebExceptionConnectFailure")
                Case System.Net.WebExceptionStatus.ConnectionClosed.ToString
                    sMensaje = GetString("TextWebExceptionConectionClosed")
                Case System.Net.WebExceptionStatus.MessageLengthLimitExceeded.ToString
                    sMensaje = GetString("TextWebExceptionMessageLengthLimitExceeded")
                Case System.Net.WebExceptionStatus.NameResolutionFailure.ToString
                    sMensaje = GetString("TextWebExceptionNameResolutionFailure")
                Case System.Net.WebExceptionStatus.Pending.ToString
                    sMensaje = GetString("TextWebExceptionPending")
                Case System.Net.WebExceptionStatus.ProtocolError.ToString
                    sMensaje = GetString("TextWebExceptionProtocolError")
                Case System.Net.WebExceptionStatus.ProxyNameResolutionFailure.ToString
                    sMensaje = GetString("TextWebExceptionProxyNameResolutionFailure")
                Case System.Net.WebExceptionStatus.ReceiveFailure.ToString
                    sMensaje = GetString("TextWebExceptionReceiveFailure")
                Case System.Net.WebExceptionStatus.RequestCanceled.ToString
                    sMensaje = GetString("TextWebExceptionRequestCanceled")
                Case System.Net.WebExceptionStatus.SecureChannelFailure.ToString
                    sMensaje = GetString("TextWebExceptionSecureChannelFailure")
                Case System.Net.WebExceptionStatus.SendFailure.ToString
                    sMensaje = GetString("TextWebExceptionSendFailure")
                Case System.Net.WebExceptionStatus.ServerProtocolViolation.ToString
                    sMensaje = GetString("TextWebExceptionServerProtocolViolation")
                Case System.Net.WebExceptionStatus.Timeout.ToString
                    sMensaje = GetString("TextWebExceptionTimeout")
                Case System.Net.WebExceptionStatus.TrustFailure.ToString
                    sMensaje = GetString("TextWebExceptionTrustFailure")
                ' An empty string also ends up here and gets the generic message.
                Case Else
                    sMensaje = GetString("TextWebExceptionElse")
            End Select
            Return sMensaje
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        End Try
    End Function
    ''' <summary>
    ''' Booleana que indica cual es su 
    ''' </summary>
    ''' <returns>Boolean</returns>
    Public Shared Function bCombruebasiWebException(ByVal sEstado As String)
        ' The name list must stay the same as the one in the string overload of
        ' sWebErrorPersonalization. If the two drift apart, a status could be reported as known
        ' yet still get only the generic message.
        Try
            Select Case sEstado
                Case System.Net.WebExceptionStatus.ConnectFailure.ToString
                    Return True
                Case System.Net.WebExceptionStatus.ConnectionClosed.ToString
                    Return True
                Case System.Net.WebExceptionStatus.MessageLengthLimitExceeded.ToString
                    Return True
                Case System.Net.WebExceptionStatus.NameResolutionFailure.ToString
                    Return True
                Case System.Net.WebExceptionStatus.Pending.ToString
                    Return True
                Case System.Net.WebExceptionStatus.ProtocolError.ToString
                    Return True
                Case System.Net.WebExceptionStatus.ProxyNameResolutionFailure.ToString
                    Return True
                Case System.Net.WebExceptionStatus.ReceiveFailure.ToString
                    Return True
                Case System.Net.WebExceptionStatus.RequestCanceled.ToString
                    Return True
                Case System.Net.WebExceptionStatus.SecureChannelFailure.ToString
                    Return True
                Case System.Net.WebExceptionStatus.SendFailure.ToString
                    Return True
                Case System.Net.WebExceptionStatus.ServerProtocolViolation.ToString
                    Return True
                Case System.Net.WebExceptionStatus.Timeout.ToString
                    Return True
                Case System.Net.WebExceptionStatus.TrustFailure.ToString
                    Return True
                ' Any name not listed, including "Success" or an empty string, gives False.
                Case Else
                    Return False
            End Select
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        End Try
    End Function
    ''' <summary>
    ''' Retorna el error de la aplicación devolviendo un error personalizado si se sobrepasa el número de intentos en el proceso de Envio
    ''' </summary>    
    ''' <returns>String</returns>
    Public Overloads Shared Function sLogErrorNumeroIntentosEnvioArchivoSuperado()
        ' Takes no input; the message is only the resource text
        ' TextMessageIntentosEnvioArchivoSuperados, and Nothing is returned if that lookup fails.
        Try
            Dim sMensaje As String
            sMensaje = GetString("TextMessageIntentosEnvioArchivoSuperados")
            Return sMensaje
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        End Try
    End Function
    ''' <summary>
    ''' Retorna el error de la aplicación devolviendo un error personalizado si se sobrepasa el número de intentos en el proceso de Recepción
    ''' </summary>
    ''' <returns>string</returns>
    Public Overloads Shared Function sLogErrorNumeroIntentosRecepcionArchivoSuperado()
        ' Does the same as the send-attempts function, but reads
        ' TextMessageIntentosRecepcionArchivoSuperados.
        Try
            Dim sMensaje As String
            sMensaje = GetString("TextMessageIntentosRecepcionArchivoSuperados")
            Return sMensaje
        Catch ex As Exception
            SaveErrorInLogFile(ex)
        End Try
    End Function
End Class
