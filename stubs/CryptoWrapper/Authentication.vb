' Stand-in for the CryptoWrapper component's Authentication class. The token (a PKCS#11 session) is not to be had here:
' the PFX goes, with its private key, into the current user's personal store, where CAPICOM's store finds it
' (label and container name belong to the token and are not kept).
Imports System.Security.Cryptography.X509Certificates

Namespace CryptoWrapper

    Public Class Authentication

        ''' <summary>Imports the certificate and key of a PFX file; True once stored.</summary>
        Public Function ImportPFX(ByVal iSessionHandle As Integer, ByVal sFullFilenamePath As String, ByVal sPassword As String, ByVal sLabel As String, ByVal sContainerName As String) As Boolean
            Dim oCertificate As New X509Certificate2(sFullFilenamePath, sPassword, X509KeyStorageFlags.PersistKeySet Or X509KeyStorageFlags.Exportable)
            Dim oStore As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.ReadWrite)
            Try
                oStore.Add(oCertificate)
            Finally
                oStore.Close()
            End Try
            Return True
        End Function

        ''' <summary>Opens a session on the token: 1, or 0 when no certificate with its key is in the store.</summary>
        Public Function TokenOpen() As Integer
            Dim oStore As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            oStore.Open(OpenFlags.ReadOnly)
            Try
                For Each oCertificate As X509Certificate2 In oStore.Certificates
                    If oCertificate.HasPrivateKey Then Return 1
                Next
                Return 0
            Finally
                oStore.Close()
            End Try
        End Function

        ''' <summary>
        ''' True when sPIN is the PIN of the open session: the PIN of this machine's token is the
        ''' setting TokenPIN (none set: every PIN is refused).
        ''' </summary>
        Public Function CheckPIN(ByVal sPIN As String, ByVal iSessionHandle As Integer) As Boolean
            Dim sPinToken As String = System.Configuration.ConfigurationManager.AppSettings("TokenPIN")
            Return iSessionHandle <> 0 AndAlso Not String.IsNullOrEmpty(sPinToken) AndAlso String.Equals(sPIN, sPinToken, StringComparison.Ordinal)
        End Function

    End Class

End Namespace
