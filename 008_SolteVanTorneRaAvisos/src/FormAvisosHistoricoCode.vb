' Keeps a reference to its FormAvisosHistorico and, when the form loads, sets its channel combo to
' the TorneRa channel and disables it. Both methods handle errors the same way: an exception that
' is not a LogSavedException is logged remotely and replaced by one.
Imports Generic.Log.Client
Imports Generic.Log
Imports SolteVan.ComponentesDeServidor

Public Class FormAvisosHistoricoCode

    Private m_frmMeFormAvisosHistorico As FormAvisosHistorico

    Public Sub New(ByRef frmFormAvisosHistorico As FormAvisosHistorico)
        Try
            Me.m_frmMeFormAvisosHistorico = frmFormAvisosHistorico
        Catch ex As LogSavedException
            ' Already logged, so it is rethrown unchanged to avoid a second remote log entry.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex) : Throw New LogSavedException
        End Try
    End Sub

    Public Sub load()
        Try
            Me.m_frmMeFormAvisosHistorico.WinComboBoxCanal.Enabled = False
            Me.m_frmMeFormAvisosHistorico.WinComboBoxCanal.SelectedValue = Constantes.TiposCanales.TorneRa
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex) : Throw New LogSavedException
        End Try
    End Sub

End Class
