' Menu-click handlers for the Tools, Administration and Help menus of the MDI main window, as part
' of the partial MDICode class. Several handlers read and update the shared EstadoDeUsuario state
' (last sync date, connected user, entity id, owner, architect and token flags) and refuse to go
' on, or ask the user to synchronise first, while FechaUltimaSincro is empty. Actions that change
' the user or the certificate data first close every tab through CerrarTodasPestanias and then
' call ActualizarImagenToken and RefrescarMenus so the token icon and menus show the new state. In
' most handlers a LogSavedException is treated as already logged, and any other exception is sent
' to the remote log and then shown or rethrown as a LogSavedException.
Imports System.IO
Imports System.Xml
Imports System.Security.Cryptography.X509Certificates
Imports System.Configuration

Imports Syncfusion.Windows.Forms.Grid

Imports Generic.Resources
Imports Generic.ServiceComponents
Imports Generic.UtilityForms
Imports Generic.Log
Imports Generic.Databases
Imports Gui.Forms
Imports Generic.AppUpdater
Imports System.Data.SqlClient
Imports SolteVan.EvlaRex
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.AccesoAutomaticoBD
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Interlocutor
Imports System.Data.Common
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades.Funciones
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.TorneRa

Partial Public Class MDICode

#Region " Constantes "

    'Mensajes de error


#End Region

#Region " Atributos "

#End Region

#Region " MenuHerramientas "

    ''' <summary>
    ''' Logs in a different user. Login is refused outright until the certificate table has been
    ''' synchronised at least once, and the form only opens if every open tab could be closed first.
    ''' </summary>
    Friend Sub MenuHerramientasLogin_Click()
        Dim bResult As Boolean
        Dim oFormAutenticacion As FormAutenticacion
        Dim bAutenticado As Boolean
        Dim bUsuarioEncontrado As Boolean
        Dim iIdArq As Integer
        Dim oArquitecto As SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto
        Dim obj As AutenticacionTorneRa
        Dim oAdminSeguridad As AdminSeguridad

        Try
#Region "Comprueba que la tabla de certificados este sincronizada"
            If EstadoDeUsuario.FechaUltimaSincro = "" Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAunNoSeHaSincronizadoSinPreguntar"))
                Return
            End If
