' Tests of CE2's PDF stamping, encryption, signing, signature removal, data signing and OCSP
' checking, run against real files in a fresh temporary folder. The constructor creates that
' folder and writes the serialized CE2Config to the path named by the appSetting, so the
' configuration exists before any test calls CE2. The helpers supply the inputs: CrearPdf writes
' A4 PDFs, CrearCertificado builds BouncyCastle certificates with private keys, and ResponderOcsp
' serves a single OCSP answer on the local address that the configuration names as the responder.
' Several assertions depend on the same values: seal type "1", literals "1" and "3", the printing
' and assembly permissions, and the issuer name "CA Prueba OCSP".
Imports System.Collections
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports AldeVex.CEv2
Imports AldeVex.CEv2.Misc
Imports AldeVex.CEv2.Parametrizaciones
Imports iTextSharp.text.pdf

''' <summary>
''' 001 AldeVex.CEv2: stamping, protecting and signing through CE2, with the CE2Config file named by the
''' appSetting CE2RutaCE2Config as the program has it.
''' </summary>
Public Class Part001Tests

    ''' <summary>
    ''' The configuration names this same address as the responder for "CA Prueba OCSP", so CE2's
    ''' OCSP request reaches the listener started in ResponderOcsp; HttpListener prefixes must end
    ''' with a slash.
    ''' </summary>
    Private Const URL_OCSP As String = "http://127.0.0.1:18001/"

    ''' <summary>
    ''' This folder is per instance and holds every input, output and the seal image; tests count
    ''' files in it to show that working copies were deleted.
    ''' </summary>
    Private ReadOnly m_sCarpeta As String

    Public Sub New()
        ' The "N" format gives 32 hex digits without hyphens, so each instance gets a folder of
        ' its own.
        m_sCarpeta = Path.Combine(Path.GetTempPath(), "Part001_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(m_sCarpeta)
        EscribirConfiguracion()
    End Sub

    ''' <summary>
    ''' Writes the CE2Config (Helvetica, a 60x30 seal from a PNG, two literals, printing and assembly allowed, the
    ''' OCSP responder of "CA Prueba OCSP" at URL_OCSP) where CE2RutaCE2Config points.
    ''' </summary>
    Private Sub EscribirConfiguracion()
        ' The seal image is 60 by 30 pixels, the same as the seal width and height in the
        ' configuration, and it is registered as seal type "1".
        Dim sRutaSello As String = Path.Combine(m_sCarpeta, "sello.png")
        Using oBitmap As New Drawing.Bitmap(60, 30)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(oBitmap)
                g.Clear(Drawing.Color.Blue)
            End Using
            oBitmap.Save(sRutaSello, Drawing.Imaging.ImageFormat.Png)
        End Using

        Dim oConfig As New CE2Config()
        oConfig.documento = New ParametrosDocumento("Autor CE2", "Titulo", "Asunto", "Claves", "Productor", "Creador")
        oConfig.estampado = New ParametrosEstampado()
        oConfig.estampado.AnchoA4 = "595"
        oConfig.estampado.AltoA4 = "842"
        ' The list holds only type "1", so the seal-number argument 1 finds an image, while the
        ' failure test asks for 7, which is absent.
        oConfig.estampado.sello = New ParametrosEstampadoSello("60", "30", "0", "20", "20", "0", "0", "Encima", "AbajoDerecha",
            New ArrayList() From {New ParametrosEstampadoTipoSello("1", sRutaSello)}, "", "")
        oConfig.estampado.fuente = New ParametrosEstampadoFuente("8", BaseFont.HELVETICA, "", "", "", BaseFont.CP1252, "false")
        ' Literal "1" is the one the stamping test expects to be followed by the file code, giving
        ' "(Expediente: EXP-001)"; literal "3" must appear unchanged as "(VISADO)".
        oConfig.estampado.texto = New ParametrosEstampadoTexto(New ArrayList() From {
            New ParametrosEstampadoTextoLiteral("1", "False", "Expediente: ", "30", "20", "Black"),
            New ParametrosEstampadoTextoLiteral("3", "False", "VISADO", "30", "5", "Red")})
        oConfig.firmado = New ParametrosFirmado("SHA1", "Razon", "Contacto", "Localizacion")
        ' The owner password is empty here, and ProtegePdf receives its own; the permission names
        ' are what the protection test checks as the printing bit set and the edit, copy and
        ' annotate bits clear.
        oConfig.protegido = New ParametrosProtegido(String.Empty, New ArrayList() From {"AllowPrinting", "AllowAssembly"})
        ' Both names match the CN of the issuer built in the OCSP test, which is what lets that
        ' certificate's check go to the local responder.
        oConfig.certificado = New ParametrosCertificado(New ArrayList() From {New ParametrosCertificadoOCSP("CA Prueba OCSP", "CA Prueba OCSP", URL_OCSP)})
        ' CE2 reads the file named by CE2RutaCE2Config (tests/App.config); Serializar adds ".Serializado.xml".
        Dim sRutaConfig As String = ConfigurationManager.AppSettings.Get("CE2RutaCE2Config")
        ' The configured folder may not exist yet; Serializar is only given a file path.
        Directory.CreateDirectory(Path.GetDirectoryName(sRutaConfig))
        ' For example, "x\CE2Config.Serializado.xml" becomes "x\CE2Config", so the setting must
        ' end with that suffix, or Substring gets a negative length and throws.
        CE2ConfigFactory.Serializar(oConfig, sRutaConfig.Substring(0, sRutaConfig.Length - ".Serializado.xml".Length))
    End Sub

    ''' <summary>
    ''' Returns the full path of an A4 PDF in the test folder, one "Pagina i" paragraph per page.
    ''' </summary>
    Friend Function CrearPdf(ByVal sNombre As String, ByVal iPaginas As Integer) As String
        Dim sRuta As String = Path.Combine(m_sCarpeta, sNombre)
        Using fs As New FileStream(sRuta, FileMode.Create)
            Dim oDoc As New iTextSharp.text.Document(iTextSharp.text.PageSize.A4)
            PdfWriter.GetInstance(oDoc, fs)
            oDoc.Open()
            For i As Integer = 1 To iPaginas
                ' Open already starts page 1, so a new page is only begun from the second
                ' iteration.
                If i > 1 Then oDoc.NewPage()
                oDoc.Add(New iTextSharp.text.Paragraph("Pagina " & i))
            Next
            oDoc.Close()
        End Using
        Return sRuta
    End Function

    ''' <summary>
    ''' The text of every stream of the document, uncompressed.
    ''' </summary>
    Private Shared Function TextoFlujos(ByVal oReader As PdfReader) As String
        Dim sb As New StringBuilder()
        ' Object numbers run from 1 to XrefSize - 1, with 0 being the free entry; objects that are
        ' not streams are skipped.
        For i As Integer = 1 To oReader.XrefSize - 1
            Dim oFlujo As PrStream = TryCast(oReader.GetPdfObject(i), PrStream)
            ' GetStreamBytes applies the stream's filters, and code page 1252 maps each byte to
            ' one character, so content-stream strings such as "(VISADO)" can be searched as text.
            If oFlujo IsNot Nothing Then sb.Append(Encoding.GetEncoding(1252).GetString(PdfReader.GetStreamBytes(oFlujo)))
        Next
        Return sb.ToString()
    End Function

    <Test>
    Public Sub EstampaPdf_SellaCadaPaginaConExpedienteYMetadatos()
        Dim sEntrada As String = CrearPdf("entrada.pdf", 2)
        Dim sSalida As String = Path.Combine(m_sCarpeta, "sellado.pdf")

        ' Seal number 1 is the only seal type configured; the file code "EXP-001" ends up after
        ' literal 1.
        Check.IsTrue(New CE2().EstampaPdf(sEntrada, sSalida, SelloOrganizacion.Encima, 1, "EXP-001", New DateTime(2024, 3, 5)), "EstampaPdf")

        Dim oReader As New PdfReader(sSalida)
        Check.AreEqual(2, oReader.NumberOfPages, "pages")
        ' The Author comes from ParametrosDocumento in the configuration, not from the input PDF.
        Check.AreEqual("Autor CE2", oReader.Info("Author"), "Author")
        Dim sTexto As String = TextoFlujos(oReader)
        Check.IsTrue(sTexto.Contains("(Expediente: EXP-001)"), "literal 1 carries the file code")
        Check.IsTrue(sTexto.Contains("(VISADO)"), "other literal")
        For i As Integer = 1 To 2
            ' The seal image is added as a page XObject, so each stamped page must have at least
            ' one entry in its XObject resources.
            Dim oXObjects As PdfDictionary = oReader.GetPageN(i).GetAsDict(PdfName.Resources).GetAsDict(PdfName.Xobject)
            Check.IsTrue(oXObjects IsNot Nothing AndAlso oXObjects.Size >= 1, "seal template on page " & i)
        Next
        oReader.Close()
        ' The pattern matches the input and any file whose name starts with it; a count of 1 means
        ' no working copy was left behind.
        Check.AreEqual(1, Directory.GetFiles(m_sCarpeta, "entrada.pdf*").Length, "the working copy is removed")
    End Sub

    <Test>
    Public Sub EstampaPdf_SelloDesconocidoFallaSinSalida()
        Dim sEntrada As String = CrearPdf("entrada.pdf", 1)
        Dim sSalida As String = Path.Combine(m_sCarpeta, "sellado.pdf")

        Check.Throws(Of Exception)(Sub() Call New CE2().EstampaPdf(sEntrada, sSalida, SelloOrganizacion.Encima, 7, "EXP-001", Now))

        ' A failed stamp must not leave a partial output file.
        Check.IsTrue(Not File.Exists(sSalida), "no output")
    End Sub

    <Test>
    Public Sub ProtegePdf_CifraConPermisosDeLaConfiguracion()
        Dim sEntrada As String = CrearPdf("entrada.pdf", 1)
        Dim sSalida As String = Path.Combine(m_sCarpeta, "protegido.pdf")

        ' Only an owner password is given, so the output opens without a password but with
        ' restricted rights.
        Check.IsTrue(New CE2().ProtegePdf(sEntrada, sSalida, "propietario"), "ProtegePdf")

        Dim oLector As New PdfReader(sSalida)
        Check.IsTrue(oLector.IsEncrypted(), "encrypted")
        Check.IsTrue(Not oLector.IsOpenedWithFullPermissions, "no full permissions without the owner password")
        ' 40-bit RC4 (revision 2) keeps bits 256 to 2048 set; printing is allowed, editing and copying are not.
        Check.IsTrue((oLector.Permissions And PermisosProteccion.AllowDegradedPrinting) <> 0, "printing allowed")
        ' The masked value is 0 only when none of modify, copy or annotate is granted.
        Check.AreEqual(0, oLector.Permissions And (PermisosProteccion.AllowModifyContents Or PermisosProteccion.AllowCopy Or PermisosProteccion.AllowModifyAnnotations), "edit/copy/annotate")
        oLector.Close()
        ' Opening with the owner password restores full permissions, which shows the password was
        ' applied as the owner password.
        Dim oPropietario As New PdfReader(sSalida, Encoding.ASCII.GetBytes("propietario"))
        Check.IsTrue(oPropietario.IsOpenedWithFullPermissions, "full permissions with the owner password")
        oPropietario.Close()
    End Sub

    <Test>
    Public Sub ProtegePdf_SinEntradaFalla()
        Dim sSalida As String = Path.Combine(m_sCarpeta, "protegido.pdf")

        Check.Throws(Of Exception)(Sub() Call New CE2().ProtegePdf(Path.Combine(m_sCarpeta, "no.pdf"), sSalida, "propietario"))

        ' A missing input must fail before any output is written.
        Check.IsTrue(Not File.Exists(sSalida), "no output")
    End Sub

    ''' <summary>
    ''' A self-signed RSA certificate with its private key (or one in the name of the issuer given), made with BouncyCastle
    ''' and read back from a PFX.
    ''' </summary>
    Friend Shared Function CrearCertificado(Optional ByVal sNombre As String = "CN=Prueba CE2, SERIALNUMBER=12345678Z", Optional ByVal lSerie As Long = 1001, Optional ByVal sEmisor As String = Nothing) As X509Certificate2
        Dim oGenClaves As New Org.BouncyCastle.Crypto.Generators.RsaKeyPairGenerator()
        oGenClaves.Init(New Org.BouncyCastle.Crypto.KeyGenerationParameters(New Org.BouncyCastle.Security.SecureRandom(), 2048))
        Dim oClaves As Org.BouncyCastle.Crypto.AsymmetricCipherKeyPair = oGenClaves.GenerateKeyPair()
        Dim oNombre As New Org.BouncyCastle.Asn1.X509.X509Name(sNombre)
        Dim oGenCert As New Org.BouncyCastle.X509.X509V3CertificateGenerator()
        oGenCert.SetSerialNumber(Org.BouncyCastle.Math.BigInteger.ValueOf(lSerie))
        ' With no issuer given, issuer and subject are the same name; with one given, only the
        ' issuer DN changes and the certificate is still signed with its own key.
        oGenCert.SetIssuerDN(If(sEmisor Is Nothing, oNombre, New Org.BouncyCastle.Asn1.X509.X509Name(sEmisor)))
        oGenCert.SetSubjectDN(oNombre)
        ' Validity runs from a day back to 30 days ahead, so the certificate is current in both
        ' UTC and local time while the tests run.
        oGenCert.SetNotBefore(DateTime.UtcNow.AddDays(-1))
        oGenCert.SetNotAfter(DateTime.UtcNow.AddDays(30))
        oGenCert.SetPublicKey(oClaves.Public)
        Dim oCert As Org.BouncyCastle.X509.X509Certificate = oGenCert.Generate(New Org.BouncyCastle.Crypto.Operators.Asn1SignatureFactory("SHA256WITHRSA", oClaves.Private))

        Dim oAlmacen As Org.BouncyCastle.Pkcs.Pkcs12Store = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
        oAlmacen.SetKeyEntry("prueba", New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(oClaves.Private),
                             New Org.BouncyCastle.Pkcs.X509CertificateEntry() {New Org.BouncyCastle.Pkcs.X509CertificateEntry(oCert)})
        Using ms As New MemoryStream()
            ' The round trip through a PKCS#12 with password "clave" gives an X509Certificate2
            ' with its private key attached, which FirmaDatos, the OCSP signer and SignData all
            ' need.
            oAlmacen.Save(ms, "clave".ToCharArray(), New Org.BouncyCastle.Security.SecureRandom())
            Return New X509Certificate2(ms.ToArray(), "clave", X509KeyStorageFlags.Exportable)
        End Using
    End Function

    <Test>
    Public Sub FirmarEstamparProtegerPdfServidor_FirmaElPdfEnSuSitio()
        ' As CertificadoTORTAFEN.FirmarArchivo (033) calls it: same input and output, no stamp, local time.
        Dim sPdf As String = CrearPdf("firmar.pdf", 1)
        Dim oCert As X509Certificate2 = CrearCertificado()
        Dim oFirmador As New CE2()

        Check.IsTrue(oFirmador.FirmarEstamparProtegerPdfServidor(sPdf, sPdf, oCert, "", False, False, SelloOrganizacion.Encima, -1, "", Now, "", True), "signed")

        Dim bNoEvaluable As Boolean = False
        ' The signers come back as BouncyCastle certificates, so the thumbprint check re-encodes
        ' the first one into an X509Certificate2.
        Dim oFirmantes As ArrayList = oFirmador.ObtenerCertificadosDocumento(sPdf, bNoEvaluable)
        Check.AreEqual(1, oFirmantes.Count, "signers")
        Check.AreEqual(oCert.Thumbprint, New X509Certificate2(CType(oFirmantes(0), Org.BouncyCastle.X509.X509Certificate).GetEncoded()).Thumbprint, "signer")
        Dim oReader As New PdfReader(sPdf)
        ' Verify checks the first signature's digest against the byte range it covers, so it fails
        ' if the file changed after signing.
        Check.IsTrue(oReader.AcroFields.VerifySignature(oReader.AcroFields.GetSignatureNames()(0)).Verify(), "the signature covers the document")
        oReader.Close()
        Check.AreEqual(1, Directory.GetFiles(m_sCarpeta, "firmar.pdf*").Length, "the working copy is removed")

        ' A file that is no PDF fails with the reader's own error, not with the queue's or the working copy's.
        Dim sDanado As String = Path.Combine(m_sCarpeta, "danado.pdf")
        File.WriteAllText(sDanado, "no es un pdf")
        ' The same path as input and output is used, as in the success case above.
        Dim exDanado As Exception = Check.Throws(Of Exception)(Sub() oFirmador.FirmarEstamparProtegerPdfServidor(sDanado, sDanado, oCert, "", False, False, SelloOrganizacion.Encima, -1, "", Now, "", True))
        ' The message must be the PDF reader's, so any error from earlier steps would fail this
        ' check.
        Check.IsTrue(exDanado.Message.Contains("PDF"), "the reader's error: " & exDanado.Message)
    End Sub

    ''' <summary>A "good" OCSP answer counts only for the certificate asked about and while current: for another serial number or past its next update it is Desconocido.</summary>
    <Test>
    Public Sub ComprobarCertificadosOSCP_SoloValeLaRespuestaDelCertificadoYVigente()
        Dim oEmisor As X509Certificate2 = CrearCertificado("CN=CA Prueba OCSP", 1)
        ' Serial 1002 is named as issued by the CA built just above, with serial 1, whose key
        ' signs the OCSP answers.
        Dim oCert As X509Certificate2 = CrearCertificado(lSerie:=1002, sEmisor:="CN=CA Prueba OCSP")
        Dim oFirmador As New CE2()
        ' Wrapping the call defers it, so ResponderOcsp runs it only after its listener is up.
        Dim fComprobar As Func(Of TipoRespuestaOCSP) = Function() oFirmador.ComprobarCertificadosOSCP(oCert, oEmisor)

        ' Offset 0 with a next update tomorrow is a matching, current answer and must give Valido;
        ' offset 1 answers for serial 1003, and yesterday's next update is stale, so both must
        ' give Desconocido.
        Check.AreEqual(TipoRespuestaOCSP.Valido, ResponderOcsp(oEmisor, 0, DateTime.UtcNow.AddDays(1), fComprobar), "its own current answer")
        Check.AreEqual(TipoRespuestaOCSP.Desconocido, ResponderOcsp(oEmisor, 1, DateTime.UtcNow.AddDays(1), fComprobar), "another certificate's answer")
        Check.AreEqual(TipoRespuestaOCSP.Desconocido, ResponderOcsp(oEmisor, 0, DateTime.UtcNow.AddDays(-1), fComprobar), "an answer past its next update")
    End Sub

    ''' <summary>
    ''' Runs fComprobar while URL_OCSP answers one request "good", signed by the issuer, echoing the nonce, for the serial
    ''' number asked plus iOtraSerie, updated a day before dSiguiente.
    ''' </summary>
    Private Shared Function ResponderOcsp(ByVal oEmisor As X509Certificate2, ByVal iOtraSerie As Integer, ByVal dSiguiente As DateTime, ByVal fComprobar As Func(Of TipoRespuestaOCSP)) As TipoRespuestaOCSP
        ' BouncyCastle builds the response, so the issuer and its RSA private key are converted
        ' from the .NET types.
        Dim oEmisorBc As Org.BouncyCastle.X509.X509Certificate = Org.BouncyCastle.Security.DotNetUtilities.FromX509Certificate(oEmisor)
        Dim oClave As Org.BouncyCastle.Crypto.AsymmetricKeyParameter = Org.BouncyCastle.Security.DotNetUtilities.GetRsaKeyPair(CType(oEmisor.PrivateKey, RSA)).Private
        Using oServidor As New Net.HttpListener()
            oServidor.Prefixes.Add(URL_OCSP)
            ' The listener starts before the check runs, so CE2's request does not hit a closed
            ' port.
            oServidor.Start()
            Dim oHilo As New Threading.Thread(
                Sub()
                    ' GetContext blocks until the first request; only that one request is
                    ' answered.
                    Dim oContexto As Net.HttpListenerContext = oServidor.GetContext()
                    Dim oPeticion As New Org.BouncyCastle.Ocsp.OcspReq(oContexto.Request.InputStream)
                    Dim oId As Org.BouncyCastle.Ocsp.CertificateID = oPeticion.GetRequestList()(0).GetCertID()
                    Dim oGenerador As New Org.BouncyCastle.Ocsp.BasicOcspRespGenerator(New Org.BouncyCastle.Ocsp.RespID(oEmisorBc.SubjectDN))
                    ' The CertificateID hashes the issuer name and key with SHA-1 and takes the
                    ' serial asked plus iOtraSerie, e.g. 1002 + 1 = 1003; thisUpdate is one day
                    ' before nextUpdate.
                    oGenerador.AddResponse(New Org.BouncyCastle.Ocsp.CertificateID(Org.BouncyCastle.Ocsp.CertificateID.HashSha1, oEmisorBc, oId.SerialNumber.Add(Org.BouncyCastle.Math.BigInteger.ValueOf(iOtraSerie))),
                                           Org.BouncyCastle.Ocsp.CertificateStatus.Good, dSiguiente.AddDays(-1), dSiguiente, Nothing)
                    ' Copying the request extensions echoes the nonce back in the response.
                    oGenerador.SetResponseExtensions(oPeticion.RequestExtensions)
                    Dim aRespuesta() As Byte = New Org.BouncyCastle.Ocsp.OcspRespGenerator().Generate(Org.BouncyCastle.Ocsp.OcspRespGenerator.Successful,
                        oGenerador.Generate(New Org.BouncyCastle.Crypto.Operators.Asn1SignatureFactory("SHA256WITHRSA", oClave), Nothing, DateTime.UtcNow)).GetEncoded()
                    oContexto.Response.ContentLength64 = aRespuesta.Length
                    oContexto.Response.OutputStream.Write(aRespuesta, 0, aRespuesta.Length)
                    oContexto.Response.Close()
                End Sub)
            ' A background thread does not keep the process alive if no request ever arrives.
            oHilo.IsBackground = True
            oHilo.Start()
            ' The result is returned from inside Using, so the listener is closed only after the
            ' check has finished.
            Return fComprobar()
        End Using
    End Function

    ''' <summary>As CertificadoTORTAFEN.BorrarFirmasArchivo (033) calls it: the output is a copy of the signed file made beforehand.</summary>
    <Test>
    Public Sub BorrarCertificadosDocumento_QuitaLasFirmasSobreUnaCopiaDelArchivo()
        Dim sPdf As String = CrearPdf("firmado.pdf", 1)
        Dim oFirmador As New CE2()
        ' The file is signed in place first, and the copy taken after it holds the signature too.
        oFirmador.FirmarEstamparProtegerPdfServidor(sPdf, sPdf, CrearCertificado(), "", False, False, SelloOrganizacion.Encima, -1, "", Now, "", True)
        Dim sCopia As String = Path.Combine(m_sCarpeta, "copia.pdf")
        File.Copy(sPdf, sCopia)

        ' The signed file is the source and the existing copy the destination; the copy must end
        ' up with no signatures and its single page.
        Check.IsTrue(oFirmador.BorrarCertificadosDocumento(sPdf, sCopia), "removed")

        Dim oReader As New PdfReader(sCopia)
        Check.AreEqual(0, oReader.AcroFields.GetSignatureNames().Count, "signatures")
        Check.AreEqual(1, oReader.NumberOfPages, "pages")
        oReader.Close()
    End Sub

    <Test>
    Public Sub FirmaDatos_DaUnaFirmaPkcs7DelTexto()
        Dim oCert As X509Certificate2 = CrearCertificado()

        Dim aFirma() As Byte = New CE2().FirmaDatos("Solicitud 42", oCert)

        ' The signature is detached, so the UTF-16 bytes of the text are supplied separately;
        ' CheckSignature(True) checks the signature only, not the self-signed chain.
        Dim oCms As New SignedCms(New ContentInfo(Encoding.Unicode.GetBytes("Solicitud 42")), True)
        oCms.Decode(aFirma)
        oCms.CheckSignature(True)
        Check.AreEqual(oCert.Thumbprint, oCms.SignerInfos(0).Certificate.Thumbprint, "signer")
        Dim oAlterado As New SignedCms(New ContentInfo(Encoding.Unicode.GetBytes("Solicitud 43")), True)
        oAlterado.Decode(aFirma)
        ' Changing one digit of the text must break verification.
        Check.Throws(Of CryptographicException)(Sub() oAlterado.CheckSignature(True))
    End Sub

    <Test>
    Public Sub VerificarFirmaDatos_AceptaLaFirmaDelCertificadoYRechazaTextoAlterado()
        Dim oCert As X509Certificate2 = CrearCertificado()
        Dim oRsa As RSACryptoServiceProvider = CType(oCert.PrivateKey, RSACryptoServiceProvider)
        ' The signature is SHA-1 RSA over the UTF-16 bytes of the text; VerificarFirmaDatos is
        ' expected to accept exactly this scheme.
        Dim aFirma() As Byte = oRsa.SignData(Encoding.Unicode.GetBytes("Solicitud 42"), "SHA1")
        Dim oFirmador As New CE2()

        Check.IsTrue(oFirmador.VerificarFirmaDatos("Solicitud 42", aFirma, oCert), "genuine")
        ' Altered text returns False rather than throwing.
        Check.IsTrue(Not oFirmador.VerificarFirmaDatos("Solicitud 43", aFirma, oCert), "tampered")
    End Sub

End Class
