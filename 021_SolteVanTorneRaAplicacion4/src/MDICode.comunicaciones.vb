' Routes the MDI window's menu and toolbar commands: data synchronization, new entity records,
' simple searches, reports and editor windows. A sync request from the document form or the
' floating explorer goes to MenuEnviarRecibirEnAsistenteNuevoDocumento, which checks ownership and
' the signature, closes every tab and calls EnviarRecibir. EnviarRecibir looks for an application
' update and then runs either the new or the old synchronizer against the local database file.
' Most create-record menus share one gate on EstadoDeUsuario and otherwise ask the user to
' synchronize first. Errors follow one pattern: BusinessException and LogSavedException pass
' through unchanged, and any other exception is logged remotely and then rethrown or replaced by a
' new LogSavedException.
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.UtilityForms
Imports Generic.Log
Imports Gui.Forms
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log.Client
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports System.Windows.Forms
Imports Generic.Resources
Imports Generic.Security
Imports Generic.AppUpdater
Imports System.Configuration
Imports SolteVan.TorneRa
Imports System.Data
Imports SolteVan.TorneRa.Avisos

Partial Public Class MDICode

#Region "Enviar Y Recibir"

    ''' <summary>
    ''' Handles LaunchMDIAccion of FormExpediente: the new document asks for a sync of its professional work first.
    ''' </summary>
    Private Sub LanzarAccion(ByVal iIdTrabajoProfesional As Integer, ByVal iIdVersion As Integer)
        ' Passes straight to the sync routine and discards its Boolean result, so the event source
        ' learns of failures only through exceptions.
        MenuEnviarRecibirEnAsistenteNuevoDocumento(iIdTrabajoProfesional, iIdVersion)
    End Sub

    ''' <summary>The same, raised by the floating explorer.</summary>
    Private Sub AccionVistaArboles_LaunchMDIAccion(ByVal iIdTrabajoProfesional As Integer, ByVal iIdVersion As Integer)
        ' The floating explorer's event goes through the same path as the document form, so both
        ' sources sync in the same way.
        LanzarAccion(iIdTrabajoProfesional, iIdVersion)
    End Sub

    ''' <summary>
    ''' iIdUltimaVersionTrazaEnCliente is the newest version the client knows for the professional
    ''' work; 0 skips the version comparison made after the sync.
    ''' </summary>
    Friend Function MenuEnviarRecibirEnAsistenteNuevoDocumento(ByVal iIdTrabajoProfesional As Integer, ByVal iIdUltimaVersionTrazaEnCliente As Integer) As Boolean
        Dim bContinuar As Boolean
        ' Server-side component, used only after a successful sync to ask which version of the
        ' professional work is now the latest.
        Dim oExpedienteCliente As New SolteVan.ComponentesDeServidor.RegistroDocumental.Expediente
        ' Replaced at the signature check below; the Finally block clears whichever instance is
        ' current.
        Dim oAuth As New AutenticacionTorneRa
        Try

            'Hay que deshabilitar el boton para que no vuelva a sincronizar

            m_frmMeMDI.toolBarMenu.ToolbarButtons(0).ButtonPushed = True
            ' Button 0 is the sync toggle. Pushing it and releasing every other toggle shows sync
            ' as the only active mode, and the Finally block releases it on every exit path.
            LevantarBotonesToggleDistintosDelSeleccionado(0)

            'Hay que cerrar todos los datos abiertos

            Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageSincronizacionEnAsistenteDocumento"))

            ' bContinuar chains the checks below: any check can clear it, and each later step
            ' tests it before it runs.
            bContinuar = True

            ' Only the owning user may synchronize. A non-owner gets a notice and nothing else
            ' happens apart from the Finally cleanup.
            If Not SolteVan.EvlaRex.EstadoDeUsuario.UsuarioConectadoEsPropietario Then
                Gui.Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextAvisoAutorizadosSincronizacion"))
                bContinuar = False
            End If

            ' The owner path closes every tab first, before the signature check, the sync and the
            ' version query.
            If bContinuar Then
                'Todas estas comprobaciones son antes de nada.
                CerrarTodasPestanias(True)

                ' An empty InstalacionFirma triggers the owner's certificate check. The error is
                ' shown only if a previous sync date exists, so on a first sync a failed check
                ' just stops the flow without that message.
                If EstadoDeUsuario.InstalacionFirma = "" Then
                    oAuth = New AutenticacionTorneRa()
                    bContinuar = oAuth.ComprobarFirmaColegiadoPropietario()
                    If Not bContinuar AndAlso EstadoDeUsuario.FechaUltimaSincro <> "" Then Gui.Forms.WinMsgForm.ShowError("Sen un certificado dixital válido non pode realizar unha Sincronización de datos")
                End If
                ' EnviarRecibir returns True only when a synchronizer actually ran, so the version
                ' check below is skipped after an update is found or when the sync is refused.
                If bContinuar Then bContinuar = EnviarRecibir()
                If bContinuar Then
                    ' The server is queried only after the sync, so the id reflects what the sync
                    ' could have delivered.
                    Dim iIdultimaVersionEnServidor As Integer = oExpedienteCliente.DameUltimaVersionDeTrabajoProfesional(iIdTrabajoProfesional)
                    ' Example: the client traced version 7 and the server reports 7, so the error
                    ' is shown; the server reports 8, so nothing is shown; the client passed 0, so
                    ' no comparison is made at all.
                    If Not iIdUltimaVersionTrazaEnCliente = 0 AndAlso (iIdultimaVersionEnServidor = iIdUltimaVersionTrazaEnCliente) Then
                        Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextMessageUltimaVersionTrabajoProfesionalNoDescargadaEnSincro"))
                    End If
                End If
            End If
        Catch oBEx As Generic.ServiceComponents.BusinessException
            'la capamos porque habría sido tratada en la llamada a componentes
            Throw oBEx
        Catch oLEx As Generic.Log.LogSavedException
            'la capamos porque habría sido tratada en la llamada a componentes
            Throw oLEx
        Catch ex As Exception
            ' Only exceptions other than the two typed ones reach the remote log here; the same
            ' object is then rethrown to the caller.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw ex
        Finally
            ' Runs on every exit, including the non-owner and failure paths, so the sync toggle
            ' never stays pushed.
            m_frmMeMDI.toolBarMenu.ToolbarButtons(0).ButtonPushed = False
            oExpedienteCliente = Nothing
            oAuth = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns True when a sync ran: the new synchronizer's own result, or True once the old one
    ''' finishes without throwing. It returns the default False when the user is not the owner, has
    ''' no signature installation, or a new application version is found. Menus and the recent-files
    ''' panel are disabled while it runs and restored in Finally.
    ''' </summary>
    Friend Function EnviarRecibir() As Boolean
        Dim bContinuar As Boolean
        Dim bSincroNueva As Boolean
        Dim oCacheBDCliente As SolteVan.EvlaRex.CacheBDCliente
        Dim oEnviarRecibir As EnviarRecibir
        Dim oSincroNueva As MejoraEnviarRecibir

        Dim sFicheroIntegridad As String = ""
        Dim bEsPrimeraSincro As Boolean = (EstadoDeUsuario.FechaUltimaSincro = "")
        Try

            bContinuar = True

            ' The signature installation value is required here because it is also the connection
            ' string handed to the synchronizer.
            If EstadoDeUsuario.UsuarioConectadoEsPropietario AndAlso EstadoDeUsuario.InstalacionFirma <> "" Then

                ' The warning appears before a first sync, or whenever the entity id is negative.
                ' Example: an id of -3 shows it even when a previous sync date exists.
                If (EstadoDeUsuario.IdEntidadUsuario < 0 Or EstadoDeUsuario.FechaUltimaSincro = "") And EstadoDeUsuario.UsuarioConectadoEsPropietario Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageAdvertenciaAntivirusEnSincronizacion"))
                    m_frmMeMDI.Refresh()
                End If
                m_frmMeMDI.Refresh()

                ' Database file path read from application settings under the
                ' NOMBRE_DE_CLAVE_FICHERO_MDB key; it is passed unchanged to whichever
                ' synchronizer runs.
                Dim sDDBBPath As String = ConfigurationSettings.AppSettings.Get(NOMBRE_DE_CLAVE_FICHERO_MDB)

                Try
                    ' Everything is locked during the sync except File > Exit. The recent-files
                    ' panel is disabled too, so no record can be opened mid-sync; the outer
                    ' Finally re-enables all of it.
                    HabilitarMenusYBarra(False)
                    m_frmMeMDI.MenuArchivoSalir.Enabled = True
                    m_pnlInicio.HabilitarExpedientesRecientes(False)
                    ' The progress window opens before the update check, and the outer Finally
                    ' closes it on every path.
                    Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextBuscandoActualizaciones"), True, True)
                    ' When a newer application version is detected, nothing below runs and the
                    ' function returns False.
                    If Not Util_EnviarRecibir.ComprobarNuevaVersion() Then
                        Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextComprobarConexion"), True, False)
                        m_frmMeMDI.Refresh()
                        If bContinuar Then
                            ' The same string serves as connection string and, through its hash,
                            ' as the second credential passed to Sincronizar.
                            Dim sCadenaConexion As String = EstadoDeUsuario.InstalacionFirma
                            Dim sHashCadenaConexion As String = Utilities.GeneraHash(sCadenaConexion)
                            m_frmMeMDI.Refresh()

                            ' CompruebaNuevaSincro picks the path. Here EnviarRecibir in As/New
                            ' names the synchronizer class, while assignments to EnviarRecibir set
                            ' this function's return value.
                            If Util_EnviarRecibir.CompruebaNuevaSincro() Then bSincroNueva = True
                            If bSincroNueva Then
                                'sincro Nueva
                                oSincroNueva = New MejoraEnviarRecibir
                                ' The new synchronizer's Boolean becomes the result, so a failed
                                ' new sync returns False to the caller.
                                EnviarRecibir = oSincroNueva.Sincronizar(sDDBBPath, sCadenaConexion, sHashCadenaConexion)
                            Else
                                'sincro antigua
                                oEnviarRecibir = New EnviarRecibir
                                ' The old synchronizer's return value is not used; finishing
                                ' without an exception counts as success.
                                oEnviarRecibir.Sincronizar(sDDBBPath, sCadenaConexion, sHashCadenaConexion)
                                EnviarRecibir = True
                            End If

                            ' Closes the progress window before the start panel is redrawn; the
                            ' Finally call covers the paths that never reach this line.
                            Util_EnviarRecibir.CierraInfoProgreso()
                            ' Errors while redisplaying the start panel and explorer are
                            ' swallowed, so a finished sync still returns its result.
                            Try
                                MuestraPanelInicioExploradorTrasEnviarRecibir()
                            Catch
                            End Try
                            m_frmMeMDI.Refresh()
                        Else

                        End If
                    End If
                Catch oBEx As Generic.ServiceComponents.BusinessException
                    ' The inner catches rethrow unchanged and leave the logging to the outer Try,
                    ' so each exception is logged only once.
                    Throw oBEx
                Catch oLEx As Generic.Log.LogSavedException
                    Throw oLEx
                Catch ex As Exception
                    Throw ex
                End Try
            Else
                ' Reached by non-owners and by owners without a signature installation; it shows
                ' the antivirus warning resource and returns False without syncing.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageAdvertenciaAntivirusEnSincronizacion"))
            End If
        Catch oBEx As Generic.ServiceComponents.BusinessException
            Throw oBEx
        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            ' Unexpected exceptions are logged remotely here and then rethrown to the caller.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw ex
        Finally
            oSincroNueva = Nothing
            oEnviarRecibir = Nothing
            oCacheBDCliente = Nothing
            ' Always runs, even after an update is found or an exception is thrown, leaving the UI
            ' enabled and the progress window closed.
            Util_EnviarRecibir.CierraInfoProgreso()
            m_pnlInicio.HabilitarExpedientesRecientes(True)
            HabilitarMenusYBarra(True)
        End Try
    End Function

