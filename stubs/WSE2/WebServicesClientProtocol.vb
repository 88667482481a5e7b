' Stand-in for WSE 2.0's WebServicesClientProtocol, SoapContext and DIME attachments: a SoapHttpClientProtocol whose
' request and response contexts hold attachments. On the wire the attachments travel inside the SOAP envelope, in a
' header <Adjuntos xmlns="urn:wse2-standin:adjuntos"><Adjunto Tipo="ZIP">base64</Adjunto></Adjuntos> (not DIME records);
' a server reads them from RequestSoapContext.Current and answers its own in ResponseSoapContext.Current.
Imports System.Xml

Namespace Microsoft.Web.Services2

    ''' <summary>A SOAP client proxy base with a context for the request being sent and one for the response received.</summary>
    Public Class WebServicesClientProtocol
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public ReadOnly Property RequestSoapContext() As New SoapContext
        Public ReadOnly Property ResponseSoapContext() As New SoapContext

        Protected Overrides Function GetWriterForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As XmlWriter
            Dim oEscritor As XmlWriter = MyBase.GetWriterForMessage(message, bufferSize)
            If RequestSoapContext.Attachments.Count = 0 Then Return oEscritor
            Return New EscritorConAdjuntos(oEscritor, RequestSoapContext.Attachments)
        End Function

        Protected Overrides Function GetReaderForMessage(ByVal message As System.Web.Services.Protocols.SoapClientMessage, ByVal bufferSize As Integer) As XmlReader
            Dim oSobre As New XmlDocument()
            oSobre.Load(message.Stream)
            ResponseSoapContext.Attachments.Clear()
            Adjuntos.Leer(oSobre, ResponseSoapContext.Attachments)
            Return New XmlTextReader(New IO.StringReader(oSobre.OuterXml))
        End Function

    End Class

    Public Class SoapContext
        Public ReadOnly Property Attachments() As New Dime.DimeAttachmentCollection
    End Class

    ''' <summary>The context of the request a server is answering (on the server's thread).</summary>
    Public NotInheritable Class RequestSoapContext
        ''' <summary>
        ''' Each thread gets its own context, created on first use, so Current is never Nothing
        ''' here. Attachments stay in it from one request to the next on that thread until cleared.
        ''' In WSE 2.0 the context belongs to the web service request being answered.
        ''' </summary>
        <ThreadStatic> Private Shared s_oActual As SoapContext
        Public Shared ReadOnly Property Current() As SoapContext
            Get
                If s_oActual Is Nothing Then s_oActual = New SoapContext
                Return s_oActual
            End Get
        End Property
    End Class

    ''' <summary>The context of the response a server is sending (on the server's thread).</summary>
    Public NotInheritable Class ResponseSoapContext
        <ThreadStatic> Private Shared s_oActual As SoapContext
        Public Shared ReadOnly Property Current() As SoapContext
            Get
                If s_oActual Is Nothing Then s_oActual = New SoapContext
                Return s_oActual
            End Get
        End Property
    End Class

    ''' <summary>The header that carries the attachments inside the envelope.</summary>
    Public NotInheritable Class Adjuntos
        Public Const NAMESPACE_ADJUNTOS As String = "urn:wse2-standin:adjuntos"
        Public Const SOAP_ENV As String = "http://schemas.xmlsoap.org/soap/envelope/"

        Public Shared Sub Escribir(ByVal oEscritor As XmlWriter, ByVal oAdjuntos As Dime.DimeAttachmentCollection)
            oEscritor.WriteStartElement("Adjuntos", NAMESPACE_ADJUNTOS)
            For Each oAdjunto As Dime.DimeAttachment In oAdjuntos
                Dim abDatos() As Byte
                Using oMemoria As New IO.MemoryStream()
                    If oAdjunto.Stream.CanSeek Then oAdjunto.Stream.Position = 0
                    oAdjunto.Stream.CopyTo(oMemoria)
                    abDatos = oMemoria.ToArray()
                End Using
                oEscritor.WriteStartElement("Adjunto", NAMESPACE_ADJUNTOS)
                oEscritor.WriteAttributeString("Tipo", oAdjunto.Type)
                oEscritor.WriteBase64(abDatos, 0, abDatos.Length)
                oEscritor.WriteEndElement()
            Next
            oEscritor.WriteEndElement()
        End Sub

        ''' <summary>Takes the attachments out of the envelope's header into the collection.</summary>
        Public Shared Sub Leer(ByVal oSobre As XmlDocument, ByVal oAdjuntos As Dime.DimeAttachmentCollection)
            Dim oNs As New XmlNamespaceManager(oSobre.NameTable)
            oNs.AddNamespace("soap", SOAP_ENV)
            oNs.AddNamespace("a", NAMESPACE_ADJUNTOS)
            Dim oCabecera As XmlElement = CType(oSobre.SelectSingleNode("/soap:Envelope/soap:Header/a:Adjuntos", oNs), XmlElement)
            If oCabecera Is Nothing Then Return
            For Each oAdjunto As XmlElement In oCabecera.SelectNodes("a:Adjunto", oNs)
                oAdjuntos.Add(New Dime.DimeAttachment(oAdjunto.GetAttribute("Tipo"), Dime.TypeFormat.MediaType, New IO.MemoryStream(Convert.FromBase64String(oAdjunto.InnerText))))
            Next
            Dim oHeader As XmlNode = oCabecera.ParentNode
            ' Removes the whole soap:Header, not only the attachments' block, so any other header
            ' the server sent never reaches the proxy. WSE 2.0 carries attachments outside the
            ' envelope and removes no header for them.
            oHeader.ParentNode.RemoveChild(oHeader)
        End Sub
    End Class

    ''' <summary>Writes the envelope as given, with the attachments' header put before its Body.</summary>
    Friend Class EscritorConAdjuntos
        Inherits XmlWriter
        Private ReadOnly m_oInterior As XmlWriter
        Private ReadOnly m_oAdjuntos As Dime.DimeAttachmentCollection

        Public Sub New(ByVal oInterior As XmlWriter, ByVal oAdjuntos As Dime.DimeAttachmentCollection)
            m_oInterior = oInterior
            m_oAdjuntos = oAdjuntos
        End Sub

        Public Overrides Sub WriteStartElement(ByVal prefix As String, ByVal localName As String, ByVal ns As String)
            If localName = "Body" AndAlso ns = Adjuntos.SOAP_ENV AndAlso m_oAdjuntos.Count > 0 Then
                m_oInterior.WriteStartElement(prefix, "Header", ns)
                Adjuntos.Escribir(m_oInterior, m_oAdjuntos)
                m_oInterior.WriteEndElement()
            End If
            m_oInterior.WriteStartElement(prefix, localName, ns)
        End Sub
        Public Overrides ReadOnly Property WriteState() As WriteState
            Get
                Return m_oInterior.WriteState
            End Get
        End Property
        Public Overrides Sub WriteStartDocument()
            m_oInterior.WriteStartDocument()
        End Sub
        Public Overrides Sub WriteStartDocument(ByVal standalone As Boolean)
            m_oInterior.WriteStartDocument(standalone)
        End Sub
        Public Overrides Sub WriteEndDocument()
            m_oInterior.WriteEndDocument()
        End Sub
        Public Overrides Sub WriteDocType(ByVal name As String, ByVal pubid As String, ByVal sysid As String, ByVal subset As String)
            m_oInterior.WriteDocType(name, pubid, sysid, subset)
        End Sub
        Public Overrides Sub WriteEndElement()
            m_oInterior.WriteEndElement()
        End Sub
        Public Overrides Sub WriteFullEndElement()
            m_oInterior.WriteFullEndElement()
        End Sub
        Public Overrides Sub WriteStartAttribute(ByVal prefix As String, ByVal localName As String, ByVal ns As String)
            m_oInterior.WriteStartAttribute(prefix, localName, ns)
        End Sub
        Public Overrides Sub WriteEndAttribute()
            m_oInterior.WriteEndAttribute()
        End Sub
        Public Overrides Sub WriteCData(ByVal text As String)
            m_oInterior.WriteCData(text)
        End Sub
        Public Overrides Sub WriteComment(ByVal text As String)
            m_oInterior.WriteComment(text)
        End Sub
        Public Overrides Sub WriteProcessingInstruction(ByVal name As String, ByVal text As String)
            m_oInterior.WriteProcessingInstruction(name, text)
        End Sub
        Public Overrides Sub WriteEntityRef(ByVal name As String)
            m_oInterior.WriteEntityRef(name)
        End Sub
        Public Overrides Sub WriteCharEntity(ByVal ch As Char)
            m_oInterior.WriteCharEntity(ch)
        End Sub
        Public Overrides Sub WriteWhitespace(ByVal ws As String)
            m_oInterior.WriteWhitespace(ws)
        End Sub
        Public Overrides Sub WriteString(ByVal text As String)
            m_oInterior.WriteString(text)
        End Sub
        Public Overrides Sub WriteSurrogateCharEntity(ByVal lowChar As Char, ByVal highChar As Char)
            m_oInterior.WriteSurrogateCharEntity(lowChar, highChar)
        End Sub
        Public Overrides Sub WriteChars(ByVal buffer() As Char, ByVal index As Integer, ByVal count As Integer)
            m_oInterior.WriteChars(buffer, index, count)
        End Sub
        Public Overrides Sub WriteRaw(ByVal buffer() As Char, ByVal index As Integer, ByVal count As Integer)
            m_oInterior.WriteRaw(buffer, index, count)
        End Sub
        Public Overrides Sub WriteRaw(ByVal data As String)
            m_oInterior.WriteRaw(data)
        End Sub
        Public Overrides Sub WriteBase64(ByVal buffer() As Byte, ByVal index As Integer, ByVal count As Integer)
            m_oInterior.WriteBase64(buffer, index, count)
        End Sub
        Public Overrides Sub Flush()
            m_oInterior.Flush()
        End Sub
        Public Overrides Function LookupPrefix(ByVal ns As String) As String
            Return m_oInterior.LookupPrefix(ns)
        End Function
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then m_oInterior.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Namespace

Namespace Microsoft.Web.Services2.Dime

    Public Enum TypeFormat
        Unchanged = 0
        MediaType = 1
    End Enum

    ''' <summary>A file or stream sent beside a SOAP message, with its type.</summary>
    Public Class DimeAttachment
        Public Sub New(ByVal sType As String, ByVal iTypeFormat As TypeFormat, ByVal oStream As IO.Stream)
            Type = sType
            Me.TypeFormat = iTypeFormat
            Stream = oStream
        End Sub
        Public Property Type() As String
        Public Property TypeFormat() As TypeFormat
        Public Property Stream() As IO.Stream
    End Class

    Public Class DimeAttachmentCollection
        Inherits System.Collections.ObjectModel.Collection(Of DimeAttachment)
    End Class

End Namespace
