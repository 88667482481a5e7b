' Downloads a file held by ServidorFicherosSeguro, either in chunks or as one zip archive. The
' chunked methods keep a running byte offset, fetch the next piece from that offset, and write
' each piece to a numbered part file beside the target. Once the offset comes within 30 of the
' length filled in by the server call, AgrupaArchivos appends the parts to the target in numeric
' order and deletes them. The zip method saves the whole archive under a unique temporary name and
' unzips it to the target. Unexpected exceptions are logged remotely and replaced by
' LogSavedException, and ones already of that type pass through.
Option Strict On
Option Explicit On

Imports Generic.Log
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.IO

Public Class ClienteFicherosSeguro
    Inherits Generic.ServiceComponents.Client.RemoteFileClient

#Region "Variables Miembro"

    Private Const KEY_LONGITUD_CLAVE As String = "BitsCertificado"
    Private Const KEY_TEXTO_DEBE_INTRODUCIR_PIN As String = "TextDebeIntroducirPIN"
    Private Const KEY_TEXTO_PEDIR_PIN As String = "TextIntroduzcaPIN"
    Private Const KEY_TEXTO_REINTENTAR_PIN As String = "TextPreguntaReintentarPIN"
    Private Const KEY_TEXTO_MAX_REINTENTOS As String = "TextMaxReintentosPIN"

    Private Const CONST_NUM_REINTENTOS_PIN As Integer = 3

    Private m_sRutaCertificadoTORTAFEN As String
    Private m_sRutaCertificadoPropio As String
    Private m_sRutaFicherosTemporales As String

    Private m_iLongitudClave As Integer

#End Region

#Region "Constructores y Destructores"

    Public Sub New()
        ' The "BitsCertificado" appSetting is converted with CInt, so a non-numeric value makes
        ' the constructor throw InvalidCastException.
        m_iLongitudClave = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_LONGITUD_CLAVE))
    End Sub

#End Region

#Region "Propiedades"


    Public Property RutaCertificadoTORTAFEN() As String
        Get
            Return m_sRutaCertificadoTORTAFEN
        End Get
        Set(ByVal Value As String)
            m_sRutaCertificadoTORTAFEN = Value
        End Set
    End Property


    Public Property RutaCertificadoUsuario() As String
        Get
            Return m_sRutaCertificadoPropio
        End Get
        Set(ByVal Value As String)
            m_sRutaCertificadoPropio = Value
        End Set
    End Property


    Public Property RutaFicherosTemporales() As String
        Get
            Return m_sRutaFicherosTemporales
        End Get
        Set(ByVal Value As String)
            m_sRutaFicherosTemporales = Value
        End Set
    End Property

#End Region

