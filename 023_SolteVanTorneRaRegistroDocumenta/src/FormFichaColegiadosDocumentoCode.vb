' Code-behind for FormFichaColegiadosDocumento; it only keeps the form it was created for.
Imports Generic.Log
Imports SolteVan.EvlaRex

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormFichaColegiadosDocumentoCode
        Private m_frm As FormFichaColegiadosDocumento

        '//Constructor que tiene por parámetro el formulario mismo
        Public Sub New(ByVal frm As FormFichaColegiadosDocumento)
            Try
                '//Asignamos visibilidad del formulario
                Me.m_frm = frm
            Catch exLog As LogSavedException
                Throw exLog
            Catch ex As Exception
                ' Any other error is logged remotely and replaced by LogSavedException. The
                ' calling form then only displays it and does not log it a second time.
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Sub
    End Class
End Namespace
