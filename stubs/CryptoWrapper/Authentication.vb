' Stand-in for the CryptoWrapper component's Authentication class, the driver of the certificate token (a PKCS#11 session).
' The token is a device of its own: here the current user's certificate store "Token" (Almacen; under Mono
' ~/.config/.mono/certs/Token), empty until a certificate is put on it (ImportPFX); the user's personal store (My) holds
' the software certificates. Label and container name belong to the token and are not kept.
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates

Namespace CryptoWrapper

    Public Class Authentication

        ''' <summary>The token's certificates: the store that stands for the device.</summary>
        Public Shared Function Almacen() As X509Store
            Return New X509Store("Token", StoreLocation.CurrentUser)
        End Function

        ''' <summary>Puts the certificate and key of a PFX file on the token; True once stored.</summary>
        Public Function ImportPFX(ByVal iSessionHandle As Integer, ByVal sFullFilenamePath As String, ByVal sPassword As String, ByVal sLabel As String, ByVal sContainerName As String) As Boolean
            Dim oCertificate As New X509Certificate2(sFullFilenamePath, sPassword, X509KeyStorageFlags.PersistKeySet Or X509KeyStorageFlags.Exportable)
            ' Mono's X509Store keeps no key: it finds a certificate's key in the container named by Mono.Security's hash of
            ' the certificate, where certmgr -importKey puts it.
            Dim oMono As Object = Activator.CreateInstance(Type.GetType("Mono.Security.X509.X509Certificate, Mono.Security, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756"), oCertificate.RawData)
            Dim oKey As New RSACryptoServiceProvider(New CspParameters() With {.KeyContainerName = BitConverter.ToString(oMono.Hash).Replace("-", "")})
            oKey.PersistKeyInCsp = True
            oKey.ImportParameters(CType(oCertificate.PrivateKey, RSA).ExportParameters(True))
            Dim oStore As X509Store = Almacen()
            oStore.Open(OpenFlags.ReadWrite)
            Try
                oStore.Add(oCertificate)
            Finally
                oStore.Close()
            End Try
            Return True
        End Function

        ''' <summary>Opens a session on the token: 1, or 0 when it holds no certificate with its key.</summary>
        Public Function TokenOpen() As Integer
            Dim oStore As X509Store = Almacen()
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
