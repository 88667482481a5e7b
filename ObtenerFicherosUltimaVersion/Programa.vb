''' <summary>
''' Gets the latest files of TorneRa's version. TorneRa starts it from its folder and closes: when its start finds that the
''' college's list (UrlConfigFicherosUltimaVersion) names another version than its Versiones.xml, when a new version must or may
''' be installed, and from Actualizaciones > Obtener últimos archivos de la versión. The list is the one the start reads
''' (its first row: version, numero, lanzar, LanzarInclusoSiHayNuevaVersion) with a Fichero row for each file, an address
''' relative to the list's. Each file is written into TorneRa's folder, Versiones.xml then names the list's version, and TorneRa
''' is started again. While it runs, TorneRa's start only says "TorneRa actualizando...".
''' </summary>
Public Module Programa

    Private Const PROGRAMA_TORNERA As String = "SolteVan.TorneRa.Aplicacion4"

    Public Function Main() As Integer
        Dim sCarpeta As String = AppDomain.CurrentDomain.BaseDirectory
        Try
            EsperarCierreTorneRa()
            Dim sUrlLista As String = ConfigurationManager.AppSettings("UrlConfigFicherosUltimaVersion")
            Dim dsLista As New DataSet()
            Using oCliente As New Net.WebClient()
                Using oLector As New StringReader(Text.Encoding.UTF8.GetString(oCliente.DownloadData(sUrlLista)))
                    dsLista.ReadXml(oLector)
                End Using
                Dim oVersion As DataRow = dsLista.Tables(0).Rows(0)
                If dsLista.Tables.Contains("Fichero") Then
                    For Each oFichero As DataRow In dsLista.Tables("Fichero").Rows
                        Dim sFichero As String = CStr(oFichero(0)).Trim()
                        Dim sDestino As String = Path.Combine(sCarpeta, sFichero.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar))
                        Directory.CreateDirectory(Path.GetDirectoryName(sDestino))
                        oCliente.DownloadFile(New Uri(New Uri(sUrlLista), sFichero.Replace("\"c, "/"c)), sDestino)
                        Console.WriteLine("Obtenido " & sFichero)
                    Next
                End If
                AnotarVersion(Path.Combine(sCarpeta, ConfigurationManager.AppSettings("ConfigXmlVersiones")), CStr(oVersion("version")), CStr(oVersion("numero")))
            End Using
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            Return 1
        End Try
        Dim sTorneRa As String = Path.Combine(sCarpeta, PROGRAMA_TORNERA & ".exe")
        If File.Exists(sTorneRa) Then Process.Start(New ProcessStartInfo(sTorneRa) With {.WorkingDirectory = sCarpeta, .UseShellExecute = False})
        Return 0
    End Function

    ''' <summary>TorneRa closes after starting this: its files are written once it has ended (a minute at most).</summary>
    Private Sub EsperarCierreTorneRa()
        For i As Integer = 1 To 60
            If Process.GetProcessesByName(PROGRAMA_TORNERA).Length = 0 Then Exit Sub
            Threading.Thread.Sleep(1000)
        Next
    End Sub

    ''' <summary>Versiones.xml's TorneRa_VersionActual: the version whose files the folder now holds.</summary>
    Private Sub AnotarVersion(ByVal sVersiones As String, ByVal sVersion As String, ByVal sNumero As String)
        Dim oVersiones As New XmlDocument()
        oVersiones.Load(sVersiones)
        oVersiones.SelectSingleNode("//TorneRa_VersionActual/Nombre").InnerText = sVersion
        oVersiones.SelectSingleNode("//TorneRa_VersionActual/Numero").InnerText = sNumero
        oVersiones.Save(sVersiones)
    End Sub

End Module
