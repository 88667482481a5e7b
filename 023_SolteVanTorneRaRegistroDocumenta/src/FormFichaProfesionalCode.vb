' Code-behind for FormFichaProfesional; it only keeps the form it was created for.
Imports Generic.Log

Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex

Namespace SolteVan.TorneRa.RegistroDocumental
    Public Class FormFichaProfesionalCode
        Private m_frm As FormFichaProfesional
        '//Constructor que tiene por parámetro el formulario mismo
        Public Sub New(ByVal frm As FormFichaProfesional)
            Try
                '//Asignamos visibilidad del formulario
                Me.m_frm = frm
            Catch exLog As LogSavedException
                Throw exLog
            Catch ex As Exception
                ' Unlogged errors are logged remotely and rethrown as LogSavedException, so the
                ' form shows them without logging twice.
                Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
                Throw New LogSavedException()
            End Try
        End Sub
    End Class
End Namespace