#End Region

#Region " Alta entidades "
    ''' <summary>
    ''' Gate shared by the create menus: a sync date must exist, and the entity id must be positive,
    ''' or negative for a user who is not an architect. Example: a date with id 12 opens the form; a
    ''' date with id -5 for an architect asks to sync; id 0 or no date asks to sync.
    ''' </summary>
    Friend Sub MenuNuevoArquitecto()

        Try

            ' And does not short-circuit, so CDbl converts IdEntidadUsuario even when no sync date
            ' exists.
            If EstadoDeUsuario.FechaUltimaSincro <> "" And (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse _
                            (CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 And Not EstadoDeUsuario.UsuarioConectadoEsArquitecto)) Then

                ' The empty architect record form opens through the shared MostrarFormulario
                ' helper.
                Dim oForm180 As New FormFichaArquitecto
                MostrarFormulario(oForm180, True)
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' An unexpected error is logged, then replaced by a fresh LogSavedException that does
            ' not carry the original, so callers only ever receive the already-logged type.
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same gate as MenuNuevoArquitecto, plus a check of the type tables before the form
    ''' is built.
    ''' </summary>
    Friend Sub MenuNuevoExpediente()

        Try

            If EstadoDeUsuario.FechaUltimaSincro <> "" And (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse _
                            (CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 And Not EstadoDeUsuario.UsuarioConectadoEsArquitecto)) Then

                ' When the type-table check fails, the sub leaves before any form exists; Finally
                ' still resets the cursor.
                If Not SolteVan.EvlaRex.RegistroDocumental.Utilidades.ComprobarNuevasTablasTipos() Then Exit Sub
                ' The wait cursor is set only after the check passes, and Finally restores the
                ' default cursor on every exit.
                m_frmMeMDI.Cursor = Cursors.WaitCursor

                Dim oFormExpediente As New SolteVan.TorneRa.RegistroDocumental.FormExpediente
                MostrarFormulario(oFormExpediente, True)
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Overload for the menu: opens the person record in normal mode, not user-registration mode.
    ''' </summary>
    Friend Sub MenuNuevaPersona()
        Try
            MenuNuevaPersona(False)
        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' In registration mode the person form gets the flag, its language and its colour directly,
    ''' and is shown modally, so the call blocks until it closes. The sync gate applies in both
    ''' modes.
    ''' </summary>
    Friend Sub MenuNuevaPersona(ByVal bModoAltaUsuario As Boolean)
        Dim oForm302 As SolteVan.TorneRa.Entidades.FormFichaPersona

        Try

            If EstadoDeUsuario.FechaUltimaSincro <> "" And (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse _
            (CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 And Not EstadoDeUsuario.UsuarioConectadoEsArquitecto)) Then
                If Not bModoAltaUsuario Then
                    ' Normal mode follows the other create menus and opens through
                    ' MostrarFormulario.
                    oForm302 = New SolteVan.TorneRa.Entidades.FormFichaPersona
                    MostrarFormulario(oForm302, True)
                Else
                    oForm302 = New SolteVan.TorneRa.Entidades.FormFichaPersona(bModoAltaUsuario)
                    oForm302.ChangeLanguage(ResourcesPool.Manager)
                    oForm302.ChangeColor()
                    oForm302.ShowDialog()
                End If

            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If


        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same gate and sync prompt as the other create menus, here for organisms.
    ''' </summary>
    Friend Sub MenuNuevoOrganismo()

        Try

            If EstadoDeUsuario.FechaUltimaSincro <> "" And (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse _
            (CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 And Not EstadoDeUsuario.UsuarioConectadoEsArquitecto)) Then

                Dim oForm310 As New SolteVan.TorneRa.Entidades.FormFichaOrganismo
                MostrarFormulario(oForm310, True)
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same gate and sync prompt as the other create menus, here for banks.
    ''' </summary>
    Friend Sub MenuNuevoBanco()

        Try

            If EstadoDeUsuario.FechaUltimaSincro <> "" And (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse _
            (CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 And Not EstadoDeUsuario.UsuarioConectadoEsArquitecto)) Then

                Dim oForm320 As New SolteVan.TorneRa.Entidades.FormFichaBancos
                MostrarFormulario(oForm320, True)
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Same gate and sync prompt as the other create menus, here for professional colleges.
    ''' </summary>
    Friend Sub MenuNuevoColegio()
        Try

            If EstadoDeUsuario.FechaUltimaSincro <> "" And (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse _
            (CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 And Not EstadoDeUsuario.UsuarioConectadoEsArquitecto)) Then

                Dim oForm330 As New SolteVan.TorneRa.Entidades.FormFichaColegios
                MostrarFormulario(oForm330, True)
            Else
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub MenuNuevoRegistro()

        Try

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub
#End Region

