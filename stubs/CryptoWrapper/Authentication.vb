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

    End Class

End Namespace
