' Stand-in for CAPICOM's Certificate, Certificates and Store: certificates and stores of the framework (X509Certificate2, X509Store).
Imports System.Security.Cryptography.X509Certificates

Namespace CAPICOM

    ''' <summary>One certificate, loaded from a file (.cer, or .pfx with its private key) or taken from a store.</summary>
    Public Class Certificate

        Friend X509 As X509Certificate2

        Public Sub New()
        End Sub

        Friend Sub New(ByVal oX509 As X509Certificate2)
            X509 = oX509
        End Sub

        Public Sub Load(ByVal sFileName As String, Optional ByVal sPassword As String = "")
            X509 = New X509Certificate2(sFileName, sPassword, X509KeyStorageFlags.Exportable)
        End Sub

        ''' <summary>Hexadecimal serial number, most significant byte first.</summary>
        Public ReadOnly Property SerialNumber() As String
            Get
                Return X509.SerialNumber
            End Get
        End Property

        Public ReadOnly Property SubjectName() As String
            Get
                Return X509.Subject
            End Get
        End Property

        Public ReadOnly Property IssuerName() As String
            Get
                Return X509.Issuer
            End Get
        End Property

    End Class

    ''' <summary>A collection of certificates, numbered from 1.</summary>
    Public Class Certificates
        Implements IEnumerable

        Private ReadOnly m_oItems As New List(Of Certificate)

        Public Sub New()
        End Sub

        Friend Sub New(ByVal oCollection As X509Certificate2Collection)
            For Each oX509 As X509Certificate2 In oCollection
                m_oItems.Add(New Certificate(oX509))
            Next
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_oItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Certificate
            Get
                Return m_oItems(iIndex - 1)
            End Get
        End Property

        ''' <summary>The certificates whose key usage extension holds the given usage.</summary>
        Public Function Find(ByVal iFindType As CAPICOM_CERTIFICATE_FIND_TYPE, ByVal oCriteria As Object) As Certificates
            ' iFindType is ignored: every search compares oCriteria with key usage bits
            ' (certificates lacking that extension never match), while CAPICOM's Find picks its
            ' criterion by the find type.
            Dim oResult As New Certificates
            For Each oCertificate As Certificate In m_oItems
                For Each oExtension As X509Extension In oCertificate.X509.Extensions
                    Dim oUsage As X509KeyUsageExtension = TryCast(oExtension, X509KeyUsageExtension)
                    If oUsage IsNot Nothing AndAlso (CInt(oUsage.KeyUsages) And CInt(oCriteria)) <> 0 Then
                        oResult.m_oItems.Add(oCertificate)
                    End If
                Next
            Next
            Return oResult
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_oItems.GetEnumerator()
        End Function

    End Class

    ''' <summary>A certificate store of this machine (X509Store); the smart card's is the token's (the CryptoWrapper stand-in's).</summary>
    Public Class Store

        Private m_oCertificates As New Certificates

        Public Sub Open(ByVal iLocation As CAPICOM_STORE_LOCATION, ByVal sName As String)
            ' Locations other than the smart card and the local machine, such as the memory store,
            ' open the current user's store named sName here; CAPICOM's memory store starts empty.
            Dim oStore As X509Store = If(iLocation = CAPICOM_STORE_LOCATION.CAPICOM_SMART_CARD_USER_STORE, CryptoWrapper.Authentication.Almacen(), New X509Store(sName, If(iLocation = CAPICOM_STORE_LOCATION.CAPICOM_LOCAL_MACHINE_STORE, StoreLocation.LocalMachine, StoreLocation.CurrentUser)))
            oStore.Open(OpenFlags.ReadOnly)
            Try
                m_oCertificates = New Certificates(oStore.Certificates)
            Finally
                oStore.Close()
            End Try
        End Sub

        Public ReadOnly Property Certificates() As Certificates
            Get
                Return m_oCertificates
            End Get
        End Property

    End Class

End Namespace
