Imports System.IO

Partial Public Class Documento

    ''' <summary>
    ''' Removes from the archive the files whose paths (column ruta, relative to the archive base)
    ''' ObtenerRutasFicherosFisicos returned, and then each folder that holds them once it is left
    ''' empty. A file already gone is not an error. iTipoDeBorrado and iIdDocumento say, as in
    ''' ObtenerRutasFicherosFisicos, whether the paths are a document's (1) or a whole expediente's (2).
    ''' </summary>
    Public Sub BorrarDocumentosYCarpetasFisicos(ByVal dsRutas As DataSet, ByVal sExpediente As String, ByVal iTipoDeBorrado As Integer, _
                                                ByVal iIdDocumento As Integer, Optional ByVal bCrearPerfiles As Boolean = False)
        Try
            If dsRutas Is Nothing OrElse dsRutas.Tables.Count = 0 Then Exit Sub

            Dim oEstructura As New EstructuraDocumental
            Dim sRutaBase As String = oEstructura.DameRutaBaseEstructuraDocumental()
            Dim oCarpetas As New List(Of String)

            For Each dRow As DataRow In dsRutas.Tables(0).Rows
                If dsRutas.Tables(0).Columns.Contains("ruta") AndAlso Not dRow("ruta") Is DBNull.Value Then
                    Dim sRuta As String = Path.Combine(sRutaBase, CStr(dRow("ruta")).TrimStart("\"c, "/"c))
                    oEstructura.EliminarArchivo(sRuta)
                    Dim sCarpeta As String = Path.GetDirectoryName(sRuta)
                    If Not oCarpetas.Contains(sCarpeta) Then oCarpetas.Add(sCarpeta)
                End If
            Next

            ' The deepest folders go first, so a parent emptied by its children goes too; the base stays.
            oCarpetas.Sort(Function(a, b) b.Length.CompareTo(a.Length))
            For Each sCarpeta As String In oCarpetas
                If Directory.Exists(sCarpeta) AndAlso Directory.GetFileSystemEntries(sCarpeta).Length = 0 AndAlso _
                   Not String.Equals(Path.GetFullPath(sCarpeta).TrimEnd(Path.DirectorySeparatorChar), Path.GetFullPath(sRutaBase).TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase) Then
                    Directory.Delete(sCarpeta)
                End If
            Next

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
