' Checks MejoraEnviarRecibirServidor.GetFileStream. The method returns True and passes the opened
' stream back through its ByRef argument. Under FileMode.Open, a missing file lets
' FileNotFoundException escape, and FileMode.Create makes the file.
Imports SolteVan.ComponentesDeServidor.Sincronizacion

''' <summary>
''' 004 Sincronizacion: the server hands a file of disk to the synchronising client as a stream.
''' </summary>
Public Class Part004Tests

    <Test>
    Public Sub GetFileStream_DaElContenidoDelFichero()
        Dim sFichero As String = Path.Combine(Path.GetTempPath(), "Part004_DatosRelacionalesServidor.xml")
        ' The test passes only if XML_OK equals exactly this content, because the stream's whole
        ' text is compared with it.
        File.WriteAllText(sFichero, "<OK/>")
        Dim oStream As Stream = Nothing

        Check.IsTrue(New MejoraEnviarRecibirServidor().GetFileStream(sFichero, FileMode.Open, oStream), "stream obtained")
        Using oReader As New StreamReader(oStream)
            Check.AreEqual(MejoraEnviarRecibirServidor.XML_OK, oReader.ReadToEnd())
        End Using
    End Sub

    <Test>
    Public Sub GetFileStream_FicheroInexistenteLanzaElError()
        Dim oStream As Stream = Nothing
        Check.Throws(Of FileNotFoundException)(Sub() Call New MejoraEnviarRecibirServidor().GetFileStream(Path.Combine(Path.GetTempPath(), "Part004_no_existe.zip"), FileMode.Open, oStream))
    End Sub

    <Test>
    Public Sub GetFileStream_ModoCreateCreaElFichero()
        Dim sFichero As String = Path.Combine(Path.GetTempPath(), "Part004_Nuevo.xml")
        ' Deleting the file first means the later existence check can only pass if the call
        ' created the file.
        File.Delete(sFichero)
        Dim oStream As Stream = Nothing

        Check.IsTrue(New MejoraEnviarRecibirServidor().GetFileStream(sFichero, FileMode.Create, oStream), "stream obtained")
        oStream.Dispose()
        Check.IsTrue(File.Exists(sFichero), "file created")
    End Sub

End Class
