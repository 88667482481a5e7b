' Stand-in for the mail server (SMTP) that the setting ServidorCorreo names: it listens on this machine
' (localhost and the port given), answers the SMTP conversation of System.Net.Mail and keeps each
' message it takes (sender, recipients, headers and decoded text) in Mensajes, and as an .eml file in Carpeta
' when one is set; it refuses (550) the recipients listed in Rechazados, as a server that has no such mailbox.
Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class SmtpServer
    Implements IDisposable

    Private ReadOnly m_oListener As TcpListener
    Private ReadOnly m_oMensajes As New List(Of MensajeRecibido)

    ''' <summary>The addresses it answers 550 to at RCPT TO.</summary>
    Public ReadOnly Property Rechazados As New List(Of String)

    ''' <summary>When set, the folder where each message taken is also written (its DATA, as an .eml file).</summary>
    Public Property Carpeta As String

    Public Sub New(ByVal iPuerto As Integer)
        m_oListener = New TcpListener(IPAddress.Loopback, iPuerto)
        m_oListener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        m_oListener.Start()
        Dim oHilo As New Thread(AddressOf Escuchar)
        oHilo.IsBackground = True
        oHilo.Start()
    End Sub

    ''' <summary>The messages taken so far, in the order they came.</summary>
    Public ReadOnly Property Mensajes() As List(Of MensajeRecibido)
        Get
            SyncLock m_oMensajes
                Return New List(Of MensajeRecibido)(m_oMensajes)
            End SyncLock
        End Get
    End Property

    Private Sub Escuchar()
        Try
            Do
                Dim oCliente As TcpClient = m_oListener.AcceptTcpClient()
                Dim oHilo As New Thread(Sub() Conversar(oCliente))
                oHilo.IsBackground = True
                oHilo.Start()
            Loop
        Catch ex As SocketException
            ' Stop closed the listener.
        Catch ex As ObjectDisposedException
        Catch ex As InvalidOperationException
        End Try
    End Sub

    ''' <summary>One SMTP session: HELO/EHLO, MAIL FROM, RCPT TO, DATA up to the line ".", QUIT.</summary>
    Private Sub Conversar(ByVal oCliente As TcpClient)
        Using oCliente
            Dim oStream As NetworkStream = oCliente.GetStream()
            Dim oLector As New StreamReader(oStream, Encoding.ASCII)
            Dim oEscritor As New StreamWriter(oStream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
            Dim oMensaje As New MensajeRecibido()
            oEscritor.WriteLine("220 localhost SMTP stand-in")
            Do
                Dim sLinea As String = oLector.ReadLine()
                If sLinea Is Nothing Then Exit Do
                Dim sOrden As String = sLinea.ToUpperInvariant()
                ' EHLO is answered with a bare 250 that offers no extensions, so STARTTLS, AUTH
                ' and SIZE are never advertised and draw 502 here, unlike servers that support
                ' them.
                If sOrden.StartsWith("EHLO") OrElse sOrden.StartsWith("HELO") Then
                    oEscritor.WriteLine("250 localhost")
                ElseIf sOrden.StartsWith("MAIL FROM:") Then
                    oMensaje.De = Direccion(sLinea.Substring(10))
                    oEscritor.WriteLine("250 OK")
                ElseIf sOrden.StartsWith("RCPT TO:") Then
                    Dim sPara As String = Direccion(sLinea.Substring(8))
                    If Rechazados.Contains(sPara, StringComparer.OrdinalIgnoreCase) Then
                        oEscritor.WriteLine("550 No such user here")
                    Else
                        oMensaje.Para.Add(sPara)
                        oEscritor.WriteLine("250 OK")
                    End If
                ElseIf sOrden = "DATA" Then
                    ' DATA is taken even with no MAIL FROM or accepted RCPT TO before it, storing
                    ' a message whose De is Nothing and whose Para is empty. SMTP refuses DATA out
                    ' of that order (503, or 554 with no valid recipient).
                    oEscritor.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    Dim sDatos As New StringBuilder()
                    Do
                        Dim sDato As String = oLector.ReadLine()
                        ' A connection that ends before the lone "." still has its partial text
                        ' read, written to Carpeta and kept in Mensajes. SMTP only takes a message
                        ' once the "." line arrives.
                        If sDato Is Nothing OrElse sDato = "." Then Exit Do
                        If sDato.StartsWith("..") Then sDato = sDato.Substring(1)
                        sDatos.Append(sDato).Append(vbCrLf)
                    Loop
                    oMensaje.Leer(sDatos.ToString())
                    If Carpeta IsNot Nothing Then
                        Directory.CreateDirectory(Carpeta)
                        File.WriteAllText(Path.Combine(Carpeta, Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & Guid.NewGuid().ToString("N").Substring(0, 6) & ".eml"), _
                            "X-Envelope-From: " & oMensaje.De & vbCrLf & "X-Envelope-To: " & String.Join(", ", oMensaje.Para) & vbCrLf & sDatos.ToString())
                    End If
                    SyncLock m_oMensajes
                        m_oMensajes.Add(oMensaje)
                    End SyncLock
                    oMensaje = New MensajeRecibido()
                    oEscritor.WriteLine("250 OK queued")
                ElseIf sOrden = "QUIT" Then
                    oEscritor.WriteLine("221 Bye")
                    Exit Do
                ElseIf sOrden = "RSET" Then
                    oMensaje = New MensajeRecibido()
                    oEscritor.WriteLine("250 OK")
                ElseIf sOrden = "NOOP" Then
                    oEscritor.WriteLine("250 OK")
                Else
                    oEscritor.WriteLine("502 Command not implemented")
                End If
            Loop
        End Using
    End Sub

    Private Shared Function Direccion(ByVal sTexto As String) As String
        Return sTexto.Trim().TrimStart("<"c).Split(">"c)(0).Trim()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oListener.Stop()
    End Sub

End Class

''' <summary>One message the stand-in took: its envelope, its headers and its text decoded.</summary>
Public Class MensajeRecibido

    Public Property De As String
    Public ReadOnly Property Para As New List(Of String)
    Public ReadOnly Property Cabeceras As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Property Cuerpo As String

    ''' <summary>Splits the DATA text into headers and body, and decodes a base64 or quoted-printable body.</summary>
    Friend Sub Leer(ByVal sDatos As String)
        Dim iFinCabeceras As Integer = sDatos.IndexOf(vbCrLf & vbCrLf)
        Dim sCabeceras As String = If(iFinCabeceras < 0, sDatos, sDatos.Substring(0, iFinCabeceras))
        Dim sCuerpo As String = If(iFinCabeceras < 0, "", sDatos.Substring(iFinCabeceras + 4))
        Dim sUltima As String = Nothing
        For Each sLinea As String In sCabeceras.Split(New String() {vbCrLf}, StringSplitOptions.None)
            If sLinea.Length > 0 AndAlso Char.IsWhiteSpace(sLinea(0)) AndAlso sUltima IsNot Nothing Then
                Cabeceras(sUltima) &= " " & sLinea.Trim()
            ElseIf sLinea.Contains(":") Then
                sUltima = sLinea.Substring(0, sLinea.IndexOf(":"c))
                Cabeceras(sUltima) = sLinea.Substring(sLinea.IndexOf(":"c) + 1).Trim()
            End If
        Next
        Dim sCodificacion As String = Nothing
        Cabeceras.TryGetValue("Content-Transfer-Encoding", sCodificacion)
        Dim oJuego As Encoding = Encoding.UTF8
        Select Case If(sCodificacion, "").ToLowerInvariant()
            Case "base64"
                Cuerpo = oJuego.GetString(Convert.FromBase64String(sCuerpo.Replace(vbCrLf, "")))
            Case "quoted-printable"
                Cuerpo = oJuego.GetString(DecodificarQuotedPrintable(sCuerpo))
            Case Else
                Cuerpo = sCuerpo
        End Select
    End Sub

    Private Shared Function DecodificarQuotedPrintable(ByVal sTexto As String) As Byte()
        Dim oBytes As New List(Of Byte)
        Dim sUnido As String = sTexto.Replace("=" & vbCrLf, "")
        Dim i As Integer = 0
        While i < sUnido.Length
            If sUnido(i) = "="c AndAlso i + 2 < sUnido.Length Then
                oBytes.Add(Convert.ToByte(sUnido.Substring(i + 1, 2), 16))
                i += 3
            Else
                oBytes.AddRange(Encoding.UTF8.GetBytes(sUnido(i).ToString()))
                i += 1
            End If
        End While
        Return oBytes.ToArray()
    End Function

End Class
