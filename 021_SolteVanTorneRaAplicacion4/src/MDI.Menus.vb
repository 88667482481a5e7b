' Gives the main form's menu its behaviour by passing each click to the form-level object m_oMDI,
' which does the actual work, and turning failures into error dialogs. The handlers are wired with
' Handles clauses, so the menu item fields they name must be declared WithEvents for these subs to
' run. Almost every handler splits errors in two: a LogSavedException has already been logged and
' is only shown, while any other exception is written to the remote log and then shown as a
' generic message. The sync handler and the authentication handler depart from this, and they are
' commented where they appear. The only state used here is m_oMDI and the m_bSincronizando flag.
Imports Generic.AppUpdater
Imports Generic.Log
Imports ClientLog = Generic.Log
Imports Generic.Databases
Imports Generic.Security
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports GUIFrm = Gui.Forms
Imports Gui.Forms
Imports Generic.Resources
Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports TorneRa = SolteVan.TorneRa
Imports EvlaRex = SolteVan.EvlaRex
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.RegistroDocumental
Imports Generic.Resources.ResourcesPool

Partial Public Class MDI
    Inherits Gui.Forms.WinForm
    Implements Generic.Resources.IResourceKeys




#Region "Inicializar componentes"

    ''' <summary>
    ''' Menu items are built at runtime through m_oMDI. Failures are reported here and not
    ''' propagated, so a menu-building error does not stop the form.
    ''' </summary>
    Private Sub ConstruyeMenu()

        ' m_oMDI must already be assigned when this runs. If it is Nothing, the call raises a
        ' NullReferenceException, which falls to the general clause below and is logged and
        ' reported like any other failure.
        Try
            ''Parametrizamos dinamicamente el menu
            m_oMDI.ConstruyeMenu()


        Catch ex As LogSavedException
            ' A LogSavedException is not logged again here; only its message is shown. Code in
            ' this class logs remotely before raising one, so logging it here would duplicate
            ' the entry.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ' Any other exception is logged remotely first, and the user sees only the default
            ' error with no detail. Every handler below follows this pattern.
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' No detail text is passed here, so the user never sees the message of an unexpected
            ' exception. Only the LogSavedException branch shows one.
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

#End Region

#Region "Métodos generales"

    ''' <summary>
    ''' This handler is the only one that catches BusinessException, and it uses the
    ''' DefaultErrorSincro title instead of DefaultError in all three branches.
    ''' </summary>
    Private Sub MenuEnviarRecibir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuEnviarRecibir.Click
        Try
            ' Set before the sync starts. The Finally clause clears it on every exit,
            ' including when an exception escapes the sync call or a Catch branch.
            m_bSincronizando = True

            ' The follow-up prompt runs only when the sync call returns True. A False result
            ' ends the handler with no message.
            If m_oMDI.MenuEnviarRecibir() Then
                ' The follow-up prompt runs inside the same Try, so m_bSincronizando is still True
                ' while it runs. Its failures are reported under the sync error title rather than
                ' the general one.
                m_oMDI.PreguntarAbrirEnvioDocumentosEnvioCompletoObsoletos()
            End If

        Catch ex As BusinessException
            ' BusinessException must stay ahead of the System.Exception clause, because VB
            ' runs the first Catch that matches and the general clause would take it. Its
            ' MessageForUser is shown, and it is not logged remotely here.
            WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro, ex.MessageForUser)
        Catch ex As LogSavedException
            ' The message of an already logged exception is shown under the sync title, and it is
            ' not sent to the remote log again.
            WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro, ex.Message)
        Catch ex As System.Exception
            ' The exception is logged before the dialog is shown. The dialog is modal, so the log
            ' entry exists even if the user leaves it open.
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro)
        Finally
            ' This runs after whichever Catch branch ran, so the flag drops back only once the
            ' error dialog has been closed.
            m_bSincronizando = False
        End Try
    End Sub

#End Region

