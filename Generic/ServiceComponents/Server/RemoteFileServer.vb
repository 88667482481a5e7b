Imports System.IO

Namespace Generic.ServiceComponents.Server

    ''' <summary>
    ''' The server's side of the file exchange: creates folders and writes, reads and checks files.
    ''' A relative path is taken from the "RemoteDocStructPathServer" folder of the configuration.
    ''' </summary>
    Public Class RemoteFileServer
        Inherits MarshalByRefObject

        Private Const CLAVE_RUTA_SERVIDOR As String = "RemoteDocStructPathServer"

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

        ''' <summary>The path as it is when rooted, else under the server's folder.</summary>
        Private Shared Function RutaServidor(ByVal sRuta As String) As String
            If IOUtils.bDetectIfPathBelongsToLogicalDrive(sRuta) Then Return sRuta
            Dim sBase As String = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig(CLAVE_RUTA_SERVIDOR)
            If sBase Is Nothing Then Return sRuta
            Return Path.Combine(sBase, sRuta)
        End Function

    End Class

End Namespace
