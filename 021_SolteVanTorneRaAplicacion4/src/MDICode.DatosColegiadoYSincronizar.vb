' Drives several flows of the main MDI window, all working through the shared m_frmMeMDI form:
' entering the owner architect's data on first run, asking whether to synchronise, registering an
' authorised architect, closing tabs and handling the floating case-file explorer. Most methods
' use one error rule: a LogSavedException is rethrown untouched, while any other exception is
' written to the remote log and then replaced by a new LogSavedException, so each error is logged
' once on its way up. The event handlers and some entry points instead end the chain by showing an
' error dialog. HabilitarMenusYBarra locks the menus and toolbar while a modal data form is open
' and unlocks them afterwards.
Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.EvlaRex.Arquitectos

Imports SolteVan.EvlaRex.Seguridad

Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.UtilityForms
Imports [Shared] = Gui.Forms

Imports SolteVan.EvlaRex.RegistroDocumental

Partial Public Class MDICode

#Region "Miembros"


#End Region

#Region "IntroducirDatosColegiadoPropietario"

    Private Sub IntroducirDatosColegiadoPropietario()
        Dim dbCmdGetNumColArqAutorizado As IDbCommand
        Dim iNumColAutorizado As Integer
        Dim frmDatosArquitecto As SolteVan.TorneRa.Arquitectos.FormFichaArquitecto
        Try

            m_frmMeMDI.Refresh()
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            ' Reads the authorised architect's collegiate number from the central database. The
            ' form is built before the number is checked, so the Finally block disposes it on
            ' every path, even when nothing is shown.
            dbCmdGetNumColArqAutorizado = Consultas.dbCmdSelectNumColArqAutorizado()
            iNumColAutorizado = Database.Item("DBCentral").GetScalarFromQuery(dbCmdGetNumColArqAutorizado)


            frmDatosArquitecto = New SolteVan.TorneRa.Arquitectos.FormFichaArquitecto(iNumColAutorizado, True)

            ' Only a positive number starts the data-entry sequence. Zero or a negative value
            ' leaves the window unchanged and only disposes the unused form.
            If iNumColAutorizado > 0 Then
                ' Menus and toolbar are locked before the message and dialog, so no other action
                ' can start while the owner's data is pending.
                HabilitarMenusYBarra(False)

                MostrarMensajeInformativo(ResourcesPool.GetString("TextNecesarioIntroducirDatos"))
                m_frmMeMDI.Cursor = Cursors.WaitCursor
                m_frmMeMDI.Refresh()
                frmDatosArquitecto.ChangeColor()
                frmDatosArquitecto.ChangeLanguage(ResourcesPool.Manager)
                frmDatosArquitecto.StartPosition = FormStartPosition.CenterParent
                ' Removing the control box removes the window's close button, so the dialog can
                ' end only through the form's own buttons.
                frmDatosArquitecto.ControlBox = False
                frmDatosArquitecto.ShowDialog()
                m_frmMeMDI.Refresh()
                ' Order after the dialog: unlock the menus, start the token checks, then offer
                ' synchronisation. Exit is enabled both before and after that prompt, so it is
                ' usable even though the prompt can open the send/receive flow.
                HabilitarMenusYBarra(True)
                m_frmMeMDI.MenuArchivoSalir.Enabled = True
                m_oControladorToken.IniciarComprobacion()
                PreguntarSiSincronizar()
                m_frmMeMDI.BringToFront()
                m_frmMeMDI.MenuArchivoSalir.Enabled = True
            End If
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on success and on error. It restores the normal cursor and disposes the form
            ' whether or not it was shown.
            m_frmMeMDI.Cursor = Cursors.Default
            If frmDatosArquitecto IsNot Nothing Then
                frmDatosArquitecto.Dispose()
            End If
            frmDatosArquitecto = Nothing
        End Try
    End Sub

#End Region

