Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Resources
Imports Gui.Forms

''' <summary>
''' TorneRa's user management: EvlaRex's FormGestionUsuarios whose "Alta autorizado" menu item (TORNERA only)
''' hands the registration of an authorised user to the main window (AltaAutorizado).
''' </summary>
Public Class FormGestionUsuariosTorneRa
    Inherits SolteVan.EvlaRex.Seguridad.FormGestionUsuarios

    Public Event AltaAutorizado()

    Protected Overrides Sub MenuAltaAutorizado(ByVal sender As Object, ByVal e As EventArgs)
        Try
            RaiseEvent AltaAutorizado()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
