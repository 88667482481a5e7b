' Menu handlers for the MDI form's Tools, Administration and Help menus: backup restore, re-login,
' certificate-table sync, authorised-architect registration, version update, language and
' work-value settings, admin forms and help links. Handlers share the session flags in
' EvlaRex.EstadoDeUsuario, which login sets and the token and admin handlers read. After a change
' they refresh the token image and menus. Most flows first need a non-empty last-sync date and all
' tabs closed. Admin and Help handlers rethrow errors as LogSavedException after remote logging,
' while Tools handlers show the error to the user themselves.
Imports SolteVan.ComponentesDeServicio
Imports Gui.Forms

Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.PermisosExpediente
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.TorneRa.Arquitectos
Imports Generic.UtilityForms
Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.Resources
Imports Generic.AppUpdater
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Log.Server
Imports Generic.ServiceComponents
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.TorneRa.Avisos

Partial Public Class MDICode

#Region " Constantes "

#End Region

#Region "Ficheros"

#Region "BackUp"

    ''' <summary>
    ''' Restores a backup from a folder the user picks, after a yes/no confirmation that comes
    ''' before the folder dialog, so cancelling either step returns without touching menus or the
    ''' progress window. Return codes 1, 2 and 3 each show their own message and leave the client
    ''' cache alone; any other value is treated as success, shows the completion message and clears
    ''' the cache so stale data is not served afterwards. Menus and bar are disabled for the run and
    ''' re-enabled in Finally on every exit path.
    ''' </summary>
    Friend Sub MenuRestore()
        Dim oRestore As BackUp
        Dim frmFolder As System.Windows.Forms.FolderBrowserDialog
        Dim oMgr As EvlaRex.CacheBDCliente

        Try
            frmFolder = New FolderBrowserDialog
            frmFolder.Description = ResourcesPool.GetString("TextCarpetaRestoreCopiaSeguridad")

            ' Diálogo de preguntar si quiere restaurar la copia de seguridad
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntaRestoreCopiaSeguridad"), MessageBoxButtons.YesNo) <> System.Windows.Forms.DialogResult.Yes Then Exit Sub

            If frmFolder.ShowDialog() = DialogResult.OK Then

                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecuperandoCopiaSeguridad"), True, True)
                HabilitarMenusYBarra(False)
                ' DoEvents lets the progress window and disabled menus paint before the blocking
                ' restore call starts.
                System.Windows.Forms.Application.DoEvents()
                oRestore = New BackUp
                Select Case oRestore.RestaurarCopiaDeSeguridad(frmFolder.SelectedPath)
                    Case 1
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExisteCarpetaMDB"))
                    Case 2
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExisteCarpetaDocumentos"))
                    Case 3
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoExistenCarpetas"))
                    Case Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextRestauracionCopiaDeSeguridadFinalizada"))
                        oMgr = New EvlaRex.CacheBDCliente
                        EvlaRex.CacheBDCliente.LimpiarCache()
                End Select
            End If

        Catch exLogged As LogSavedException
            ' Cursor and menus are restored here before rethrowing; Finally repeats this and also
            ' closes the progress window and disposes the folder dialog.
            Me.m_frmMeMDI.Cursor = Cursors.Default
            HabilitarMenusYBarra(True)
            Throw exLogged
        Catch ex As Exception
            Me.m_frmMeMDI.Cursor = Cursors.Default
            HabilitarMenusYBarra(True)
            ' Unexpected errors are written to the remote log and replaced by LogSavedException,
            ' so callers receive only that type.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            Me.m_frmMeMDI.Cursor = Cursors.Default
            oMgr = Nothing
            Util_EnviarRecibir.CierraInfoProgreso()
            If frmFolder IsNot Nothing Then
                frmFolder.Dispose()
                frmFolder = Nothing
            End If
            If oRestore IsNot Nothing Then
                oRestore = Nothing
            End If
            HabilitarMenusYBarra(True)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Re-authenticates the user and rebuilds the session flags in EstadoDeUsuario that the token
    ''' and admin handlers later read. Nothing happens until at least one sync has set
    ''' FechaUltimaSincro, and all open tabs must close first so no form keeps working under the
    ''' previous user.
    ''' </summary>
    Friend Sub MenuHerramientasLogin_Click()
        Dim fLogin As FormAutenticacion
        Dim bloqueoActivado As Boolean
        Dim acceso As Boolean
        Dim idEntidadToken As Integer
        Dim oArquitecto As ComponentesDeServidor.Arquitectos.Arquitecto
        Dim oAutenticacion As AutenticacionTorneRa
        Dim entidad As ComponentesDeServidor.Seguridad.AdminSeguridad

        Try

            If EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> "" Then

                If Not CerrarTodasPestanias() Then Exit Sub

                fLogin = New FormAutenticacion

                ' Login only runs when no other authentication window is active;
                ' fLogin.Autenticado fills bloqueoActivado by reference and returns whether access
                ' was granted.
                If Not fLogin.InstanciaActiva Then
                    fLogin.ChangeLanguage(ResourcesPool.Manager)
                    ' Deshabilita automáticamente la aplicación
                    acceso = fLogin.Autenticado(bloqueoActivado)
                    Me.m_frmMeMDI.Refresh()
                    If acceso Then

                        EvlaRex.EstadoDeUsuario.UsuarioConectado = fLogin.Usuario
                        EvlaRex.EstadoDeUsuario.IdEntidadUsuario = fLogin.IdEntidadUsuario
                        ' Comprobamos si la entidad logada es propietaria.
                        entidad = New ComponentesDeServidor.Seguridad.AdminSeguridad
                        ' Ownership is resolved from the entity id just returned by the login
                        ' form, not from a value cached earlier in the session.
                        EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario = entidad.EsPropietario(fLogin.IdEntidadUsuario)
                        oAutenticacion = New AutenticacionTorneRa
                        oAutenticacion.CompruebaIdentidadToken(idEntidadToken)
                        ' TokenIntroducido is True only when idEntidadToken equals the logged-in
                        ' entity id after the token check, so a token belonging to someone else
                        ' counts as not entered; TokenValidado is reset on every successful login.
                        If idEntidadToken = fLogin.IdEntidadUsuario Then
                            EvlaRex.EstadoDeUsuario.TokenIntroducido = True
                        Else
                            EvlaRex.EstadoDeUsuario.TokenIntroducido = False
                        End If
                        EvlaRex.EstadoDeUsuario.TokenValidado = False
                        ' Comprobamos si la entidad logada es arquitecto.
                        oArquitecto = New ComponentesDeServidor.Arquitectos.Arquitecto()
                        ' A non-zero colegiado id marks the user as an architect; only architects
                        ' get the certificate expiry check.
                        If oArquitecto.GetIdColegiadoFromIdEntidad(EvlaRex.EstadoDeUsuario.IdEntidadUsuario) <> 0 Then
                            EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                        Else
                            EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                        End If
                        If EvlaRex.EstadoDeUsuario.UsuarioConectadoEsArquitecto Then fLogin.CompruebaCaducidadCertificado()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMDIUsuarioPasswordError"))
                    End If

                    ' The token image and menus are refreshed whether or not access was granted,
                    ' so a failed login still leaves the UI matching the current flags.
                    Me.ActualizarImagenToken()

                    RefrescarMenus()
                Else
                    If Not bloqueoActivado Then
                        WinMsgForm.ShowError(ResourcesPool.GetString("TextUsuarioNoAutorizado"))
                    End If

                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAunNoSeHaSincronizadoSinPreguntar"))
                Exit Sub
            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            entidad = Nothing
            oArquitecto = Nothing
            oAutenticacion = Nothing


        End Try

    End Sub

    ''' <summary>
    ''' Syncs the certificate table using MejoraEnviarRecibir when
    ''' Util_EnviarRecibir.CompruebaNuevaSincro is True and EnviarRecibir otherwise. Cancelling tab
    ''' closing ends the method before any sync. Errors are shown to the user here instead of being
    ''' rethrown.
    ''' </summary>
    Friend Sub MenuHerramientasSincronizaTablaCertificados_Click()
        Dim manager As CacheBDCliente
        Dim oEnviarRecibir As EnviarRecibir
        Dim oMejoraEnviarRecibir As MejoraEnviarRecibir
        Dim bEsSincroGrande As Boolean

        Try
            Me.m_frmMeMDI.Refresh()
            If Util_EnviarRecibir.CompruebaNuevaSincro Then bEsSincroGrande = True
            If bEsSincroGrande Then
                oMejoraEnviarRecibir = New MejoraEnviarRecibir
            Else
                oEnviarRecibir = New EnviarRecibir
            End If

            If Not CerrarTodasPestanias() Then Exit Sub

            If bEsSincroGrande Then
                oMejoraEnviarRecibir.SincronizarTablaCertificados()
            Else
                oEnviarRecibir.SincronizarTablaCertificados()
            End If

            manager = New CacheBDCliente
            ' The client cache is cleared after the sync so later reads pick up the new
            ' certificate rows.
            Call CacheBDCliente.LimpiarCache()

            ' Se actualiza el estado del token una vez realizada
            ' la primera sincronización y si es la primera vez.
            ' esto es así porque si es la primera sincronización
            ' nos encontramos en el momento de introducir el token
            ' del arquitecto autorizado.
            Me.ActualizarImagenToken()
            Me.ActualizarImagenToken()
            Me.ActualizarImagenToken()

        Catch exLogged As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogged.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oEnviarRecibir = Nothing
            oMejoraEnviarRecibir = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Forwards to Util_EnviarRecibir.NotificaSincronizacion and never lets an exception escape:
    ''' LogSavedException is dropped silently and any other exception is only written to the remote
    ''' log.
    ''' </summary>
    Friend Sub NotificaSincronizacion(ByVal iIdEntidad As Integer, ByVal sTextoSplash As String, ByVal sTextoNotificacion As String, ByVal LogSavedExc As LogSavedException, ByVal Excep As Exception, ByVal biz As BusinessException)

        Try
            Call Util_EnviarRecibir.NotificaSincronizacion(iIdEntidad, sTextoSplash, sTextoNotificacion, LogSavedExc, Excep, biz)
        Catch exLogged As LogSavedException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Registers an authorised architect; requires TokenIntroducido from login, otherwise only the
    ''' permission message is shown. permitir drops to False when the owner token is missing or no
    ''' sync has happened, and either case skips the token window while menus are still refreshed.
    ''' m_bAltaAutorizadoEnProceso is set before the token prompt and cleared in Finally on every
    ''' exit.
    ''' </summary>
    Friend Sub MenuHerramientasAltaAutorizado_Click()
        Dim permitir As Boolean
        Dim result As DialogResult
        Dim idEntidadToken As Integer
        Dim oAutenticacion As AutenticacionTorneRa

        Try

            permitir = True
            'Si no ha introducido el token no se puede seguir
            If EvlaRex.EstadoDeUsuario.TokenIntroducido Then

                If EvlaRex.EstadoDeUsuario.TokenPropietarioIntroducido = False Then
                    permitir = False
                End If

                If Not permitir Then WinMsgForm.ShowError(ResourcesPool.GetString(KEY_INSERTAR_TOKEN_AUTORIZADO_PERMISO_GESTION))
                Me.ActualizarImagenToken()

                ' An empty last-sync date also blocks registration and offers to sync first.
                If EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "" Then
                    'Si es la primera vez que inicia sesión no se puede seguir
                    permitir = False
                    PreguntarSiSincronizarAntesAnadirNuevaInformacion()
                End If

                Me.ActualizarImagenToken()
                Me.m_bAltaAutorizadoEnProceso = True
                If EvlaRex.EstadoDeUsuario.TokenPropietarioIntroducido Then
                    If permitir Then
                        result = WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextTokenArqAutorizado"))
                        If result = DialogResult.OK Then
                            Me.ActualizarImagenToken()
                            Me.ActualizarImagenToken()
                            Me.ActualizarImagenToken()
                            ' Si el token NO está inicializado
                            If Me.m_oControladorToken.EstadoDelToken = EvlaRex.GestorToken.EstadoToken.NoIniciado Then
                                Me.m_frmMeMDI.Refresh()
                                'Comprueba si el token introducido es el del arquitecto autorizado.
                                oAutenticacion = New AutenticacionTorneRa
                                ' A False result from the identity check means the inserted token
                                ' is not yet an authorised architect, so the registration data is
                                ' requested; True shows the already-authorised message.
                                If Not oAutenticacion.CompruebaIdentidadToken(idEntidadToken) Then
                                    Me.m_frmMeMDI.Refresh()
                                    'Una vez que se ha validado el token se realiza el proceso
                                    'de alta de un arquitecto autorizado.
                                    Me.IntroducirDatosAltaColegiadoAutorizado()
                                    Me.m_frmMeMDI.Refresh()
                                    ' A negative entity id or a still-empty sync date after
                                    ' registration offers the sync prompt again, this time with
                                    ' the True argument.
                                    If (CDbl(EvlaRex.EstadoDeUsuario.IdEntidadUsuario) < 0) Or EvlaRex.EstadoDeUsuario.FechaUltimaSincro = "" Then
                                        Me.PreguntarSiSincronizarAntesAnadirNuevaInformacion(True)
                                    End If
                                Else
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_ARQUITECTO_YA_AUTORIZADO))
                                End If
                            Else
                                WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextMessageNoHayTokenDespuesDeIntroducirTokenAutorizado"))
                            End If
                        End If
                    End If
                End If
                Me.ActualizarImagenToken()
                RefrescarMenus()
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_INSERTAR_TOKEN_AUTORIZADO_PERMISO_GESTION))
            End If

        Catch exLogged As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogged.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.m_bAltaAutorizadoEnProceso = False
        End Try

    End Sub

    ''' <summary>
    ''' Checks for a newer version and, if the user agrees, cleans the cached log and downloads and
    ''' restarts through Util_EnviarRecibir. The wait cursor is reset before each message box and on
    ''' every error path.
    ''' </summary>
    Friend Sub MenuHerramientasCompruebaNuevaVersion_Click()
        Dim bTieneNuevaVersion As Boolean

        Try

            Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
            bTieneNuevaVersion = Util_EnviarRecibir.HayNuevaVersion
            If bTieneNuevaVersion Then
                ' Restablece el cursor a default para mostrar el WinMsgForm, ya que si no lo hace no se ve bien.
                Me.m_frmMeMDI.Cursor = Cursors.Default
                ' For example, updating at noon deletes cached log files older than noon seven
                ' days earlier, then hands over to the download and restart.
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntaActualizarVersion"), MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                    Me.m_frmMeMDI.Refresh()
                    Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
                    System.Windows.Forms.Application.DoEvents()
                    ' Borramos los ficheros antiguos del log cacheado para evitar inconsistencias de versiones y espacio.
                    LogServer.DeleteOldFilesLog(Now.AddDays(-7))
                    ' Bajamos la última versión ejecutable de Actualiza y lo ejecutamos para reiniciarnos
                    Call Util_EnviarRecibir.BajaNuevaVersionYReinicia()
                    Me.m_frmMeMDI.Cursor = Cursors.Default
                End If
            Else
                ' Restablece el cursor
                Me.m_frmMeMDI.Cursor = Cursors.Default
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoNuevaVersion"))
            End If

        Catch exLogged As LogSavedException
            Me.m_frmMeMDI.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogged.Message)
        Catch ex As Exception
            Me.m_frmMeMDI.Cursor = Cursors.Default
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the UI language between Catalan and Spanish. Any other current language is left as
    ''' it is, but the form text and menus are still reapplied.
    ''' </summary>
    Friend Sub MenuHerramientasCambiarIdioma_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Try

            Select Case ResourcesPool.ActualLanguage
                Case LanguagesClass.Languages.Catalan
                    Me.CargarIdioma(LanguagesClass.Languages.Spanish)
                Case LanguagesClass.Languages.Spanish
                    Me.CargarIdioma(LanguagesClass.Languages.Catalan)
            End Select
            ' Cambiamos el formulario y sus componentes.
            Me.m_frmMeMDI.ChangeLanguage(ResourcesPool.Manager)
            ' Refrescamos menús.
            RefrescarMenus()

        Catch exLogged As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogged.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCambiarIdioma"))
        End Try

    End Sub

    ''' <summary>
    ''' Opens the work-values form with the wait cursor shown only while it is built; the cursor
    ''' returns to default before the modal dialog. Only an OK result reapplies the MDI colours, and
    ''' the form is disposed only when no exception occurred.
    ''' </summary>
    Friend Sub MenuHerramientasValoresUsuario()
        Dim frm As EvlaRex.FormValoresTrabajoUsuario
        Dim bChange As Boolean

        Try
            Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
            ' Creamos el formulario de selección del colegio del usuario.
            frm = New EvlaRex.FormValoresTrabajoUsuario
            frm.ChangeLanguage(ResourcesPool.Manager)
            Me.m_frmMeMDI.Refresh()
            frm.Changecolor()
            Me.m_frmMeMDI.Cursor = Cursors.Default
            bChange = (frm.ShowDialog() = DialogResult.OK)

            If bChange Then Me.ChangeColor()
            frm.Dispose()

        Catch exLogged As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLogged.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCambiarIdioma"))
        End Try

    End Sub

