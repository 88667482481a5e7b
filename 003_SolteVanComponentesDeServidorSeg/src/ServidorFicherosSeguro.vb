Imports System.IO
Imports Generic.Log
Imports Generic.Log.Server

''' <summary>
''' The server's side of the file transfers: hands a server file back compressed. No file of the
''' project declares it; written from its callers, with the members they call.
''' </summary>
Public Class ServidorFicherosSeguro
    Inherits MarshalByRefObject

    ''' <summary>
    ''' The bytes of a zip holding the file (built in the "CompressionPath" folder, then removed);
    ''' the client writes them to disk and opens them with Utilidades.UnzipResponse.
    ''' </summary>
    Public Function GetBufferZipFromFile(ByVal sFullPathToRead As String) As Byte()
        Dim sFicheroComprimido As String
        Try
            sFicheroComprimido = SolteVan.ComponentesDeServidor.Utilidades.zip_Response(sFullPathToRead, True)
            GetBufferZipFromFile = File.ReadAllBytes(sFicheroComprimido)
            File.Delete(sFicheroComprimido)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' One piece of the compressed file (its zip, unencrypted) from byte iOffset on, at most "MaxFileWeight"
    ''' bytes, as the UTF-16 text the client turns back into bytes; iLongFichero gets the zip's length.
    ''' </summary>
    Public Function LeerYComprimirSinEncriptar(ByVal iIdEntidad As Integer, ByVal sFullPathToRead As String, ByRef iLongFichero As Integer, ByVal iOffset As Integer) As String
        Dim abZip() As Byte
        Dim iLongitud As Integer
        Try
            abZip = GetBufferZipFromFile(sFullPathToRead)
            iLongFichero = abZip.Length
            iLongitud = Math.Max(0, Math.Min(CInt(System.Configuration.ConfigurationManager.AppSettings.Get("MaxFileWeight")), abZip.Length - iOffset))
            Return System.Text.Encoding.Unicode.GetString(abZip, iOffset, iLongitud)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex, iIdEntidad, sFullPathToRead)
            Throw New LogSavedException
        End Try
    End Function

End Class
