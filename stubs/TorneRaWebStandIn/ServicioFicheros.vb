' Stands in for the college's WCF file service behind 020's proxy MtomServiceTortafen (IService: UploadFile,
' DownloadFile; the address is the client endpoint of 021's App.config, on this host). The file of a document that
' TorneRa sends (RemoteFileInfo: FileName, the path relative to the documents' folder, and its bytes; DownloadRequest names it too) is stored on the
' server side where RemoteFileServer keeps and reads the documents (RemoteDocStructPathServer), and DownloadFile gives
' a file of that folder back. The messages are SOAP 1.1 text (Mono's MTOM encoder drops a stream's bytes).
Imports System.Text
Imports System.Xml
Imports Generic.ServiceComponents

Public Module ServicioFicheros

    Private Const TEMPURI As String = "http://tempuri.org/"
    Private Const ACCION As String = "http://tempuri.org/IService/"

    ''' <summary>True when the request's SOAPAction is one of the file service's operations.</summary>
    Public Function EsOperacion(ByVal sSoapAction As String) As Boolean
        Return sSoapAction IsNot Nothing AndAlso sSoapAction.Trim(""""c).StartsWith(ACCION)
    End Function

    ''' <summary>The work of the operation: the response's envelope.</summary>
    Public Function Operar(ByVal sSoapAction As String, ByVal oSobre As XmlDocument) As Byte()
        Dim oNs As New XmlNamespaceManager(oSobre.NameTable)
        oNs.AddNamespace("soap", "http://schemas.xmlsoap.org/soap/envelope/")
        oNs.AddNamespace("t", TEMPURI)
        Dim sNombre As String = oSobre.SelectSingleNode("//t:FileName", oNs).InnerText
        Dim sRuta As String = RutaServidor(sNombre)
        Console.WriteLine("IService." & sSoapAction.Trim(""""c).Substring(ACCION.Length) & " " & sNombre)
        Select Case sSoapAction.Trim(""""c).Substring(ACCION.Length)
            Case "UploadFile"
                Directory.CreateDirectory(Path.GetDirectoryName(sRuta))
                File.WriteAllBytes(sRuta, Convert.FromBase64String(oSobre.SelectSingleNode("//soap:Body/t:RemoteFileInfo/t:FileByteStream", oNs).InnerText))
                Return Sobre("", "<Result xmlns=""" & TEMPURI & """><sResult>&lt;OK/&gt;</sResult></Result>")
            Case "DownloadFile"
                Dim abContenido() As Byte = File.ReadAllBytes(sRuta)
                Dim sCabecera As String = "<FileName xmlns=""" & TEMPURI & """>" & Security.SecurityElement.Escape(sNombre) & "</FileName>" & _
                    "<IdentityUser xmlns=""" & TEMPURI & """>" & oSobre.SelectSingleNode("//soap:Header/t:IdentityUser", oNs).InnerText & "</IdentityUser>" & _
                    "<Length xmlns=""" & TEMPURI & """>" & abContenido.Length & "</Length>" & _
                    "<UserConected xmlns=""" & TEMPURI & """>" & Security.SecurityElement.Escape(oSobre.SelectSingleNode("//soap:Header/t:UserConected", oNs).InnerText) & "</UserConected>"
                Return Sobre(sCabecera, "<RemoteFileInfo xmlns=""" & TEMPURI & """><FileByteStream>" & Convert.ToBase64String(abContenido) & "</FileByteStream></RemoteFileInfo>")
            Case Else
                Throw New NotSupportedException("Operación no atendida: " & sSoapAction)
        End Select
    End Function

    ''' <summary>The file's path under the documents' folder of the server (the path as the client names it, relative to it).</summary>
    Private Function RutaServidor(ByVal sNombre As String) As String
        Dim sBase As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("RemoteDocStructPathServer")
        Dim sRuta As String = Path.GetFullPath(Path.Combine(sBase, sNombre.Replace("\"c, Path.DirectorySeparatorChar)))
        If Not sRuta.StartsWith(Path.GetFullPath(sBase) & Path.DirectorySeparatorChar) Then Throw New UnauthorizedAccessException(sNombre)
        Return sRuta
    End Function

    Private Function Sobre(ByVal sCabecera As String, ByVal sCuerpo As String) As Byte()
        Return New UTF8Encoding(False).GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><s:Envelope xmlns:s=""http://schemas.xmlsoap.org/soap/envelope/"">" & _
            If(sCabecera = "", "", "<s:Header>" & sCabecera & "</s:Header>") & "<s:Body>" & sCuerpo & "</s:Body></s:Envelope>")
    End Function

End Module
