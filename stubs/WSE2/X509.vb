' Stand-in for WSE 2.0's Microsoft.Web.Services2.Security.X509 (certificate with its keys, certificate store) on X509Certificate2 and X509Store.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Namespace Microsoft.Web.Services2.Security.X509

    ''' <summary>A certificate that gives its RSA public key and, when it has one, its private key.</summary>
    Public Class X509Certificate
        Inherits System.Security.Cryptography.X509Certificates.X509Certificate

        Private ReadOnly m_oCertificate As X509Certificate2

        Public Sub New(ByVal oCertificate As X509Certificate2)
            MyBase.New(oCertificate)
            m_oCertificate = oCertificate
        End Sub

        Public Shared Function CreateCertFromFile(ByVal sFileName As String) As X509Certificate
            Return New X509Certificate(New X509Certificate2(sFileName))
        End Function

        Public ReadOnly Property PublicKey() As AsymmetricAlgorithm
            Get
                Return m_oCertificate.PublicKey.Key
            End Get
        End Property

        Public ReadOnly Property Key() As AsymmetricAlgorithm
            Get
                Return m_oCertificate.PrivateKey
            End Get
        End Property

    End Class

    Public Class X509CertificateCollection
        Inherits System.Collections.ObjectModel.Collection(Of X509Certificate)
    End Class

    ''' <summary>A system certificate store, read into Certificates by OpenRead.</summary>
    Public Class X509CertificateStore

        Public Const MyStore As String = "My"
        Private ReadOnly m_oStore As X509Store

        Private Sub New(ByVal oStore As X509Store)
            m_oStore = oStore
        End Sub

        Public Shared Function CurrentUserStore(ByVal sStoreName As String) As X509CertificateStore
            Return New X509CertificateStore(New X509Store(sStoreName, StoreLocation.CurrentUser))
        End Function

        Public ReadOnly Property Certificates() As New X509CertificateCollection

        Public Function OpenRead() As Boolean
            m_oStore.Open(OpenFlags.ReadOnly)
            Certificates.Clear()
            For Each oCertificate As X509Certificate2 In m_oStore.Certificates
                Certificates.Add(New X509Certificate(oCertificate))
            Next
            ' Always True in this stub: a store that cannot be opened shows up as the exception
            ' from X509Store.Open, whereas WSE's OpenRead reports the outcome in its Boolean
            ' result.
            Return True
        End Function

        Public Sub Close()
            m_oStore.Close()
        End Sub

    End Class

End Namespace
