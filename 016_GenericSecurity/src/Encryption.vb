' Provides four kinds of operation: password-based symmetric encryption through CAPICOM, RSA
' encryption with the public key of a certificate file, RSA decryption with a private key found by
' serial number in the current user's personal store, and generation of a random 20-digit numeric
' key. SymetricEncryption and SymetricDecryption configure EncryptedData the same way, so text
' produced by one is read back by the other with the same algorithm and key. AsymetricEncryption
' returns its ciphertext as a string of UTF-16 code units, and AsymetricDecryptionSW copies those
' code units back into bytes. Before searching the store, the decryption path reverses the byte
' order of the caller's serial number with sPrepareSerialNumber.
Imports CAPICOM
Imports System.Text
Imports Microsoft.Web.Services2.Security.X509
Imports System.Security.Cryptography
Imports System.IO

Public Class Encryption


    ''' <summary>
    ''' Tests the capicom.
    ''' </summary>
    ''' <returns>Boolean; true capicom is enable</returns>
    Public Shared Function TestCapicom() As Boolean
        Dim oCapicom As EncryptedData
        Dim thecert As Certificate
        Dim thecerts As Certificates
        Dim SignedData1 As SignedData
        Dim signer1 As Signer
        Dim store1 As Store
        Dim bEnable As Boolean
        ' Creating the objects is the whole test. If any CAPICOM constructor throws, the method
        ' reports False, and every reference is released in Finally either way.
        Try
            bEnable = True
            oCapicom = New EncryptedData
            thecert = New Certificate
            thecerts = New Certificates
            SignedData1 = New SignedData
            signer1 = New Signer
            store1 = New Store
        Catch ex As Exception
            bEnable = False
        Finally
            oCapicom = Nothing
            thecert = Nothing
            thecerts = Nothing
            SignedData1 = Nothing
            signer1 = Nothing
            store1 = Nothing
        End Try
        Return bEnable
    End Function

    ''' <summary>
    ''' Symetrics the encryption.
    ''' </summary>
    ''' <param name="iAlgorithm">The i algorithm.</param>
    ''' <param name="sKey">The s key.</param>
    ''' <param name="sDataToEncrypt">The s data to encrypt.</param>
    ''' <returns>String Encrypted Data.</returns>
    Public Function SymetricEncryption(ByVal iAlgorithm As EncriptionAlgorithm, ByVal sKey As String, ByVal sDataToEncrypt As String) As String
        Dim oCapicom As EncryptedData
        Dim sEncryptedData As String
        Try
            oCapicom = New EncryptedData
            ' The key length and algorithm must match those set in SymetricDecryption for the same
            ' key to decrypt this output.
            oCapicom.Algorithm.KeyLength = CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_MAXIMUM
            oCapicom.Algorithm.Name = iAlgorithm
            ' CAPICOM_SECRET_PASSWORD makes sKey a password from which CAPICOM derives the actual
            ' key, so it is not raw key bytes.
            oCapicom.SetSecret(sKey, CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)
            oCapicom.Content = sDataToEncrypt
            ' The result is Base64 text, which is the form that SymetricDecryption passes to
            ' Decrypt.
            sEncryptedData = oCapicom.Encrypt(CAPICOM_ENCODING_TYPE.CAPICOM_ENCODE_BASE64)
            Return sEncryptedData
        Catch oEx As Exception
            Throw oEx
        Finally
            oCapicom = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Symetrics the decryption.
    ''' </summary>
    ''' <param name="iAlgorithm">The i algorithm.</param>
    ''' <param name="sKey">The s key.</param>
    ''' <param name="sEncryptedData">The s encrypted data.</param>
    ''' <returns>String UnEncrypted Data.</returns>
    Public Function SymetricDecryption(ByVal iAlgorithm As EncriptionAlgorithm, ByVal sKey As String, ByVal sEncryptedData As String) As String
        Dim oCapicom As EncryptedData
        Dim sUnencryptedData As String
        Try
            oCapicom = New EncryptedData
            oCapicom.Algorithm.KeyLength = CAPICOM_ENCRYPTION_KEY_LENGTH.CAPICOM_ENCRYPTION_KEY_LENGTH_MAXIMUM
            oCapicom.Algorithm.Name = iAlgorithm
            oCapicom.SetSecret(sKey, CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)
            ' Decrypt replaces Content with the plaintext. A failure here, such as a wrong key, is
            ' logged before it is rethrown.
            oCapicom.Decrypt(sEncryptedData)
            sUnencryptedData = oCapicom.Content
            Return sUnencryptedData
        Catch oEx As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw oEx
        Finally
            oCapicom = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asymetrics the encryption.
    ''' </summary>
    ''' <param name="sCertificatePath">The certificate path.</param>
    ''' <param name="sDataToEncrypt">The data to encrypt.</param>
    ''' <returns>String encrypted data.</returns>
    Public Function AsymetricEncryption(ByVal sCertificatePath As String, ByVal sDataToEncrypt As String) As String
        Dim oRsaCrypto As RSACryptoServiceProvider
        Dim aDataToEncrypt As Byte()
        Dim aEncryptedData As Byte()
        Dim oX509Cert As X509Certificate
        Dim oPublicKey As RSA
        Dim oRSAParameters As RSAParameters
        Dim sEncryptedData As String
        Try
            oX509Cert = X509Certificate.CreateCertFromFile(sCertificatePath)
            oPublicKey = oX509Cert.PublicKey
            ' Passing False exports only the public parameters, which is all a fresh provider
            ' needs in order to encrypt.
            oRSAParameters = oPublicKey.ExportParameters(False)
            oRsaCrypto = New RSACryptoServiceProvider
            oRsaCrypto.ImportParameters(oRSAParameters)
            aDataToEncrypt = Encoding.Unicode.GetBytes(sDataToEncrypt)
            ' Encoding.Unicode spends two bytes per character, and False selects PKCS#1 v1.5
            ' padding. For a 2048-bit key the input limit is 256 - 11 = 245 bytes, so at most 122
            ' characters.
            aEncryptedData = oRsaCrypto.Encrypt(aDataToEncrypt, False)
            ' Each byte pair becomes one UTF-16 code unit as is, so no invalid pair is replaced;
            ' AsymetricDecryptionSW turns this string back into the same bytes.
            sEncryptedData = Signature.BytesToCodeUnits(aEncryptedData)

            Return sEncryptedData
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx, sCertificatePath)
            Throw oEx
        Finally
            oX509Cert = Nothing
            oPublicKey = Nothing
            oRSAParameters = Nothing
            oRsaCrypto = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asymetrics the decryption.
    ''' </summary>
    ''' <param name="sCertificateSerialNumber">The certificate serial number.</param>
    ''' <param name="sEncryptedData">The encrypted data.</param>
    ''' <returns>String decrypted data.</returns>
    Private Function AsymetricDecryptionSW(ByVal sCertificateSerialNumber As String, ByVal sEncryptedData As String) As String
        Dim oRsaCrypto As RSACryptoServiceProvider
        Dim aDataToDecrypt As Byte()
        Dim aDecryptedData As Byte()
        Dim oX509Cert As X509Certificate
        Dim oPrivateKey As RSA
        Dim oRSAParameters As RSAParameters
        Dim sDecryptedData As String
        Try
            ' If no certificate in the store matches, the method returns Nothing and does not
            ' throw.
            If Me.bSearchCertificate(Me.sPrepareSerialNumber(sCertificateSerialNumber), oX509Cert) Then
                oPrivateKey = oX509Cert.Key
                ' Passing True exports the private parameters, which needs a key that allows
                ' export. Otherwise ExportParameters throws and the exception propagates.
                oRSAParameters = oPrivateKey.ExportParameters(True)
                oRsaCrypto = New RSACryptoServiceProvider
                oRsaCrypto.ImportParameters(oRSAParameters)
                ' Every character of the string supplies two bytes. For example, a 128-character
                ' string becomes 256 bytes, which is the ciphertext length of a 2048-bit key.
                ReDim aDataToDecrypt(sEncryptedData.Length * 2 - 1)
                Buffer.BlockCopy(sEncryptedData.ToCharArray(), 0, aDataToDecrypt, 0, aDataToDecrypt.Length)
                aDecryptedData = oRsaCrypto.Decrypt(aDataToDecrypt, False)
                ' The bytes are read as UTF-16, mirroring how AsymetricEncryption encoded the
                ' plaintext.
                sDecryptedData = Encoding.Unicode.GetString(aDecryptedData)
            End If
            Return sDecryptedData
        Catch oEx As Exception
            Throw oEx
        Finally
            oX509Cert = Nothing
            oPrivateKey = Nothing
            oRsaCrypto = Nothing
            oRSAParameters = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets the symetric key on the fly.
    ''' </summary>
    ''' <returns>String symetric key.</returns>
    Public Function GetSymetricKeyOnTheFly() As String
        ' A one-byte buffer lets each random byte be tested on its own.
        Dim aRandomByte(0) As Byte
        Dim oResult As StringBuilder
        Try
            oResult = New StringBuilder
            Using oRandom As New RNGCryptoServiceProvider
                Do While oResult.Length < 20
                    oRandom.GetBytes(aRandomByte)
                    ' Bytes 250 to 255 are discarded so that 0 to 249 map evenly onto the digits,
                    ' 25 values each. For example, 137 gives digit 7, while 252 is skipped and
                    ' another byte is drawn.
                    If aRandomByte(0) < 250 Then
                        oResult.Append(aRandomByte(0) Mod 10)
                    End If
                Loop
            End Using
            ' The loop stops once 20 digits have been appended, so the key is always exactly 20
            ' characters long.
            Return oResult.ToString
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' b the search certificate.
    ''' </summary>
    ''' <param name="sCertificateSerialNumber">The s certificate serial number.</param>
    ''' <param name="oCertificate">The o certificate.</param>
    ''' <returns>Boolean true certifiacte found.</returns>
    Private Function bSearchCertificate(ByVal sCertificateSerialNumber As String, ByRef oCertificate As X509Certificate) As Boolean
        Dim iCounter As Short
        Dim bExit As Boolean
        Dim oX509CertificateStore As X509CertificateStore
        Dim sSerialNumber As String
        Try
            ' Only the current user's personal store is searched.
            oX509CertificateStore = X509CertificateStore.CurrentUserStore(X509CertificateStore.MyStore)
            oX509CertificateStore.OpenRead()
            bExit = False
            iCounter = 0
            ' The loop stops at the first match. When nothing matches, oCertificate is left
            ' holding the last certificate examined, so callers must rely on the returned Boolean.
            Do While Not bExit And iCounter < oX509CertificateStore.Certificates.Count
                oCertificate = oX509CertificateStore.Certificates.Item(iCounter)
                sSerialNumber = oCertificate.GetSerialNumberString.ToUpper
                ' Both sides are upper-cased, so the hexadecimal case of the two serial numbers
                ' does not matter.
                bExit = (sSerialNumber = sCertificateSerialNumber.ToUpper)
                iCounter += 1
            Loop
            Return bExit
        Catch oEx As Exception
            Throw oEx
        Finally
            ' The store is closed in Finally, whether the search matched, missed or threw.
            If Not oX509CertificateStore Is Nothing Then
                oX509CertificateStore.Close()
            End If
            oX509CertificateStore = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prepare serial number
    ''' </summary>
    ''' <param name="sInputSerialNumber">The input serial number.</param>
    ''' <returns>String prepared serial number.</returns>
    Private Function sPrepareSerialNumber(ByVal sInputSerialNumber As String) As String
        Dim iCounter As Short
        Dim sTempCharacters As String
        Dim sOutputSerialNumber As String
        Try
            ' The loop walks two-character pairs from the end, reversing the byte order of the
            ' hexadecimal serial number. For example, "0A1B2C" becomes "2C1B0A". An empty input
            ' never enters the loop, so the result is Nothing.
            For iCounter = (sInputSerialNumber.Length - 2) To 0 Step -2
                sTempCharacters = sInputSerialNumber.Substring(iCounter, 2)
                sOutputSerialNumber = sOutputSerialNumber & sTempCharacters
            Next
            Return sOutputSerialNumber
        Catch oEx As Exception
            Throw oEx
        End Try
    End Function

End Class
