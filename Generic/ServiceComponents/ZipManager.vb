Imports System.Collections
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Namespace Generic.ServiceComponents

    ''' <summary>
    ''' Creates, fills and extracts zip files. Every file added is written to the zip on disk at once,
    ''' so the zip can be read before CloseCurrentZipFile.
    ''' </summary>
    Public Class ZipManager

        Private m_oZip As ZipFile
        Private m_iCompressionLevel As Integer = -1

        ''' <summary>0 stores the files as they are; any other value deflates them (at the library's level).</summary>
        Public Property CompressionLevel() As Integer
            Get
                Return m_iCompressionLevel
            End Get
            Set(ByVal Value As Integer)
                m_iCompressionLevel = Value
            End Set
        End Property

        ''' <summary>Creates (or replaces) the zip file and makes it the current one.</summary>
        Public Sub CreateZipFile(ByVal sRutaZip As String)
            CloseCurrentZipFile()
            ' The empty zip is written first and then opened as any other, so that between updates the
            ' zip is held for reading only and others may read it while it is current.
            Using oNuevo As ZipFile = ZipFile.Create(sRutaZip)
                oNuevo.BeginUpdate()
                oNuevo.CommitUpdate()
            End Using
            m_oZip = New ZipFile(sRutaZip)
        End Sub

        ''' <summary>Opens the zip file and makes it the current one.</summary>
        Public Sub OpenZipFile(ByVal sRutaZip As String)
            CloseCurrentZipFile()
            m_oZip = New ZipFile(sRutaZip)
        End Sub

        Public Sub CloseCurrentZipFile()
            If Not m_oZip Is Nothing Then
                m_oZip.Close()
                m_oZip = Nothing
            End If
        End Sub

        ''' <summary>Adds the file under its own name.</summary>
        Public Sub AddFileToCurrentZip(ByVal sRutaFichero As String)
            Dim sNombre As String = IOUtils.GetFileNameFromPath(sRutaFichero)
            Actualiza(Sub(oZip) oZip.Add(New StaticDiskDataSource(sRutaFichero), sNombre, MetodoCompresion()))
        End Sub

        ''' <summary>
        ''' Adds every file of the folder and its subfolders, named by their path relative to sRutaRelativa
        ''' (only by their file name when bSinRutas).
        ''' </summary>
        Public Sub AddFolderToZip(ByVal sCarpeta As String, ByVal sRutaRelativa As String, ByVal bSinRutas As Boolean)
            Dim sBase As String = Path.GetFullPath(sRutaRelativa).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
            Actualiza(Sub(oZip)
                          For Each sFichero As String In Directory.GetFiles(sCarpeta, "*", SearchOption.AllDirectories)
                              Dim sCompleta As String = Path.GetFullPath(sFichero)
                              Dim sNombre As String
                              If bSinRutas OrElse Not sCompleta.StartsWith(sBase, StringComparison.OrdinalIgnoreCase) Then
                                  sNombre = Path.GetFileName(sCompleta)
                              Else
                                  sNombre = sCompleta.Substring(sBase.Length)
                              End If
                              oZip.Add(New StaticDiskDataSource(sFichero), ZipEntry.CleanName(sNombre), MetodoCompresion())
                          Next
                      End Sub)
        End Sub

        ''' <summary>Names of the files in the current zip (with their paths inside it).</summary>
        Public Function GetFileList() As ArrayList
            Dim aNombres As New ArrayList()
            For Each oEntrada As ZipEntry In m_oZip
                If oEntrada.IsFile Then aNombres.Add(oEntrada.Name)
            Next
            Return aNombres
        End Function

        ''' <summary>Extracts every file of the current zip into the folder (without their paths when bSinRutas).</summary>
        Public Sub ExtractAllFilesFromCurrentZip(ByVal sCarpeta As String, ByVal bSinRutas As Boolean)
            For Each oEntrada As ZipEntry In m_oZip
                If oEntrada.IsFile Then Extrae(oEntrada, sCarpeta, bSinRutas)
            Next
        End Sub

        ''' <summary>Extracts the file named sNombre of the current zip into the folder.</summary>
        Public Sub ExtractFileFromCurrentZip(ByVal sNombre As String, ByVal sCarpeta As String)
            Dim oEntrada As ZipEntry = m_oZip.GetEntry(sNombre)
            If oEntrada Is Nothing Then Throw New FileNotFoundException(sNombre)
            Extrae(oEntrada, sCarpeta, False)
        End Sub

        ''' <summary>Extracts every file of the zip into the folder (without their paths when bSinRutas).</summary>
        Public Sub ExtractZipToFolder(ByVal sRutaZip As String, ByVal sCarpeta As String, ByVal bSinRutas As Boolean)
            Using oZip As New ZipFile(sRutaZip)
                For Each oEntrada As ZipEntry In oZip
                    If oEntrada.IsFile Then Extrae(oZip, oEntrada, sCarpeta, bSinRutas)
                Next
            End Using
        End Sub

        Private Sub Extrae(ByVal oEntrada As ZipEntry, ByVal sCarpeta As String, ByVal bSinRutas As Boolean)
            Extrae(m_oZip, oEntrada, sCarpeta, bSinRutas)
        End Sub

        Private Shared Sub Extrae(ByVal oZip As ZipFile, ByVal oEntrada As ZipEntry, ByVal sCarpeta As String, ByVal bSinRutas As Boolean)
            Dim sNombre As String = oEntrada.Name.Replace("/"c, Path.DirectorySeparatorChar).Replace("\"c, Path.DirectorySeparatorChar)
            If bSinRutas Then sNombre = Path.GetFileName(sNombre)
            Dim sDestino As String = Path.Combine(sCarpeta, sNombre)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(sDestino)))
            Using oOrigen As Stream = oZip.GetInputStream(oEntrada), oFichero As FileStream = File.Create(sDestino)
                oOrigen.CopyTo(oFichero)
            End Using
        End Sub

        Private Function MetodoCompresion() As CompressionMethod
            If m_iCompressionLevel = 0 Then Return CompressionMethod.Stored
            Return CompressionMethod.Deflated
        End Function

        Private Sub Actualiza(ByVal oCambio As Action(Of ZipFile))
            If m_oZip Is Nothing Then Throw New InvalidOperationException("No hay fichero zip abierto.")
            m_oZip.BeginUpdate()
            oCambio(m_oZip)
            m_oZip.CommitUpdate()
        End Sub

    End Class

End Namespace
