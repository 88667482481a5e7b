' Stand-in for CAPICOM's SignedData and Signer: PKCS#7 signatures made and checked with SignedCms (System.Security).
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Namespace CAPICOM

    ''' <summary>Who signs: a certificate that holds its private key.</summary>
    Public Class Signer
        Public Property Certificate() As Certificate
    End Class

    ''' <summary>Signs its text Content (as UTF-16 bytes) and checks signatures over it.</summary>
    Public Class SignedData

        Private m_oCertificates As New Certificates

        Public Property Content() As String

        ''' <summary>The certificates carried by the signature last verified.</summary>
        Public ReadOnly Property Certificates() As Certificates
            Get
                Return m_oCertificates
            End Get
        End Property

        Public Function Sign(ByVal oSigner As Signer, Optional ByVal bDetached As Boolean = False, Optional ByVal iEncoding As CAPICOM_ENCODING_TYPE = CAPICOM_ENCODING_TYPE.CAPICOM_ENCODE_BASE64) As String
            Dim oCms As New SignedCms(New ContentInfo(ContentBytes()), bDetached)
            Dim oCmsSigner As New CmsSigner(oSigner.Certificate.X509)
            oCmsSigner.IncludeOption = X509IncludeOption.EndCertOnly
            oCms.ComputeSignature(oCmsSigner, True)
            Return Encode(oCms.Encode(), iEncoding)
        End Function

        ''' <summary>Throws CryptographicException when the signature does not fit the content (or, when asked, the certificate is not trusted).</summary>
        Public Sub Verify(ByVal sSignedMessage As String, Optional ByVal bDetached As Boolean = False, Optional ByVal iVerifyFlag As CAPICOM_SIGNED_DATA_VERIFY_FLAG = CAPICOM_SIGNED_DATA_VERIFY_FLAG.CAPICOM_VERIFY_SIGNATURE_AND_CERTIFICATE)
            Dim oCms As SignedCms
            If bDetached Then
                oCms = New SignedCms(New ContentInfo(ContentBytes()), True)
            Else
                oCms = New SignedCms()
            End If
            oCms.Decode(Convert.FromBase64String(sSignedMessage))
            oCms.CheckSignature(iVerifyFlag = CAPICOM_SIGNED_DATA_VERIFY_FLAG.CAPICOM_VERIFY_SIGNATURE_ONLY)
            If Not bDetached Then Content = System.Text.Encoding.Unicode.GetString(oCms.ContentInfo.Content)
            m_oCertificates = New Certificates(oCms.Certificates)
        End Sub

        Private Function ContentBytes() As Byte()
            Return System.Text.Encoding.Unicode.GetBytes(If(Content, ""))
        End Function

        ''' <summary>Base64 in lines, as the program expects (it strips the line ends itself).</summary>
        Friend Shared Function Encode(ByVal aData As Byte(), ByVal iEncoding As CAPICOM_ENCODING_TYPE) As String
            Return Convert.ToBase64String(aData, Base64FormattingOptions.InsertLineBreaks) & Environment.NewLine
        End Function

    End Class

End Namespace
