' Fetches cadastral data for a reference on behalf of FormDirecciones and shows a wait cursor on
' that form during the call; any failure is logged once and turned into a LogSavedException.
Imports Generic.Log
Imports Generic.Resources

Public Class FormDireccionesCode

    Private m_MefrmFormDirecciones As FormDirecciones

    Public Sub New(ByRef frmFormDirecciones As FormDirecciones)
        m_MefrmFormDirecciones = frmFormDirecciones
    End Sub

    Friend Function btnValidarReferencia_Click(ByVal sRefCatastral As String, ByRef sError As String) As DataSet
        Try
            m_MefrmFormDirecciones.Cursor = Cursors.WaitCursor
            ' The current language goes as an integer, and sError is passed by reference so the
            ' caller receives the error text.
            Dim dsCatastro As DataSet = Util_EnviarRecibir.GetDatosCatastro(sRefCatastral, CInt(ResourcesPool.ActualLanguage), sError)
            m_MefrmFormDirecciones.Cursor = Cursors.Default
            Return dsCatastro
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Repeated here so the cursor is reset even when the fetch throws.
            m_MefrmFormDirecciones.Cursor = Cursors.Default
        End Try
    End Function

End Class
