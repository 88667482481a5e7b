Imports System.Collections
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip

Namespace Generic.ServiceComponents

    ''' <summary>
    ''' Creates, fills and extracts zip files. Every file added is written to the zip on disk at once,
    ''' so the zip can be read before CloseCurrentZipFile; the zip is open only while an operation runs,
    ''' so others may read, write or delete it meanwhile.
    ''' </summary>
    Public Class ZipManager

        Private m_sRutaZip As String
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
            Using oNuevo As ZipFile = ZipFile.Create(sRutaZip)
                oNuevo.BeginUpdate()
                oNuevo.CommitUpdate()
            End Using
            m_sRutaZip = sRutaZip
        End Sub

        ''' <summary>Opens the zip file and makes it the current one.</summary>
        Public Sub OpenZipFile(ByVal sRutaZip As String)
            CloseCurrentZipFile()
            Using oZip As New ZipFile(sRutaZip)
            End Using
            m_sRutaZip = sRutaZip
        End Sub

        Public Sub CloseCurrentZipFile()
            m_sRutaZip = Nothing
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
            Using oZip As ZipFile = Actual()
                For Each oEntrada As ZipEntry In oZip
                    If oEntrada.IsFile Then aNombres.Add(oEntrada.Name)
                Next
            End Using
            Return aNombres
        End Function

        ''' <summary>Extracts every file of the current zip into the folder (without their paths when bSinRutas).</summary>
        Public Sub ExtractAllFilesFromCurrentZip(ByVal sCarpeta As String, ByVal bSinRutas As Boolean)
            Using oZip As ZipFile = Actual()
                For Each oEntrada As ZipEntry In oZip
                    If oEntrada.IsFile Then Extrae(oZip, oEntrada, sCarpeta, bSinRutas)
                Next
            End Using
        End Sub

        ''' <summary>Extracts the file named sNombre of the current zip into the folder.</summary>
        Public Sub ExtractFileFromCurrentZip(ByVal sNombre As String, ByVal sCarpeta As String)
            Using oZip As ZipFile = Actual()
                Dim oEntrada As ZipEntry = oZip.GetEntry(sNombre)
                If oEntrada Is Nothing Then Throw New FileNotFoundException(sNombre)
                Extrae(oZip, oEntrada, sCarpeta, False)
            End Using
        End Sub

        ''' <summary>Extracts every file of the zip into the folder (without their paths when bSinRutas).</summary>
        Public Sub ExtractZipToFolder(ByVal sRutaZip As String, ByVal sCarpeta As String, ByVal bSinRutas As Boolean)
            Using oZip As New ZipFile(sRutaZip)
                For Each oEntrada As ZipEntry In oZip
                    If oEntrada.IsFile Then Extrae(oZip, oEntrada, sCarpeta, bSinRutas)
                Next
            End Using
        End Sub

        ''' <summary>The current zip, opened for the operation that asks for it.</summary>
        Private Function Actual() As ZipFile
            If m_sRutaZip Is Nothing Then Throw New InvalidOperationException("No hay fichero zip abierto.")
            Return New ZipFile(m_sRutaZip)
        End Function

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
            Using oZip As ZipFile = Actual()
                oZip.BeginUpdate()
                oCambio(oZip)
                oZip.CommitUpdate()
            End Using
        End Sub

    End Class

End Namespace
