Imports System.IO

Partial Public Class Documento

    ''' <summary>
    ''' Removes from the archive the files whose paths (column ruta, relative to the archive base)
    ''' ObtenerRutasFicherosFisicos returned, and then each folder that held them once it is left
    ''' empty, up to the document's folder (case code\document id) when iTipoDeBorrado is
    ''' BorradoDeDocumento, or up to the case file's folder (case code) itself when it is
    ''' BorradoDeExpediente. A file already gone is not an error. With bCrearPerfiles the emptied
    ''' folder of the document or case file is made again.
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

            ' The folder of what is deleted: the case file's, or the document's inside it.
            Dim sCarpetaBorrado As String = Path.GetFullPath(Path.Combine(sRutaBase, sExpediente))
            If iTipoDeBorrado = Constantes.TiposBorrado.BorradoDeDocumento Then sCarpetaBorrado = Path.Combine(sCarpetaBorrado, iIdDocumento.ToString())
            Dim sTope As String = Path.GetDirectoryName(sCarpetaBorrado).TrimEnd(Path.DirectorySeparatorChar)
            ' Each emptied folder goes, and its parents while they are left empty, up to the folder of what is deleted.
            For Each sCarpeta As String In oCarpetas
                Dim sActual As String = Path.GetFullPath(sCarpeta).TrimEnd(Path.DirectorySeparatorChar)
                While sActual.StartsWith(sCarpetaBorrado, StringComparison.OrdinalIgnoreCase) AndAlso sActual.Length > sTope.Length _
                      AndAlso Directory.Exists(sActual) AndAlso Directory.GetFileSystemEntries(sActual).Length = 0
                    Directory.Delete(sActual)
                    sActual = Path.GetDirectoryName(sActual)
                End While
            Next
            If bCrearPerfiles Then Directory.CreateDirectory(sCarpetaBorrado)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
