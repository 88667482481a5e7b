Imports Generic.Log

Namespace SolteVan.TorneRa.RegistroDocumental

''' <summary>
''' Holds the work behind FormObraOficialAportaciones' menu actions, as the other technical data
''' screens of this part do. Every failure leaves as LogSavedException after being logged once.
''' </summary>
Public Class FormObraOficialAportacionesCode

    Private m_frm As FormObraOficialAportaciones

    Public Sub New(ByVal frm As FormObraOficialAportaciones)
        m_frm = frm
    End Sub

    ''' <summary>
    ''' Muestra los conceptos económicos
    ''' </summary>
    Friend Sub MuestraConceptosEconomicos()
        Try
            Dim frmConceptosEconomicos As New TorneRa.RegistroDocumental.FormConceptosEconomicos(m_frm.IdExpediente, m_frm.IdDocumento, m_frm.ExpedienteCodigo, m_frm.IdTipoTrabajo, m_frm.TipoFormato, m_frm.EnvioCompleto, m_frm.IdTituloDocumento, m_frm.DelegacionTramite)
            m_frm.OnFormShow(frmConceptosEconomicos, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Muestra el expediente
    ''' </summary>
    Friend Sub MenuIraExpedienteCE()
        Try
            Dim frmExpediente As New FormExpediente(m_frm.IdExpediente)
            m_frm.OnFormShow(frmExpediente, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Muestra el documento
    ''' </summary>
    Friend Sub MenuIraDocumentoCE()
        Try
            Dim frmDoc As New FormDocumento(m_frm.IdExpediente, m_frm.IdDocumento)
            m_frm.OnFormShow(frmDoc, True)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

End Class

End Namespace
