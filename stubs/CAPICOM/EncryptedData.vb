' Stand-in for CAPICOM's EncryptedData: password-based encryption of a text with RC2, RC4, DES, 3DES or AES
' (System.Security.Cryptography; RC4 written here, as the framework has none).
Imports System.Security.Cryptography

Namespace CAPICOM

    Public Class Algorithm
        Public Property Name() As CAPICOM_ENCRYPTION_ALGORITHM
        ''' <summary>
        ''' KeyLength is never read in this stub: each cipher takes its largest legal key (RC4 a
        ''' 16-byte one), while CAPICOM's EncryptedData uses the key length set here.
        ''' </summary>
        Public Property KeyLength() As CAPICOM_ENCRYPTION_KEY_LENGTH
    End Class

    ''' <summary>
    ''' Encrypts Content with a key derived from the secret (PBKDF2, random salt). The message is
    ''' algorithm, salt, IV, cipher text and an HMAC-SHA256 over them, so a wrong secret or a changed
    ''' message fails in Decrypt with a CryptographicException.
    ''' </summary>
    Public Class EncryptedData

        Private Const SALT_LENGTH As Integer = 16
        Private Const MAC_LENGTH As Integer = 32
        Private m_sSecret As String

        Public ReadOnly Property Algorithm() As New Algorithm
        Public Property Content() As String

        Public Sub SetSecret(ByVal sSecret As String, Optional ByVal iType As CAPICOM_SECRET_TYPE = CAPICOM_SECRET_TYPE.CAPICOM_SECRET_PASSWORD)
            m_sSecret = sSecret
        End Sub

        Public Function Encrypt(Optional ByVal iEncoding As CAPICOM_ENCODING_TYPE = CAPICOM_ENCODING_TYPE.CAPICOM_ENCODE_BASE64) As String
            Dim aSalt(SALT_LENGTH - 1) As Byte
            Dim oCipher As SymmetricAlgorithm = NewCipher(Algorithm.Name)
            Dim aIV(If(oCipher Is Nothing, 0, oCipher.BlockSize \ 8) - 1) As Byte
            Using oRandom As New RNGCryptoServiceProvider
                oRandom.GetBytes(aSalt)
                oRandom.GetBytes(aIV)
            End Using
            Dim aKey As Byte() = Nothing, aMacKey As Byte() = Nothing
            DeriveKeys(aSalt, oCipher, aKey, aMacKey)
            Dim aText As Byte() = Transform(oCipher, aKey, aIV, System.Text.Encoding.Unicode.GetBytes(If(Content, "")), True)

            ' The layout (algorithm byte, salt, IV, cipher text, HMAC) is this stub's own, so text
            ' encrypted by CAPICOM itself cannot be decrypted here, nor the reverse.
            Dim oMessage As New IO.MemoryStream
            oMessage.WriteByte(CByte(Algorithm.Name))
            oMessage.Write(aSalt, 0, aSalt.Length)
            oMessage.Write(aIV, 0, aIV.Length)
            oMessage.Write(aText, 0, aText.Length)
            Using oMac As New HMACSHA256(aMacKey)
                Dim aMac As Byte() = oMac.ComputeHash(oMessage.ToArray())
                oMessage.Write(aMac, 0, aMac.Length)
            End Using
            Return SignedData.Encode(oMessage.ToArray(), iEncoding)
        End Function

        Public Sub Decrypt(ByVal sEncryptedMessage As String)
            Dim aMessage As Byte() = Convert.FromBase64String(sEncryptedMessage)
            If aMessage.Length < 1 + SALT_LENGTH + MAC_LENGTH OrElse aMessage(0) <> CByte(Algorithm.Name) Then
                Throw New CryptographicException("The message was not encrypted with this algorithm.")
            End If
            Dim oCipher As SymmetricAlgorithm = NewCipher(Algorithm.Name)
            Dim iIVLength As Integer = If(oCipher Is Nothing, 0, oCipher.BlockSize \ 8)
            Dim aSalt As Byte() = Slice(aMessage, 1, SALT_LENGTH)
            Dim aKey As Byte() = Nothing, aMacKey As Byte() = Nothing
            DeriveKeys(aSalt, oCipher, aKey, aMacKey)
            Dim iBodyLength As Integer = aMessage.Length - MAC_LENGTH
            Using oMac As New HMACSHA256(aMacKey)
                Dim aMac As Byte() = oMac.ComputeHash(aMessage, 0, iBodyLength)
                Dim iDiff As Integer = 0
                For i As Integer = 0 To MAC_LENGTH - 1
                    iDiff = iDiff Or (aMac(i) Xor aMessage(iBodyLength + i))
                Next
                If iDiff <> 0 Then Throw New CryptographicException("Bad data: wrong secret or altered message.")
            End Using
            Dim iStart As Integer = 1 + SALT_LENGTH + iIVLength
            Content = System.Text.Encoding.Unicode.GetString(Transform(oCipher, aKey, Slice(aMessage, 1 + SALT_LENGTH, iIVLength), Slice(aMessage, iStart, iBodyLength - iStart), False))
        End Sub

        ''' <summary>The framework's cipher at its largest key, or Nothing for RC4.</summary>
        Private Shared Function NewCipher(ByVal iName As CAPICOM_ENCRYPTION_ALGORITHM) As SymmetricAlgorithm
            Dim oCipher As SymmetricAlgorithm
            Select Case iName
                Case CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_RC2 : oCipher = RC2.Create()
                Case CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_DES : oCipher = DES.Create()
                Case CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_3DES : oCipher = TripleDES.Create()
                Case CAPICOM_ENCRYPTION_ALGORITHM.CAPICOM_ENCRYPTION_ALGORITHM_AES : oCipher = Aes.Create()
                Case Else : Return Nothing
            End Select
            oCipher.KeySize = oCipher.LegalKeySizes(0).MaxSize
            Return oCipher
        End Function

        Private Sub DeriveKeys(ByVal aSalt As Byte(), ByVal oCipher As SymmetricAlgorithm, ByRef aKey As Byte(), ByRef aMacKey As Byte())
            Using oDerive As New Rfc2898DeriveBytes(If(m_sSecret, ""), aSalt, 10000)
                aKey = oDerive.GetBytes(If(oCipher Is Nothing, 16, oCipher.KeySize \ 8))
                aMacKey = oDerive.GetBytes(32)
            End Using
        End Sub

        Private Shared Function Transform(ByVal oCipher As SymmetricAlgorithm, ByVal aKey As Byte(), ByVal aIV As Byte(), ByVal aData As Byte(), ByVal bEncrypt As Boolean) As Byte()
            If oCipher Is Nothing Then Return RC4(aKey, aData)
            Using oTransform As ICryptoTransform = If(bEncrypt, oCipher.CreateEncryptor(aKey, aIV), oCipher.CreateDecryptor(aKey, aIV))
                Return oTransform.TransformFinalBlock(aData, 0, aData.Length)
            End Using
        End Function

        ''' <summary>The RC4 stream cipher (the same call encrypts and decrypts).</summary>
        Private Shared Function RC4(ByVal aKey As Byte(), ByVal aData As Byte()) As Byte()
            Dim s(255) As Byte, aResult(aData.Length - 1) As Byte
            For i As Integer = 0 To 255 : s(i) = CByte(i) : Next
            Dim j As Integer = 0
            For i As Integer = 0 To 255
                j = (j + s(i) + aKey(i Mod aKey.Length)) And 255
                Dim t As Byte = s(i) : s(i) = s(j) : s(j) = t
            Next
            Dim x As Integer = 0, y As Integer = 0
            For k As Integer = 0 To aData.Length - 1
                x = (x + 1) And 255
                y = (y + s(x)) And 255
                Dim t As Byte = s(x) : s(x) = s(y) : s(y) = t
                aResult(k) = aData(k) Xor s((CInt(s(x)) + s(y)) And 255)
            Next
            Return aResult
        End Function

        Private Shared Function Slice(ByVal aData As Byte(), ByVal iStart As Integer, ByVal iLength As Integer) As Byte()
            Dim aResult(iLength - 1) As Byte
            Array.Copy(aData, iStart, aResult, 0, iLength)
            Return aResult
        End Function

    End Class

End Namespace
