''' <summary>
''' Keeps the form passed in and the two identifiers given at construction, storing them without
''' checking their values.
''' </summary>
Public Class FormEstructuraDocumentalSeleccionCompendioCode

    Private m_oFrm As FormEstructuraDocumentalSeleccionCompendio
    Private m_iIdExpediente As Integer
    Private m_iIdDocumento As Integer

#Region "Fucniones para dar de alta en remoto el elemento de estructura documental"

    Public Sub New(ByRef frm As FormEstructuraDocumentalSeleccionCompendio, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)

        Try

            m_oFrm = frm
            m_iIdExpediente = iIdExpediente
            m_iIdDocumento = iIdDocumento

        Catch ex As Generic.Log.LogSavedException

            ' Passed on without another remote log write.
            Throw ex

        Catch ex As Exception

            ' Any other failure is written to the remote log and replaced by LogSavedException, so
            ' callers only ever see that exception type.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

    End Sub

#End Region

End Class
