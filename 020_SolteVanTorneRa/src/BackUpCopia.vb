Imports Generic.Resources
Imports System.IO

Partial Public Class BackUp

    ''' <summary>
    ''' Copies the folder sOrigen with its subfolders into sDestino, counting each file in m_iNumeroFicheroCopiado
    ''' and showing "n de iNumeroFicheros" for the folder sCarpeta in the progress window. The files are copied also
    ''' with bMoviendo: a backup leaves the database that the program has open in place, and a restore that moves
    ''' deletes its copy once both folders are back.
    ''' </summary>
    Private Sub CopyDirectories(ByVal sOrigen As String, ByVal sDestino As String, ByVal sCarpeta As String, ByVal iNumeroFicheros As Integer, ByVal bMoviendo As Boolean)
        Directory.CreateDirectory(sDestino)
        For Each sFichero As String In Directory.GetFiles(sOrigen)
            Dim sCopia As String = Path.Combine(sDestino, Path.GetFileName(sFichero))
            File.Copy(sFichero, sCopia, True)
            m_iNumeroFicheroCopiado += 1
            Util_EnviarRecibir.ActualizaInfoProgresoArchivo(sCarpeta & vbCrLf & " " & m_iNumeroFicheroCopiado & ResourcesPool.GetString("TextFichero") & " de " & iNumeroFicheros)
        Next
        For Each sSubcarpeta As String In Directory.GetDirectories(sOrigen)
            CopyDirectories(sSubcarpeta, Path.Combine(sDestino, Path.GetFileName(sSubcarpeta)), sCarpeta, iNumeroFicheros, bMoviendo)
        Next
    End Sub

    ''' <summary>Gives the folder sRuta, its files and its subfolders the attributes given (the files without the folder flag).</summary>
    Private Sub SetRecursiveDirectoryAttributes(ByVal sRuta As String, ByVal oAtributos As FileAttributes)
        For Each sFichero As String In Directory.GetFiles(sRuta, "*", SearchOption.AllDirectories)
            File.SetAttributes(sFichero, oAtributos And Not FileAttributes.Directory)
        Next
        For Each sSubcarpeta As String In Directory.GetDirectories(sRuta, "*", SearchOption.AllDirectories)
            File.SetAttributes(sSubcarpeta, oAtributos)
        Next
        File.SetAttributes(sRuta, oAtributos)
    End Sub

End Class
