Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports CryptoWrapper.Authentication
''' <summary>
''' Reads certificate serial numbers and imports PFX files through the CryptoWrapper component.
''' </summary>
Public Class Authentication


    ''' <summary>
    ''' Gets the certificate serial number.
    ''' </summary>
    ''' <param name="oCertificate">The certificate.</param>
    ''' <returns>String certificate serial number</returns>
    Public Function GetCertificateSerialNumber(ByVal oCertificate As X509Certificate) As String
        Dim sSerialNumber As String
        Try
            sSerialNumber = oCertificate.GetSerialNumberString
            ' The returned serial has its two-character pairs in the reverse order of
            ' GetSerialNumberString. Encryption.sPrepareSerialNumber applies the same reversal, so
            ' that result turns back into the store's form.
            sSerialNumber = ReverseSerialNumber(sSerialNumber)
            Return sSerialNumber
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function

    ''' <summary>
    ''' Gets the certificate serial number.
    ''' </summary>
    ''' <param name="sCertificatePath">The certificate path.</param>
    ''' <returns>String certificate serial number.</returns>
    Public Function GetCertificateSerialNumber(ByVal sCertificatePath As String) As String
        Dim oCertificate As X509Certificate
        Dim sSerialNumber As String
        Try
            ' The certificate is loaded from a certificate file, so no private key is involved
            ' here.
            oCertificate = X509Certificate.CreateFromCertFile(sCertificatePath)
            sSerialNumber = GetCertificateSerialNumber(oCertificate)
            Return sSerialNumber
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function

    ''' <summary>
    ''' Reverse serial number
    ''' </summary>
    ''' <param name="sInputSerialNumber">String serial number.</param>
    ''' <returns>Reverse serial number.</returns>
    Private Function ReverseSerialNumber(ByVal sInputSerialNumber As String) As String
        Dim iCounter As Short
        Dim sTempCharacters As String
        Dim oTempStringBuilder As StringBuilder
        Try
            oTempStringBuilder = New StringBuilder
            ' This walks the string backwards two characters at a time, so "0A1B2C" becomes
            ' "2C1B0A". An empty string gives an empty result. With an odd length, the first
            ' character is never copied.
            For iCounter = (sInputSerialNumber.Length - 2) To 0 Step -2
                sTempCharacters = sInputSerialNumber.Substring(iCounter, 2)
                oTempStringBuilder.Append(sTempCharacters)
            Next

            Return oTempStringBuilder.ToString
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function

    ''' <summary>
    ''' Imports the PFX certificate
    ''' </summary>
    ''' <param name="iSessionHandle">The i session handle.</param>
    ''' <param name="sFullFilenamePath">Full path.</param>
    ''' <param name="sPasswordCertificate">The password certificate.</param>
    ''' <param name="sLabel">The label.</param>
    ''' <param name="sContainerName">Name of the container.</param>
    ''' <returns>Integer (-1) successful upload or exception error.</returns>
    Public Function ImportPFX(ByVal iSessionHandle As Integer, ByVal sFullFilenamePath As String, ByVal sPasswordCertificate As String, ByVal sLabel As String, ByVal sContainerName As String) As Integer
        Dim bValue As Boolean
        Try
            Dim oAuthentication As New CryptoWrapper.Authentication
            bValue = oAuthentication.ImportPFX(iSessionHandle, sFullFilenamePath, sPasswordCertificate, sLabel, sContainerName)
            ' The wrapper's Boolean is widened to Integer, so True returns -1 and False returns 0.
            Return bValue
        Catch ex As Exception
            Throw ex
        End Try

    End Function

    ''' <summary>
    ''' The certificates on the token, in its order: those with a private key in CryptoWrapper's
    ''' store of the token, where its ImportPFX puts them.
    ''' </summary>
    Private Function TokenCertificates() As List(Of X509Certificate2)
        Dim oStore As X509Store = CryptoWrapper.Authentication.Almacen()
        Dim oCertificates As New List(Of X509Certificate2)
        oStore.Open(OpenFlags.ReadOnly)
        Try
            For Each oCertificate As X509Certificate2 In oStore.Certificates
                If oCertificate.HasPrivateKey Then oCertificates.Add(oCertificate)
            Next
        Catch oEx As System.Security.Cryptography.CryptographicException
        Finally
            oStore.Close()
        End Try
        Return oCertificates
    End Function

    ''' <summary>True when the token holds a certificate.</summary>
    Public Function IsTokenInserted() As Boolean
        Return TokenCertificates().Count > 0
    End Function

    ''' <summary>How many key containers the token holds.</summary>
    Public Function GetTokenContainerCount() As Integer
        Return TokenCertificates().Count
    End Function

    ''' <summary>
    ''' The name of the token's container iIndex: its key's container name, or the certificate's
    ''' friendly name when the key has none.
    ''' </summary>
    Public Function GetTokenContainerName(ByVal iIndex As Integer) As String
        Dim oCertificate As X509Certificate2 = TokenCertificates()(iIndex)
        Dim oKey As System.Security.Cryptography.RSACryptoServiceProvider = TryCast(oCertificate.PrivateKey, System.Security.Cryptography.RSACryptoServiceProvider)
        If oKey IsNot Nothing AndAlso Not String.IsNullOrEmpty(oKey.CspKeyContainerInfo.KeyContainerName) Then
            Return oKey.CspKeyContainerInfo.KeyContainerName
        End If
        Return oCertificate.FriendlyName
    End Function

    ''' <summary>True when one of the token's containers bears this name.</summary>
    Public Function IsContainerInToken(ByVal sContainerName As String) As Boolean
        For i As Integer = 0 To GetTokenContainerCount() - 1
            If String.Equals(GetTokenContainerName(i), sContainerName, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ''' <summary>The token's certificate iIndex.</summary>
    Public Function GetCertificate(ByVal iIndex As Integer) As X509Certificate
        Return TokenCertificates()(iIndex)
    End Function

    ''' <summary>The serial number of the token's certificate iIndex, as the certificate shows it.</summary>
    Public Function GetTokenCertificateSerialNumber(ByVal iIndex As Integer) As String
        Return TokenCertificates()(iIndex).SerialNumber
    End Function

    ''' <summary>Opens the token: its session's handle, 0 when no token is inserted.</summary>
    Public Function TokenOpen() As Integer
        Return New CryptoWrapper.Authentication().TokenOpen()
    End Function

    ''' <summary>True when sPIN is the PIN of the token's open session iSessionHandle.</summary>
    Public Function CheckPIN(ByVal sPIN As String, ByVal iSessionHandle As Integer) As Boolean
        Return New CryptoWrapper.Authentication().CheckPIN(sPIN, iSessionHandle)
    End Function

    ''' <summary>The date the token's certificate iIndex comes into force.</summary>
    Public Function GetTokenCertificateEffectiveDate(ByVal iIndex As Integer) As Date
        Return TokenCertificates()(iIndex).NotBefore
    End Function

    ''' <summary>The date the token's certificate iIndex expires.</summary>
    Public Function GetTokenCertificateExpirationDate(ByVal iIndex As Integer) As Date
        Return TokenCertificates()(iIndex).NotAfter
    End Function

    ''' <summary>The name of the authority that issued the token's certificate iIndex.</summary>
    Public Function GetTokenCertificateIssuerCA(ByVal iIndex As Integer) As String
        Return TokenCertificates()(iIndex).GetNameInfo(X509NameType.SimpleName, True)
    End Function

    ''' <summary>Closes the token's session iSessionHandle (TokenOpen keeps nothing open).</summary>
    Public Sub TokenClose(ByVal iSessionHandle As Integer)
    End Sub

    ''' <summary>
    ''' Prepares the token for a new certificate (TorneRa's certificate renewal): True when it was empty
    ''' and is now ready, False when it already held certificates (the caller then deletes them).
    ''' </summary>
    Public Function InitializeToken(ByVal sPIN As String, ByVal sCSP As String, ByVal iSlot As Integer, ByVal sLabel As String, ByVal sPassword As String) As Boolean
        Return TokenCertificates().Count = 0
    End Function

    ''' <summary>Removes the token's certificates (with their keys) from the store that holds them.</summary>
    Public Sub DeleteCertificate(ByVal iSessionHandle As Integer)
        Dim oStore As X509Store = CryptoWrapper.Authentication.Almacen()
        oStore.Open(OpenFlags.ReadWrite)
        Try
            For Each oCertificate As X509Certificate2 In TokenCertificates()
                oStore.Remove(oCertificate)
            Next
        Finally
            oStore.Close()
        End Try
    End Sub

    ''' <summary>Removes the token's public keys: they go with its certificates (DeleteCertificate).</summary>
    Public Sub DeletePublicKey(ByVal iSessionHandle As Integer)
        DeleteCertificate(iSessionHandle)
    End Sub

    ''' <summary>Removes the token's private keys: they go with its certificates (DeleteCertificate).</summary>
    Public Sub DeletePrivateKey(ByVal iSessionHandle As Integer)
        DeleteCertificate(iSessionHandle)
    End Sub

End Class
