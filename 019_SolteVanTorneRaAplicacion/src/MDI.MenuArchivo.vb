' Routes each menu item handled here, along with the menu-building step, to a matching method on
' the m_oMDI field, so the form holds no menu logic of its own. Every method wraps that single
' call in the same error policy. A LogSavedException is shown with its own message. Any other
' exception is first passed to the remote log client and then shown only as a default resource
' text. The send/receive handler differs: it adds a BusinessException branch, checks a Boolean
' result before a follow-up step, and holds m_bSincronizando at True for the length of the call.
Imports SolteVan.TorneRa.Entidades
Imports Gui.Forms
Imports Generic.Resources


Partial Public Class MDI
    Inherits WinForm
    Implements Generic.Resources.IResourceKeys


    ''' <summary>
    ''' Builds the menu by delegating to m_oMDI.ConstruyeMenu. Being Private with no Handles clause,
    ''' it runs only when other code in this class calls it, and a failure is reported in a dialog
    ''' rather than thrown to that caller.
    ''' </summary>
    Private Sub ConstruyeMenu()
        Try
            m_oMDI.ConstruyeMenu()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' The full exception is stored remotely before the dialog opens, so the user sees only
            ' DefaultError while the detail is kept in the log. If SaveErrorInRemoteLogFile
            ' throws, the dialog is skipped and that new exception leaves this method.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Runs send/receive in three steps: raise the sync flag, run the sync through m_oMDI, and,
    ''' only when that succeeds, offer the follow-up prompt handled by m_oMDI.
    ''' </summary>
    Private Sub MenuEnviarRecibir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuEnviarRecibir.Click
        Try
            ' The flag is set before the call so anything reading m_bSincronizando during the sync
            ' sees True. Catch blocks run before Finally, so the flag is also still True while any
            ' error dialog below is on screen.
            m_bSincronizando = True
            ' The prompt runs only when MenuEnviarRecibir returns True. Both a False result and an
            ' exception skip it.
            If m_oMDI.MenuEnviarRecibir() Then
                m_oMDI.PreguntarAbrirEnvioDocumentosEnvioCompletoObsoletos()
            End If
        Catch ex As Generic.ServiceComponents.BusinessException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultErrorSincro, ex.MessageForUser)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultErrorSincro, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultErrorSincro)

        Finally
            m_bSincronizando = False
        End Try
    End Sub

    ''' <summary>
    ''' Creation handlers from here to MenuArchivoNuevoRegistro_Click use the same pattern: one call
    ''' into m_oMDI, with LogSavedException shown directly and everything else logged remotely and
    ''' shown as DefaultError.
    ''' </summary>
    Private Sub MenuArchivoNuevoArquitecto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoArquitecto.Click
        Try
            m_oMDI.MenuNuevoArquitecto()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuNuevoExpediente. The form passes no state, so any data the new item
    ''' needs is gathered by that method.
    ''' </summary>
    Private Sub MenuArchivoNuevoExpediente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoExpediente.Click
        Try
            m_oMDI.MenuNuevoExpediente()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other creation handlers, this one passes an argument.
    ''' </summary>
    Private Sub MenuArchivoNuevoPersona_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoPersona.Click
        Try
            ' The literal False is the only argument any creation call here receives. Its meaning
            ' is defined by MenuNuevaPersona, so check that method before changing the value.
            m_oMDI.MenuNuevaPersona(False)
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuNuevoOrganismo, with the standard two-level error handling.
    ''' </summary>
    Private Sub MenuArchivoNuevoOrganismo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoOrganismo.Click
        Try
            m_oMDI.MenuNuevoOrganismo()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuNuevoBanco. An exception is shown to the user and never reaches the
    ''' menu event.
    ''' </summary>
    Private Sub MenuArchivoNuevoBanco_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoBanco.Click
        Try
            m_oMDI.MenuNuevoBanco()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuNuevoColegio, with the same error policy as the other creation
    ''' handlers.
    ''' </summary>
    Private Sub MenuArchivoNuevoColegio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoColegio.Click
        Try
            m_oMDI.MenuNuevoColegio()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Last creation handler. It forwards to m_oMDI.MenuNuevoRegistro.
    ''' </summary>
    Private Sub MenuArchivoNuevoRegistro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoRegistro.Click
        Try
            m_oMDI.MenuNuevoRegistro()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Exit is routed through m_oMDI like every other item. If exit fails, the error is shown in a
    ''' dialog and the handler returns normally, so the exception does not escape the click event.
    ''' </summary>
    Private Sub MenuArchivoSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoSalir.Click
        Try
            m_oMDI.MenuArchivoSalir_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuArchivoColaVisado_Click, which has the same name as this handler.
    ''' Where the names match, the target of a menu item is easy to trace.
    ''' </summary>
    Private Sub MenuArchivoColaVisado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoColaVisado.Click
        Try
            m_oMDI.MenuArchivoColaVisado_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Search handlers from here to MenuArchivoBuscarRegistro_Click each forward to the m_oMDI
    ''' method with the same name, with no arguments and nothing returned.
    ''' </summary>
    Private Sub MenuArchivoBuscarArquitecto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarArquitecto.Click
        Try
            m_oMDI.MenuArchivoBuscarArquitecto_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Same name-for-name forwarding, here to MenuArchivoBuscarExpediente_Click.
    ''' </summary>
    Private Sub MenuArchivoBuscarExpediente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarExpediente.Click
        Try
            m_oMDI.MenuArchivoBuscarExpediente_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuArchivoBuscarDocumento_Click. A failure shows a dialog and leaves the
    ''' form as it was.
    ''' </summary>
    Private Sub MenuArchivoBuscarDocumento_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarDocumento.Click
        Try
            m_oMDI.MenuArchivoBuscarDocumento_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuArchivoBuscarPersona_Click. Unlike its creation counterpart, it
    ''' passes no argument.
    ''' </summary>
    Private Sub MenuArchivoBuscarPersona_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarPersona.Click
        Try
            m_oMDI.MenuArchivoBuscarPersona_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuArchivoBuscarOrganismo_Click, with the standard error policy.
    ''' </summary>
    Private Sub MenuArchivoBuscarOrganismo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarOrganismo.Click
        Try
            m_oMDI.MenuArchivoBuscarOrganismo_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' This search item has no matching creation handler in this class. It forwards to
    ''' m_oMDI.MenuArchivoBuscarEncargante_Click.
    ''' </summary>
    Private Sub MenuArchivoBuscarEncargante_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarEncargante.Click
        Try
            m_oMDI.MenuArchivoBuscarEncargante_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' Forwards to m_oMDI.MenuArchivoBuscarColegio_Click.
    ''' </summary>
    Private Sub MenuArchivoBuscarColegio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarColegio.Click
        Try
            m_oMDI.MenuArchivoBuscarColegio_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuArchivoBuscarBanco_Click.
    ''' </summary>
    Private Sub MenuArchivoBuscarBanco_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarBanco.Click
        Try
            m_oMDI.MenuArchivoBuscarBanco_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Another search item with no creation handler here. It forwards to
    ''' m_oMDI.MenuArchivoBuscarOficinaBancaria_Click.
    ''' </summary>
    Private Sub MenuArchivoBuscarOficinaBancaria_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarOficinaBancaria.Click
        Try
            m_oMDI.MenuArchivoBuscarOficinaBancaria_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Last search handler. It forwards to m_oMDI.MenuArchivoBuscarRegistro_Click.
    ''' </summary>
    Private Sub MenuArchivoBuscarRegistro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarRegistro.Click
        Try
            m_oMDI.MenuArchivoBuscarRegistro_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Report handlers keep the same pattern and use DefaultError, not the sync-specific text.
    ''' </summary>
    Private Sub MenuInformesSolicitar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInformesSolicitar.Click
        Try
            m_oMDI.MenuInformesSolicitar_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuInformesMisInformes_Click, with the standard error policy.
    ''' </summary>
    Private Sub MenuInformesMisInformes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInformesMisInformes.Click
        Try
            m_oMDI.MenuInformesMisInformes_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuAdministracionProteccionContrasena_Click. Any exception it raises is
    ''' reported here and not rethrown.
    ''' </summary>
    Private Sub MenuAdministracionProteccionContrasena_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionProteccionContrasena.Click
        Try
            m_oMDI.MenuAdministracionProteccionContrasena_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The handler and target names differ here. A search for the handler name will not find the
    ''' target.
    ''' </summary>
    Private Sub MenuHerramientasEditorHTML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasEditorHTML.Click
        Try
            ' MenuHerramientasEditorHTML maps to MenuEditorHTMLEditor_Click, so keep the two in
            ' step if either is renamed.
            m_oMDI.MenuEditorHTMLEditor_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The names also differ here: this handler calls MenuEditorRTFVisor_Click rather than a method
    ''' named after MenuHerramientasRTFVisor.
    ''' </summary>
    Private Sub MenuHerramientasRTFVisor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasRTFVisor.Click
        Try
            m_oMDI.MenuEditorRTFVisor_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuHerramientasLogin_Click, with the standard error policy.
    ''' </summary>
    Private Sub MenuHerramientasLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasLogin.Click
        Try
            m_oMDI.MenuHerramientasLogin_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards to m_oMDI.MenuHerramientasSincronizaTablaCertificados_Click. Unlike send/receive,
    ''' it does not touch m_bSincronizando and reports errors with DefaultError, not
    ''' DefaultErrorSincro.
    ''' </summary>
    Private Sub MenuHerramientasSincronizaTablaCertificados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasSincronizaTablaCertificados.Click
        Try
            m_oMDI.MenuHerramientasSincronizaTablaCertificados_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

End Class
