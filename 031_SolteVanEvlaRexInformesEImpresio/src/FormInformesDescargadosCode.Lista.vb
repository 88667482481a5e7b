Imports System.IO
Imports Generic.Log

''' <summary>
''' The report folder and its list, the part of FormInformesDescargadosCode that no file holds;
''' written from its calls: the folder is made when missing, and the list shows each file in it
''' (Nombre) with the time it was written (Fecha), the newest first.
''' </summary>
Partial Public Class FormInformesDescargadosCode

    Private Sub VerificarYOCrearCarpeta()
        Try
            If Not Directory.Exists(m_sCarpetaInformes) Then
                Directory.CreateDirectory(m_sCarpetaInformes)
            End If
        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub CargarListaInformes()
        Dim dTable As DataTable
        Try
            m_dSetInformes = New DataSet
            dTable = m_dSetInformes.Tables.Add(INFORMES)
            dTable.Columns.Add(NOMBRE, GetType(String))
            dTable.Columns.Add(FECHA, GetType(DateTime))
            For Each oFichero As FileInfo In New DirectoryInfo(m_sCarpetaInformes).GetFiles()
                dTable.Rows.Add(oFichero.Name, oFichero.LastWriteTime)
            Next
            dTable.DefaultView.Sort = FECHA & " DESC"
            m_dSetInformes.Tables.Remove(dTable)
            m_dSetInformes.Tables.Add(dTable.DefaultView.ToTable(INFORMES))
            CargarInformes()
        Catch oLogSavedException As LogSavedException
            Throw oLogSavedException
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class
