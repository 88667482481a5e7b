''' <summary>
''' Logic of UCDirecciones: fills its three lists (addresses, phones, mails) from the tables the
''' caller passes and empties them. No file of the project declares it; written from the control's
''' calls. The control creates it in a field initializer, before InitializeComponent, so the lists
''' are reached through the control only when a method runs.
''' </summary>
Public Class UCDireccionesCode

    Private m_ucMeUCDirecciones As UCDirecciones

    Public Sub New(ByVal ucDirecciones As UCDirecciones)
        m_ucMeUCDirecciones = ucDirecciones
    End Sub

    Public Sub CargarListaDirecciones(ByVal dTableDirecciones As DataTable)
        Try
            m_ucMeUCDirecciones.WinListViewDomicilios.Bind(dTableDirecciones)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub CargarListaTelefonos(ByVal dTableTelefonos As DataTable)
        Try
            m_ucMeUCDirecciones.WinListViewTelefonos.Bind(dTableTelefonos)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub CargarListaMails(ByVal dTableMails As DataTable)
        Try
            m_ucMeUCDirecciones.WinListViewMails.Bind(dTableMails)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    Public Sub Limpiar()
        Try
            m_ucMeUCDirecciones.WinListViewDomicilios.Items.Clear()
            m_ucMeUCDirecciones.WinListViewTelefonos.Items.Clear()
            m_ucMeUCDirecciones.WinListViewMails.Items.Clear()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

End Class
