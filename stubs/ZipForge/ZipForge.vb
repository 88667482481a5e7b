' Stand-in for ComponentAce ZipForge.NET: writes zip archives with System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Namespace ComponentAce.Compression.Archiver

    Public Enum CompressionLevel
        None = 0
        Normal = 2
    End Enum

End Namespace

Namespace ComponentAce.Compression.ZipForge

    ''' <summary>
    ''' A zip archive on disk: set FileName, OpenArchive, add files (names are kept relative to BaseDir),
    ''' CloseArchive.
    ''' </summary>
    Public Class ZipForge
        Implements IDisposable

        Private m_oArchive As ZipArchive

        Public Property FileName() As String
        Public Property BaseDir() As String = ""
        Public Property CompressionLevel() As Archiver.CompressionLevel = Archiver.CompressionLevel.Normal

        Public Sub OpenArchive(ByVal iMode As FileMode)
            Dim oStream As New FileStream(LocalPath(FileName), iMode, FileAccess.ReadWrite)
            m_oArchive = New ZipArchive(oStream, If(oStream.Length = 0, ZipArchiveMode.Create, ZipArchiveMode.Update))
        End Sub

        ''' <summary>Adds a file, the files a mask names, or a folder with everything under it; a relative name is taken from BaseDir.</summary>
        Public Sub AddFiles(ByVal sFileMask As String)
            Dim sPath As String = LocalPath(sFileMask)
            If Not Path.IsPathRooted(sPath) Then sPath = Path.Combine(LocalPath(BaseDir), sPath)
            Dim asFiles As String()
            If Directory.Exists(sPath) Then
                asFiles = Directory.GetFiles(sPath, "*", SearchOption.AllDirectories)
            ElseIf Path.GetFileName(sPath).IndexOfAny(New Char() {"*"c, "?"c}) >= 0 Then
                asFiles = Directory.GetFiles(Path.GetDirectoryName(sPath), Path.GetFileName(sPath), SearchOption.AllDirectories)
            Else
                asFiles = New String() {sPath}
            End If
            For Each sFile As String In asFiles
                m_oArchive.CreateEntryFromFile(sFile, EntryName(sFile), Level())
            Next
        End Sub

        Public Sub CloseArchive()
            If m_oArchive IsNot Nothing Then m_oArchive.Dispose()
            m_oArchive = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseArchive()
        End Sub

        Private Function Level() As System.IO.Compression.CompressionLevel
            Select Case CompressionLevel
                Case Archiver.CompressionLevel.None : Return System.IO.Compression.CompressionLevel.NoCompression
                Case Else : Return System.IO.Compression.CompressionLevel.Optimal
            End Select
        End Function

        ''' <summary>The name inside the archive: relative to BaseDir when the file lies under it, else the file name.</summary>
        Private Function EntryName(ByVal sFile As String) As String
            Dim sFull As String = Path.GetFullPath(sFile)
            Dim sBase As String = If(String.IsNullOrEmpty(BaseDir), "", Path.GetFullPath(LocalPath(BaseDir)).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar)
            Dim sName As String = If(sBase <> "" AndAlso sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase), sFull.Substring(sBase.Length), Path.GetFileName(sFull))
            Return sName.Replace(Path.DirectorySeparatorChar, "/"c)
        End Function

        ''' <summary>The program writes Windows paths; on other systems the backslashes become the system's separator.</summary>
        Private Shared Function LocalPath(ByVal sPath As String) As String
            Return If(sPath, "").Replace("\"c, Path.DirectorySeparatorChar)
        End Function

    End Class

End Namespace
