Imports System.IO

Namespace Generic.ServiceComponents.Server

    ''' <summary>
    ''' The server's side of the file exchange: creates folders and writes, reads and checks files.
    ''' A relative path is taken from the "RemoteDocStructPathServer" folder of the configuration.
    ''' </summary>
    Public Class RemoteFileServer
        Inherits MarshalByRefObject

        Private Const CLAVE_RUTA_SERVIDOR As String = "RemoteDocStructPathServer"
        ''' <summary>The folder of the packages of relational data that each entity's synchronisation sends and takes (a folder per entity).</summary>
        Private Const CLAVE_RUTA_SINCRONIZACION As String = "DirectorySincTemp"
        Private Const TABLA_FICHEROS_ENVIAR As String = "FicherosEnviarConHash"

        Public Sub CreateDirectory(ByVal sCarpeta As String)
            Directory.CreateDirectory(RutaServidor(sCarpeta))
        End Sub

        ''' <summary>True when the folder has a file of that name.</summary>
        Public Function FileExist(ByVal sNombreArchivo As String, ByVal sCarpeta As String) As Boolean
            Return File.Exists(Path.Combine(RutaServidor(sCarpeta), sNombreArchivo))
        End Function

        ''' <summary>Writes the content as the file sNombreArchivo of the folder (created when missing), replacing it.</summary>
        Public Sub Write(ByVal abContenido() As Byte, ByVal iIdEntidad As Integer, ByVal sNombreArchivo As String, ByVal sCarpeta As String)
            Dim sRuta As String = RutaServidor(sCarpeta)
            Directory.CreateDirectory(sRuta)
            File.WriteAllBytes(Path.Combine(sRuta, sNombreArchivo), abContenido)
        End Sub

        ''' <summary>The content of the file, for the entity that asks.</summary>
        Public Function Read(ByVal sRutaArchivo As String, ByVal iIdEntidad As Integer) As Byte()
            Return File.ReadAllBytes(RutaServidor(sRutaArchivo))
        End Function

        Public Function ReadUnSecure(ByVal sRutaArchivo As String) As Byte()
            Return File.ReadAllBytes(RutaServidor(sRutaArchivo))
        End Function

        ''' <summary>
        ''' A file that a client sends through WSE (its attachment): the package of relational data ("ZIP") goes to the
        ''' entity's folder of synchronisation under its own name, and the answer lists the files it names
        ''' (FicherosEnviarConHash) with SUBIR True for those the server does not hold yet; a document ("PDF") goes
        ''' under the documents' folder at its path relative to it (sRutaRelativa).
        ''' </summary>
        Public Function Write(ByVal iIdEntidad As Integer, ByVal sUsuario As String, ByVal sTipo As String, ByVal sRutaLocal As String, Optional ByVal sRutaRelativa As String = Nothing) As String
            Dim sDestino As String
            If sTipo = "ZIP" Then
                sDestino = Path.Combine(CarpetaSincronizacion(iIdEntidad), IOUtils.GetFileNameFromPath(sRutaLocal))
            Else
                sDestino = RutaServidor(sRutaRelativa.Replace("\"c, Path.DirectorySeparatorChar))
            End If
            Directory.CreateDirectory(Path.GetDirectoryName(sDestino))
            Using oDestino As New FileStream(sDestino, FileMode.Create)
                Microsoft.Web.Services2.RequestSoapContext.Current.Attachments(0).Stream.CopyTo(oDestino)
            End Using
            If sTipo <> "ZIP" Then Return "<OK/>"

            Dim dSetPaquete As DataSet = LeerPaquete(sDestino)
            Dim dSetFicheros As New DataSet
            Dim dTable As DataTable = dSetPaquete.Tables(TABLA_FICHEROS_ENVIAR)
            If dTable Is Nothing Then
                dTable = New DataTable(TABLA_FICHEROS_ENVIAR)
                dTable.Columns.Add("ruta_local")
                dTable.Columns.Add("SUBIR")
            Else
                dSetPaquete.Tables.Remove(dTable)
                For Each dRow As DataRow In dTable.Rows
                    If Not IsDBNull(dRow("ruta_local")) Then dRow("SUBIR") = Not File.Exists(RutaServidor(CStr(dRow("ruta_local")).Replace("\"c, Path.DirectorySeparatorChar)))
                Next
            End If
            dSetFicheros.Tables.Add(dTable)
            Return XmlUtils.GetXmlDataAndSchemaFromDataset(dSetFicheros)
        End Function

        ''' <summary>
        ''' A file that a client takes through WSE (the answer's attachment): a package ("ZIP") of the entity's folder of
        ''' synchronisation, named sRutaServidor; a document ("PDF") or any other file at its path under the documents' folder.
        ''' "&lt;OK/&gt;", or the error's text when there is no such folder or file.
        ''' </summary>
        Public Function Read(ByVal iIdEntidad As Integer, ByVal sUsuario As String, ByVal sTipo As String, ByVal sRutaLocal As String, ByVal sRutaServidor As String) As String
            Dim sOrigen As String
            If sTipo = "ZIP" Then
                sOrigen = Path.Combine(CarpetaSincronizacion(iIdEntidad), sRutaServidor)
            Else
                sOrigen = RutaServidor(sRutaServidor.Replace("\"c, Path.DirectorySeparatorChar))
            End If
            ' A missing folder or file is answered as the client's error marks read it (Marca&Mensaje; a file's path is the
            ' third field of its message).
            If Not Directory.Exists(Path.GetDirectoryName(sOrigen)) Then Return "DirectoryError&No existe la carpeta " & Path.GetDirectoryName(sOrigen)
            If Not File.Exists(sOrigen) Then Return "FileError&No existe el fichero;" & sTipo & ";" & sOrigen
            Microsoft.Web.Services2.ResponseSoapContext.Current.Attachments.Add(New Microsoft.Web.Services2.Dime.DimeAttachment(sTipo, Microsoft.Web.Services2.Dime.TypeFormat.MediaType, New MemoryStream(File.ReadAllBytes(sOrigen))))
            Return "<OK/>"
        End Function

        ''' <summary>The entity's folder of synchronisation (DirectorySincTemp\IdEntidad).</summary>
        Public Shared Function CarpetaSincronizacion(ByVal iIdEntidad As Integer) As String
            Return Path.Combine(IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(CLAVE_RUTA_SINCRONIZACION), iIdEntidad.ToString())
        End Function

        ''' <summary>The data set of a package: the XML of the same name inside the zip.</summary>
        Public Shared Function LeerPaquete(ByVal sRutaZip As String) As DataSet
            Dim sCarpeta As String = Path.Combine(Path.GetDirectoryName(sRutaZip), Path.GetFileNameWithoutExtension(sRutaZip))
            Dim oZip As New ZipManager
            oZip.ExtractZipToFolder(sRutaZip, sCarpeta, True)
            Dim dSet As New DataSet
            dSet.ReadXml(Path.Combine(sCarpeta, Path.GetFileNameWithoutExtension(sRutaZip) & ".xml"), XmlReadMode.ReadSchema)
            Directory.Delete(sCarpeta, True)
            Return dSet
        End Function

        ''' <summary>The path as it is when rooted, else under the server's folder.</summary>
        Private Shared Function RutaServidor(ByVal sRuta As String) As String
            If IOUtils.bDetectIfPathBelongsToLogicalDrive(sRuta) Then Return sRuta
            Dim sBase As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(CLAVE_RUTA_SERVIDOR)
            If sBase Is Nothing Then Return sRuta
            Return Path.Combine(sBase, sRuta)
        End Function

    End Class

End Namespace