#Region "Gestión de menú: Archivo"

    ''' <summary>
    ''' The Archivo handlers from here to the exit item differ only in which m_oMDI method they
    ''' call. None of them takes arguments from the event.
    ''' </summary>
    Private Sub MenuArchivoNuevoArquitecto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoArquitecto.Click
        Try
            m_oMDI.MenuNuevoArquitecto()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuArchivoNuevoExpediente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoExpediente.Click
        Try
            m_oMDI.MenuNuevoExpediente()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuArchivoNuevoPersona_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoPersona.Click
        Try
            ' This is the only Archivo "new" handler that passes a value. The fixed False is sent
            ' on every click, whichever menu item raised it.
            m_oMDI.MenuNuevaPersona(False)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuArchivoNuevoOrganismo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoOrganismo.Click
        Try
            m_oMDI.MenuNuevoOrganismo()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuArchivoNuevoBanco_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoBanco.Click
        Try
            m_oMDI.MenuNuevoBanco()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuArchivoNuevoColegio_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoColegio.Click
        Try
            m_oMDI.MenuNuevoColegio()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuArchivoNuevoRegistro_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoNuevoRegistro.Click
        Try
            m_oMDI.MenuNuevoRegistro()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The handler closes nothing itself. If the delegated exit call throws, the error is caught
    ''' and shown, and control returns to the form's message loop.
    ''' </summary>
    Private Sub MenuArchivoSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoSalir.Click
        Try
            ' This delegated name keeps the _Click suffix, unlike the "new" methods above, so
            ' search m_oMDI by this exact name.
            m_oMDI.MenuArchivoSalir_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Gestión de menú: Buscar"

    ''' <summary>
    ''' This handler is named Archivo and sits in the Buscar region. Like the search handlers that
    ''' follow, it forwards with no arguments.
    ''' </summary>
    Private Sub MenuArchivoColaVisado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoColaVisado.Click
        Try
            m_oMDI.MenuArchivoColaVisado_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuArchivoBuscarArquitecto_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarArquitecto.Click
        Try
            m_oMDI.MenuArchivoBuscarArquitecto_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuArchivoBuscarExpediente_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarExpediente.Click
        Try
            m_oMDI.MenuArchivoBuscarExpediente_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuArchivoBuscarDocumento_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarDocumento.Click
        Try
            m_oMDI.MenuArchivoBuscarDocumento_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuArchivoBuscarEncargante_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarEncargante.Click
        Try
            m_oMDI.MenuArchivoBuscarEncargante_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' From here through the search-registry handler, the Catch clauses use fully qualified names.
    ''' Generic.Log.LogSavedException, Generic.Resources.ResourcesPool and
    ''' Generic.Log.Client.LogClient are the same types that the Imports and the ClientLog alias
    ''' reach in the other handlers.
    ''' </summary>
    Private Sub MenuArchivoBuscarPersona_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuArchivoBuscarPersona.Click
        Try
            m_oMDI.MenuArchivoBuscarPersona_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            ' This is the same remote log call as ClientLog.Client.LogClient elsewhere, because
            ' ClientLog is an alias for Generic.Log.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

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

#End Region

