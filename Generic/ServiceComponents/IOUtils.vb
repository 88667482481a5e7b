Imports System.Collections
Imports System.Configuration
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Generic.ServiceComponents

    ''' <summary>Helpers for files and folders.</summary>
    Public Class IOUtils

#Region "Rutas"
        ''' <summary>
        ''' The folder of the setting sClave: as it is when it is rooted (a drive, a share or "/"), under the
        ''' application's data folder when it starts with |DataDirectory|, else taken from the application's folder.
        ''' </summary>
        Public Shared Function GetAbsoluteDirectoryFromRelativePathInConfig(ByVal sClave As String) As String
            Dim sRuta As String = ConfigurationManager.AppSettings(sClave)
            If sRuta Is Nothing Then Return Nothing
            ' A path under |DataDirectory| (as connection strings write it) is under the folder the application gives as its data's.
            Dim oDatos As Object = AppDomain.CurrentDomain.GetData("DataDirectory")
            If oDatos IsNot Nothing AndAlso sRuta.StartsWith("|DataDirectory|", StringComparison.OrdinalIgnoreCase) Then Return Path.Combine(CStr(oDatos), sRuta.Substring("|DataDirectory|".Length).TrimStart("\"c, "/"c))
            If bDetectIfPathBelongsToLogicalDrive(sRuta) Then Return sRuta
            Return Path.Combine(New CallingAssembly().Directory, sRuta)
        End Function

        ''' <summary>True when the path is rooted: "C:\...", "\\server\..." or "/...".</summary>
        Public Shared Function bDetectIfPathBelongsToLogicalDrive(ByVal sRuta As String) As Boolean
            If sRuta Is Nothing OrElse sRuta = "" Then Return False
            If sRuta.Length >= 2 AndAlso sRuta(1) = ":"c AndAlso Char.IsLetter(sRuta(0)) Then Return True
            Return sRuta.StartsWith("\\") OrElse sRuta.StartsWith("/")
        End Function

        ''' <summary>The file's name with its extension, from a path written with "\" or "/".</summary>
        Public Shared Function GetFileNameFromPath(ByVal sRuta As String) As String
            Return sRuta.Substring(sRuta.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        End Function

        ''' <summary>The path without the extension of its file (folder kept).</summary>
        Public Shared Function GetFileNameWithoutExtension(ByVal sRuta As String) As String
            Dim iPunto As Integer = sRuta.LastIndexOf("."c)
            If iPunto <= sRuta.LastIndexOfAny(New Char() {"\"c, "/"c}) Then Return sRuta
            Return sRuta.Substring(0, iPunto)
        End Function

        ''' <summary>The extension with its dot (".pdf"); "" when there is none.</summary>
        Public Shared Function GetFileExtension(ByVal sRuta As String) As String
            Dim sNombre As String = GetFileNameFromPath(sRuta)
            Dim iPunto As Integer = sNombre.LastIndexOf("."c)
            If iPunto < 0 Then Return ""
            Return sNombre.Substring(iPunto)
        End Function

        ''' <summary>Name of the last folder of the path ("c:\a\b\" and "c:\a\b" both give "b").</summary>
        Public Shared Function GetLastFolder(ByVal sRuta As String) As String
            Return GetFileNameFromPath(sRuta.TrimEnd("\"c, "/"c))
        End Function

        ''' <summary>A path in sDirectorio for a file named after sNombre that is not there yet.</summary>
        Public Shared Function getUniqueFileName(ByVal sDirectorio As String, ByVal sNombre As String) As String
            Dim sRuta As String
            Do
                sRuta = Path.Combine(sDirectorio, Path.GetFileNameWithoutExtension(sNombre) & "_" & Guid.NewGuid().ToString("N") & Path.GetExtension(sNombre))
            Loop While File.Exists(sRuta)
            Return sRuta
        End Function
#End Region

#Region "Ficheros"
        ''' <summary>
        ''' Opens the file or address (or runs the program) with what the system has for it; where the
        ''' system's shell has nothing for it (Mono's, for an address), the machine's opener (xdg-open) takes it.
        ''' </summary>
        Public Shared Sub StartFile(ByVal sRuta As String)
            Dim oInfo As New ProcessStartInfo(sRuta)
            oInfo.UseShellExecute = True
            Try
                Process.Start(oInfo)
            Catch ex As System.ComponentModel.Win32Exception When Environment.OSVersion.Platform = PlatformID.Unix
                Process.Start(New ProcessStartInfo("xdg-open", """" & sRuta & """") With {.UseShellExecute = False})
            End Try
        End Sub

        ''' <summary>Writes the text to the file, replacing it.</summary>
        Public Shared Sub CreateFile(ByVal sContenido As String, ByVal sRuta As String)
            File.WriteAllText(sRuta, sContenido, Encoding.UTF8)
        End Sub

        ''' <summary>Writes the bytes to the file, replacing it.</summary>
        Public Shared Sub CreateFile(ByVal abContenido() As Byte, ByVal sRuta As String)
            File.WriteAllBytes(sRuta, abContenido)
        End Sub

        Public Shared Function readFileContent(ByVal sRuta As String) As Byte()
            Return File.ReadAllBytes(sRuta)
        End Function

        Public Shared Function readFileContentAsString(ByVal sRuta As String) As String
            Return File.ReadAllText(sRuta)
        End Function

        Public Shared Function sStringFromFile(ByVal sRuta As String) As String
            Return File.ReadAllText(sRuta)
        End Function

        Public Shared Function GetFileExists(ByVal sRuta As String) As Boolean
            Return File.Exists(sRuta)
        End Function

        Public Shared Function GetSize(ByVal sRuta As String) As Long
            Return New FileInfo(sRuta).Length
        End Function

        Public Shared Function GetLastModifyDateTime(ByVal sRuta As String) As Date
            Return File.GetLastWriteTime(sRuta)
        End Function

        Public Shared Function GetCreationDateTime(ByVal sRuta As String) As Date
            Return File.GetCreationTime(sRuta)
        End Function

        ''' <summary>Sets (bValor True) or clears the attribute of the file.</summary>
        Public Shared Sub ChangeFileAttribute(ByVal sRuta As String, ByVal oAtributo As FileAttributes, ByVal bValor As Boolean)
            Dim oAtributos As FileAttributes = File.GetAttributes(sRuta)
            If bValor Then
                File.SetAttributes(sRuta, oAtributos Or oAtributo)
            Else
                File.SetAttributes(sRuta, oAtributos And Not oAtributo)
            End If
        End Sub

        ''' <summary>MD5 of the file's bytes, as 32 small hexadecimal digits.</summary>
        Public Shared Function sHashFromFile(ByVal sRuta As String) As String
            Using oMd5 As MD5 = MD5.Create(), oFichero As FileStream = File.OpenRead(sRuta)
                Return Utilities.Hexadecimal(oMd5.ComputeHash(oFichero), False)
            End Using
        End Function

        ''' <summary>SHA-1 of the file's bytes, as 40 capital hexadecimal digits.</summary>
        Public Shared Function sSHA1HashFromFile(ByVal sRuta As String) As String
            Using oSha As SHA1 = SHA1.Create(), oFichero As FileStream = File.OpenRead(sRuta)
                Return Utilities.Hexadecimal(oSha.ComputeHash(oFichero), True)
            End Using
        End Function

        ''' <summary>
        ''' Looks in sDirectorio and its subfolders for files named sNombre of lTamaño bytes whose last
        ''' change is not older than dteFecha; adds each one found (as FileInfo) to aEncontrados.
        ''' </summary>
        Public Shared Function bFileExistsInDir(ByVal sDirectorio As String, ByVal sNombre As String, ByVal lTamaño As Long, ByVal dteFecha As Date, ByVal aEncontrados As ArrayList) As Boolean
            Dim bEncontrado As Boolean = False
            If Not Directory.Exists(sDirectorio) Then Return False
            For Each sFichero As String In Directory.GetFiles(sDirectorio, sNombre, SearchOption.AllDirectories)
                Dim oInfo As New FileInfo(sFichero)
                If oInfo.Length = lTamaño AndAlso oInfo.LastWriteTime >= dteFecha Then
                    If Not aEncontrados Is Nothing Then aEncontrados.Add(oInfo)
                    bEncontrado = True
                End If
            Next
            Return bEncontrado
        End Function
#End Region

#Region "Carpetas"
        ''' <summary>Copies the folder with all its files and subfolders into sDestino (files there are replaced).</summary>
        Public Shared Sub CopyDirectories(ByVal sOrigen As String, ByVal sDestino As String)
            Directory.CreateDirectory(sDestino)
            For Each sFichero As String In Directory.GetFiles(sOrigen)
                File.Copy(sFichero, Path.Combine(sDestino, Path.GetFileName(sFichero)), True)
            Next
            For Each sCarpeta As String In Directory.GetDirectories(sOrigen)
                CopyDirectories(sCarpeta, Path.Combine(sDestino, Path.GetFileName(sCarpeta)))
            Next
        End Sub

        ''' <summary>Moves the files and subfolders of sOrigen into sDestino (files there are replaced); sOrigen stays, empty.</summary>
        Public Shared Sub MoveDirectories(ByVal sOrigen As String, ByVal sDestino As String)
            Directory.CreateDirectory(sDestino)
            For Each sFichero As String In Directory.GetFiles(sOrigen)
                Dim sNuevo As String = Path.Combine(sDestino, Path.GetFileName(sFichero))
                If File.Exists(sNuevo) Then File.Delete(sNuevo)
                File.Move(sFichero, sNuevo)
            Next
            For Each sCarpeta As String In Directory.GetDirectories(sOrigen)
                MoveDirectories(sCarpeta, Path.Combine(sDestino, Path.GetFileName(sCarpeta)))
                Directory.Delete(sCarpeta, True)
            Next
        End Sub

        ''' <summary>Deletes the folder with everything in it, when it exists.</summary>
        Public Shared Sub DeleteDirectories(ByVal sRuta As String)
            If Directory.Exists(sRuta) Then Directory.Delete(sRuta, True)
        End Sub

        ''' <summary>Deletes the files of the folder that match the pattern (also in subfolders when bRecursivo).</summary>
        Public Shared Sub DeleteFilesWithExtensionInDirectories(ByVal sRuta As String, ByVal sPatron As String, ByVal bRecursivo As Boolean)
            If Not Directory.Exists(sRuta) Then Exit Sub
            For Each sFichero As String In Directory.GetFiles(sRuta, sPatron, If(bRecursivo, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly))
                File.Delete(sFichero)
            Next
        End Sub

        ''' <summary>Bytes of all the files of the folder and its subfolders (0 when it does not exist).</summary>
        Public Shared Function DirectorySize(ByVal sRuta As String) As Long
            Dim lTotal As Long = 0
            If Not Directory.Exists(sRuta) Then Return 0
            For Each sFichero As String In Directory.GetFiles(sRuta, "*", SearchOption.AllDirectories)
                lTotal += New FileInfo(sFichero).Length
            Next
            Return lTotal
        End Function

        ''' <summary>Number of files in the folder and its subfolders (0 when it does not exist).</summary>
        Public Shared Function DirectoryFilesCount(ByVal sRuta As String) As Integer
            If Not Directory.Exists(sRuta) Then Return 0
            Return Directory.GetFiles(sRuta, "*", SearchOption.AllDirectories).Length
        End Function
#End Region

    End Class

End Namespace
