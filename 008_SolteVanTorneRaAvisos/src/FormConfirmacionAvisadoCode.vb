' Only stores a reference to its FormConfirmacionAvisado. Any exception other than
' LogSavedException is logged remotely and rethrown as LogSavedException.
Imports Generic.Log.Client
Imports Generic.Log

Public Class FormConfirmacionAvisadoCode

    Private m_frmMeFormConfirmacionAvisado As FormConfirmacionAvisado

    Public Sub New(ByRef frmFormConfirmacionAvisado As FormConfirmacionAvisado)
        Try
            Me.m_frmMeFormConfirmacionAvisado = frmFormConfirmacionAvisado
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex) : Throw New LogSavedException
        End Try
    End Sub

End Class