#Region "Archivo: búsqueda"

    ''' <summary>
    ''' Each toolbar search handler sets the entity on the simple search, pushes its toggle and
    ''' releases the others, then shows the panel. Toggle indexes: 2 files, 3 documents, 4
    ''' architects, 5 commissioners, 6 other technicians; 0 is sync.
    ''' </summary>
    Friend Sub MenuArchivoBuscarArquitecto_Click()

        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Arquitectos
            m_frmMeMDI.toolBarMenu.ToolbarButtons(4).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(4)
            ' The panel is shown last, so it opens already set up for the chosen entity.
            PanelBusquedaVisible = True
        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub MenuArchivoBuscarExpediente_Click()

        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Expedientes
            m_frmMeMDI.toolBarMenu.ToolbarButtons(2).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(2)
            PanelBusquedaVisible = True
        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub MenuArchivoBuscarDocumento_Click()

        Try

            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Documentos
            m_frmMeMDI.toolBarMenu.ToolbarButtons(3).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(3)
            PanelBusquedaVisible = True

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub MenuArchivoBuscarOtrosTecnicos_Click()

        Try

            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.OtrosTecnicos
            m_frmMeMDI.toolBarMenu.ToolbarButtons(6).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(6)
            PanelBusquedaVisible = True

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub MenuArchivoBuscarEncargante_Click()

        Try

            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Encargantes
            m_frmMeMDI.toolBarMenu.ToolbarButtons(5).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(5)
            PanelBusquedaVisible = True

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The menu-only searches (people, organisms, colleges, banks, branches, registers) change the
    ''' entity and show the panel but leave the toolbar toggles as they were.
    ''' </summary>
    Friend Sub MenuArchivoBuscarPersona_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Personas
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarOrganismo_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Organismos
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarColegio_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Colegios
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarBanco_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Bancos
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarOficinaBancaria_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Oficinas
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub MenuArchivoBuscarRegistro_Click()
        Try
            m_frmMeMDI.oBusquedaSencilla.EntidadABuscar = TiposEntidadesBuscables.Registros
            PanelBusquedaVisible = True
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Informes"
    ''' <summary>
    ''' Both report entries only show the under-construction resource message.
    ''' </summary>
    Friend Sub MenuInformesMisInformes_Click()

        Try
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEnConstruccion"))
        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub MenuInformesSolicitar_Click()

        Try
            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextEnConstruccion"))
        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' The password-protection form is given its language and the shared style, shown modally, then
    ''' disposed.
    ''' </summary>
    Friend Sub MenuAdministracionProteccionContrasena_Click()

        Try
            Dim oForm011 As New SolteVan.TorneRa.Seguridad.FormProteccionContrasena

            oForm011.ChangeLanguage(ResourcesPool.Manager)
            oForm011.ApplyStyle(SolteVan.EvlaRex.Constantes.oEstilo)
            oForm011.ShowDialog()
            ' Dispose is reached only if ShowDialog returns normally; an exception goes straight
            ' to the catches.
            oForm011.Dispose()

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    Friend Sub MenuEditorRTFVisor_Click()

        Try
            ' The RTF viewer opens through MostrarFormulario like the record forms.
            Dim oFormRTFVisor As New FormRtfViewer
            MostrarFormulario(oFormRTFVisor, True)

        Catch oLEx As Generic.Log.LogSavedException
            Throw oLEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' The HTML editor opens the same way; its catches use the imported short names but behave like
    ''' the others.
    ''' </summary>
    Friend Sub MenuEditorHTMLEditor_Click()
        Try
            Dim f As EvlaRex.FormEditorHTML = New EvlaRex.FormEditorHTML

            MostrarFormulario(f, True)
        Catch objError As LogSavedException
            Throw objError
        Catch objException As Exception
            LogClient.SaveErrorInRemoteLogFile(objException)
            Throw New LogSavedException
        End Try
    End Sub

End Class
