' Stand-in for WSE 2.0's WebServicesClientProtocol, SoapContext and DIME attachments: a SoapHttpClientProtocol whose
' request and response contexts hold attachments. The DIME wire format is not written here: attachments stay in the contexts.
Namespace Microsoft.Web.Services2

    ''' <summary>A SOAP client proxy base with a context for the request being sent and one for the response received.</summary>
    Public Class WebServicesClientProtocol
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public ReadOnly Property RequestSoapContext() As New SoapContext
        Public ReadOnly Property ResponseSoapContext() As New SoapContext

    End Class

    Public Class SoapContext
        Public ReadOnly Property Attachments() As New Dime.DimeAttachmentCollection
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