#Region "PreguntarSiSincronizar"

    Private Sub PreguntarSiSincronizar()
        Try
            ' Only a Yes answer starts send/receive. Any other answer returns without doing
            ' anything.
            Dim sMensaje As String = Generic.Resources.ResourcesPool.GetString("TextDatosInicialesGuardados")
            If [Shared].WinMsgForm.ShowQuestion(sMensaje, MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                'Si
                MenuEnviarRecibir()
            End If
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    Private Sub PreguntarSiSincronizarAntesAnadirNuevaInformacion()
        Try
            ' The parameterless call passes False, which uses the variant the user may cancel.
            PreguntarSiSincronizarAntesAnadirNuevaInformacion(False)
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub PreguntarSiSincronizarAntesAnadirNuevaInformacion(ByVal bObligar As Boolean)
        Try
            Dim sMensaje As String = Generic.Resources.ResourcesPool.GetString("TextAunNoSeHaSincronizado")
            Dim oFormInformacion As FormInformacion
            Dim oBotones As MessageBoxButtons
            ' bObligar True offers only OK, so the user cannot decline from the buttons. False
            ' adds Cancel. For example, False gives OKCancel, so ShowCancel below becomes True.
            If bObligar Then
                oBotones = MessageBoxButtons.OK
            Else
                oBotones = MessageBoxButtons.OKCancel
            End If

            oFormInformacion = New FormInformacion("TorneRa inicialización", sMensaje)
            oFormInformacion.ShowCancel = (oBotones = MessageBoxButtons.OKCancel)
            oFormInformacion.ShowCheck = False
            oFormInformacion.Height = 300
            ' Send/receive starts only when the form returns OK. A Cancel or any other result
            ' returns quietly.
            If oFormInformacion.ShowDialog() = DialogResult.OK Then
                'Si
                MenuEnviarRecibir()
            End If
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ActualizarExpedientes()
        Try
            ' Reloads the start panel's recent case list from outside the panel.
            m_pnlInicio.RecargarExpedientesRecientes()
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Public Sub HabilitarMenusYBarra(ByVal bTipoDeHabilitacion As Boolean)
        Dim iPosMenu As Integer
        Try
            ' The same flag goes to every listed menu, the toolbar and the explorer control, so
            ' False disables each listed entry point at once and True restores them together. Exit
            ' is included, which is why callers re-enable it separately when needed.
            m_frmMeMDI.MenuAdministracion.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuVentana.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuHerramientas.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuArchivoNuevo.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuArchivoBuscar.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuArchivoColaVisado.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuArchivoSalir.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuEnviarRecibir.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuImportarExpediente.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuWebTORTAFEN.Enabled = bTipoDeHabilitacion
            m_frmMeMDI.MenuAyuda.Enabled = bTipoDeHabilitacion

            m_frmMeMDI.toolBarMenu.Enabled = bTipoDeHabilitacion
            ' The explorer control is switched through its Activo property rather than Enabled.
            m_frmMeMDI.UcExploradorExpedientes1.Activo = bTipoDeHabilitacion
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "IntroducirDatosAltaColegiadoAutorizado"

    Private Sub IntroducirDatosAltaColegiadoAutorizado()
        Dim iNumCol As Integer
        Dim oFrmFichaAutorizado As SolteVan.TorneRa.Arquitectos.FormFichaArquitectoAutorizado
        Try
            oFrmFichaAutorizado = New SolteVan.TorneRa.Arquitectos.FormFichaArquitectoAutorizado()
            ' IniciarFormulario yields the collegiate number to register. Zero skips everything
            ' and goes straight to disposal in Finally.
            iNumCol = oFrmFichaAutorizado.IniciarFormulario()

            If iNumCol <> 0 Then
                Dim oArquitecto As New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
                ' A number not yet in the database opens the form modally so the user can enter
                ' the data. A number that already exists has its data saved directly through the
                ' form without showing it. Both paths end with the same confirmation message.
                If Not oArquitecto.ExisteColegiado(iNumCol) Then
                    'En esta aplicación solo se puede actuar como autorizado, no como representante.
                    'Por lo tanto, se da de alta Arquitecto Autorizado (TipoRepresentante=2).
                    oFrmFichaAutorizado.ChangeColor()
                    oFrmFichaAutorizado.ChangeLanguage(ResourcesPool.Manager)
                    oFrmFichaAutorizado.StartPosition = FormStartPosition.CenterParent
                    oFrmFichaAutorizado.ControlBox = False
                    oFrmFichaAutorizado.Text = "Datos Arquitecto autorizado"
                    oFrmFichaAutorizado.ShowDialog()
                    'Los datos de la ficha tienen que guardarse con TipoCliente=2, Propietario=0 y TipoRepresentante=2.
                    'En esta situación no hay que sincronizar la bd central ni generar alertas de solicitud de datos a Sede TORTAFEN.
                    [Shared].WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDatosAutorizados"))

                    'Bug #864. Se actualiza la imagen del token insertado en caso de que se cambie un autorizado que está habilitado para utilizar certificado
                    ActualizarImagenToken()

                    'Bug #864. Se refrescan los menús para habilitar los menús correspondientes a la utilización de certificado digital.
                    RefrescarMenus()
                Else
                    'En esta situación la BD central ya estaba sincronizada, se tienen que actualizar los datos del arquitecto
                    oFrmFichaAutorizado.TransaccionesDeDatosArqAutorizado()
                    [Shared].WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDatosAutorizados"))
                End If

            End If

        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Disposes the form on every path, including when no number was returned.
            If oFrmFichaAutorizado IsNot Nothing Then
                oFrmFichaAutorizado.Dispose()
            End If
            oFrmFichaAutorizado = Nothing
        End Try
    End Sub
#End Region

    Private Function bUsuarioDeTokenAutorizado() As Boolean
        Try
            Dim bRes As Boolean
            Dim iIdEntidadToken As Integer
            Dim oAuten As New SolteVan.EvlaRex.Seguridad.Autenticacion

            ' Reads the entity id stored on the inserted token. That identity's check result is
            ' returned unchanged, with no further processing.
            iIdEntidadToken = oAuten.DameIdEntidadDeToken()
            bRes = oAuten.CompruebaIdentidadToken(iIdEntidadToken)
            Return bRes
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#Region "MuestraPanelInicioExploradorTrasEnviarRecibir"

    Private Sub MuestraPanelInicioExploradorTrasEnviarRecibir()
        Dim oCacheBDCliente As New CacheBDCliente

        Try
            ' Unlocks menus, marks the start panel as having the owner's data and reloads its
            ' recent cases before the explorer itself is refreshed.
            HabilitarMenusYBarra(True)
            m_pnlInicio.HabilitarExpedientesRecientes(True)
            m_pnlInicio.bDatosPropietarioIntroducidos = True
            m_pnlInicio.RecargarExpedientesRecientes()
            ' Layout is suspended while the explorer's code box is cleared and the tree refreshed,
            ' then resumed so the window lays out once.
            m_frmMeMDI.SuspendLayout()
            m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Text = ""
            m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Refresh()
            m_frmMeMDI.UcExploradorExpedientes1.Refrescar()
            m_frmMeMDI.ResumeLayout()
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCacheBDCliente = Nothing
        End Try
    End Sub

#End Region

#Region "Alta Delegacion TorneRa"
    ''' <summary>
    ''' Alta del código de la delegación de tramitación
    ''' </summary>
    ''' <remarks></remarks>
    ''' <history></history>
    Friend Sub AltaDelegacionTramiteTorneRa()
        Dim dsDelegacion As DataSet
        Dim iCodDelTramitacion As Integer
        Dim oDelegacion As SolteVan.ComponentesDeServidor.Entidades.Delegacion
        Try
            oDelegacion = New SolteVan.ComponentesDeServidor.Entidades.Delegacion
            ' Reads the processing delegation number from application settings under the
            ' DELEGACION_DIGITAL key. A non-numeric value makes CType throw, which ends in the
            ' generic error dialog below.
            iCodDelTramitacion = CType(System.Configuration.ConfigurationSettings.AppSettings.Get(DELEGACION_DIGITAL), Integer)

            ' Stores both the code looked up for that number and the number itself in the shared
            ' user state.
            SolteVan.EvlaRex.EstadoDeUsuario.DelegacionCodigo = oDelegacion.GetCodigoDelegacion(iCodDelTramitacion)
            SolteVan.EvlaRex.EstadoDeUsuario.CodigoDelegacion = iCodDelTramitacion

        Catch ex As LogSavedException
            ' Errors stop here with a generic error dialog instead of propagating, so startup
            ' continues without the delegation being set.
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Finally
            oDelegacion = Nothing
        End Try
    End Sub

#End Region

    Private Sub m_frmGestionUsuariosTorneRa_AltaPersonaClick(ByVal bModoUsuario As Boolean) Handles m_frmUsuarios.AltaPersona

        Try
            ' Forwards the users form's AltaPersona event and passes on the mode flag it carries.
            ' Errors end here in a sync-error dialog, and an already-logged exception's message is
            ' shown.
            Me.MenuNuevaPersona(bModoUsuario)
        Catch ex As LogSavedException
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro)
        End Try

    End Sub

    Private Sub m_frmGestionUsuariosTorneRa_AltaAutorizadoClick() Handles m_frmUsuarios.AltaAutorizado

        Try
            ' Runs the authorised-architect registration, then refreshes the user list so any new
            ' entry appears. If registration throws, the refresh is skipped and the error dialog
            ' is shown instead.
            Me.MenuHerramientasAltaAutorizado_Click()

            ' Actualizamos la interface del administrador de usuarios
            m_frmUsuarios.RefrescarUsuarios()

        Catch ex As LogSavedException
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro)
        End Try

    End Sub

    Friend Sub CerrarPestania()
        Dim bCerrando As Boolean
        Dim arrPestaniasAnted As ArrayList
        Try
            Dim oFormPestania As Gui.Forms.WinTabPage
            ' With no tabs open the method does nothing except reset the closing flag in Finally.
            If m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                arrPestaniasAnted = New ArrayList

                oFormPestania = CType(m_frmMeMDI.tabctlpestanias.TabPages.Item(m_frmMeMDI.tabctlpestanias.SelectedIndex), Gui.Forms.WinTabPage)
                If Not oFormPestania Is Nothing Then
                    ' The tab is removed from the control first, then its hosted form is closed
                    ' and disposed. After each disposal the garbage collector is asked to collect
                    ' that object's generation.
                    m_frmMeMDI.tabctlpestanias.RemoveTab(oFormPestania)

                    ' Errors during this cleanup are swallowed, so a failure closing the hosted
                    ' form does not abort the method or reach the outer handlers.
                    Try
                        oFormPestania.FormToShow.Close()
                        oFormPestania.FormToShow.Dispose()
                        GC.Collect(GC.GetGeneration(oFormPestania.FormToShow))
                        oFormPestania.Dispose()
                        GC.Collect(GC.GetGeneration(oFormPestania))
                    Catch ex As Exception
                    End Try
                End If
            End If

        Catch ex As LogSavedException
            m_bCerrando = False
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultError)

        Catch ex As Exception
            m_bCerrando = False
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' m_bCerrando ends as False on every path, including both error branches that already
            ' set it.
            m_bCerrando = False
            arrPestaniasAnted = Nothing
        End Try

    End Sub


#Region "Explorador Flotante expedientes"

#Region "Cerrar explorador expedientes flotante"

    Private Sub ActualizarExpMDIConElementosExpFlotante(ByVal ucExploradorexpedientesFlotante As UcExploradorExpedientes)
        Dim iNodo As Integer
        Dim documentNode As TreeNode
        Dim documentParentNode As TreeNode

        Try
            ' The docked explorer is switched back to the MDI type before it receives the floating
            ' explorer's content.
            m_frmMeMDI.UcExploradorExpedientes1.TipoExplorador = UcExploradorExpedientes.TiposExplorador.Mdi
            m_frmMeMDI.UcExploradorExpedientes1.ImportaContenidoDeExploradorTortafen(ucExploradorexpedientesFlotante)

        Catch ex As LogSavedException
            ' Errors stop here as dialogs, so the caller can still dispose the floating explorer
            ' afterwards.
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub


    ''' <summary>
    ''' Its signature matches the standard event-handler shape, so it can be attached to events
    ''' directly.
    ''' </summary>
    Friend Sub CerrarExploradorFlotante(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not m_frmMeMDI.m_oExplorador Is Nothing Then
                ' Content is copied into the docked explorer before the floating one is disposed,
                ' so what was loaded there stays visible. Clearing the reference signals to the
                ' other methods that no floating explorer exists.
                Me.ActualizarExpMDIConElementosExpFlotante(m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1)
                m_frmMeMDI.m_oExplorador.Dispose()
                m_frmMeMDI.m_oExplorador = Nothing
            End If
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub CerrarExploradorFlotante()
        Try
            ' Argument-free entry point for internal calls. Both arguments are ignored by the
            ' handler.
            Call CerrarExploradorFlotante(Nothing, Nothing)
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    Private Sub CerrarExploradorFlotanteMenuVerOcultarExplorador()
        Dim bOcultarTextBox As Boolean
        Try

            ' Focus is read before closing, because the floating explorer's text box is disposed
            ' afterwards. If it had focus, the docked explorer's code box takes focus once the
            ' view is toggled.
            If Not Me.m_frmMeMDI.m_oExplorador Is Nothing AndAlso Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.WinTextBoxCodExp.Focused Then
                bOcultarTextBox = True
            End If

            Me.CerrarExploradorFlotante(Nothing, Nothing)
            MenuVerOcultarExplorador()

            If bOcultarTextBox Then
                Me.m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Focus()
            End If
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

    Private Sub ExploradorFlotanteKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' F11 toggles the floating explorer. When it is showing, F11 minimises it, sends it
            ' back and returns focus to the main window. When it is minimised, F11 restores it to
            ' normal and brings it to the front.
            If e.KeyCode = Keys.F11 AndAlso Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                If Not (Me.m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Minimized) Then
                    m_frmMeMDI.Refresh()
                    m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Minimized
                    m_frmMeMDI.m_oExplorador.SendToBack()
                    m_frmMeMDI.Focus()
                Else
                    Me.m_frmMeMDI.Refresh()
                    m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Normal
                    m_frmMeMDI.m_oExplorador.BringToFront()
                End If
            End If

            ' KeyData matches only the exact Shift+F11 combination. Shift+F11 also has KeyCode
            ' F11, so the minimise/restore block above has already run before the explorer is
            ' closed here and the view toggled.
            If e.KeyData = (Keys.F11 Or Keys.Shift) Then
                CerrarExploradorFlotante(sender, e)
                MenuVerOcultarExplorador()
            End If

            ' F2 closes the floating explorer window only when it is open and not minimised.
            If e.KeyCode = Keys.F2 AndAlso Not m_frmMeMDI.m_oExplorador Is Nothing AndAlso Not m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Minimized Then
                m_frmMeMDI.m_oExplorador.Close()
            End If
        Catch ex As LogSavedException
            Throw
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>Shows the user an informative message (no error) over the main window.</summary>
    Private Sub MostrarMensajeInformativo(ByVal sMensaje As String)
        [Shared].WinMsgForm.ShowMsg(sMensaje)
    End Sub

    Private Function ConfirmarPin()
        Dim frmInputBox As FormInputBox
        Dim sRespuesta As String
        Try
            frmInputBox = New FormInputBox
            ' Sets the box up as a masked PIN prompt whose question and title come from resource
            ' keys, translated before it is shown.
            frmInputBox.ResourceKeyForQuestion = "TextIntroduzcaPIN"
            frmInputBox.IsPassword = True
            frmInputBox.StartPosition = FormStartPosition.CenterParent
            frmInputBox.ResourceKeyForTitle = "TextFormInputBoxPIN"
            frmInputBox.ChangeLanguage(ResourcesPool.Manager)
            ' Pending window messages are processed before and after the dialog so the main window
            ' repaints around the prompt.
            System.Windows.Forms.Application.DoEvents()
            Dim bRetorno As Boolean
            If frmInputBox.ShowDialog() = Windows.Forms.DialogResult.OK Then
                sRespuesta = frmInputBox.Respuesta
                bRetorno = True
            Else
                bRetorno = False
            End If
            ' The box is hidden and the main window refreshed before the token is opened, so the
            ' PIN check runs with the prompt already off screen.
            frmInputBox.Visible = False
            System.Windows.Forms.Application.DoEvents()
            frmInputBox.Refresh()
            Me.m_frmMeMDI.Refresh()
            If bRetorno Then
                Dim oAuth As New Generic.Security.Authentication
                Dim hToken As Integer = oAuth.TokenOpen()

                ' AndAlso means a blank or whitespace-only answer is rejected without calling
                ' CheckPIN. Otherwise the PIN is checked against the handle just opened.
                If Not sRespuesta.Trim() = "" AndAlso oAuth.CheckPIN(sRespuesta, hToken) Then
                    ' A correct PIN marks the token as validated in the shared user state and
                    ' returns True. A wrong PIN shows a message and returns False. Cancelling the
                    ' dialog returns False with no message.
                    EstadoDeUsuario.TokenValidado = True
                    Return True
                Else
                    [Shared].WinMsgForm.ShowMsg(ResourcesPool.GetString("TextPinIncorrecto"))
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As LogSavedException
            [Shared].WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The input box is closed and disposed on every path, including after the returns
            ' above.
            frmInputBox.Close()
            frmInputBox.Dispose()
        End Try
    End Function

#End Region

End Class