#Region "Metodos Publicos"

    ''' <summary>
    ''' Returns True or throws, never False: the loop runs at least once, and bRes is set before the
    ''' only exit, which is the within-30 test at the bottom of the loop. Failures are logged and
    ''' surface as LogSavedException.
    ''' </summary>
    Public Function UnSecureReceiveFile(ByVal iIdEntidad As Integer, ByVal sRutaAEscribir As String, ByVal sRutaALeer As String) As Boolean
        Dim bRes As Boolean = False
        Dim sAuxBuffer As String
        Dim iLongFichero As Integer

        Dim brAuxBuffer As BinaryReader
        Dim bwAuxBuffer As BinaryWriter
        Dim fsAuxBuffer As FileStream
        Dim msAuxBuffer As MemoryStream
        Dim abTmp() As Byte
        Dim iOffset As Integer
        Dim bwBuffer As BinaryWriter
        Dim msBuffer As MemoryStream

        Dim srvFicherosSeguro As ServidorFicherosSeguro
        Dim iMaxFileWeight As Integer

        Dim bSeguir As Boolean = False


        Try

            srvFicherosSeguro = New ServidorFicherosSeguro()
            ' This is the divisor that turns the byte offset into a part number. A value of 0
            ' makes that division infinite, so the CInt conversion below overflows.
            iMaxFileWeight = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("MaxFileWeight"))

            Do While Not bSeguir
                Try
                    ' DoEvents lets queued Windows Forms messages be processed between the slow
                    ' steps of the download.
                    System.Windows.Forms.Application.DoEvents()

                    ' iOffset tells the server where to continue. iLongFichero is assigned nowhere
                    ' else in this method, so the end-of-file test below depends entirely on this
                    ' call filling it.
                    sAuxBuffer = srvFicherosSeguro.LeerYComprimirSinEncriptar(iIdEntidad, sRutaALeer, iLongFichero, iOffset)
                    System.Windows.Forms.Application.DoEvents()

                    msBuffer = New MemoryStream
                    bwBuffer = New BinaryWriter(msBuffer)

                    ' Write(Byte()) writes the raw bytes with no length prefix, so abTmp is
                    ' exactly the UTF-16 encoding of the returned string.
                    bwBuffer.Write(System.Text.Encoding.Unicode.GetBytes(sAuxBuffer))
                    bwBuffer.Flush()

                    abTmp = msBuffer.ToArray

                    ' The offset advances by the UTF-16 byte count, which is two bytes per
                    ' character: a 500-character piece adds 1000.
                    iOffset += CInt(msBuffer.Length)
                    System.Windows.Forms.Application.DoEvents()
                Catch ex As LogSavedException
                    Throw ex
                Catch ex As Exception
                    Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                    Throw New LogSavedException
                Finally
                    ' The buffers are closed and cleared on every pass, so each iteration starts
                    ' with fresh streams. sAuxBuffer is rebuilt from abTmp below.
                    If Not bwBuffer Is Nothing Then
                        bwBuffer.Close()
                    End If
                    If Not msBuffer Is Nothing Then
                        msBuffer.Close()
                    End If

                    msBuffer = Nothing
                    bwBuffer = Nothing
                    sAuxBuffer = Nothing
                End Try

                System.Windows.Forms.Application.DoEvents()
                ' This decodes abTmp back into the same string that was encoded above.
                msAuxBuffer = New MemoryStream(abTmp)
                brAuxBuffer = New BinaryReader(msAuxBuffer)
                sAuxBuffer = System.Text.Encoding.Unicode.GetString(brAuxBuffer.ReadBytes(CInt(msAuxBuffer.Length)))
                brAuxBuffer.Close()
                msAuxBuffer.Close()
                System.Windows.Forms.Application.DoEvents()

                ' Part name example: with target C:\out\data.txt, MaxFileWeight 1000 and offset
                ' 1000, the piece goes to C:\out\data_1, and at offset 2000 to C:\out\data_2. The
                ' last four characters are dropped, so a target shorter than four characters
                ' throws. When the offset has passed the reported length, or the part name already
                ' exists, the piece goes to the target itself, and FileMode.Create truncates it.
                If iOffset <= iLongFichero And Not File.Exists(sRutaAEscribir.Substring(0, sRutaAEscribir.Length - 4) + "_" + CStr(CInt(Math.Ceiling(iOffset / iMaxFileWeight)))) Then
                    fsAuxBuffer = New FileStream(sRutaAEscribir.Substring(0, sRutaAEscribir.Length - 4) + "_" + CStr(CInt(Math.Ceiling(iOffset / iMaxFileWeight))), FileMode.Create)
                Else
                    fsAuxBuffer = New FileStream(sRutaAEscribir, FileMode.Create)
                End If
                System.Windows.Forms.Application.DoEvents()

                bwAuxBuffer = New BinaryWriter(fsAuxBuffer)
                bwAuxBuffer.Write(System.Text.Encoding.Unicode.GetBytes(sAuxBuffer))
                bwAuxBuffer.Flush()
                bwAuxBuffer.Close()
                fsAuxBuffer.Close()

                bRes = True
                System.Windows.Forms.Application.DoEvents()

                ' The loop stops when the offset is within 30 bytes of the reported length in
                ' either direction. The offset is reset, and the parts written so far are merged
                ' into the target.
                If Math.Abs(iLongFichero - iOffset) < 30 Then
                    bSeguir = True
                    iOffset = 0
                    System.Windows.Forms.Application.DoEvents()
                    AgrupaArchivos(sRutaAEscribir)
                End If
            Loop

            Return bRes
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' These references stay non-Nothing only if an iteration created them. Streams already
            ' closed inside the loop are closed again here, which these stream types allow.
            If Not msAuxBuffer Is Nothing Then
                msAuxBuffer.Close()
                msAuxBuffer = Nothing
            End If
            If Not brAuxBuffer Is Nothing Then
                brAuxBuffer.Close()
                brAuxBuffer = Nothing
            End If
            If Not bwAuxBuffer Is Nothing Then
                bwAuxBuffer.Close()
                bwAuxBuffer = Nothing
            End If
            If Not fsAuxBuffer Is Nothing Then
                fsAuxBuffer.Close()
                fsAuxBuffer = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Appends every numbered part file in the target's folder to sRuta, in ascending part order.
    ''' Each part is deleted once it has been read. Anything already in sRuta, such as the final
    ''' piece written by the download loop, stays at the front.
    ''' </summary>
    Private Sub AgrupaArchivos(ByVal sRuta As String)
        Dim fsAuxBuffer As FileStream
        Dim brAuxBuffer As BinaryReader
        Dim bwAuxBuffer As BinaryWriter
        Dim stwAuxBuffer As StreamWriter
        Dim sAuxBuffer As String

        Dim i As Integer
        Dim diDir As DirectoryInfo
        Dim infFile As FileInfo
        Dim flArchivo As FileInfo
        Dim arrFiles As Array
        Dim iTotal As Integer

        Try
            flArchivo = New FileInfo(sRuta)

            ' CreateText and AppendText both leave the stream positioned at the end, so an
            ' existing target is extended rather than overwritten.
            If Not flArchivo.Exists Then
                stwAuxBuffer = flArchivo.CreateText
            Else
                stwAuxBuffer = flArchivo.AppendText
            End If

            ' Writing through BaseStream sends the bytes unchanged, bypassing the StreamWriter's
            ' text encoder.
            bwAuxBuffer = New BinaryWriter(stwAuxBuffer.BaseStream)

            ' The folder is everything before the last backslash. A path without a backslash makes
            ' Substring(0, -1) throw, and that error is logged below.
            diDir = New DirectoryInfo(sRuta.Substring(0, sRuta.LastIndexOf("\")))
            ' The array is sized from every "*_*" match, and the target itself can be one of them,
            ' so there may be one unused slot.
            arrFiles = System.Array.CreateInstance(Type.GetType("System.String"), diDir.GetFiles("*_*").Length)

            For Each infFile In diDir.GetFiles("*_*")
                If String.Compare(infFile.FullName, flArchivo.FullName, True) <> 0 Then
                    ' A part goes into the slot equal to its numeric suffix minus one: data_1 goes
                    ' to slot 0 and data_3 to slot 2. Any other "*_*" file whose suffix is not an
                    ' integer, or whose number exceeds the match count, throws here.
                    arrFiles.SetValue(infFile.FullName, CInt(infFile.FullName.Substring(infFile.FullName.LastIndexOf("_") + 1)) - 1)
                    iTotal += 1
                End If
            Next

            System.Windows.Forms.Application.DoEvents()

            ' Only slots 0 to iTotal-1 are read, so the parts must be numbered 1 to iTotal. A gap
            ' leaves an empty slot, and opening it throws.
            For i = 0 To iTotal - 1
                fsAuxBuffer = New FileStream(CStr(arrFiles.GetValue(i)), FileMode.Open)
                brAuxBuffer = New BinaryReader(fsAuxBuffer)

                sAuxBuffer = System.Text.Encoding.Unicode.GetString(brAuxBuffer.ReadBytes(CInt(fsAuxBuffer.Length)))

                brAuxBuffer.Close()
                fsAuxBuffer.Close()
                System.IO.File.Delete(CStr(arrFiles.GetValue(i)))

                ' The part is re-encoded as UTF-16 and appended at the current end of the target.
                bwAuxBuffer.Write(System.Text.Encoding.Unicode.GetBytes(sAuxBuffer))
                System.Windows.Forms.Application.DoEvents()
            Next

            bwAuxBuffer.Flush()
            ' Closing the BinaryWriter also closes the base stream it shares with the
            ' StreamWriter.
            bwAuxBuffer.Close()
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not fsAuxBuffer Is Nothing Then
                fsAuxBuffer.Close()
                fsAuxBuffer = Nothing
            End If
            If Not brAuxBuffer Is Nothing Then
                brAuxBuffer.Close()
                brAuxBuffer = Nothing
            End If
            If Not bwAuxBuffer Is Nothing Then
                bwAuxBuffer.Close()
                bwAuxBuffer = Nothing
                stwAuxBuffer = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Asks the server for the zip bytes of sFullPathToRead, stores them in a uniquely named file
    ''' under the "CompressionPath" folder, and unzips that file to sFullPathToWrite. It returns
    ''' True only after the unzip; every failure throws instead of returning False.
    ''' </summary>
    Public Function UnSecureReceiveZipFile(ByVal sFullPathToWrite As String, ByVal sFullPathToRead As String) As Boolean
        Dim bRes As Boolean
        Dim sDirectory As String
        Dim fs As FileStream

        Dim abBuffer() As Byte
        Dim objBuffer As Object
        Dim srvFicherosSeguro As ServidorFicherosSeguro
        Dim sFullPathCompresado As String
        Dim sTempPath As String

        Try
            ' The target folder is created first. The target path must contain a backslash,
            ' otherwise Substring throws.
            sDirectory = sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\"))
            If Not Directory.Exists(sDirectory) Then Directory.CreateDirectory(sDirectory)

            srvFicherosSeguro = New ServidorFicherosSeguro()
            ' The server result must actually be a Byte array, or CType throws
            ' InvalidCastException, which is logged below.
            abBuffer = CType(srvFicherosSeguro.GetBufferZipFromFile(sFullPathToRead), Byte())

            sTempPath = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            If Not Directory.Exists(sTempPath) Then Directory.CreateDirectory(sTempPath)
            ' A unique name is needed because FileMode.CreateNew below fails if the file already
            ' exists.
            sFullPathCompresado = IOUtils.getUniqueFileName(sTempPath, "Response.zip")

            fs = New FileStream(sFullPathCompresado, FileMode.CreateNew, FileAccess.Write)
            fs.Write(abBuffer, 0, abBuffer.Length)
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If

            SolteVan.ComponentesDeServidor.Utilidades.UnzipResponse(sFullPathCompresado, sFullPathToWrite)

            bRes = True
        Catch ex As Generic.Log.LogSavedException
            Throw ex

        Catch ex As Generic.ServiceComponents.BusinessException
            Throw ex

        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
        Return bRes
    End Function

    ''' <summary>
    ''' Works the same way as UnSecureReceiveFile, but always passes entity id 0 and never calls
    ''' DoEvents, so queued UI messages wait until it returns. Its Finally block also drops the
    ''' server object and buffers.
    ''' </summary>
    Public Function UnSecureReceiveFileCacheado(ByVal sRutaAEscribir As String, ByVal sRutaALeer As String) As Boolean
        Dim bRes As Boolean = False
        Dim sAuxBuffer As String
        Dim iLongFichero As Integer

        Dim brAuxBuffer As BinaryReader
        Dim bwAuxBuffer As BinaryWriter
        Dim fsAuxBuffer As FileStream
        Dim msAuxBuffer As MemoryStream
        Dim abTmp() As Byte
        Dim iOffset As Integer
        Dim bwBuffer As BinaryWriter
        Dim msBuffer As MemoryStream

        Dim srvFicherosSeguro As ServidorFicherosSeguro
        Dim iMaxFileWeight As Integer

        Dim bSeguir As Boolean = False
        Try
            srvFicherosSeguro = New ServidorFicherosSeguro()
            iMaxFileWeight = CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("MaxFileWeight"))

            Do While Not bSeguir
                Try
                    sAuxBuffer = srvFicherosSeguro.LeerYComprimirSinEncriptar(0, sRutaALeer, iLongFichero, iOffset)

                    msBuffer = New MemoryStream
                    bwBuffer = New BinaryWriter(msBuffer)

                    bwBuffer.Write(System.Text.Encoding.Unicode.GetBytes(sAuxBuffer))
                    bwBuffer.Flush()

                    abTmp = msBuffer.ToArray
                    iOffset += CInt(msBuffer.Length)
                Catch ex As LogSavedException
                    Throw ex
                Catch ex As Exception
                    Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                    Throw New LogSavedException
                Finally
                    If Not bwBuffer Is Nothing Then
                        bwBuffer.Close()
                    End If
                    If Not msBuffer Is Nothing Then
                        msBuffer.Close()
                    End If

                    msBuffer = Nothing
                    bwBuffer = Nothing
                    sAuxBuffer = Nothing
                End Try


                msAuxBuffer = New MemoryStream(abTmp)
                brAuxBuffer = New BinaryReader(msAuxBuffer)
                sAuxBuffer = System.Text.Encoding.Unicode.GetString(brAuxBuffer.ReadBytes(CInt(msAuxBuffer.Length)))
                brAuxBuffer.Close()
                msAuxBuffer.Close()

                ' The part naming and the fallback to the target path are the same as in
                ' UnSecureReceiveFile: an offset of 2000 with MaxFileWeight 1000 gives the suffix
                ' _2.
                If iOffset <= iLongFichero And Not File.Exists(sRutaAEscribir.Substring(0, sRutaAEscribir.Length - 4) + "_" + CStr(CInt(Math.Ceiling(iOffset / iMaxFileWeight)))) Then
                    fsAuxBuffer = New FileStream(sRutaAEscribir.Substring(0, sRutaAEscribir.Length - 4) + "_" + CStr(CInt(Math.Ceiling(iOffset / iMaxFileWeight))), FileMode.Create)
                Else
                    fsAuxBuffer = New FileStream(sRutaAEscribir, FileMode.Create)
                End If

                bwAuxBuffer = New BinaryWriter(fsAuxBuffer)
                bwAuxBuffer.Write(System.Text.Encoding.Unicode.GetBytes(sAuxBuffer))
                bwAuxBuffer.Flush()
                bwAuxBuffer.Close()
                fsAuxBuffer.Close()

                bRes = True

                ' The stop rule is the same within-30 test, followed by the merge of the part
                ' files.
                If Math.Abs(iLongFichero - iOffset) < 30 Then
                    bSeguir = True
                    iOffset = 0
                    AgrupaArchivos(sRutaAEscribir)
                End If
            Loop

            Return bRes
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not msAuxBuffer Is Nothing Then
                msAuxBuffer.Close()
                msAuxBuffer = Nothing
            End If
            If Not brAuxBuffer Is Nothing Then
                brAuxBuffer.Close()
                brAuxBuffer = Nothing
            End If
            If Not bwAuxBuffer Is Nothing Then
                bwAuxBuffer.Close()
                bwAuxBuffer = Nothing
            End If
            If Not fsAuxBuffer Is Nothing Then
                fsAuxBuffer.Close()
                fsAuxBuffer = Nothing
            End If

            srvFicherosSeguro = Nothing
            abTmp = Nothing
            sAuxBuffer = Nothing

        End Try
    End Function

#End Region

End Class