#Region "Gestión de menú: Informes"

    ''' <summary>
    ''' The two Informes handlers follow the standard two-branch pattern and pass no arguments.
    ''' </summary>
    Private Sub MenuInformesSolicitar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInformesSolicitar.Click
        Try
            m_oMDI.MenuInformesSolicitar_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Private Sub MenuInformesMisInformes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuInformesMisInformes.Click
        Try
            m_oMDI.MenuInformesMisInformes_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

#End Region

#Region "Gestión de menú: Administración"

    ''' <summary>
    ''' Only one Administracion item is handled in this region. The authentication item is handled
    ''' further down, in its own region.
    ''' </summary>
    Private Sub MenuAdministracionProteccionContrasena_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionProteccionContrasena.Click
        Try
            m_oMDI.MenuAdministracionProteccionContrasena_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
#End Region

#Region "Gestión de menú: Herramientas"

    ''' <summary>
    ''' The delegated method is MenuEditorRTFVisor_Click, not a name that mirrors the handler, so
    ''' search by that name.
    ''' </summary>
    Private Sub MenuHerramientasRTFVisor_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasRTFVisor.Click
        Try
            m_oMDI.MenuEditorRTFVisor_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' The handler name and the delegated method name differ here (EditorHTML versus
    ''' MenuEditorHTMLEditor_Click), so search by the delegated name.
    ''' </summary>
    Private Sub MenuHerramientasEditorHTML_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasEditorHTML.Click
        Try
            m_oMDI.MenuEditorHTMLEditor_Click()
        Catch ex As Generic.Log.LogSavedException
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(Generic.Resources.ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The Herramientas handlers from here to the add-authorised-user item use the standard
    ''' two-branch pattern with DefaultError.
    ''' </summary>
    Private Sub MenuHerramientasLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasLogin.Click
        Try
            m_oMDI.MenuHerramientasLogin_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    ''' <summary>
    ''' The blank line before End Sub has no effect. The handler behaves exactly like its
    ''' neighbours.
    ''' </summary>
    Private Sub MenuHerramientasSincronizaTablaCertificados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasSincronizaTablaCertificados.Click
        Try
            m_oMDI.MenuHerramientasSincronizaTablaCertificados_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Private Sub MenuHerramientasCompruebaNuevaVersion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasCompruebaNuevaVersion.Click
        Try
            m_oMDI.MenuHerramientasCompruebaNuevaVersion_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    ''' <summary>
    ''' The delegated name MenuHerramientasAltaAutorizadosinToken_Click differs from this handler's
    ''' name, so search m_oMDI by the delegated one.
    ''' </summary>
    Private Sub MenuHerramientasAltaAutorizado_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasAltaAutorizado.Click
        Try
            m_oMDI.MenuHerramientasAltaAutorizadosinToken_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub


    ''' <summary>
    ''' Declared Friend and forwards sender and e unchanged, so other code in the assembly can
    ''' invoke the language change directly with its own sender.
    ''' </summary>
    Friend Sub MenuHerramientasCambiarIdioma_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasCambiarIdioma.Click
        ' The Try and both Catch branches still apply when other code calls this sub directly. A
        ' failure is then shown as a dialog and is not returned to that caller.
        Try
            ' This is the only delegation in this file that forwards sender and e. The receiving
            ' method therefore sees the original menu item, or whatever object a direct caller
            ' passed in.
            m_oMDI.MenuHerramientasCambiarIdioma_Click(sender, e)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub
    Private Sub MenuHerramientasRenuevaCertificadoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasRenuevaCertificado.Click
        Try

            ' Renewal runs only when CompruebaConexion returns True. Otherwise this handler
            ' returns without showing anything itself.
            If Util_EnviarRecibir.CompruebaConexion() Then
                ' CompruebaConexion is called inside the Try too, so any exception it throws is
                ' handled by the same Catch clauses as the renewal itself.
                m_oMDI.MenuHerramientasRenovarCertificado_Click()
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As System.Exception
            ' Logging happens before the message is shown. This branch therefore records the
            ' exception and also shows its text to the user.
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Unlike the other handlers, the raw message of an unexpected exception is shown
            ' together with the default error.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        End Try
    End Sub
    Private Sub MenuHerramientasRotarPdfs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasRotarPdfs.Click
        Try
            ' The rotate, sign and view-certificates handlers take no arguments. Only their empty
            ' detail text sets them apart from the standard pattern.
            m_oMDI.MenuHerramientasRotarPdfs_Click()
        Catch ex As LogSavedException
            ' In the rotate, sign and view-certificates handlers the detail text is empty in
            ' both branches, so a LogSavedException's message is never shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As System.Exception
            ' An unexpected exception is still sent to the remote log before the dialog appears,
            ' even though its text is not shown.
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub
    Private Sub MenuHerramientasFirmarPdf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasFirmarPdf.Click
        Try
            ' This is the same two-branch handling as the rotate handler above, with no detail
            ' text in either branch.
            m_oMDI.MenuHerramientasFirmarPdf_Click()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub
    Private Sub MenuHerramientasVerCertificados_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuHerramientasVerCertificados.Click
        Try
            ' The delegated method here has no _Click suffix, unlike most of its neighbours.
            m_oMDI.MenuHerramientasVerCertificados()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As System.Exception
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        End Try
    End Sub

#End Region

#Region "Gestión de menú: AutenticacionCertificado"
    ''' <summary>
    ''' Unlike every other handler here, nothing is shown to the user. Both branches rethrow, so
    ''' whatever raised the Click event receives the exception.
    ''' </summary>
    Private Sub MenuAdministracionAutenticacion_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuAdministracionAutenticacion.Click
        Try
            ' No dialog is shown on any path through this handler, so an error reaches the user
            ' only through whatever handles exceptions further up.
            m_oMDI.MenuAdministracionAutenticacion_Click()
        Catch ex As LogSavedException
            ' In .NET, Throw ex restarts the exception's stack trace at this line, so the trace no
            ' longer shows frames inside m_oMDI. A bare Throw would keep them.
            Throw ex
        Catch ex As System.Exception
            ' The unexpected exception is logged remotely first. It is then replaced by a new
            ' LogSavedException built without arguments, so the original exception is not
            ' passed along and callers see only that the failure was logged.
            ClientLog.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            'Toda excepcion inesperada siempre es logSavedException.
            Throw New LogSavedException
        End Try

    End Sub

#End Region


End Class
