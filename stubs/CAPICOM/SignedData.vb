' Stand-in for CAPICOM's SignedData and Signer: PKCS#7 signatures made and checked with SignedCms (System.Security).
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Namespace CAPICOM

    ''' <summary>Who signs: a certificate that holds its private key.</summary>
    Public Class Signer
        Public Property Certificate() As Certificate
    End Class

    ''' <summary>The signers of the signature last verified, numbered from 1.</summary>
    Public Class Signers
        Friend ReadOnly Items As New List(Of Signer)

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Signer
            Get
                Return Items(iIndex - 1)
            End Get
        End Property
    End Class

    ''' <summary>Signs its text Content (as UTF-16 bytes) and checks signatures over it.</summary>
    Public Class SignedData

        Private m_oCertificates As New Certificates
        Private m_oSigners As New Signers

        Public Property Content() As String

        ''' <summary>The certificates carried by the signature last verified.</summary>
        Public ReadOnly Property Certificates() As Certificates
            Get
                Return m_oCertificates
            End Get
        End Property

        ''' <summary>Who made the signature last verified.</summary>
        Public ReadOnly Property Signers() As Signers
            Get
                Return m_oSigners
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
            m_oSigners = New Signers
            For Each oInfo As SignerInfo In oCms.SignerInfos
                m_oSigners.Items.Add(New Signer With {.Certificate = New Certificate(oInfo.Certificate)})
            Next
        End Sub

        ''' <summary>The UTF-16 code units of Content as they are (CAPICOM takes a BSTR's bytes): none is replaced.</summary>
        Private Function ContentBytes() As Byte()
            Dim aChars As Char() = If(Content, "").ToCharArray()
            Dim aBytes(aChars.Length * 2 - 1) As Byte
            Buffer.BlockCopy(aChars, 0, aBytes, 0, aBytes.Length)
            Return aBytes
        End Function

        ''' <summary>Base64 in lines, as the program expects (it strips the line ends itself).</summary>
        Friend Shared Function Encode(ByVal aData As Byte(), ByVal iEncoding As CAPICOM_ENCODING_TYPE) As String
            Return Convert.ToBase64String(aData, Base64FormattingOptions.InsertLineBreaks) & Environment.NewLine
        End Function

    End Class

End Namespace