#End Region

#Region "Administración"

#Region "Índices del menú"

#End Region

    ''' <summary>
    ''' Opens user management only after at least one sync, keeping the form in m_frmUsuarios;
    ''' before that, the user is offered a sync instead.
    ''' </summary>
    Friend Sub MenuAdministracionAutenticacion_Click()

        Try

            If EvlaRex.EstadoDeUsuario.FechaUltimaSincro <> "" Then
                m_frmUsuarios = New TorneRa.Seguridad.FormGestionUsuariosTorneRa
                MostrarFormulario(m_frmUsuarios, True)
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()

            End If

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the authorised-architects form when both TokenIntroducido and
    ''' TokenPropietarioIntroducido are True, or when the connected user is exactly "userwebcall".
    ''' For any other user missing either flag, the message is shown and no form opens.
    ''' </summary>
    Friend Sub MenuAdministracionArqAutorizados_Click()

        Try

            If EvlaRex.EstadoDeUsuario.UsuarioConectado <> "userwebcall" Then

                ' Si no se ha validado el token, no se puede seguir
                If Not EvlaRex.EstadoDeUsuario.TokenPropietarioIntroducido Or Not EvlaRex.EstadoDeUsuario.TokenIntroducido Then

                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_INSERTAR_TOKEN_AUTORIZADO_PERMISO_GESTION))

                End If
            End If

            If (EvlaRex.EstadoDeUsuario.TokenIntroducido AndAlso EvlaRex.EstadoDeUsuario.TokenPropietarioIntroducido) OrElse EvlaRex.EstadoDeUsuario.UsuarioConectado = "userwebcall" Then
                Dim oFormArqAutorizados As New TorneRa.Arquitectos.FormArqAutorizados()
                MostrarFormulario(oFormArqAutorizados, True)
            End If


        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuAdministracionPermisos_Click()
        'Se eliminan los permisos de la versión TorneRa

    End Sub

    ''' <summary>
    ''' Opens certificate management through MostrarFormulario with no precondition on sync or token
    ''' state.
    ''' </summary>
    Friend Sub MenuAdministracionCertificados_Click()

        Try
            Dim oFormGestionCertificados As New EvlaRex.Arquitectos.FormGestionCertificados()
            MostrarFormulario(oFormGestionCertificados, True)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Opens the notices history form the same way, with no precondition on session state.
    ''' </summary>
    Friend Sub MenuAdministracionAvisosHistorico_Click()
        Try
            Dim oFormAvisosHistorico As New TorneRa.Avisos.FormAvisosHistorico
            MostrarFormulario(oFormAvisosHistorico, True)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Ayuda"

