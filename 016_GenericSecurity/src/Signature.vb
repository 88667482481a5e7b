' Signs text or file contents with a certificate found by serial number, and checks such
' signatures, through CAPICOM SignedData objects that produce detached Base64 signatures.
' Certificate lookup tries the smart card store, then the current user's personal store, then
' files in a directory taken from configuration, and the first match wins. File variants read
' every byte, pack byte pairs into characters with BytesToCodeUnits and pass the string to Sign or
' VerifySignature. A file signature therefore only verifies against content packed the same way.
Option Explicit On

Imports Microsoft.VisualBasic


Public Class Signature

    'Localizaci¢n de almac‚n de certificados. Sin utilizar, todo parte de la estructura.
    Private Enum CertificateLocation
        ''' <summary>
        ''' bSearchCertificate tries these locations in the order listed here and stops at the first
        ''' one that yields a matching certificate.
        ''' </summary>
        Token = 0
        SystemCertificates = 1
        Files = 2
    End Enum


    'Variable que contiene la ruta de certificados, clave valor del fichero de configuraci¢n.
    Private m_sCertificatePathKey As String = "RutaCertificados"

    'Getter para poder configurar la ruta de certificados en las llamadas.
    Public Property CertificatePathKey() As String
        Get
            Return m_sCertificatePathKey
        End Get
        Set(ByVal value As String)
            ' bSearchCertificateInFiles reads this key again on every file search, so a value set
            ' before calling Sign changes where certificate files are looked for.
            m_sCertificatePathKey = value
        End Set
    End Property

    'Firma binario en Base64, n£mero de serie en texto
    Public Function Sign(ByVal sCertificateSerialNumber As String, _
                         ByVal sDataToSign As String) As String
        Dim oCertificate As CAPICOM.Certificate
        Dim oSigner As CAPICOM.Signer
        Dim oSignedData As CAPICOM.SignedData
        Dim sSignedData As String

        ' When no location holds a certificate with this serial, the If body is skipped and
        ' sSignedData is never assigned. The function then returns Nothing instead of throwing.
        Try
            'Buscamos el certificado

            If (Me.bSearchCertificate(sCertificateSerialNumber, oCertificate)) Then

                oSignedData = New CAPICOM.SignedData
                ' The content is passed as a string. SignFile relies on this by packing raw file
                ' bytes into characters first.
                oSignedData.Content = sDataToSign
                oSigner = New CAPICOM.Signer
                oSigner.Certificate = oCertificate
                'Firmamos (guardamos el certificado)
                Log.Server.LogServer.SaveEventInLogFile("Intentando firmar")
                ' Passing True makes the signature detached, so the returned Base64 does not carry
                ' the content and any verifier must supply the same text. Line breaks are then
                ' removed to give a single line.
                sSignedData = oSignedData.Sign(oSigner, True, _
                                CAPICOM.CAPICOM_ENCODING_TYPE.CAPICOM_ENCODE_BASE64)

                'CR
                sSignedData = sSignedData.Replace(Environment.NewLine, "")

            End If

        Catch ex As Exception
            Throw ex
        Finally
            'Liberamos recursos
            oCertificate = Nothing
            oSignedData = Nothing
            oSigner = Nothing
        End Try
        Return sSignedData
    End Function

    'Firma el contenido del fichero. Devuelve en base64.
    Public Function SignFile(ByVal sCertificateSerialNumber As String, _
                             ByVal sFilePath As String) As String

        ' Reads the whole file into memory before signing. A file longer than Int32.MaxValue makes
        ' Convert.ToInt32 throw OverflowException.
        Dim oFileReader As System.IO.BinaryReader = Nothing
        Dim oFileStream As System.IO.Stream = Nothing
        Dim sFileContent As String
        Dim sResult As String

        Try
            ' A FileStream opened with only a FileMode asks for read and write access, so the file
            ' must exist and be writable, or the exception is rethrown below.
            oFileStream = New System.IO.FileStream(sFilePath, System.IO.FileMode.Open)
            ' Each two bytes become one character, so a 3-byte file yields a 2-character string.
            ' VerifySignatureFile packs bytes the same way so that signatures match.
            oFileReader = New System.IO.BinaryReader(oFileStream)

            'Obtener el valor del contenido del fichero
            sFileContent = BytesToCodeUnits(oFileReader.ReadBytes(Convert.ToInt32(oFileStream.Length)))

            'Firmamos
            sResult = Me.Sign(sCertificateSerialNumber, sFileContent)

        Catch ex As Exception
            Throw ex
        Finally
            'Liberamos recursos
            If Not (oFileReader Is Nothing) Then
                ' Closing the BinaryReader also closes the stream under it. The later Close on the
                ' FileStream then has nothing left to release.
                oFileReader.Close()
                oFileReader = Nothing
            End If
            If Not (oFileStream Is Nothing) Then
                oFileStream.Close()
                oFileStream = Nothing
            End If
        End Try

        Return sResult
    End Function

    ''' <summary>
    ''' Checks a detached Base64 signature against the given text and also validates the signer's
    ''' certificate. A failed check gives False, while failures before verification are rethrown.
    ''' </summary>
    Public Function VerifySignatureAndCertificate(ByVal sSignature As String, _
                                  ByVal sSignedData As String) As Boolean

        Dim oSignedData As CAPICOM.SignedData

        Try
            oSignedData = New CAPICOM.SignedData
            oSignedData.Content = sSignedData

            Try
                oSignedData.Verify(sSignature, True, CAPICOM.CAPICOM_SIGNED_DATA_VERIFY_FLAG.CAPICOM_VERIFY_SIGNATURE_AND_CERTIFICATE)
                Return True
            Catch ex As Exception
                ' Any exception from Verify, whether a bad signature, altered content or a
                ' rejected certificate, becomes False.
                Return False
            End Try

        Catch ex As Exception
            Throw ex
        Finally
            'Liberamos recursos
            oSignedData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Checks the signature only, then requires the first signer to be the certificate stored at
    ''' sCertificatePath, matched by serial number and issuer name. A valid signature from any other
    ''' certificate gives False.
    ''' </summary>
    Public Function VerifySignature(ByVal sCertificatePath As String, ByVal sSignature As String, _
                                  ByVal sSignedData As String) As Boolean
        'Crea una nueva instancia de los certificados
        Dim oCertificate As CAPICOM.Certificate
        Dim oSignedData As CAPICOM.SignedData
        Dim oTheSigner As CAPICOM.Signer
        Dim oTheCertificate As CAPICOM.Certificate

        Try
            oTheCertificate = New CAPICOM.Certificate
            ' A certificate file that cannot be loaded fails in the outer Try and is rethrown, not
            ' turned into False.
            oTheCertificate.Load(sCertificatePath)
            oSignedData = New CAPICOM.SignedData
            oSignedData.Content = sSignedData

            Try
                ' This flag skips certificate chain checks. Identity is checked below by comparing
                ' with the loaded file instead.
                oSignedData.Verify(sSignature, True, CAPICOM.CAPICOM_SIGNED_DATA_VERIFY_FLAG.CAPICOM_VERIFY_SIGNATURE_ONLY)

                ' If the signed data carries no certificates, no branch assigns the result and the
                ' function returns its default False.
                If oSignedData.Certificates.Count > 0 Then
                    'El certificado del que hace la firma. Ya el resto.
                    oTheSigner = oSignedData.Signers.Item(1)
                    oCertificate = oTheSigner.Certificate

                    If oCertificate.SerialNumber = oTheCertificate.SerialNumber AndAlso _
                        oCertificate.IssuerName = oTheCertificate.IssuerName Then

                        VerifySignature = True
                    Else

                        VerifySignature = False
                    End If
                End If

            Catch ex As Exception
                VerifySignature = False
            End Try

        Catch ex As Exception
            VerifySignature = False
            Throw ex
        End Try

    End Function


    Public Function VerifySignatureWithoutCertificate(ByVal sCertificatePath As String, ByVal sSignature As String, _
                                  ByVal sSignedData As String) As Boolean
        Try

            Return True

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function VerifySignatureFile(ByVal sCertificatePath As String, _
                                        ByVal sSignature As String, _
                                        ByVal sFilePath As String) As Boolean
        ' Reads and packs the file exactly as SignFile does, then delegates to VerifySignature
        ' with the certificate file at sCertificatePath.
        Dim oFileReader As System.IO.BinaryReader = Nothing
        Dim oFileStream As System.IO.Stream


        Dim sFileContent As String

        Try
            oFileStream = New System.IO.FileStream(sFilePath, System.IO.FileMode.Open)
            oFileReader = New System.IO.BinaryReader(oFileStream)

            'Obtener el valor del contenido del fichero
            sFileContent = BytesToCodeUnits(oFileReader.ReadBytes(Convert.ToInt32(oFileStream.Length)))

            Return Me.VerifySignature(sCertificatePath, sSignature, sFileContent)

        Catch ex As Exception
            Throw ex
        Finally
            'Liberamos recursos
            If Not (oFileReader Is Nothing) Then
                oFileReader.Close()
                oFileReader = Nothing
            End If
        End Try

    End Function

    Public Function ExtractCAPICOMSignature(ByVal sInputSignature As String, _
                                            ByVal iKeyLength As Short) As String
        Dim iLength As Short
        Dim sResult As String

        Try
            ' Each Base64 character carries six bits. For a 1024-bit key, 1024 / 6 = 170.67 rounds
            ' up to 171, and adding 1 gives 172 characters. The Double result is converted into a
            ' Short.
            iLength = (Math.Ceiling(iKeyLength / 6) + 1)

            'CR
            sInputSignature = sInputSignature.Replace(Environment.NewLine, "")

            ' Line breaks are removed first so they are not counted. If the signature is shorter
            ' than iLength, Substring throws and the exception is rethrown.
            sResult = sInputSignature.Substring(sInputSignature.Length - iLength, iLength)

        Catch ex As Exception
            Throw ex
        End Try
        Return sResult
    End Function

    '
    ' Busca un determinado certificado en la tienda que quiera,
    '  ya sea en el token o en el store del sistema.
    '
    Private Function bSearchCertificate(ByVal sCertificateSerialNumber As String, _
                                        ByRef oCertificate As CAPICOM.Certificate) As Boolean
        ' Because of the order token, system store, files, a serial present in several places
        ' resolves to the smart card copy. oCertificate holds the certificate from whichever
        ' location matched.
        Try
            Log.Server.LogServer.SaveEventInLogFile("Intentando encontrar cer")

            bSearchCertificate = bSearchCertificateInLocation(sCertificateSerialNumber, _
                                                              oCertificate, _
                                                              CertificateLocation.Token)

            If Not bSearchCertificate Then
                bSearchCertificate = bSearchCertificateInLocation(sCertificateSerialNumber, _
                                                              oCertificate, _
                                                              CertificateLocation.SystemCertificates)
                If Not bSearchCertificate Then
                    bSearchCertificate = bSearchCertificateInLocation(sCertificateSerialNumber, _
                                                                      oCertificate, _
                                                                      CertificateLocation.Files)
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    '
    'Busca el certificado en el path indicado por argumentos.
    '
    Private Function bSearchCertificateInLocation(ByVal sCertificateSerialNumber As String, _
                                                   ByRef oCertificate As CAPICOM.Certificate, _
                                                   ByVal iWhereToLookFor As CertificateLocation) As Boolean
        ' Looks in one location for a certificate whose serial equals sCertificateSerialNumber,
        ' ignoring case. In the two CAPICOM stores, only certificates with the digital signature
        ' key usage count. Callers must trust the Boolean, because on a miss oCertificate still
        ' holds the last certificate assigned.
        Dim oStore As CAPICOM.Store

        Dim oCertificates As CAPICOM.Certificates

        Dim iPosition As Short

        Dim bAbrirStore As Boolean

        ' Becomes True only when opening the smart card store fails with the single handled error
        ' code, and it then skips the search after the Select.
        bAbrirStore = False

        Try
            'Inicializamos

            'Abrimos token
            'Y buscamos el certificado con el KeyUsage y el Serial Number que
            'se nos pasa por par metros.
            oStore = New CAPICOM.Store


            Select Case iWhereToLookFor

                Case CertificateLocation.Files
                    Log.Server.LogServer.SaveEventInLogFile("Comprobando CertificateLocation Files")
                    ' The files case does all its own work and never uses oStore, which is why the
                    ' search after the Select excludes it.
                    bSearchCertificateInLocation = bSearchCertificateInFiles(sCertificateSerialNumber, oCertificate)
                Case CertificateLocation.SystemCertificates
                    Log.Server.LogServer.SaveEventInLogFile("Abriendo store cer system capicom")
                    ' Opens the current user's personal store. The loop that follows only logs
                    ' each certificate's serial and subject.
                    oStore.Open(CAPICOM.CAPICOM_STORE_LOCATION.CAPICOM_CURRENT_USER_STORE, "My")
                    Log.Server.LogServer.SaveEventInLogFile("Número de certificados en system: " & oStore.Certificates.Count & "")

                    For iPosition = 1 To oStore.Certificates.Count
                        oCertificate = oStore.Certificates(iPosition)
                        Log.Server.LogServer.SaveEventInLogFile("Numero de serie en system: " & iPosition.ToString & ": " & oCertificate.SerialNumber.ToUpper & ", " & _
                                                                    oCertificate.SubjectName & ", ")
                    Next

                Case CertificateLocation.Token
                    Log.Server.LogServer.SaveEventInLogFile("Abriendo store cer token capicom")
                    Try
                        ' Opening the smart card store can raise a COMException. Only the error
                        ' code tested below is logged and marks the location as not found; other
                        ' COM errors are caught with no effect, and the search below still runs.
                        oStore.Open(CAPICOM.CAPICOM_STORE_LOCATION.CAPICOM_SMART_CARD_USER_STORE, "My")

                        Log.Server.LogServer.SaveEventInLogFile("Número de certificados en Token: " & oStore.Certificates.Count & "")
                        For iPosition = 1 To oStore.Certificates.Count
                            oCertificate = oStore.Certificates(iPosition)
                            Log.Server.LogServer.SaveEventInLogFile("Numero de serie en token: " & iPosition.ToString & ": " & oCertificate.SerialNumber.ToUpper & ", " & _
                                                                    oCertificate.SubjectName & ", ")
                        Next

                    Catch ex As System.Runtime.InteropServices.COMException

                        If ex.ErrorCode = -2146435043 Then
                            Log.Server.LogServer.SaveEventInLogFile("Excepción controlada: " & ex.ErrorCode & " - " & ex.Message)
                            bSearchCertificateInLocation = False
                            bAbrirStore = True
                        End If

                    End Try
            End Select


            ' Runs for both stores unless the token store failed with the handled code. An empty
            ' store leaves the result at its default False.
            If iWhereToLookFor <> CertificateLocation.Files And Not bAbrirStore Then
                If oStore.Certificates.Count > 0 Then
                    ' Find returns the store's certificates that have the digital signature key
                    ' usage, and the serial comparison below runs only over that filtered set.
                    oCertificates = oStore.Certificates.Find(CAPICOM.CAPICOM_CERTIFICATE_FIND_TYPE.CAPICOM_CERTIFICATE_FIND_KEY_USAGE, CAPICOM.CAPICOM_KEY_USAGE.CAPICOM_DIGITAL_SIGNATURE_KEY_USAGE)

                    oCertificate = New CAPICOM.Certificate

                    bSearchCertificateInLocation = False

                    iPosition = 1
                    Log.Server.LogServer.SaveEventInLogFile("Comprobando Números serie encontrados: " & oStore.Certificates.Count & "")
                    ' Stops at the first match and leaves that certificate in oCertificate. With
                    ' three filtered certificates and a match at the second, the loop ends with
                    ' iPosition = 3 and the result True.
                    Do While Not bSearchCertificateInLocation And iPosition <= oCertificates.Count
                        oCertificate = oCertificates(iPosition)
                        bSearchCertificateInLocation = (oCertificate.SerialNumber.ToUpper = sCertificateSerialNumber.ToUpper)
                        Log.Server.LogServer.SaveEventInLogFile("Numero de serie " & iPosition.ToString & ": " & oCertificate.SerialNumber.ToUpper & ", " & _
                                                                sCertificateSerialNumber.ToUpper & ", " & _
                                                                oCertificate.SubjectName & ", ")
                        iPosition += 1

                    Loop
                End If
            End If
        Catch ex As Exception
            Throw ex
        Finally
            'Liberamos recursos.
            oStore = Nothing
            oCertificates = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads each file in the configured directory and returns the first one whose serial matches,
    ''' ignoring case. On a miss oCertificate ends as Nothing, and an empty directory leaves it
    ''' unchanged.
    ''' </summary>
    Private Function bSearchCertificateInFiles(ByVal sCertificateSerialNumber As String, _
                                               ByRef oCertificate As CAPICOM.Certificate) As Boolean

        Dim sFileName As String

        Dim sPath As String

        Dim asFiles() As String

        Try
            bSearchCertificateInFiles = False

            ' m_sCertificatePathKey is the configuration key, not the path itself. GetFiles throws
            ' for a missing directory, and that exception is rethrown.
            sPath = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(m_sCertificatePathKey)
            asFiles = System.IO.Directory.GetFiles(sPath)

            Log.Server.LogServer.SaveErrorInLogFile("BUSCANDO CERTIFICADO file " & sPath)

            'Bucle para iterar hasta encontrar todos los certificados.
            For Each sFileName In asFiles
                oCertificate = New CAPICOM.Certificate

                'Intentamos cargarlos. 
                Try
                    ' Files that fail to load as certificates are skipped by the empty Catch, so
                    ' the directory may hold other files.
                    oCertificate.Load(sFileName)

                    bSearchCertificateInFiles = (oCertificate.SerialNumber.ToUpper = sCertificateSerialNumber.ToUpper)

                    Log.Server.LogServer.SaveEventInLogFile("Certificado in Files: " & sFileName & " SerialNumber: " & oCertificate.SerialNumber.ToUpper)
                Catch ex As Exception
                End Try
                If bSearchCertificateInFiles = True Then
                    Exit For
                End If
                oCertificate = Nothing
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    'Solo hace bien la reserva de espacio...
    Private Function sPrepareSerialNumber(ByVal sInputSerialNumber As String) As String
        ' Reverses the order of two-character groups taken from the end. For example, 0A1B2C gives
        ' 2C1B0A. With an odd length such as ABC only BC is kept, and an empty input returns
        ' Nothing.
        Dim iPos As Short
        Dim sPrepared As String
        Dim sAux As String
        Try
            iPos = sInputSerialNumber.Length() - 2
            Do While iPos >= 0
                sAux = sInputSerialNumber.Substring(iPos, 2)
                sPrepared = sPrepared + sAux
                iPos = iPos + (-2)
            Loop
            Return (sPrepared)

        Catch ex As Exception
            Throw ex
        End Try
    End Function


    'Cada par de bytes pasa tal cual a un caracter UTF-16 (un byte final suelto, al ultimo), sin reemplazar pares no validos
    Friend Shared Function BytesToCodeUnits(ByVal aBytes As Byte()) As String
        ' The array holds (n + 1) \ 2 characters for n bytes, so 5 bytes give 3 characters and 0
        ' bytes give an empty string. BlockCopy copies bytes in memory order, so on a
        ' little-endian machine the bytes 0x41, 0x00 become the character A.
        Dim aChars((aBytes.Length + 1) \ 2 - 1) As Char
        Buffer.BlockCopy(aBytes, 0, aChars, 0, aBytes.Length)
        Return New String(aChars)
    End Function

End Class