#End Region

            ' The login form is shown only when CerrarTodasPestanias returns True, so work in open
            ' tabs is never carried over to the next user.
            bResult = Me.CerrarTodasPestanias

            If (bResult = True) Then
                oFormAutenticacion = New FormAutenticacion
                ' When the form reports an active instance, no login is attempted.
                ' bUsuarioEncontrado then keeps its default False, so the else branch below shows
                ' the not-authorised error.
                If Not oFormAutenticacion.InstanciaActiva Then
                    oFormAutenticacion.ChangeLanguage(ResourcesPool.Manager)
                    oFormAutenticacion.ChangeColor()

                    bAutenticado = oFormAutenticacion.Autenticado(bUsuarioEncontrado)  'Hay que realizar el login
                    m_frmMeMDI.Refresh()

                    If bAutenticado Then
                        ' On success the session state is rebuilt in a fixed order: user name and
                        ' entity id, then the owner flag computed from that id, then the token
                        ' checks. Later steps read IdEntidadUsuario, so it must be set first.
                        EstadoDeUsuario.UsuarioConectado = oFormAutenticacion.Usuario
                        EstadoDeUsuario.IdEntidadUsuario = CStr(oFormAutenticacion.IdEntidadUsuario)

                        'Así actualizamos la variable EsPropietario con el nuevo usuario
                        oAdminSeguridad = New AdminSeguridad
                        EstadoDeUsuario.UsuarioConectadoEsPropietario = oAdminSeguridad.EsPropietario(oFormAutenticacion.IdEntidadUsuario)

                        ' Comprobación arquitecto con el nuevo usuario
                        obj = New AutenticacionTorneRa
                        obj.CompruebaIdentidadToken(iIdArq)

                        ' The token-inserted handler is run directly so that the token state is
                        ' re-evaluated for the new user without waiting for a token event.
                        m_oControladorToken_TokenIntroducido()

                        'En este punto se puede asumir que el token no ha sido validado aún
                        EstadoDeUsuario.TokenValidado = False

                        oArquitecto = New SolteVan.ComponentesDeServidor.Arquitectos.Arquitecto

                        ' A non-zero colegiado id for the entity marks the user as an architect,
                        ' and zero clears the flag. CInt fails on a non-numeric entity id, and
                        ' that failure ends in the generic catch, which logs it and throws
                        ' LogSavedException.
                        If oArquitecto.GetIdColegiadoFromIdEntidad(CInt(EstadoDeUsuario.IdEntidadUsuario)) <> 0 Then
                            'Si es arquitecto, aseguramos siempre los datos.
                            EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                        Else
                            EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                        End If

                        ComprobarVigenciaCertificadoToken()
                    Else
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMDIUsuarioPasswordError"))
                    End If

                    ' The token icon and menus are refreshed after both a successful and a failed
                    ' login.
                    ActualizarImagenToken()

                    RefrescarMenus()
                ElseIf bUsuarioEncontrado = False Then
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextUsuarioNoAutorizado"))
                End If

            End If
        Catch ex As LogSavedException
            ' Already-logged errors are passed up unchanged. Any other exception is logged
            ' remotely once and replaced by an empty LogSavedException, so callers do not log it
            ' again.
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        Finally
            oAdminSeguridad = Nothing
            oArquitecto = Nothing
            obj = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Synchronises the certificate table. CompruebaNuevaSincro picks the sync implementation,
    ''' MejoraEnviarRecibir when it returns True and EnviarRecibir otherwise. The chosen object is
    ''' created before the tabs are closed, but the sync runs only if every tab closed.
    ''' </summary>
    Friend Sub MenuHerramientasSincronizaTablaCertificados_Click()
        Dim bResult As Boolean
        Dim oControlCacheUsuario As CacheBDCliente
        Dim bIsSincronizacionNueva As Boolean
        Dim oEnvioRecibir As EnviarRecibir
        Dim oMejoraEnvioRecibir As MejoraEnviarRecibir
        Try
            m_frmMeMDI.Refresh()

            If Util_EnviarRecibir.CompruebaNuevaSincro() = True Then
                bIsSincronizacionNueva = True
            End If

            If bIsSincronizacionNueva Then
                oMejoraEnvioRecibir = New MejoraEnviarRecibir
            Else
                oEnvioRecibir = New EnviarRecibir
            End If

            bResult = Me.CerrarTodasPestanias()

            If bResult = True Then
                If bIsSincronizacionNueva Then
                    oMejoraEnvioRecibir.SincronizarTablaCertificados()
                Else
                    oEnvioRecibir.SincronizarTablaCertificados()
                End If

                ' After a successful sync the client database cache is cleared through the shared
                ' LimpiarCache, so later reads do not return data cached before the sync.
                oControlCacheUsuario = New CacheBDCliente
                CacheBDCliente.LimpiarCache()

                ActualizarImagenToken()
                ActualizarImagenToken()
                ActualizarImagenToken()
            End If

        Catch ex As LogSavedException
            Dim bBadInternet As Integer
            ' The error message is searched for the substring "WSE". A match selects the
            ' installation-guidance error, and any other LogSavedException shows the generic error
            ' with its message.
            If ex.Message IsNot Nothing AndAlso ex.Message.IndexOf("WSE") <> -1 Then
                bBadInternet = 1
            Else
                bBadInternet = 0
            End If

            If bBadInternet Then
                WinMsgForm.ShowError("El software que permite la conexion segura con el TORTAFEN no se instaló correctamente (Microsoft WSE). Salga de la aplicación y ejecute TorneRa " &
                                     "como administrador. Si persiste la situación póngase en contacto con el TORTAFEN.")

                ' On that error the file named by the configXmlVersionActual setting is removed if
                ' it exists. MenuAdministracionActualizacionesVersion_Click also deletes this file
                ' before it re-runs the version check.
                If File.Exists(System.Configuration.ConfigurationSettings.AppSettings.Get("configXmlVersionActual")) Then
                    File.Delete(System.Configuration.ConfigurationSettings.AppSettings.Get("configXmlVersionActual"))
                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
            End If
        Catch exc As Exception
            ' Unlike the login handler, errors here are shown to the user and not rethrown, so a
            ' failed sync leaves the application running.
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            oEnvioRecibir = Nothing
            oMejoraEnvioRecibir = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Thin wrapper that forwards to Util_EnviarRecibir.NotificaSincronizacion and swallows every
    ''' exception. A LogSavedException is dropped silently and any other exception is only logged
    ''' remotely, so a failed notification never stops the caller, for example the update started in
    ''' MenuHerramientasCompruebaNuevaVersion_Click.
    ''' </summary>
    Friend Sub NotificaSincronizacion(iIdEntidad As Integer, sTextoSplash As String, sTextoNotificacion As String, LogSavedExc As LogSavedException, Excep As Exception, biz As BusinessException)
        Try
            Util_EnviarRecibir.NotificaSincronizacion(iIdEntidad, sTextoSplash, sTextoNotificacion, LogSavedExc, Excep, biz)
        Catch ex As LogSavedException
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Registers a new authorised architect by reading an owner's token. The handler needs a token
    ''' already inserted. m_bAltaAutorizadoEnProceso is True while the registration dialogs run and
    ''' is cleared in Finally on every exit path.
    ''' </summary>
    Friend Sub MenuHerramientasAltaAutorizado_Click()
        Dim bContinuar As Boolean
        Dim iIdArq As Integer
        Dim resp As DialogResult

        Try
            bContinuar = True

            'Verificamos que el usuario que ha introducido el token es el propietario
            If (EstadoDeUsuario.TokenIntroducido) Then

                ' A token that is not the owner's shows the permission error, but execution still
                ' reaches the image refresh and the sync check below. Only the registration step
                ' at the next condition is skipped.
                If (EstadoDeUsuario.TokenPropietarioIntroducido = False) Then bContinuar = False

                If bContinuar = False Then WinMsgForm.ShowError(ResourcesPool.GetString(KEY_INSERTAR_TOKEN_AUTORIZADO_PERMISO_GESTION))

                Me.ActualizarImagenToken()