#Region "Menús de ayuda"

    ''' <summary>
    ''' The URL comes from AppSettings; if the key is absent Get returns Nothing and StartFile
    ''' fails. The inner Catch turns any launch failure into a user message, so the outer handler
    ''' only sees errors raised outside that block.
    ''' </summary>
    Friend Sub MenuAyudaContenidos_Click()
        Try
            ' Muestra la web con la ayuda usando el navegador predeterminado de la máquina del usuario.
            Try
                Dim sAyuda As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_URL_AYUDA)
                Generic.ServiceComponents.IOUtils.StartFile(sAyuda)
            Catch ex As Exception
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAbriendoUrl"))
            End Try
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as the contents help, reading the FAQ URL key; a failure to open shows the URL
    ''' error message instead of propagating.
    ''' </summary>
    Friend Sub MenuAyudaFAQ_Click()
        Try
            ' Muestra la web con las prefuntas más frecuentes usando el navegador predeterminado de la máquina del usuario.
            Try
                Dim sAyudaFAQ As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_URL_AYUDA_FAQ)
                Generic.ServiceComponents.IOUtils.StartFile(sAyudaFAQ)
            Catch ex As Exception
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAbriendoUrl"))
            End Try
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Starts the online-help executable unless its process is already running; if launching
    ''' throws, the configured URL is opened instead, again only when no such process exists. Every
    ''' exception, including one from the fallback, is swallowed, so this menu never reports an
    ''' error.
    ''' </summary>
    Friend Sub MenuAyudaOnline_Click()
        Try

            Dim sAyudaOnline As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_URL_AYUDA_ON_LINE)
            Dim exeAyudaOnline As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_EXE_AYUDA_ON_LINE)

            Try
                If Not AyudaOnlineRunning() Then
                    Generic.ServiceComponents.IOUtils.StartFile(exeAyudaOnline)
                End If
            Catch ex As Exception
                If Not AyudaOnlineRunning() Then
                    Generic.ServiceComponents.IOUtils.StartFile(sAyudaOnline)
                End If

            End Try


        Catch exLogged As LogSavedException
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Looks up processes by the name configured under KEY_PROCESO_AYUDA_ON_LINE;
    ''' GetProcessesByName expects the name without the .exe extension. Any match returns True. No
    ''' match, or any exception, ends in Exit Function, which returns the Boolean default False.
    ''' </summary>
    Private Function AyudaOnlineRunning() As Boolean
        Try
            Dim proc() As Process = System.Diagnostics.Process.GetProcessesByName(System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_PROCESO_AYUDA_ON_LINE))
            If proc.Length > 0 Then
                Dim s As String = ""
                Process.GetProcessesByName(s)
                Return True
            End If
            Return False
        Catch ex As Exception
        End Try
        Exit Function
    End Function


#End Region

#End Region

End Class
