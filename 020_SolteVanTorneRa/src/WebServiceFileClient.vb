' Transfers files between this client and a remote file server through the AccesoWebService
' helper, naming each RemoteFileServer operation by string. Sending reads the local file, signs
' its text with the current user's certificate and appends the co-signatures recorded for the file
' id. It packs all of this into a length-prefixed binary payload, zips it and writes it to
' m_sServerFolderPath. Secure receiving unzips a payload and checks its signature against a key
' from FirmaDigital, writing the content to disk only on success. The unsecure path just saves and
' extracts the returned archive. Unexpected errors are logged once and surfaced as
' LogSavedException.
Imports Generic.ServiceComponents
Imports System.IO
Imports Generic.ServiceComponents.Server
Imports Generic.Security
Imports Generic.Log.LogSavedException
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.ServiceComponents.Client
Imports Generic.Databases
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports System.Text
Imports SolteVan.EvlaRex


Public Class WebServiceFileClient
   Inherits RemoteFileClient

#Region " Métodos Públicos "

    ''' <summary>
    ''' Uploads only when the server reports the file name absent from m_sServerFolderPath. If the
    ''' file already exists nothing is sent and True is still returned. The server folder is created
    ''' first, so the check and the write have a target.
    ''' </summary>
    Public Overloads Function SendFile(ByVal sFullPath As String, ByVal iIdArchivo As Integer) As Boolean
        Dim bReturn As Boolean
        Dim oContenidoArchivo As Byte()
        Dim oContenidoComprimido As Byte()
        Dim numIntentos As Integer
        Try

            bReturn = True
            ' The count comes from the NumerodeIntentos app setting. A missing setting converts to
            ' 0; a non-numeric one throws, and the generic handler then logs it.
            numIntentos = CType(System.Configuration.ConfigurationSettings.AppSettings.Get("NumerodeIntentos"), Integer)
            Dim sNombreArchivo As String

            ' Keeps the text after the last backslash, e.g. "C:\datos\a.xml" gives "a.xml". With
            ' no backslash, LastIndexOf returns -1, so the whole path is kept.
            sNombreArchivo = sFullPath.Substring(sFullPath.LastIndexOf("\") + 1)

            AccesoWebService.EjecutarVariosIntentos(GetType(RemoteFileServer).Name, "CreateDirectory", New Object() {m_sServerFolderPath}, numIntentos)
            ' The reply is compared as text with Boolean.FalseString ("False"), so any other reply
            ' skips the upload.
            If AccesoWebService.EjecutarVariosIntentos(GetType(RemoteFileServer).Name, "FileExist", New Object() {sNombreArchivo, m_sServerFolderPath}, numIntentos) = Boolean.FalseString Then
                SendFileAbsoluteDirectory(sFullPath, iIdArchivo)
            End If
            Return bReturn


        Catch ex As LogSavedException
            ' An exception of this type was already logged lower down, so it is rethrown as is
            ' rather than logged twice.
            Throw ex
        Catch ex As Exception
            bReturn = False
            SaveErrorInLogFile(ex, "Error al intentar enviar fichero")
            ' The original exception is dropped after logging; callers only learn that an error
            ' was recorded.
            Throw (New LogSavedException())
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Builds the signed payload, zips it and writes it under the local file name with no existence
    ''' check. A caller who wants the skip-if-present behaviour must go through SendFile.
    ''' </summary>
    Public Function SendFileAbsoluteDirectory(ByVal sFullPath As String, ByVal iIdArchivo As Integer) As Boolean
        Dim bReturn As Boolean
        Try

            Dim iIdEntidadUsuario As Integer
            Dim oContenidoArchivo As Byte()
            Dim oContenidoComprimido As Byte()
            Dim numIntentos As Integer
            Dim sNombreArchivo As String

            bReturn = True
            numIntentos = CType(System.Configuration.ConfigurationSettings.AppSettings.Get("NumerodeIntentos"), Integer)

            ' These two calls record progress details through the log helper: first the path, then
            ' the uncompressed size in bytes.
            SaveErrorInLogFile(sFullPath)
            SaveErrorInLogFile("Archivo sin zipear:" & New FileInfo(sFullPath).Length)
            oContenidoArchivo = CType(oDameArchivoConFirmasDeColegiados(sFullPath, iIdArchivo), Byte())
            ' The payload bytes are decoded as UTF-16 text before zipping. ReceiveFile mirrors
            ' this by unzipping to text and re-encoding with Encoding.Unicode.
            oContenidoComprimido = ComponentesDeServidor.Utilidades.zip_Response(Encoding.Unicode.GetString(oContenidoArchivo))


            sNombreArchivo = sFullPath.Substring(sFullPath.LastIndexOf("\") + 1)

            iIdEntidadUsuario = EstadoDeUsuario.IdEntidadUsuario

            ' The argument order must match the server's Write operation: compressed bytes, user
            ' entity id, file name, folder.
            AccesoWebService.EjecutarVariosIntentos(GetType(RemoteFileServer).Name, "Write", New Object() {oContenidoComprimido, iIdEntidadUsuario, sNombreArchivo, m_sServerFolderPath}, numIntentos)
            Return bReturn


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            bReturn = False
            SaveErrorInLogFile(ex, "Error al intentar enviar fichero")
            Throw (New LogSavedException())
        Finally

        End Try
    End Function

    ''' <summary>
    ''' BinaryWriter writes each Integer as 4 bytes and each byte array raw, with no prefix of its
    ''' own. The layout is: signature length, signature, content length, content, co-signer count,
    ''' then for each co-signer its entity id, signature length and signature. For example, a
    ''' 3-character signature is written as 6 followed by 6 UTF-16 bytes.
    ''' </summary>
    Private Function oDameArchivoConFirmasDeColegiados(ByVal sFullPath As String, ByVal iIdArchivo As Integer) As Object
        Dim oMemoryStream As MemoryStream
        Dim oFicheroAEnviar As Byte()
        Dim lTamanioStreamFichero As Long
        Dim oBinaryReader As BinaryReader
        Dim oFicheroOrigen As System.IO.StreamReader
        Dim oBinaryWriter As BinaryWriter
        Dim oFicheroAEnviarSinFirmas() As Byte
        Dim oEncryption As Encryption
        Dim iCertCookie, iIdEntidadUsuario As Integer
        Dim sPrivateKeyXML, sNombreArchivoBase64, sNombreArchivoFirmado As String
        Dim oFirma As Signature
        Dim oFirmaDigital As FirmaDigital
        Dim sFirmadoEnServidor(,) As String
        Try

            oFicheroOrigen = New System.IO.StreamReader(sFullPath)
            oBinaryReader = New System.IO.BinaryReader(oFicheroOrigen.BaseStream)

            lTamanioStreamFichero = oFicheroOrigen.BaseStream.Length
            ' The array is sized to the whole file. An empty file gives New Byte(-1), a
            ' zero-length array, and Read then copies nothing.
            oFicheroAEnviarSinFirmas = New Byte(CInt(lTamanioStreamFichero - 1)) {} 'Array de bytes
            oBinaryReader.Read(oFicheroAEnviarSinFirmas, 0, CInt(lTamanioStreamFichero)) 'Actualizo array de bytes 

            'Obtengo certificado del usuario mediante el Identidadusuario que almacén la sesión del usuario.
            oFirmaDigital = New FirmaDigital()
            iIdEntidadUsuario = EstadoDeUsuario.IdEntidadUsuario
            ' The certificate is looked up by the session's entity id. sPrivateKeyXML is used for
            ' signing next, so this call must fill it through its arguments.
            Call oFirmaDigital.DameCertificadoDeFirma(iIdEntidadUsuario, iCertCookie, sPrivateKeyXML)

            ' The raw bytes are decoded as UTF-16, and that same string is both signed and sent,
            ' so the receiver verifies exactly the text it gets.
            sNombreArchivoBase64 = System.Text.Encoding.Unicode.GetString(oFicheroAEnviarSinFirmas)

            oFirma = New Signature()
            sNombreArchivoFirmado = oFirma.Sign(sPrivateKeyXML, sNombreArchivoBase64)

            ' Each row is one co-signer: column 0 holds the entity id as text and column 1 holds
            ' its signature.
            sFirmadoEnServidor = sDameFirmasColegiadosFirmantes(iIdArchivo)

            oMemoryStream = New MemoryStream()
            oBinaryWriter = New BinaryWriter(oMemoryStream)

            oBinaryWriter.Write(Encoding.Unicode.GetBytes(sNombreArchivoFirmado).Length())
            oBinaryWriter.Write(Encoding.Unicode.GetBytes(sNombreArchivoFirmado))
            oBinaryWriter.Write(Encoding.Unicode.GetBytes(sNombreArchivoBase64).Length())
            oBinaryWriter.Write(Encoding.Unicode.GetBytes(sNombreArchivoBase64))

            ' Nothing and zero rows are both written as a count of 0, so a reader always finds the
            ' count field.
            If sFirmadoEnServidor Is Nothing OrElse sFirmadoEnServidor.GetLength(0) = 0 Then
                oBinaryWriter.Write(0)
            Else
                oBinaryWriter.Write(sFirmadoEnServidor.GetLength(0))
                Dim x, iEntidad As Integer
                Dim sNombreArchivoFirmadoPorEntidad As String
                For x = 0 To sFirmadoEnServidor.GetLength(0) - 1
                    ' A non-numeric id makes CType throw, which ends the build through the generic
                    ' handler.
                    iEntidad = CType(sFirmadoEnServidor(x, 0), Integer)
                    sNombreArchivoFirmadoPorEntidad = sFirmadoEnServidor(x, 1)
                    oBinaryWriter.Write(iEntidad)
                    oBinaryWriter.Write(Encoding.Unicode.GetBytes(sNombreArchivoFirmadoPorEntidad).Length())
                    oBinaryWriter.Write(Encoding.Unicode.GetBytes(sNombreArchivoFirmadoPorEntidad))
                Next
            End If
            ' The writer is flushed before the buffer is taken, so every written value is in the
            ' MemoryStream.
            oBinaryWriter.Flush()
            oFicheroAEnviar = oMemoryStream.GetBuffer()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex, "Error en la obtención del fichero con sus firmas")
            Throw New LogSavedException
        Finally
            ' Closing oFicheroOrigen also closes the base stream that oBinaryReader wraps, so the
            ' reader needs no separate close.
            If (Not oMemoryStream Is Nothing) Then
                oMemoryStream.Close()
            End If
            If (Not oFicheroOrigen Is Nothing) Then
                oFicheroOrigen.Close()
            End If
            oFirmaDigital = Nothing
            oFirma = Nothing
            oEncryption = Nothing
            oMemoryStream = Nothing
            sFirmadoEnServidor = Nothing
        End Try

        ' This is reached only on success; every failure path above throws.
        Return oFicheroAEnviar
    End Function

    ''' <summary>
    ''' Logs lookup failures once. The caller treats a result of Nothing or zero rows as no
    ''' co-signers.
    ''' </summary>
    Private Function sDameFirmasColegiadosFirmantes(ByVal iIdArchivo As Integer) As String(,)
        Dim oFirmaDig As FirmaDigital
        Try

            oFirmaDig = New FirmaDigital
            Return oFirmaDig.DameFirmasDeArchivo(iIdArchivo)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex, "Error al leer las firmas de un archivo")
            Throw (New LogSavedException)
        Finally
            oFirmaDig = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Expects a payload of a 4-byte length, that many signature bytes, then the content as the
    ''' rest of the stream. The content is written to sFullPathToWrite only if the signature
    ''' verifies. The server's Read operation is called once, without a retry count, and receives
    ''' the session's entity id.
    ''' </summary>
    Public Overrides Function ReceiveFile(ByVal sFullPathToWrite As String, ByVal sFullPathToRead As String) As Boolean
        Dim bReturn As Boolean
        Dim iIdEntidadUsuario As Integer
        Dim oStreamOrigen As System.IO.FileStream
        Dim oBinaryWriter As BinaryWriter
        Dim oContenidoArchivo(), oFicheroRecibido() As Byte
        Dim oBinaryReader As BinaryReader
        Dim oEncryption As Encryption
        Dim oObjectToRead As Object
        Dim oMemoryStream As MemoryStream
        Dim oSignature As Signature
        Dim oFirmaDigital As FirmaDigital
        Dim sNombreArchivoFirmado, sFullPathSinFirmas, sPublicKeyXML, sNombreFichero As String
        Dim iTamanioArchivo As Integer
        Try
            Dim sDirectorioDestino As String
            ' Keeps everything before the last backslash, e.g. "D:\salida\f.xml" gives
            ' "D:\salida". A path with no backslash makes Substring(0, -1) throw, which is logged
            ' and rethrown as LogSavedException.
            sDirectorioDestino = sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\"))
            If Not Directory.Exists(sDirectorioDestino) Then
                Directory.CreateDirectory(sDirectorioDestino)
            End If
            iIdEntidadUsuario = EstadoDeUsuario.IdEntidadUsuario
            oObjectToRead = AccesoWebService.Ejecutar(GetType(RemoteFileServer).Name, "Read", New Object() {sFullPathToRead, iIdEntidadUsuario})
            oContenidoArchivo = CType(oObjectToRead, Byte())

            ' UnzipResponse yields text, and re-encoding it as UTF-16 recovers the bytes the
            ' sender decoded with Encoding.Unicode.
            oFicheroRecibido = Encoding.Unicode.GetBytes(ComponentesDeServidor.Utilidades.UnzipResponse(oContenidoArchivo))
            oMemoryStream = New MemoryStream(oFicheroRecibido)
            oBinaryReader = New BinaryReader(oMemoryStream)

            'lee la firma recibida:
            iTamanioArchivo = oBinaryReader.ReadInt32()
            ' The prefix counts bytes, not characters: a value of 6 reads a 3-character signature.
            sNombreFichero = System.Text.Encoding.Unicode.GetString(oBinaryReader.ReadBytes(iTamanioArchivo))

            ' lee el archivo sin firmas recibido
            sFullPathSinFirmas = System.Text.Encoding.Unicode.GetString(oBinaryReader.ReadBytes(oMemoryStream.Length))
            ' These are closed again in Finally, which has no further effect on a reader or memory
            ' stream that is already closed.
            oBinaryReader.Close()
            oMemoryStream.Close()

            'verificación de la firma del sitio
            oSignature = New Signature()
            oFirmaDigital = New FirmaDigital()
            ' This is called with 0 and two Nothing arguments. sPublicKeyXML is used as the
            ' verifying key next, so this call must supply it through its last argument.
            oFirmaDigital.DameInformacionDeFirma(0, Nothing, Nothing, sPublicKeyXML)

            ' The destination is created or overwritten (FileMode.Create) only when verification
            ' passes. Otherwise any existing file is left untouched and a BusinessException naming
            ' the remote path is raised.
            If oSignature.VerifySignature(sPublicKeyXML, sNombreFichero, sFullPathSinFirmas) Then

                oStreamOrigen = New System.IO.FileStream(sFullPathToWrite, IO.FileMode.Create)
                oBinaryWriter = New System.IO.BinaryWriter(oStreamOrigen)
                ' Write(Byte()) adds no length prefix, so the file holds only the UTF-16 bytes of
                ' the content.
                oBinaryWriter.Write(Encoding.Unicode.GetBytes(sFullPathSinFirmas))

                oBinaryWriter.Flush()
                oBinaryWriter.Close()
                bReturn = True
            Else
                Throw (New BusinessException(ResourcesPool.GetString("TextFicheroRecibidoNoValido") & ": " & sFullPathToRead))
            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As BusinessException
            ' Business errors such as a failed signature check pass through unlogged and
            ' unwrapped, unlike other failures.
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex, "Error en la verificación de la firma del archivo recibido")
            Throw New LogSavedException
        Finally
            If Not oMemoryStream Is Nothing Then
                oMemoryStream.Close()
                oMemoryStream = Nothing
            End If
            If Not oBinaryReader Is Nothing Then
                oBinaryReader.Close()
                oBinaryReader = Nothing
            End If
            ' Closing the writer also closes oStreamOrigen, which therefore has no cleanup of its
            ' own.
            If Not oBinaryWriter Is Nothing Then
                oBinaryWriter.Close()
                oBinaryWriter = Nothing
            End If
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Downloads via ReadUnSecure, passing no user id and doing no signature check. The returned
    ''' bytes are a zip archive, saved to a fresh file under the CompressionPath setting and then
    ''' extracted to sFullPathToWrite.
    ''' </summary>
    Public Function UnSecureReceiveFile(ByVal sFullPathToWrite As String, ByVal sFullPathToRead As String) As Boolean
        Dim bReturn As Boolean
        Dim oContenidoArchivo As Byte()
        Dim oStreamOrigen As System.IO.FileStream
        Dim oObjectToRead As Object
        Dim sPathDirectorioOrigen, sPathDirectorioDestino, sPathDirectorioDestinoAux As String

        Try
            Dim sDirectorioDestino As String
            sDirectorioDestino = sFullPathToWrite.Substring(0, sFullPathToWrite.LastIndexOf("\"))
            If Not Directory.Exists(sDirectorioDestino) Then
                Directory.CreateDirectory(sDirectorioDestino)
            End If
            oObjectToRead = AccesoWebService.Ejecutar(GetType(RemoteFileServer).Name, "ReadUnSecure", New Object() {sFullPathToRead})
            oContenidoArchivo = CType(oObjectToRead, Byte())
            sPathDirectorioDestinoAux = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            ' A unique name is required because the stream below uses FileMode.CreateNew, which
            ' fails if the file already exists.
            sPathDirectorioDestino = IOUtils.getUniqueFileName(sPathDirectorioDestinoAux, "Response.zip")
            oStreamOrigen = New System.IO.FileStream(sPathDirectorioDestino, IO.FileMode.CreateNew, IO.FileAccess.Write)
            oStreamOrigen.Write(oContenidoArchivo, 0, oContenidoArchivo.Length)
            ' The stream is closed before unzipping so the archive is complete and not held open
            ' while UnzipResponse reads it. Finally closes it only if Write threw first.
            If Not oStreamOrigen Is Nothing Then
                oStreamOrigen.Close()
                oStreamOrigen = Nothing
            End If
            ComponentesDeServidor.Utilidades.UnzipResponse(sPathDirectorioDestino, sFullPathToWrite)
            bReturn = True

        Catch ex As LogSavedException
            Throw ex
        Catch ex As BusinessException
            Throw ex
        Catch ex As Exception
            SaveErrorInLogFile(ex, "Error al intentar recibir fichero")
            Throw New LogSavedException
        Finally
            If Not oStreamOrigen Is Nothing Then
                oStreamOrigen.Close()
                oStreamOrigen = Nothing
            End If
        End Try
        Return bReturn
    End Function


    Public Overrides Function SendFile(ByVal sFullPath As String) As Boolean

    End Function

#End Region

End Class