#Region "Comprueba si existe notificación de sincronizar"
                ' An empty FechaUltimaSincro forces bContinuar to False and offers to synchronise,
                ' so registration never completes in a session that has not synchronised yet.
                If EstadoDeUsuario.FechaUltimaSincro = "" Then
                    'Existe notificación de sincronizar. Aunque este activo el token, y dado que es
                    'tan fácil cancelar todo el proceso si así al final no se les autoriza, obligamos
                    'a que no pueda confirmar el proceso actual en cualquier caso. 
                    'En la siguiente sesión con tablas sincronizada, podrán realizar todo el alta de forma directa 
                    bContinuar = False
                    PreguntarSiSincronizarAntesAnadirNuevaInformacion()
                End If
#End Region

                Me.ActualizarImagenToken()

                m_bAltaAutorizadoEnProceso = True

                If (EstadoDeUsuario.TokenPropietarioIntroducido = True AndAlso bContinuar) Then
                    'Ojo, si se cancela la introducción del token nos saltamos el resto
                    'Si se inserta un token podemos continuar..

                    If WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextTokenArqAutorizado")) = DialogResult.OK Then
                        'Ahora comprobamos que se ha metido el token.
                        Me.ActualizarImagenToken()
                        Me.ActualizarImagenToken()
                        Me.ActualizarImagenToken()

                        ' The registration continues only if the token controller reports the
                        ' token as Introducido after the user confirms the token window. Otherwise
                        ' the user is shown the no-token message.
                        If m_oControladorToken.EstadoDelToken = GestorToken.EstadoToken.Introducido Then
                            m_frmMeMDI.Refresh()

                            'Ahora comprobamos que no estaba ya dado de alta el arquitecto
                            Dim oObj As New AutenticacionTorneRa
                            ' CompruebaIdentidadToken returning False means the architect on the
                            ' token is not registered yet. Only in that case is the new-architect
                            ' data form opened, and otherwise the already-authorised message is
                            ' shown.
                            If oObj.CompruebaIdentidadToken(iIdArq) = False Then
                                m_frmMeMDI.Refresh()

                                'Creamos el nuevo arquitecto
                                IntroducirDatosAltaColegiadoAutorizado()

                                m_frmMeMDI.Refresh()

                                'El identificador de entidad será nulo hasta que se sincronice como mínimo una vez
                                If CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 Or
                                    EstadoDeUsuario.FechaUltimaSincro = "" Then
                                    PreguntarSiSincronizarAntesAnadirNuevaInformacion(True)
                                End If
                            Else
                                'Ya estaba dado de alta, mostramos el mensaje de error al usuario.
                                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_ARQUITECTO_YA_AUTORIZADO))
                            End If
                        Else
                            WinMsgForm.ShowTokenWindow(ResourcesPool.GetString("TextMessageNoHayTokenDespuesDeIntroducirTokenAutorizado"))
                        End If
                    End If
                End If
                Me.ActualizarImagenToken()
                Me.RefrescarMenus()
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString(KEY_INSERTAR_TOKEN_AUTORIZADO_PERMISO_GESTION))
            End If
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_bAltaAutorizadoEnProceso = False
        End Try
    End Sub

    ''' <summary>
    ''' Registers an authorised architect without reading a token, allowed only for the owner user.
    ''' It uses the same sync-date gate as the token variant before calling
    ''' ProcesoAltaAutorizadoSinToken(False).
    ''' </summary>
    Friend Sub MenuHerramientasAltaAutorizadosinToken_Click()
        Dim bContinuar As Boolean = True
        Dim iIdArq As Integer
        Dim resp As DialogResult

        Try
            If EstadoDeUsuario.UsuarioConectadoEsPropietario Then

#Region "Comprueba si existe notificación de sincronizar"
                If EstadoDeUsuario.FechaUltimaSincro = "" Then
                    'Existe notificación de sincronizar. Aunque este activo el token, y dado que es
                    'tan fácil cancelar todo el proceso si así al final no se les autoriza, obligamos
                    'a que no pueda confirmar el proceso actual en cualquier caso. 
                    'En la siguiente sesión con tablas sincronizada, podrán realizar todo el alta de forma directa 
                    bContinuar = False
                    PreguntarSiSincronizarAntesAnadirNuevaInformacion()
                End If
#End Region

                If bContinuar Then
                    Dim obj As New AutenticacionTorneRa
                    'Accedemos directamente.
                    If obj.ProcesoAltaAutorizadoSinToken(False) Then

                        ' The authorised-data message is shown only when Util_EnviarRecibir
                        ' reports that this is the first sync of the certificate table.
                        If Util_EnviarRecibir.PrimeraSincronizacionTablaCertificados Then
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDatosAutorizados"))
                        End If
                        'Simulamos que han metido el token...
                        Me.m_oControladorToken_TokenIntroducido()
                        Me.ActualizarImagenToken()
                    End If

                End If
            Else
                WinMsgForm.ShowError(ResourcesPool.GetString("TextErrorUsuarioPropietarioNecesario"))
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            m_bAltaAutorizadoEnProceso = False
        End Try
    End Sub

    ''' <summary>
    ''' Checks for a newer version and, if the user agrees, downloads it and restarts. The wait
    ''' cursor is reset by hand before every dialog and in each catch, because no Finally block
    ''' restores it.
    ''' </summary>
    Friend Sub MenuHerramientasCompruebaNuevaVersion_Click()
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            'Comprobamos si existe nueva versión
            Dim bHayNuevaVersion As Boolean
            bHayNuevaVersion = Util_EnviarRecibir.HayNuevaVersion()

            If bHayNuevaVersion = True Then
                m_frmMeMDI.Cursor = Cursors.Default
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextPreguntaActualizarVersion"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    m_frmMeMDI.Refresh()
                    m_frmMeMDI.Cursor = Cursors.WaitCursor
                    Application.DoEvents()

                    Dim dteHoy As Date
                    dteHoy = Now
                    ' Old log files are deleted before the update starts, with the cutoff computed
                    ' as now minus seven days.
                    Server.LogServer.DeleteOldFilesLog(dteHoy.AddDays(-7)) 'Borrar los ficheros de más de 7 dias de antiguedad

                    ' No monitorizamos la actualización porque no se puede grabar en el servidor de log pues se han de parar todos los servicios.

                    'Esta notificación ocurre muy pronto
                    NotificaSincronizacion(CInt(EstadoDeUsuario.IdEntidadUsuario), "Comenzando actualización", "Comenzando actualización TorneRa", Nothing, Nothing, Nothing)
                    Util_EnviarRecibir.BajaNuevaVersionYReinicia()
                    ' This line is reached only if BajaNuevaVersionYReinicia returns instead of
                    ' ending the process.
                    m_frmMeMDI.Cursor = Cursors.Default
                End If
            Else
                m_frmMeMDI.Cursor = Cursors.Default
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextNoNuevaVersion"))
            End If
        Catch ex As LogSavedException
            m_frmMeMDI.Cursor = Cursors.Default
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            m_frmMeMDI.Cursor = Cursors.Default
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Swaps between Spanish and Catalan through CargarIdioma. The MDI form's texts are then
    ''' reloaded from ResourcesPool.Manager and the menus refreshed, which happens whatever the
    ''' starting language.
    ''' </summary>
    Friend Sub MenuHerramientasCambiarIdioma_Click(sender As System.Object, e As System.EventArgs)
        Try
            ' Only Spanish and Catalan (the program's second language, Galician) toggle. Any other language is left as it is, but the form
            ' is still re-localised below.
            Select Case ResourcesPool.ActualLanguage
                Case LanguagesClass.Languages.Spanish
                    Me.CargarIdioma(LanguagesClass.Languages.Catalan)
                Case LanguagesClass.Languages.Catalan
                    Me.CargarIdioma(LanguagesClass.Languages.Spanish)
            End Select

            'Al haber cambiado el idioma, devuelve null el archivo de idioma inicializado

            Me.m_frmMeMDI.ChangeLanguage(ResourcesPool.Manager)

            ' The menus are refreshed last so they pick up the resources of the language just
            ' loaded.
            RefrescarMenus()
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCambiarIdioma"))
        End Try
    End Sub

    ''' <summary>
    ''' Opens the user working-values dialog modally. The wait cursor covers only the form's
    ''' construction and localisation and is reset before ShowDialog.
    ''' </summary>
    Friend Sub MenuHerramientasValoresUsuario()
        Try
            Me.m_frmMeMDI.Cursor = Cursors.WaitCursor
            Dim frm As New SolteVan.EvlaRex.FormValoresTrabajoUsuario
            frm.ChangeLanguage(ResourcesPool.Manager)
            m_frmMeMDI.Refresh()
            frm.ChangeColor()

            Me.m_frmMeMDI.Cursor = Cursors.Default

            'Debo propagar los cambios del estado del usuario al resto de la aplicación.
            If (Not (frm.ShowDialog() <> System.Windows.Forms.DialogResult.OK)) Then
                Me.ChangeColor()
            End If

            'Si se muestra el formulario hay que liberarlo 
            frm.Dispose()

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCambiarIdioma"))
        End Try
    End Sub
#End Region

#Region " MenuAdministracion "

    ''' <summary>
    ''' Opens user management only after at least one sync. Otherwise the user is offered a sync
    ''' instead. The new form is kept in m_frmUsuarios and shown through MostrarFormulario.
    ''' </summary>
    Friend Sub MenuAdministracionAutenticacion_Click()
        Try
            'Comprobamos que el estado de usuario tenga el flag de sincronizado.
            If Not EstadoDeUsuario.FechaUltimaSincro = "" Then
                m_frmUsuarios = New SolteVan.TorneRa.Seguridad.FormGestionUsuariosTorneRa()

                Me.MostrarFormulario(m_frmUsuarios, True)
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the authorised-architects form for owner users only. A non-owner sees the not-owner
    ''' message unless the connected user name is exactly "userwebcall"; in that case nothing is
    ''' shown and no form opens.
    ''' </summary>
    Friend Sub MenuAdministracionArqAutorizados_Click()
        Dim frm As FormArqAutorizados

        Try
            If EstadoDeUsuario.UsuarioConectado <> "userwebcall" Then
                If Not EstadoDeUsuario.UsuarioConectadoEsPropietario Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_ERROR_NO_PROPIETARIO))
                End If
            End If

            If EstadoDeUsuario.UsuarioConectadoEsPropietario Then
                frm = New FormArqAutorizados()
                Me.MostrarFormulario(frm, True)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        End Try
    End Sub
    Friend Sub MenuAdministracionPermisos_Click()

    End Sub
    ''' <summary>
    ''' Opens the certificate management form through MostrarFormulario, with no sync or owner
    ''' check.
    ''' </summary>
    Friend Sub MenuAdministracionCertificados_Click()
        Dim frm As FormGestionCertificados

        Try
            frm = New FormGestionCertificados()

            Me.MostrarFormulario(frm, True)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Forces a fresh version check. The handler runs only when the ConfigXmlVersionActual setting
    ''' ends in ".xml", compared in lower case so "Version.XML" also matches. It deletes that file
    ''' and then calls ComprobarVersiones.
    ''' </summary>
    Friend Sub MenuAdministracionActualizacionesVersion_Click()
        Dim Actualizador As Actualizaciones
        Dim sVersion As String
        Dim sRuta As String

        Try
            sRuta = ConfigurationSettings.AppSettings.Get("ConfigXmlVersionActual")

            ' When the setting is missing, sRuta is Nothing, so ToLower throws. The generic catch
            ' logs that and rethrows as LogSavedException.
            If sRuta.ToLower.EndsWith(".xml") Then
                File.Delete(sRuta)
                Actualizador = New Actualizaciones
                sVersion = Actualizador.ComprobarVersiones(Nothing, False)

                ' ComprobarVersiones reports failure as the string "-1", so the return value is
                ' compared to CStr(-1) and any other value counts as success.
                If sVersion = CStr(-1) Then
                    WinMsgForm.ShowError(ResourcesPool.DefaultError)
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextVerificacionFinalizado"))
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        Finally
            Actualizador = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' After confirmation, starts the external ObtenerFicherosUltimaVersion.exe and then exits the
    ''' application through MenuArchivoSalir_Click. The process is started before the exit, and
    ''' cancelling does nothing.
    ''' </summary>
    Friend Sub MenuAdministracionObtenerFicherosUltimaVersion_Click()
        Try
            'Preguntar si se está seguro de que se quiere ver esto
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageObtencionFicherosUltimaVersion"), MessageBoxButtons.OKCancel) = DialogResult.OK Then

                IOUtils.StartFile("ObtenerFicherosUltimaVersion.exe")

                MenuArchivoSalir_Click()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the notices history form through MostrarFormulario with no precondition.
    ''' </summary>
    Friend Sub MenuAdministracionAvisosHistorico_Click()
        Dim f As FormAvisosHistorico

        Try
            f = New FormAvisosHistorico()

            Me.MostrarFormulario(f, True)

        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        End Try
    End Sub
#End Region

#Region "MenuAyuda"

    ''' <summary>
    ''' Opens the help location read from the KEY_URL_AYUDA setting with the system's default
    ''' handler.
    ''' </summary>
    Friend Sub MenuAyudaContenidos_Click()
        Dim oFrmTortafenWeb As FormVisorWeb
        Dim oTabPage As WinTabPage

        Try
            ' The inner Try catches every failure in reading the setting or starting the URL and
            ' shows a message, so those failures are never logged remotely. The outer handlers
            ' only see exceptions raised while that message is displayed.
            Try
                Dim sUrlAyuda As String
                sUrlAyuda = ConfigurationSettings.AppSettings.Get(KEY_URL_AYUDA)
                IOUtils.StartFile(sUrlAyuda)
            Catch exc As Exception
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAbriendoUrl"))
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as MenuAyudaContenidos_Click but reads the KEY_URL_AYUDA_FAQ setting. Launch
    ''' failures are likewise only shown to the user.
    ''' </summary>
    Friend Sub MenuAyudaFAQ_Click()
        Dim oFrmTortafenWeb As FormVisorWeb
        Dim oTabPage As WinTabPage

        Try
            Try
                Dim sUrlAyuda As String
                sUrlAyuda = ConfigurationSettings.AppSettings.Get(KEY_URL_AYUDA_FAQ)
                IOUtils.StartFile(sUrlAyuda)
            Catch exc As Exception
                WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageErrorAbriendoUrl"))
            End Try
        Catch ex As LogSavedException
            Throw ex
        Catch exc As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(exc)

            Throw New LogSavedException()
        End Try
    End Sub
#End Region

End Class
