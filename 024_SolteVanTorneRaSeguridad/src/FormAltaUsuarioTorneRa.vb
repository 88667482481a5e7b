''' <summary>
''' TorneRa's new-user dialog, opened from the person and architect forms with the NIF on the form.
''' The EvlaRex dialog already leaves the branch out under Constantes.TORNERA and closes with Retry
''' when a check fails, so the callers show it again.
''' </summary>
Public Class FormAltaUsuarioTorneRa
    Inherits SolteVan.EvlaRex.Seguridad.FormAltaUsuario

    Public Sub New(ByVal sNIF As String)
        MyBase.New(sNIF)
    End Sub

End Class
