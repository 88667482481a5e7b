' Tests the Generic.Security Encryption, Signature and Authentication classes against certificates
' that CrearCertificado builds with BouncyCastle for each test. The signing tests put the PFX,
' which holds the private key, in the RutaCertificados folder, where Sign finds it by serial
' number. The matching public .cer goes to the temp folder and is used for verification. Because
' the file names in the temp folder are fixed, tests overwrite each other's certificates, so each
' test must create its own before using it.
Imports System.Configuration
Imports System.Security.Cryptography
Imports Generic.Security

''' <summary>
''' 016 Generic.Security: password encryption (CAPICOM), signing with a certificate found in the folder of the
''' RutaCertificados setting and checking that signature, one-off keys and certificate serial numbers.
''' </summary>
Public Class Part016Tests

    ''' <summary>
    ''' Contains "Expediente", which the round-trip test checks is absent from the cipher text.
    ''' </summary>
    Private Const TEXTO As String = "Expediente 2024/0117 - visado"

    <Test>
    Public Sub CifradoSimetrico_IdaYVueltaConCadaAlgoritmo()
        Dim oEncryption As New Encryption
        ' Loops over every value of the enum, so adding a new algorithm puts it under the
        ' round-trip test.
        For Each iAlgoritmo As EncriptionAlgorithm In [Enum].GetValues(GetType(EncriptionAlgorithm))
            Dim sCifrado As String = oEncryption.SymetricEncryption(iAlgoritmo, "clave1234", TEXTO)
            Check.IsTrue(Not sCifrado.Contains("Expediente"), "cipher text hides the text")
            Check.AreEqual(TEXTO, oEncryption.SymetricDecryption(iAlgoritmo, "clave1234", sCifrado), iAlgoritmo.ToString())
        Next
    End Sub

    <Test>
    Public Sub CifradoSimetrico_ClaveEquivocadaOAlgoritmoDistintoFalla()
        Dim oEncryption As New Encryption
        Dim sCifrado As String = oEncryption.SymetricEncryption(EncriptionAlgorithm.AES, "clave1234", TEXTO)
        ' A wrong key must throw CryptographicException; returning garbage text would fail this
        ' check.
        Check.Throws(Of CryptographicException)(Sub() oEncryption.SymetricDecryption(EncriptionAlgorithm.AES, "otraclave", sCifrado))
        ' Decrypting AES output with TDES and the right key must also throw.
        Check.Throws(Of CryptographicException)(Sub() oEncryption.SymetricDecryption(EncriptionAlgorithm.TDES, "clave1234", sCifrado))
    End Sub

    <Test>
    Public Sub Firma_SeVerificaConElCertificadoYFallaConTextoAlterado()
        Dim sCarpeta As String = ConfigurationManager.AppSettings("RutaCertificados")
        ' CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(sCarpeta)
        Dim sSerie As String = CrearCertificado(Path.Combine(sCarpeta, "firmante.pfx"), Path.Combine(Path.GetTempPath(), "Part016_firmante.cer"))

        Dim oSignature As New Signature
        ' Signs with the certificate whose serial matches sSerie, which is "1A2B3C" from the
        ' helper.
        Dim sFirma As String = oSignature.Sign(sSerie, TEXTO)
        Check.IsTrue(sFirma IsNot Nothing AndAlso Not sFirma.Contains(Environment.NewLine), "one-line Base64 signature")
        Check.IsTrue(oSignature.VerifySignature(Path.Combine(Path.GetTempPath(), "Part016_firmante.cer"), sFirma, TEXTO), "signature of the text")
        ' Appending a single "." to the text must make verification fail.
        Check.IsTrue(Not oSignature.VerifySignature(Path.Combine(Path.GetTempPath(), "Part016_firmante.cer"), sFirma, TEXTO & "."), "altered text")
    End Sub

    ''' <summary>A file whose bytes are no valid UTF-16 (a lone surrogate) is signed byte for byte: one differing there does not verify.</summary>
    <Test>
    Public Sub FirmaDeFichero_CubreLosBytesQueNoSonUtf16()
        Dim sCarpeta As String = ConfigurationManager.AppSettings("RutaCertificados")
        Directory.CreateDirectory(sCarpeta)
        Dim sCer As String = Path.Combine(Path.GetTempPath(), "Part016_firmante.cer")
        Dim sSerie As String = CrearCertificado(Path.Combine(sCarpeta, "firmante.pfx"), sCer)
        Dim sFichero As String = Path.Combine(Path.GetTempPath(), "Part016_fichero.bin")
        Dim sOtro As String = Path.Combine(Path.GetTempPath(), "Part016_otro.bin")
        ' Read as UTF-16LE, these bytes are code units D800 and 0041, which is a lone high
        ' surrogate. The other file differs only in its first byte, giving D801. Text conversion
        ' could map both invalid units to the same character, so only byte-level signing tells the
        ' two files apart.
        File.WriteAllBytes(sFichero, New Byte() {&H0, &HD8, &H41, &H0})
        File.WriteAllBytes(sOtro, New Byte() {&H1, &HD8, &H41, &H0})

        Dim oSignature As New Signature
        Dim sFirma As String = oSignature.SignFile(sSerie, sFichero)
        Check.IsTrue(oSignature.VerifySignatureFile(sCer, sFirma, sFichero), "signature of the file")
        Check.IsTrue(Not oSignature.VerifySignatureFile(sCer, sFirma, sOtro), "another file")
    End Sub

    ''' <summary>The text encrypted with a certificate comes back with its private key from the string's code units, each time.</summary>
    <Test>
    Public Sub CifradoAsimetrico_SeDescifraConLaClavePrivada()
        Dim sPfx As String = Path.Combine(Path.GetTempPath(), "Part016_cifrado.pfx")
        Dim sCer As String = Path.Combine(Path.GetTempPath(), "Part016_cifrado.cer")
        CrearCertificado(sPfx, sCer)
        ' Opened with the same empty password the helper saves with. The Exportable flag lets the
        ' key be used for Decrypt.
        Dim oClave As RSACryptoServiceProvider = DirectCast(New X509Certificates.X509Certificate2(sPfx, "", X509Certificates.X509KeyStorageFlags.Exportable).PrivateKey, RSACryptoServiceProvider)
        ' Eight rounds because PKCS#1 v1.5 padding is random, so each encryption gives different
        ' cipher text and each one must decrypt.
        For i As Integer = 1 To 8
            Dim sCifrado As String = New Encryption().AsymetricEncryption(sCer, TEXTO)
            ' Each char of the cipher string carries two bytes. For example, a 64-char string
            ' becomes a 128-byte buffer, copied in little-endian order by BlockCopy.
            Dim aCifrado(sCifrado.Length * 2 - 1) As Byte
            Buffer.BlockCopy(sCifrado.ToCharArray(), 0, aCifrado, 0, aCifrado.Length)
            ' The False argument selects PKCS#1 v1.5 padding, and the plain text is decoded as
            ' UTF-16LE.
            Check.AreEqual(TEXTO, Text.Encoding.Unicode.GetString(oClave.Decrypt(aCifrado, False)))
        Next
    End Sub

    <Test>
    Public Sub NumeroDeSerie_SeDaConLosParesInvertidos()
        Dim sCer As String = Path.Combine(Path.GetTempPath(), "Part016_serie.cer")
        CrearCertificado(Path.Combine(Path.GetTempPath(), "Part016_serie.pfx"), sCer)
        ' The serial 1A2B3C read in reversed byte pairs is 1A,2B,3C becoming 3C,2B,1A.
        Check.AreEqual("3C2B1A", New Authentication().GetCertificateSerialNumber(sCer))
    End Sub

    <Test>
    Public Sub ClaveAlVuelo_VeinteCifras()
        Dim sClave As String = New Encryption().GetSymetricKeyOnTheFly()
        Check.IsTrue(Text.RegularExpressions.Regex.IsMatch(sClave, "^[0-9]{20}$"), sClave)
    End Sub

    ''' <summary>
    ''' Writes a self-signed certificate (serial 1A2B3C) as a PFX with its key and no password, and as a .cer;
    ''' returns its serial number as CAPICOM gives it.
    ''' </summary>
    Private Shared Function CrearCertificado(ByVal sPfx As String, ByVal sCer As String) As String
        Dim oGenClaves As New Org.BouncyCastle.Crypto.Generators.RsaKeyPairGenerator()
        ' Generates a 1024-bit RSA key pair.
        oGenClaves.Init(New Org.BouncyCastle.Crypto.KeyGenerationParameters(New Org.BouncyCastle.Security.SecureRandom(), 1024))
        Dim oClaves As Org.BouncyCastle.Crypto.AsymmetricCipherKeyPair = oGenClaves.GenerateKeyPair()
        Dim oNombre As New Org.BouncyCastle.Asn1.X509.X509Name("CN=Prueba 016")
        Dim oGenCert As New Org.BouncyCastle.X509.X509V3CertificateGenerator()
        oGenCert.SetSerialNumber(Org.BouncyCastle.Math.BigInteger.ValueOf(&H1A2B3C))
        ' Issuer and subject are the same name, so the certificate is self-signed.
        oGenCert.SetIssuerDN(oNombre)
        oGenCert.SetSubjectDN(oNombre)
        ' Starting the validity one day back keeps the certificate valid despite small clock
        ' differences.
        oGenCert.SetNotBefore(DateTime.UtcNow.AddDays(-1))
        oGenCert.SetNotAfter(DateTime.UtcNow.AddDays(30))
        oGenCert.SetPublicKey(oClaves.Public)
        Dim oCert As Org.BouncyCastle.X509.X509Certificate = oGenCert.Generate(New Org.BouncyCastle.Crypto.Operators.Asn1SignatureFactory("SHA256WITHRSA", oClaves.Private))
        ' The .cer file holds only the encoded certificate, without the private key.
        File.WriteAllBytes(sCer, oCert.GetEncoded())

        Dim oAlmacen As Org.BouncyCastle.Pkcs.Pkcs12Store = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
        oAlmacen.SetKeyEntry("firmante", New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(oClaves.Private),
                             New Org.BouncyCastle.Pkcs.X509CertificateEntry() {New Org.BouncyCastle.Pkcs.X509CertificateEntry(oCert)})
        Using oFichero As New FileStream(sPfx, FileMode.Create)
            oAlmacen.Save(oFichero, "".ToCharArray(), New Org.BouncyCastle.Security.SecureRandom())
        End Using
        ' Returned as a literal, so it must be kept in step with the serial number set on the
        ' certificate above.
        Return "1A2B3C"
    End Function

End Class
