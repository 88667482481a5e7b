Imports System.IO
Imports System.Net

''' <summary>
''' Keeps a local copy of a file on a web server up to date (beside AppUpdater, in the root namespace).
''' </summary>
Public Class WebFileLoader

    ''' <summary>
    ''' Downloads sUrl over the local copy sRutaLocal when the server's file is newer than it. The copy
    ''' must exist: a missing one throws FileNotFoundException (the callers then download the whole file).
    ''' </summary>
    Public Shared Sub UpdateFile(ByVal sUrl As String, ByVal sRutaLocal As String)
        If Not File.Exists(sRutaLocal) Then Throw New FileNotFoundException(sRutaLocal)
        Dim oPeticion As WebRequest = WebRequest.Create(sUrl)
        Dim oPeticionHttp As HttpWebRequest = TryCast(oPeticion, HttpWebRequest)
        If oPeticionHttp IsNot Nothing Then oPeticionHttp.IfModifiedSince = File.GetLastWriteTime(sRutaLocal)
        Try
            Using oRespuesta As WebResponse = oPeticion.GetResponse()
                Using oDestino As FileStream = File.Create(sRutaLocal)
                    oRespuesta.GetResponseStream().CopyTo(oDestino)
                End Using
            End Using
        Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.NotModified
            ' The local copy is the server's.
        End Try
    End Sub

End Class
