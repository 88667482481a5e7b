' Asks an OCSP responder whether a certificate, identified by type and hexadecimal serial number,
' is good, by running the OpenSSL ocsp command and reading its output file. ValidateCertificate
' cleans the serial, names an output file, builds the command line with or without response
' verification, runs it, and then scans the file. The certificate type selects both the directory
' of issuer, CA and responder PEM files and the responder URL. Relative directories are resolved
' against the calling assembly's directory.
Option Explicit On

Public Class Validation
    ''' <summary>
    ''' Only two certificate types map to a responder URL. The trailing space separates the URL from
    ''' the option that follows it in the command.
    ''' </summary>
    Private Const URL_OCSP_CAMERFIRMA As String = "http://ocsp.camerfirma.com "
    Private Const URL_OCSP_DNIE As String = "http://ocsp.dnie.es "
    ''' <summary>
    ''' Each directory ends in a backslash so that file names can be appended directly.
    ''' GetAbsoluteDirectoryFromRelativePathInConfigLocal makes these relative paths absolute.
    ''' </summary>
    Private Const PATH_CAMERFIRMA As String = "ValidacionCertificados\Certificados\Camerfirma\"
    Private Const PATH_DNIE As String = "ValidacionCertificados\Certificados\DNIE\"
    Private Const PATH_FNMT As String = "ValidacionCertificados\Certificados\FNMT\"
    Private Const PATH_FIRMAPROFESIONAL As String = "ValidacionCertificados\Certificados\FirmaProfesional\"
    Private Const PATH_FILEOUT As String = "ValidacionCertificados\Validaciones\"
    Private Const PATH_OPENSSL As String = "ValidacionCertificados\openssl-0.9.8e\"
    ''' <summary>
    ''' Option constants end with a space, which acts as the separator when they are concatenated.
    ''' </summary>
    Private Const PARAMETER_OCSP As String = "ocsp "
    Private Const PARAMETER_ISSUER As String = "-issuer "
    Private Const PARAMETER_SERIAL As String = "-serial "
    Private Const PARAMETER_URL As String = "-url "
    Private Const PARAMETER_CAFILE As String = "-CAfile "
    Private Const PARAMETER_VAFILE As String = "-VAfile "
    Private Const PARAMETER_OUT As String = "-out "
    Private Const PARAMETER_NOVERIFY As String = "-noverify "
    ''' <summary>
    ''' Names used inside quoted paths are passed through TrimEnd first, so their trailing space
    ''' does not end up inside the quotes.
    ''' </summary>
    Private Const EXE_OPENSSL As String = "openssl.exe "
    Private Const FILE_CERT_ISSUER As String = "CertIssuer.pem "
    Private Const FILE_CERT_CAFILE As String = "CertCAfile.pem "
    Private Const FILE_CERT_VAFILE As String = "CertVAfile.pem "
    Private Const PREFIX_SERIAL_NUMBER As String = "0x"
    ''' <summary>
    ''' This trailing space stays in the name GetFileOut returns. It is trimmed only where
    ''' GetCommandOcsp quotes the name into the command.
    ''' </summary>
    Private Const EXT_FILEOUT As String = ".TSV "
    ''' <summary>
    ''' GetResultFromFile looks for this text with a case-sensitive IndexOf.
    ''' </summary>
    Private Const RESULT_GOOD As String = "good"

    Public Enum typeCertificate
        Camerfirma = 0
        DNIE = 1
        FNMT = 2
        FirmaProfesional = 3
    End Enum

    ''' <summary>
    ''' Returns True only when, after the command runs, the output file exists and contains good.
    ''' The serial is passed as 0x followed by its digits.
    ''' </summary>
    Public Shared Function ValidateCertificate(ByVal iTypeCertificate As typeCertificate, ByVal sSerialNumberCertificate As String, ByVal bVerifyResponse As Boolean) As Boolean
        Dim sFileOut As String
        Dim sCommand As String
        Try
            'Quitamos espacios del Serial Number
            sSerialNumberCertificate = sSerialNumberCertificate.Replace(" ", "")

            'Solo se admiten digitos hexadecimales en el Serial Number
            If Not System.Text.RegularExpressions.Regex.IsMatch(sSerialNumberCertificate, "^[0-9A-Fa-f]*$") Then
                ' The serial goes into the command line unquoted, so anything other than hex
                ' digits returns False before a command is built. Spaces were removed first, so 0A
                ' 1B is accepted as 0A1B, and an empty serial passes as plain 0x.
                Return False
            End If

            'Se prepara parámetro serial
            Dim sParamterSerialNumber As String = PREFIX_SERIAL_NUMBER + sSerialNumberCertificate

            'Obtenemos la ruta del fichero de salida
            sFileOut = GetFileOut(sSerialNumberCertificate)

            'Obtenemos el comando a ejecutar depende si hay que verificar la firma de la respuesta o no
            If (bVerifyResponse) Then
                ' With verification, the response is checked against the type's CA and responder
                ' certificate files; without it, -noverify is appended instead.
                sCommand = GetCommandOcspVerifyResponse(iTypeCertificate, sParamterSerialNumber, sFileOut)
            Else
                sCommand = GetCommandOcspNoVerify(iTypeCertificate, sParamterSerialNumber, sFileOut)
            End If

            'Ejecutamos
            ServiceComponents.Utilities.ExecuteCommandLineApp(sCommand, True, False)

            'Obtenemos el resultado de la validación
            Return GetResultFromFile(sFileOut)

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Maps the type to its absolute certificate directory. A value outside the enumeration leaves
    ''' the path as Nothing.
    ''' </summary>
    Private Shared Function GetPathFileCertificate(ByVal iTypeCertificate As typeCertificate) As String
        Dim sPathFileCert As String
        Try
            'Según el tipo de certificado
            Select Case iTypeCertificate
                Case typeCertificate.Camerfirma
                    sPathFileCert = GetAbsoluteDirectoryFromRelativePathInConfigLocal(PATH_CAMERFIRMA)
                Case typeCertificate.DNIE
                    sPathFileCert = GetAbsoluteDirectoryFromRelativePathInConfigLocal(PATH_DNIE)
                Case typeCertificate.FNMT
                    sPathFileCert = GetAbsoluteDirectoryFromRelativePathInConfigLocal(PATH_FNMT)
                Case typeCertificate.FirmaProfesional
                    sPathFileCert = GetAbsoluteDirectoryFromRelativePathInConfigLocal(PATH_FIRMAPROFESIONAL)
            End Select
            Return sPathFileCert
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Only the first two enumeration values have a URL; the others return Nothing.
    ''' </summary>
    Private Shared Function GetUrlOcsp(ByVal iTypeCertificate As typeCertificate) As String
        Dim sUrlOcsp As String
        Try
            'Según el tipo de certificado
            Select Case iTypeCertificate
                Case typeCertificate.Camerfirma
                    sUrlOcsp = URL_OCSP_CAMERFIRMA
                Case typeCertificate.DNIE
                    sUrlOcsp = URL_OCSP_DNIE
            End Select
            Return sUrlOcsp
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds the file name from the current time and the serial, so separate runs write separate
    ''' files. Two runs for the same serial within the same second get the same name.
    ''' </summary>
    Private Shared Function GetFileOut(ByVal sSerialNumberCertificate As String) As String
        Dim oFileStream As IO.FileStream
        Dim sFileOut As String
        Try
            'Nombre del fichero de salida
            sFileOut = GetAbsoluteDirectoryFromRelativePathInConfigLocal(PATH_FILEOUT)
            sFileOut = DateTime.Now.ToString() + " " + sSerialNumberCertificate
            ' Slashes, colons and spaces in the culture-dependent date text become underscores,
            ' since slashes and colons are not allowed in Windows file names. For serial 0A1B the
            ' name ends in _0A1B.TSV followed by the trailing space.
            sFileOut = sFileOut.Replace("/", "_")
            sFileOut = sFileOut.Replace(":", "_")
            sFileOut = sFileOut.Replace(" ", "_")
            sFileOut = sFileOut.Trim()
            sFileOut = GetAbsoluteDirectoryFromRelativePathInConfigLocal(PATH_FILEOUT) + sFileOut + EXT_FILEOUT

            Return sFileOut
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Shared Function GetCommandOcsp(ByVal iTypeCertificate As typeCertificate, ByVal sSerialNumberCertificate As String, ByVal sFileOut As String) As String
        Try
            'Formamos el comando
            Dim sCommandLine As String
            sCommandLine = """" + GetAbsoluteDirectoryFromRelativePathInConfigLocal(PATH_OPENSSL) + EXE_OPENSSL.TrimEnd() + """ " + PARAMETER_OCSP
            sCommandLine = sCommandLine + PARAMETER_ISSUER + """" + GetPathFileCertificate(iTypeCertificate) + FILE_CERT_ISSUER.TrimEnd() + """ "
            sCommandLine = sCommandLine + PARAMETER_SERIAL + sSerialNumberCertificate + " "
            sCommandLine = sCommandLine + PARAMETER_URL + GetUrlOcsp(iTypeCertificate)
            sCommandLine = sCommandLine + PARAMETER_OUT + """" + sFileOut.TrimEnd() + """ "

            Return sCommandLine

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Adds -CAfile and -VAfile, both taken from the same per-type directory as the issuer file.
    ''' </summary>
    Private Shared Function GetCommandOcspVerifyResponse(ByVal iTypeCertificate As typeCertificate, ByVal sSerialNumberCertificate As String, ByVal sFileOut As String) As String
        Try
            'Formamos el comando
            Dim sCommandLine As String
            sCommandLine = GetCommandOcsp(iTypeCertificate, sSerialNumberCertificate, sFileOut)
            sCommandLine = sCommandLine + PARAMETER_CAFILE + """" + GetPathFileCertificate(iTypeCertificate) + FILE_CERT_CAFILE.TrimEnd() + """ "
            sCommandLine = sCommandLine + PARAMETER_VAFILE + """" + GetPathFileCertificate(iTypeCertificate) + FILE_CERT_VAFILE.TrimEnd() + """ "

            Return sCommandLine

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    Private Shared Function GetCommandOcspNoVerify(ByVal iTypeCertificate As typeCertificate, ByVal sSerialNumberCertificate As String, ByVal sFileOut As String) As String
        Try
            'Formamos el comando
            Dim sCommandLine As String
            sCommandLine = GetCommandOcsp(iTypeCertificate, sSerialNumberCertificate, sFileOut)
            sCommandLine = sCommandLine + PARAMETER_NOVERIFY

            Return sCommandLine

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Shared Function GetResultFromFile(ByVal sFile As String) As Boolean
        Dim sResult As String
        Dim bResult As Boolean
        Try
            If (IO.File.Exists(sFile)) Then
                sResult = ServiceComponents.IOUtils.sStringFromFile(sFile)

                ' IndexOf must be above 0, so good has to appear after the start of the text, as
                ' in an output line such as 0x0A1B: good. A missing file also gives False.
                bResult = sResult.IndexOf(RESULT_GOOD) > 0
                If bResult = True Then
                    Return True
                End If
                Return False
            End If
            Return False
        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Reads no configuration. A path already on a logical drive is returned unchanged, and any
    ''' other path is appended to the calling assembly's directory with a backslash between them.
    ''' </summary>
    Private Shared Function GetAbsoluteDirectoryFromRelativePathInConfigLocal(ByVal sConfigRelativePath As String) As String
        Dim oCallingAssembly As ServiceComponents.CallingAssembly

        Dim sResult As String

        Try
            'Si la ruta ya viene de unidad lógica no hacemos ni puto caso.

            If Not ServiceComponents.IOUtils.bDetectIfPathBelongsToLogicalDrive(sConfigRelativePath) Then
                'El ensamblado cliente.
                oCallingAssembly = New ServiceComponents.CallingAssembly

                'Cogemos el path del directorio del calling assembly mas el sPath
                sResult = oCallingAssembly.Directory + "\" + sConfigRelativePath

                oCallingAssembly = Nothing
            Else
                sResult = sConfigRelativePath
            End If

        Catch ex As Exception
            Throw ex
        End Try

        Return sResult
    End Function
End Class
