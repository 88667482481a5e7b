' Builds zip packages of document-structure files for download in chunks, and inserts files into
' the document structure together with their database rows and signature records. A download
' starts with GetCodigoDescargaArchivosDeColeccion, which copies each listed file into a staging
' folder under the configured compression path, zips the PDFs and returns XML with a download code
' and a call count. The client then fetches each chunk with GetArchivosColeccion and calls
' ConfirmDescargaArchivosColeccion to delete the zip. The InsertarArchivoDesdeOrigen overloads
' create a structure row and an archive row, write the file and record its signatures in one
' transaction. Before any file is touched, paths built from caller input are checked with
' RutaDentroDeCarpeta.
Option Strict Off

Imports System.IO
Imports Generic
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.WorkFlow

Partial Public Class EstructuraDocumental
    Inherits MarshalByRefObject




#Region " Descarga de archivos"



    ''' <summary>
    ''' Rows must carry ruta and Id_Archivo, plus Titulo, Carpeta_Padre_Padre and Carpeta_Padre when
    ''' bCarpetasEnZip is True. iSize is the chunk size in megabytes that the client will later use
    ''' to fetch the zip.
    ''' </summary>
    Private Function GetCodigoDescargaArchivosDeColeccion(ByVal dTableArchivos As DataTable, ByVal iSize As Integer, ByRef sResultado As String, ByVal bCarpetasEnZip As Boolean) As String

        Dim dsDocumento As New DataSet
        Dim oDataRow As DataRow
        Dim oCmd As IDbCommand
        Dim oZipManager As ServiceComponents.ZipManager
        Dim sSourceFilePath, sSourceFilePathTemp, sCompressionPath, sOutputPath, sSourceFileName, sOutputFile, sIdDescarga, sCarpetaPadreExterna, sCarpetaPadre, sRutaArchivoComprimido As String
        Dim iNumLlamadas, iIdArchivo As Integer
        Dim oStream As System.IO.Stream
        Dim oZip As ComponentAce.Compression.ZipForge.ZipForge
        Dim sOutputFilePathTemp As String
        Dim sOutputPathTemp As String
        Try

            ' A missing or empty table returns an empty string without creating any folder or zip,
            ' and leaves sResultado unchanged.
            If Not dTableArchivos Is Nothing AndAlso dTableArchivos.Rows.Count > 0 Then


                sSourceFilePath = DameRutaBaseEstructuraDocumental()

                sCompressionPath = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")

                ' The download id is the first 12 characters of a hash of the current ticks. It
                ' names both the zip file and the staging folder, and it is the code the client
                ' sends back.
                sIdDescarga = ServiceComponents.Utilities.GeneraHash(Now.Ticks).Substring(0, 12)

                'Miramos si existe el directorio de destino, si no, lo creamos
                If Not Directory.Exists(sCompressionPath) Then Directory.CreateDirectory(sCompressionPath)


                sOutputFile = Path.Combine(sCompressionPath, sIdDescarga & ".zip")

                ' A name collision triggers only one regeneration, and the new name is not checked
                ' again.
                If File.Exists(sOutputFile) Then

                    sIdDescarga = ServiceComponents.Utilities.GeneraHash(Now.Ticks).Substring(0, 12)

                    Log.Server.LogServer.SaveEventInLogFile("Otro " & sIdDescarga)

                    sOutputFile = Path.Combine(sCompressionPath, sIdDescarga & ".zip")

                End If

                ' The archive is opened before any file is copied so that the inner catch can
                ' close it. CompressionLevel None stores the entries without compressing them.
                oZip = New ComponentAce.Compression.ZipForge.ZipForge
                oZip.FileName = sOutputFile
                oZip.OpenArchive(FileMode.Create)
                oZip.CompressionLevel = ComponentAce.Compression.Archiver.CompressionLevel.None


                ' The staging folder sits next to the zip and shares its id, so the zip and its
                ' staging folder can be matched by name.
                sOutputPath = Path.Combine(sCompressionPath, sIdDescarga)
                'Miramos si existe el directorio de destino, si no, lo creamos
                If Not Directory.Exists(sOutputPath) Then Directory.CreateDirectory(sOutputPath)


                ' A failure while copying closes the archive, deletes the staging folder and the
                ' partial zip, then rethrows so the outer catch logs it once.
                Try
                For Each oDataRow In dTableArchivos.Rows

                    ' ruta is relative to the document-structure base folder and is resolved
                    ' against it to find the source file.
                    sSourceFilePathTemp = Path.Combine(sSourceFilePath, oDataRow.Item("ruta"))

                    sSourceFileName = ServiceComponents.IOUtils.GetFileNameFromPath(oDataRow.Item("ruta"))

                    iIdArchivo = oDataRow.Item("Id_Archivo")


                    ' Both folder paths are reset for every row so that flat mode never reuses the
                    ' folders built for a previous row.
                    sOutputFilePathTemp = ""
                    sOutputPathTemp = ""

                    If bCarpetasEnZip Then

                        sCarpetaPadreExterna = oDataRow.Item("Titulo")
                        ' The folder used inside the zip is
                        ' Titulo\[Carpeta_Padre_Padre\]Carpeta_Padre. For example, Titulo "Exp1",
                        ' a null Carpeta_Padre_Padre and Carpeta_Padre "Anexos" give
                        ' staging\Exp1\Anexos.
                        sCarpetaPadre = IIf(oDataRow.Item("Carpeta_Padre_Padre") Is DBNull.Value, "", oDataRow.Item("Carpeta_Padre_Padre") & "\") & oDataRow.Item("Carpeta_Padre")

                        sOutputFilePathTemp = Path.Combine(sOutputPath, sCarpetaPadreExterna)
                        sOutputFilePathTemp = Path.Combine(sOutputFilePathTemp, sCarpetaPadre)

                    End If

                    ' Path.Combine returns its second argument when that argument is rooted, so in
                    ' folder mode the path already built on sOutputPath is kept. In flat mode the
                    ' empty second argument yields sOutputPath itself.
                    sOutputPathTemp = Path.Combine(sOutputPath, sOutputFilePathTemp)

                    ' The file name is prefixed with Id_Archivo so that rows sharing a file name
                    ' do not overwrite each other. For example, id 57 and informe.pdf give
                    ' 57_informe.pdf. The copy overwrites any file already at that path.
                    sRutaArchivoComprimido = Path.Combine(sOutputPathTemp, iIdArchivo.ToString & "_" & sSourceFileName)

                    If Not Directory.Exists(sOutputPathTemp) Then Directory.CreateDirectory(sOutputPathTemp)

                    File.Copy(sSourceFilePathTemp, sRutaArchivoComprimido, True)


                Next
                Catch
                    oZip.CloseArchive()
                    Directory.Delete(sOutputPath, True)
                    If File.Exists(sOutputFile) Then File.Delete(sOutputFile)
                    Throw
                End Try

                ' Entries are stored relative to the staging folder, so the folder structure built
                ' above appears inside the zip.
                oZip.BaseDir = sOutputPath
                ' Only files matching *.pdf are added. Any other copied file is removed with the
                ' staging folder without being archived.
                oZip.AddFiles("*.pdf")
                oZip.CloseArchive()


                'Borramos el directorio temporal creado
                Directory.Delete(sOutputPath, True)

                ' The zip is reopened only to read its length, which sets how many chunk calls the
                ' client must make.
                oStream = New FileStream(sOutputFile, FileMode.Open)

                ' Integer division plus one gives the call count. A 25 MB zip with iSize 10 gives
                ' 26214400 \ 10485760 = 2, plus 1 = 3. An exact multiple still adds one, so 20 MB
                ' gives 3. An iSize of 0 raises a division error, and 2048 or more overflows the
                ' Integer product.
                iNumLlamadas = (oStream.Length \ (iSize * 1024 * 1024)) + 1 'Bytes a Megabytes (1024*1024)

                oStream.Close()


            Else
                Return ""
            End If

            ' "00" is set only here, once the zip exists and the call count is known.
            sResultado = "00"
            Return GetXmlArchivosColeccion(sIdDescarga, iNumLlamadas)


        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException
        Finally
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
            ' The stream is closed here as well in case an exception occurred between opening it
            ' and the explicit Close. The zip component is disposed on every path.
            If Not oStream Is Nothing Then oStream.Close()
            oStream = Nothing
            dsDocumento = Nothing
            If oZip IsNot Nothing Then oZip.Dispose()
            oZipManager = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Normalizes the path to backslashes, then strips the first three segments and the file name,
    ''' returning the folders in between without a trailing separator. For example,
    ''' EXP1/3/E1/Carpeta/Sub/a.pdf becomes Carpeta\Sub, and A\B\C\f.pdf becomes an empty string.
    ''' Fewer than three segments raises an index error, which is logged and rethrown as
    ''' LogSavedException.
    ''' </summary>
    Public Function ExcluirDeRutaExpDocEntregaArchivo(ByVal sRuta As String) As String
        Try
            Dim sRutaModificada As String
            sRuta = sRuta.Replace("/", "\")
            Dim trozosRuta As String()
            sRutaModificada = sRuta
            trozosRuta = sRuta.Split(New Char() {"\"c})

            ' Replace acts on every occurrence, so a later segment that matches one of the leading
            ' segments followed by a separator is removed as well.
            sRutaModificada = sRutaModificada.Replace(trozosRuta(0) & "\", "\")
            sRutaModificada = sRutaModificada.Replace("\" & trozosRuta(1) & "\", "")
            sRutaModificada = sRutaModificada.Replace(trozosRuta(2) & "\", "")
            sRutaModificada = sRutaModificada.Replace(trozosRuta(trozosRuta.Length - 1), "")
            ' This drops the separator left behind when the file name was removed. A result that
            ' is already empty is returned as it is.
            If sRutaModificada.Length > 0 Then sRutaModificada = sRutaModificada.Substring(0, sRutaModificada.Length - 1)
            Return sRutaModificada

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns only the first three segments joined with backslashes, for example
    ''' EXP1/3/E1/Carpeta/a.pdf gives EXP1\3\E1. Fewer than three segments raises an index error
    ''' that is converted to LogSavedException.
    ''' </summary>
    Public Function ExcluirDeRutaCarpetaArchivo(ByVal sRuta As String) As String
        Try
            Dim sRutaModificada As String
            sRuta = sRuta.Replace("/", "\")
            Dim trozosRuta As String()
            sRutaModificada = sRuta
            trozosRuta = sRuta.Split(New Char() {"\"c})

            sRutaModificada = trozosRuta(0) & "\" & trozosRuta(1) & "\" & trozosRuta(2)

            Return sRutaModificada

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns one chunk of a zip made by GetCodigoDescargaArchivosDeColeccion. The download code,
    ''' chunk size and call number are passed on to ObtenerBytesSegmentoArchivo. It returns Nothing
    ''' with "25" when the zip is missing or outside the download folder, and the bytes with "00"
    ''' otherwise.
    ''' </summary>
    Public Function GetArchivosColeccion(ByVal sIdDescarga As String, ByVal iTamano As Integer, ByVal iNumLlamada As Integer, ByRef sResultado As String) As Byte()

        Dim sZipFile As String
        Dim oStream As System.IO.Stream
        Dim iSeekOrigin, iIndexInicio, iIndexFin, iTamanoDescarga As Integer

        Try

            sZipFile = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")

            Dim sCarpetaDescargas As String = sZipFile

            sZipFile = Path.Combine(sZipFile, sIdDescarga & ".zip")

            ' sIdDescarga comes from the client, so the combined path must resolve inside the
            ' download folder before it is read. An id containing parent-folder segments is
            ' rejected with "25".
            If sZipFile <> "" AndAlso RutaDentroDeCarpeta(sCarpetaDescargas, sZipFile) AndAlso File.Exists(sZipFile) Then
                Dim oBytes As Byte() = ObtenerBytesSegmentoArchivo(sZipFile, iTamano, iNumLlamada)
                sResultado = "00"
                Return oBytes
            Else
                sResultado = "25"
                Return Nothing
            End If

        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds an Info_Descarga root holding the Codigo_Descarga and Numero_llamadas values and
    ''' returns its outer XML. The client uses these to know which code to send and how many chunk
    ''' calls to make.
    ''' </summary>
    Private Function GetXmlArchivosColeccion(ByVal sCodigoDescarga As String, ByVal iNumLlamadas As Integer) As String

        Dim oDoc As Xml.XmlDocument
        Dim oElemPadre As Xml.XmlElement

        Try

            oDoc = New Xml.XmlDocument

            oElemPadre = oDoc.CreateElement("Info_Descarga")

            CrearElementoXML(oDoc, oElemPadre, "Codigo_Descarga", sCodigoDescarga)
            CrearElementoXML(oDoc, oElemPadre, "Numero_llamadas", iNumLlamadas)

            oDoc.AppendChild(oElemPadre)

            Return oDoc.OuterXml


        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Throw New Log.LogSavedException
        End Try


    End Function

    ''' <summary>
    ''' Resolves sRuta against the document-structure base folder and returns the file length in
    ''' bytes and its extension without the dot, for example a.PDF gives PDF. It also returns a
    ''' SHA-1 hash of the file, or an empty string when bObtenerSha1Hash is False. On failure the
    ''' resolved path is logged as well.
    ''' </summary>
    Friend Sub GetPropiedadesArchivo(ByVal sRuta As String, ByRef sHash As String, ByRef iSize As Long, _
                                     ByRef sExtension As String, Optional ByVal bObtenerSha1Hash As Boolean = True)

        Dim oEstructuraServer As EstructuraDocumental
        Dim sRutaBaseEstructuraDocumental, sRutaCompleta As String
        Dim oFile As FileInfo

        Try

            oEstructuraServer = New EstructuraDocumental

            sRutaBaseEstructuraDocumental = oEstructuraServer.DameRutaBaseEstructuraDocumental
            sRutaCompleta = Path.Combine(sRutaBaseEstructuraDocumental, sRuta)

            sHash = ""
            If bObtenerSha1Hash Then sHash = ServiceComponents.IOUtils.sSHA1HashFromFile(sRutaCompleta)

            oFile = New FileInfo(sRutaCompleta)

            iSize = oFile.Length
            sExtension = Replace(oFile.Extension, ".", "")


        Catch oEx As Log.LogSavedException
            Throw oEx
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            Log.Server.LogServer.SaveEventInLogFile("Ruta archivo " & sRutaCompleta)
            Throw New Log.LogSavedException


        Finally
            oEstructuraServer = Nothing
            oFile = Nothing
        End Try


    End Sub

    ''' <summary>
    ''' Deletes the zip for a download code once the client has finished with it. A missing zip, or
    ''' a code that resolves outside the download folder, is ignored silently. sResultado is "00" on
    ''' every path, including errors.
    ''' </summary>
    Public Sub ConfirmDescargaArchivosColeccion(ByVal sIdDescarga As String, ByVal dtFechaDescarga As Date, ByRef sResultado As String)

        Dim sZipFile As String

        Try

            sZipFile = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathConcellos")

            Dim sCarpetaDescargas As String = sZipFile

            sZipFile = Path.Combine(sZipFile, sIdDescarga & ".zip")

            If sZipFile <> "" AndAlso RutaDentroDeCarpeta(sCarpetaDescargas, sZipFile) AndAlso File.Exists(sZipFile) Then
                File.Delete(sZipFile)
            End If

            sResultado = "00"

        Catch oEx As Log.LogSavedException
            sResultado = "00"
            Throw oEx
        Catch oEx As Exception
            Log.Server.LogServer.SaveErrorInLogFile(oEx)
            sResultado = "00"
            Throw New Log.LogSavedException
        End Try


    End Sub

    ''' <summary>
    ''' Both paths are normalized with GetFullPath, and the base gets a trailing separator so that
    ''' C:\Descargas does not match C:\Descargas2\x.zip. The comparison ignores case. An empty base
    ''' is treated as the current directory.
    ''' </summary>
    Private Function RutaDentroDeCarpeta(ByVal sCarpetaBase As String, ByVal sRuta As String) As Boolean
        Dim sBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(sCarpetaBase), ".", sCarpetaBase))
        If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString) Then sBase &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(sRuta).StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
    End Function


#End Region


#Region "Firmas Auxiliares"


    ''' <summary>
    ''' Reads the whole file into an array sized to its length, or returns Nothing when the file
    ''' does not exist. An empty file gives ReDim to -1, which produces a zero-length array. Errors
    ''' are logged with the path and rethrown unchanged.
    ''' </summary>
    Public Function GetBytesFromFile(ByVal sFile As String) As Byte()
        Dim oFile As FileStream
        Try
            If File.Exists(sFile) Then
                oFile = New FileStream(sFile, FileMode.Open, FileAccess.Read)
                ReDim GetBytesFromFile(oFile.Length - 1)
                oFile.Read(GetBytesFromFile, 0, oFile.Length)
                oFile.Close()
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, ex.Message, sFile)
            Throw ex
        Finally
            oFile = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Only the file-name part of sFileName is used, so any folders in the argument are dropped and
    ''' the deletion stays within the CompressionPathWebCe folder. It returns True unless resolving
    ''' the paths throws.
    ''' </summary>
    Public Function WebCeEliminarArchivoZipTemporal(ByVal sFileName As String) As Boolean


        Dim sTempDirForUpload As String
        Dim sTempFileName As String

        Try

            sTempDirForUpload = ServiceComponents.IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPathWebCe")

            sTempFileName = Path.Combine(sTempDirForUpload, ServiceComponents.IOUtils.GetFileNameFromPath(sFileName))

            If File.Exists(sTempFileName) Then


                ' Only files whose extension is .zip, in any case, are candidates for deletion.
                ' Any other file is left alone.
                If ServiceComponents.IOUtils.GetFileExtension(sTempFileName).ToLower = ".zip" Then


                    ' When the temp path lies inside the document-structure base folder, nothing
                    ' is deleted.
                    If sTempFileName.ToLower.Contains(DameRutaBaseEstructuraDocumental.ToLower) Then
                        'todo OK
                    Else

                        ' A failed delete is swallowed so the method still returns True.
                        Try
                            File.Delete(sTempFileName)


                        Catch ex As Exception
                            'Non si pode borrar que siga 
                        End Try

                    End If

                Else
                    'todo OK
                End If

            Else
                'todo OK
            End If

            Return True

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, ex.Message, sFileName)
            Throw ex
        Finally
        End Try


    End Function


#End Region

#Region "Servicios Servidor Región"


    ''' <summary>
    ''' Inserta una estructura(carpeta) y un archivo. La ruta relativa del archivo a insertar se especifica en "sRutaRelativa". 
    ''' Los datos binarios del archivo están en el parámetro "sRutaCompletaOrigenArchivoParaCopiar". Esta función se usa cuando se importan los archivos
    ''' para el expediente.
    ''' La estructura a insertar, es decir, el path que contendrá el archivo après ser insertado debe contener todas las carpetas necesarias para que el
    ''' archivo quede donde debe.
    ''' 
    ''' La carpeta y el archivo se insertan directamente en la estructura. No se comparan con estructuras ya existentes. Por eso,
    ''' sólo se debe llamar a esta función cuando los archivos y las carpetas no existen físicamente en destino.
    ''' </summary>
    Public Function InsertarArchivoDesdeOrigen(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                ByVal iIdEstructuraPadre As Integer, ByVal sTitulo As String, _
                                ByVal sRutaRelativa As String, _
                                ByVal sRutaCompletaOrigenArchivoParaCopiar As String, _
                                ByVal oAuditValues() As Object) As Integer



        ' Structure type 4 is fixed for every file inserted by this overload. The fingerprint,
        ' signature and validity values below are initial values that are stored with the archive
        ' row.
        Dim iIdTipoEstructura As Integer = 4
        Dim iIdEstructura As Integer
        Dim iPidArchivo As Integer
        Dim iEstadoAutenticidad As Integer = 0
        Dim oHuella As New Number(0)
        Dim oHuellaCifradaPkcs7 As New Number(0)
        Dim oDiasCaducidadHash As New Number(1)
        Dim oTiempoValidez As New Number(2)
        Dim dtFechaHoraFinPeriodoValidez As Date = Nothing
        Dim sExtension As String = Nothing
        Dim sHash As String = Nothing
        Dim sRutaArchivoOrigen As String
        Dim oPki As New Seguridad.CertificadoTORTAFENServidor


        Dim oEstructuraDocServer As EstructuraDocumental
        Dim dbtrans As IDbTransaction
        Dim oDB As DBProvider


        Try

            ' This overload owns its transaction. The structure row, archive row and signatures
            ' are committed together or rolled back together.
            oDB = Database.Item("DBCentral")
            dbtrans = oDB.OpenTransaction
            oEstructuraDocServer = New EstructuraDocumental
            ' The structure row is created first because its id becomes the parent of the archive
            ' row. The empty hash and an iEnvioCompleto of 1 are passed here.
            iIdEstructura = oEstructuraDocServer.InsertarUnaEstructura(dbtrans, iIdExpediente, _
                                                                    iIdDocumento, iIdEstructuraPadre, _
                                                                    sHash, iIdTipoEstructura, _
                                                                    sTitulo, 1, oAuditValues)

            ' The archive id is taken from the Archivos sequence before the row is inserted, so
            ' that the same id can be used for the signatures and returned to the caller.
            iPidArchivo = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")

            oEstructuraDocServer.InsertarArchivoEnTransaccion(iPidArchivo, _
                                              iIdEstructura, sRutaRelativa, iEstadoAutenticidad, oHuella, oHuellaCifradaPkcs7, oDiasCaducidadHash, oTiempoValidez, _
                                              sExtension, dtFechaHoraFinPeriodoValidez, New Number(Nothing), oAuditValues, dbtrans)


            ' The copy happens only when a source path is given and that file exists. Otherwise
            ' the rows are committed with no physical file and no signatures.
            If sRutaCompletaOrigenArchivoParaCopiar <> "" AndAlso IO.File.Exists(sRutaCompletaOrigenArchivoParaCopiar) Then

                'Udatición de los archivos y firmas de la estructura
                sRutaArchivoOrigen = IO.Path.Combine(DameRutaBaseEstructuraDocumental, sRutaRelativa)

                ' sRutaRelativa must stay under the base folder. The ArgumentException is caught
                ' below, which rolls back, logs and rethrows it as LogSavedException.
                If Not RutaDentroDeCarpeta(DameRutaBaseEstructuraDocumental, sRutaArchivoOrigen) Then
                    Throw New ArgumentException("Ruta de archivo no válida", "sRutaRelativa")
                End If

                ' This creates any missing intermediate folders and does nothing when they already
                ' exist.
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sRutaArchivoOrigen))

                'Escribir el archivo
                IO.File.Copy(sRutaCompletaOrigenArchivoParaCopiar, sRutaArchivoOrigen, True)

                'Creando las firmas desde el archivo
                GuardarFirmasDesdeArchivo(dbtrans, iPidArchivo, sRutaArchivoOrigen, oAuditValues)

            End If

            dbtrans.Commit()

        Catch ex As Log.LogSavedException
            ' Rollback is attempted only while the transaction still holds a connection.
            If Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                iPidArchivo = 0
                dbtrans.Rollback()
            End If
            Throw ex
        Catch ex As Exception
            If Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                iPidArchivo = 0
                dbtrans.Rollback()
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' The transaction is closed on every path, whether it was committed or rolled back.
            oDB.CloseTransaction(dbtrans)
            oEstructuraDocServer = Nothing
        End Try


        Return iPidArchivo


    End Function


    ''' <summary>
    ''' Inserta un archivo en una estructura que ya existe a partir de un array de bytes(los datos del archivo). El archivo se inserta aquí porque se han comprobado un montón de condiciones
    ''' antes en el servicio de inserción de archivo que se llama desde la aplicación. Al final se llama a ésta función para que meta el archivo en el servidor.
    ''' La entrega y la ruta ya se ha calculado antes y se pasan a esta función que inserta en el servidor(BD y archivo físico). La firma de los metadatos del archivo y la huella que
    ''' incluye el archivo ya se han creado antes y se pasan en el array de bytes, por lo tanto se inserta por completo el archivo.
    ''' </summary>
    Public Function InsertarArchivoDesdeOrigen(ByVal dbtransGlobal As IDbTransaction, ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer, ByVal iIdEstructuraCarpeta As Integer, _
                                               ByVal sEntrega As String, _
                                              ByVal sTituloArchivo As String, _
                                              ByVal oBytesArchivo() As Byte, _
                                              ByVal iEnvioCompleto As Byte, _
                                              ByVal iIdioma As Byte, _
                                              ByVal oAuditValues() As Object, _
                                               Optional ByVal iTipoOrigen As TiposAplicacionesOrigen = TiposAplicacionesOrigen.WebCe) As Integer


        ' This overload joins the caller's transaction when dbtransGlobal is given. It commits,
        ' rolls back and closes only a transaction it opened itself.
        Dim iIdTipoEstructura As Integer = 4
        Dim iIdEstructuraPadre, iPidArchivo, iIdEntrega As Integer
        Dim iEstadoAutenticidad As Integer = 0
        Dim oHuella As New Number(0)
        Dim oHuellaCifradaPkcs7 As New Number(0)
        Dim oDiasCaducidadHash As New Number(1)
        Dim oTiempoValidez As New Number(2)
        Dim dtFechaHoraFinPeriodoValidez As Date = Nothing
        Dim sExtension As String = Nothing
        Dim sHash As String = Nothing
        Dim oEstructuraDocServer As EstructuraDocumental
        Dim oExpediente As New Expediente
        Dim oDoc As New Documento
        Dim iEstructuraTitulo As String = Nothing
        Dim sRutaRelativa As String
        Dim bPresentado As Byte
        Dim sCodigoExpediente As String
        Dim sRutaArchivoOrigen As String
        Dim sRutaArchivoDestino As String
        Dim oTablasTipos As TablasTipos

        Dim dbtrans As IDbTransaction
        Dim dbcon As IDbConnection
        Dim oDB As DBProvider

        Try

            oDB = Database.Item("DBCentral")

            ' This choice of transaction decides ownership, and the commit, rollback and Finally
            ' blocks all test dbtransGlobal again to respect it.
            If dbtransGlobal Is Nothing Then
                dbtrans = oDB.OpenTransaction()
            Else
                dbtrans = dbtransGlobal
            End If

            dbcon = dbtrans.Connection


            oEstructuraDocServer = New EstructuraDocumental
            ' A new type-4 structure row is created under the folder iIdEstructuraCarpeta, and
            ' iEnvioCompleto is passed through to it.
            iIdEstructuraPadre = oEstructuraDocServer.InsertarUnaEstructura(dbtrans, iIdExpediente, _
                                                                    iIdDocumento, iIdEstructuraCarpeta, _
                                                                    sHash, iIdTipoEstructura, _
                                                                    sTituloArchivo, iEnvioCompleto, oAuditValues)

            iPidArchivo = Database.Item("DBCentral").Sequences.GetNextSequence("Archivos")


            ' An empty sEntrega is replaced by the title of the latest entrega found for the
            ' expediente and document.
            If sEntrega = "" Then
                iIdEntrega = BuscarUltimaEntrega(dbtrans, iIdExpediente, iIdDocumento).Value
                sEntrega = m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(dbtrans, iIdEntrega, "titulo")
            End If


            oTablasTipos = New TablasTipos
            iEstructuraTitulo = m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(dbtrans, iIdEstructuraCarpeta, "titulo")

            Dim iIdEstructuraPadreDeExpediente As Integer
            iIdEstructuraPadreDeExpediente = m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(dbtrans, iIdEstructuraCarpeta, "id_estructura_padre")

            ' When the folder's parent has id_tipo_estructura 1, the parent title is prefixed to
            ' the folder title. For example, parent Solicitud and folder Anexos give
            ' Solicitud\Anexos.
            If m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(dbtrans, iIdEstructuraPadreDeExpediente, "id_tipo_estructura") = 1 Then
                iEstructuraTitulo = m_oEstructuraDocBBDD.DameValorCampoEnEstructuraDocumental(dbtrans, iIdEstructuraPadreDeExpediente, "titulo") _
                                & "\" & iEstructuraTitulo
            End If

            ' bPresentado stays 0 when iIdDocumento is zero or negative, so only the origin can
            ' select the main base folder in that case.
            If iIdDocumento > 0 Then
                bPresentado = oDoc.DameValorCampoEnDocumento(dbtrans, iIdExpediente, iIdDocumento, "presentado")
            End If


            ' A presented document, or the ConsolaServicios origin, writes under the
            ' document-structure base with the expediente code first. Otherwise the file goes to
            ' the WebCe temp folder with the numeric expediente id first. For example, code EXP-1,
            ' document 3, entrega E1, folder Anexos and file a.pdf give EXP-1\3\E1\Anexos\a.pdf.
            If bPresentado = 1 Or iTipoOrigen = TiposAplicacionesOrigen.ConsolaServicios Then

                sCodigoExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)


                sRutaArchivoDestino = oEstructuraDocServer.DameRutaBaseEstructuraDocumental

                sRutaArchivoOrigen = sCodigoExpediente & "\" & iIdDocumento.ToString & "\" & sEntrega & "\" & iEstructuraTitulo & "\" & sTituloArchivo

            Else

                sRutaArchivoDestino = oEstructuraDocServer.DameRutaBaseWebCeDirectorioArchivosTemporal

                sRutaArchivoOrigen = iIdExpediente.ToString & "\" & iIdDocumento.ToString & "\" & sEntrega & "\" & iEstructuraTitulo & "\" & sTituloArchivo

            End If

            ' The archive row stores only the relative path, without the base folder it was
            ' written under.
            oEstructuraDocServer.InsertarArchivoEnTransaccion(iPidArchivo, _
                                              iIdEstructuraPadre, sRutaArchivoOrigen, iEstadoAutenticidad, oHuella, oHuellaCifradaPkcs7, oDiasCaducidadHash, oTiempoValidez, _
                                              sExtension, dtFechaHoraFinPeriodoValidez, New Number(Nothing), oAuditValues, dbtrans)

            ' Without bytes, only the database rows are inserted and no signatures are read.
            If Not oBytesArchivo Is Nothing Then

                'Udatición de los archivos y firmas de la estructura
                sRutaRelativa = IO.Path.Combine(sRutaArchivoDestino, sRutaArchivoOrigen)

                Log.Server.LogServer.SaveEventInLogFile(sRutaRelativa)

                If Not RutaDentroDeCarpeta(sRutaArchivoDestino, sRutaRelativa) Then
                    Throw New ArgumentException("Ruta de archivo no válida", "sTituloArchivo")
                End If

                'Escribir el archivo
                If EscribirArchivo(sRutaRelativa, oBytesArchivo) Then

                    'Creando las firmas desde el archivo
                    GuardarFirmasDesdeArchivo(dbtrans, iPidArchivo, sRutaRelativa, oAuditValues)

                Else
                    ' EscribirArchivo returns False when the write fails. That is turned into an
                    ' exception here so the transaction rolls back instead of keeping rows without
                    ' a file.
                    Throw New IOException("No se pudo escribir el archivo")
                End If

            End If

            ' With a caller's transaction, committing is left to the caller.
            If dbtransGlobal Is Nothing Then
                dbtrans.Commit()
            End If

        Catch ex As Log.LogSavedException
            If dbtransGlobal Is Nothing AndAlso Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If
            ' The return value is cleared before rethrowing in both catch blocks.
            iPidArchivo = 0
            Throw ex

        Catch ex As Exception
            If dbtransGlobal Is Nothing AndAlso Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If
            iPidArchivo = 0
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            ' The transaction and its connection are closed only when this call opened them.
            If dbtransGlobal Is Nothing Then
                oDB.CloseTransaction(dbtrans)
                oDB.CloseConnection(dbcon)
            End If
            oEstructuraDocServer = Nothing
            oExpediente = Nothing
            oTablasTipos = Nothing
        End Try

        Return iPidArchivo

    End Function

    ''' <summary>
    ''' This overload fixes iEnvioCompleto at 0 and relies on the default WebCe origin of the public
    ''' overload.
    ''' </summary>
    Private Function InsertarArchivoDesdeOrigen(ByVal dbtransGlobal As IDbTransaction, ByVal iIdExpediente As Integer, _
                                          ByVal iIdDocumento As Integer, ByVal iIdEstructuraCarpeta As Integer, _
                                           ByVal sEntrega As String, _
                                          ByVal sTituloArchivo As String, _
                                          ByVal oBytesArchivo() As Byte, _
                                          ByVal iIdioma As Byte, _
                                          ByVal oAuditValues() As Object) As Integer

        Dim iEnvioCompleto As Byte = 0
        Try
            Return InsertarArchivoDesdeOrigen(dbtransGlobal, iIdExpediente, iIdDocumento, iIdEstructuraCarpeta, sEntrega, sTituloArchivo, oBytesArchivo, iEnvioCompleto, iIdioma, oAuditValues)

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Creates the missing folders, then writes the bytes with FileMode.Create, which truncates any
    ''' existing file. Any exception is swallowed without logging, and the function then returns the
    ''' default False.
    ''' </summary>
    Private Function EscribirArchivo(ByVal sRutaCompleta As String, ByVal oBytesArchivo As Byte()) As Boolean
        Try

            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(sRutaCompleta))
            'Escribir el archivo
            Using oFile As New System.IO.FileStream(sRutaCompleta, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                oFile.Write(oBytesArchivo, 0, oBytesArchivo.Length)
            End Using

            Return True

        Catch ex As Exception
            'No has podido escribir el archivo, por lo tanto no has guardado las firmas.
        End Try
    End Function

    ''' <summary>
    ''' Reads the certificate rows found in the file and saves each one with WebCeGuardarFirma
    ''' inside dbtrans, so the signatures commit or roll back together with the archive rows. The
    ''' rows must have the Nif, idEntidad, Ca, numeroserie, FechaFirma, nombre, Nombreca and
    ''' certificate validity columns.
    ''' </summary>
    Public Sub GuardarFirmasDesdeArchivo(ByVal dbtrans As IDbTransaction, ByVal iIdArchivo As Integer, ByVal sRutaCompletaArchivo As String, ByVal oAuditValues() As Object)

        Dim dtCertificados As DataTable
        Dim drCertificado As DataRow
        Dim oPki As New Seguridad.CertificadoTORTAFENServidor

        Try
            dtCertificados = oPki.GetCertificadosArchivoGenerico(sRutaCompletaArchivo, False, False, True)

            For Each drCertificado In dtCertificados.Rows

                ' Rows with this one Nif value have idEntidad set to 0 before they are saved.
                If drCertificado("Nif") = "1575005B" Then
                    drCertificado("idEntidad") = 0
                End If

                WebCeGuardarFirma(dbtrans, drCertificado("idEntidad"), iIdArchivo, _
                                     drCertificado("Ca"), drCertificado("numeroserie"), drCertificado("FechaFirma"), _
                                       drCertificado("Nif"), drCertificado("nombre"), drCertificado("Nombreca"), _
                                       drCertificado("FechaInicioValidezCertificado"), drCertificado("FechaFinValidezCertificado"), oAuditValues)


            Next

        Catch ex As Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New Log.LogSavedException
        Finally

        End Try

    End Sub

#End Region


End Class
