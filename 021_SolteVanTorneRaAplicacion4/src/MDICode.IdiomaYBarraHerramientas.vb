' Runs the main MDI window (m_frmMeMDI) for localisation, the toolbar, online help and the
' hardware token. SetResourceKeys assigns resource keys to menus, labels and buttons.
' ChangeLanguage later pushes a new ResourcesPool into the form's controls, menus and tab pages,
' and writes the remaining labels directly. IniciaBarraDeHerramientas builds the toolbar. The
' token routines check the certificate issuer and expiry, and when the token is removed they reset
' the shared state in EstadoDeUsuario and EstadoDeToken. Most methods log an unexpected exception
' remotely and throw a bare LogSavedException, while an incoming LogSavedException is rethrown
' unchanged, so callers can tell a logged error from a new one.
Imports Gui.Forms
Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.Forms.Avisos
Imports SolteVan.TorneRa.Seguridad
Imports SolteVan.EvlaRex
Imports Generic
Imports Generic.Resources
Imports SolteVan.TorneRa.Forms
Imports Generic.Log
Imports Generic.Log.Client
Imports Syncfusion.Grid.Win


Partial Public Class MDICode

    'Ayuda online
    Friend Sub MenuAyudaOnline_Click()
        ' Opens whatever location is configured under KEY_URL_AYUDA_ON_LINE through
        ' IOUtils.StartFile. Every Catch here is empty, so a missing setting or a failed start
        ' never reaches the caller and is not logged.
        Try
            Dim sDirectorio As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_URL_AYUDA_ON_LINE)
            Dim sEjecutable As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_EXE_AYUDA_ON_LINE)
            Try
                ' The inner Try wraps only the start call, so a failure launching the help is
                ' dropped before the outer handlers see it.
                Generic.ServiceComponents.IOUtils.StartFile(sDirectorio)
            Catch ex As Exception
            End Try
        Catch exReport As LogSavedException
        Catch ex As Exception
        End Try
    End Sub

    'Comprueba si se esta ejecutando el manual de AyudaOnline
    Private Function AyudaOnlineRunning() As Boolean
        ' Compares running process names with the configured KEY_PROCESO_AYUDA_ON_LINE value.
        ' Process.GetProcessesByName matches names without the ".exe" extension, so the setting
        ' must be stored that way.
        Try
            Dim strProcessName As String = System.Configuration.ConfigurationSettings.AppSettings.Get(KEY_PROCESO_AYUDA_ON_LINE)
            ' Any non-empty result counts as running; one matching process or several both return
            ' True.
            If System.Diagnostics.Process.GetProcessesByName(strProcessName).Length > 0 Then
                System.Diagnostics.Process.GetProcessesByName("")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Exit Function without assigning a value returns the Boolean default, False. A
            ' failure reading the setting or enumerating processes therefore reads as "help not
            ' running".
            Exit Function
        End Try
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Se ha realizado un cambio de idioma.
    ''' </summary>
    ''' <param name="oMultiLanguage">Idioma por el que seguir la ejecución.</param>
    ''' -----------------------------------------------------------------------------
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As ResourcesPool)
        ' The client DB cache is emptied before any text is refreshed. The AutenticacionTorneRa
        ' instance is created up front because the control loop below uses it to check the token
        ' label.
        Try
            'Ha cambiado el idioma.
            CacheBDCliente.LimpiarCache()
            Dim autent As New AutenticacionTorneRa

            ' Layout stays suspended while captions and control texts change, and resumes with
            ' ResumeLayout(True) once the menus are done, so the window is laid out once instead
            ' of once per control.
            m_frmMeMDI.SuspendLayout()

            ' The caption is only re-read when a key exists (SetResourceKeys sets
            ' "TextCaptionMDITorneRa"). A Nothing key leaves the current caption unchanged.
            If Not m_frmMeMDI.ResourceKeyForText Is Nothing Then
                m_frmMeMDI.Text = ResourcesPool.GetString(m_frmMeMDI.ResourceKeyForText)
            End If

            ' Only the form's direct Controls collection is walked here; this loop does not visit
            ' controls nested inside containers.
            For Each oControl As Control In m_frmMeMDI.Controls
                ' AndAlso evaluates left to right, so CompruebaIdentidadToken(0) runs only for the
                ' token status label, and only while a token is marked as inserted. When all three
                ' conditions hold, the label keeps its current text. In every other case the label
                ' goes through the normal translation branch.
                If oControl.Name = CONST_LABEL_ESTADO_TOKEN AndAlso EstadoDeUsuario.TokenIntroducido AndAlso autent.CompruebaIdentidadToken(0) Then
                    'Control que está en la otra aplicación que se usa como token.
                    'Los datos de estado de token válidos son almacenados en la aplicación del gestor.
                    'el idioma debe cargarse desde esa aplicación para que esté disponible para el resto de aplicaciones: alerta y cola de trabajos
                    'ahora el estado del token también se recupera a partir de la información de estado del usuario y la aplicación común.
                Else
                    ' WinForm instances are excluded even when they implement IMultiLanguage.
                    ' Forms hosted in tabs are handled in the tab block further down.
                    If TypeOf oControl Is IMultiLanguage AndAlso Not (TypeOf oControl Is WinForm) Then
                        DirectCast(oControl, IMultiLanguage).ChangeLanguage(oMultiLanguage)
                    Else

                    End If
                End If
            Next

            'Arreglo de la traducción de los Menús

            If TypeOf m_frmMeMDI.Menu Is WinMainMenu Then
                ' In WinForms, Menu and ContextMenu are components rather than controls, so the
                ' Controls loop above never reaches them and they are translated here explicitly.
                DirectCast(m_frmMeMDI.Menu, WinMainMenu).ChangeLanguage(oMultiLanguage)
            End If
            If TypeOf m_frmMeMDI.ContextMenu Is WinContextMenu Then
                DirectCast(m_frmMeMDI.ContextMenu, WinContextMenu).ChangeLanguage(oMultiLanguage)
            End If

            m_frmMeMDI.ResumeLayout(True)

            ' Cambiamos los textos de los tabpages
            If Me.m_frmMeMDI.tabctlpestanias.TabPages.Count > 0 Then
                ' Only the selected tab's form gets a full ChangeLanguage. DirectCast requires the
                ' selected tab to be a WinTabPage; anything else throws InvalidCastException,
                ' which the outer handler logs and turns into LogSavedException.
                DirectCast(m_frmMeMDI.tabctlpestanias.SelectedTab, WinTabPage).FormToShow.ChangeLanguage(oMultiLanguage)
                Dim i As Integer
                For i = 0 To m_frmMeMDI.tabctlpestanias.TabPages.Count - 1
                    ' The other tabs only refresh their title, and only when their form implements
                    ' ISolapa. For example, with three tabs and SelectedIndex 1, tabs 0 and 2 are
                    ' visited and tab 1 is skipped.
                    If i <> m_frmMeMDI.tabctlpestanias.SelectedIndex Then
                        Dim oFormToSelect As Gui.Forms.WinForm
                        oFormToSelect = DirectCast(m_frmMeMDI.tabctlpestanias.TabPages(i), WinTabPage).FormToShow
                        'Comprobamos si el formulario a reabrir tiene que tener un titulo mas del estándar debido al caso de TorneRa que lo puede tener (tortafen en edición etc) 
                        If TypeOf oFormToSelect Is ISolapa Then
                            DirectCast(oFormToSelect, ISolapa).ActualizarTituloSolapa()

                        End If
                    End If

                Next
            End If

            ' The user label is built from the localised "textusuario" string, a literal ": ", and
            ' EstadoDeUsuario.UsuarioConectado.
            m_frmMeMDI.labelUsuario.Text = ResourcesPool.GetString("textusuario") & ": " & EstadoDeUsuario.UsuarioConectado

            ' Refrescamos los Expedientes Recientes
            If m_bLoad Then
                ' The recent-files panel is only enabled and reloaded once m_bLoad is True; before
                ' that, a language change leaves the panel alone.
                m_pnlInicio.HabilitarExpedientesRecientes(True)
                m_pnlInicio.RecargarExpedientesRecientes(True)
            End If

            ' Refrescamos el estado del token
            m_frmMeMDI.WinLabelBarra.Text = "|"
            ' Both separator labels get a literal pipe written directly, not text resolved from
            ' their resource keys.
            m_frmMeMDI.WinLabelBarra2.Text = "|"
            'Metemos aqui una solucion total a la falla que perdia el nombre del idioma de la esquina inferior drch
            If Generic.Resources.ResourcesPool.ActualLanguage = LanguagesClass.Languages.Spanish Then
                m_frmMeMDI.WinLinkLabelIdioma.Text = "Castellano"
            ElseIf Generic.Resources.ResourcesPool.ActualLanguage = LanguagesClass.Languages.Galician Then
                m_frmMeMDI.WinLinkLabelIdioma.Text = "Galego"
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Anything unexpected is logged once here. The caller then receives only a
            ' LogSavedException, without the original exception.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Establece las claves de recursos para el formulario.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub SetResourceKeys()
        ' This method only stores keys and resolves no text. The strings appear when
        ' ChangeLanguage, or the controls' own language handling, reads the keys.
        m_frmMeMDI.ResourceKeyForText = "TextCaptionMDITorneRa"

        'Menus
        m_frmMeMDI.MenuArchivo.ResourceKeyForText = "TextMenuArchivo"

        m_frmMeMDI.MenuEnviarRecibir.ResourceKeyForText = "TextEnviarRecibir"
        m_frmMeMDI.MenuImportarExpediente.ResourceKeyForText = "TextImportarExpediente"

        m_frmMeMDI.MenuArchivoNuevo.ResourceKeyForText = "TextNuevo"
        ' The "Nuevo" and "Buscar" submenus reuse the same entity keys ("TextArquitecto",
        ' "TextExpediente", and so on), so renaming one resource changes both menus.
        m_frmMeMDI.MenuArchivoNuevoArquitecto.ResourceKeyForText = "TextArquitecto"
        m_frmMeMDI.MenuArchivoNuevoExpediente.ResourceKeyForText = "TextExpediente"
        m_frmMeMDI.MenuArchivoNuevoPersona.ResourceKeyForText = "TextPersona"
        m_frmMeMDI.MenuArchivoNuevoOrganismo.ResourceKeyForText = "TextOrganismo"
        m_frmMeMDI.MenuArchivoNuevoColegio.ResourceKeyForText = "TextColegio"
        m_frmMeMDI.MenuArchivoNuevoBanco.ResourceKeyForText = "TextBanco"
        m_frmMeMDI.MenuArchivoNuevoRegistro.ResourceKeyForText = "TextRegistro"

        m_frmMeMDI.MenuWebTORTAFEN.ResourceKeyForText = "TextWebTORTAFEN"

        m_frmMeMDI.MenuArchivoBuscar.ResourceKeyForText = "TextBuscar"
        m_frmMeMDI.MenuArchivoBuscarArquitecto.ResourceKeyForText = "TextArquitecto"
        ' This is the only search entry given an image key in this method.
        m_frmMeMDI.MenuArchivoBuscarArquitecto.ResourceKeyForImage = "imgPequeArquitecto"
        m_frmMeMDI.MenuArchivoBuscarExpediente.ResourceKeyForText = "TextExpediente"
        m_frmMeMDI.MenuArchivoBuscarDocumento.ResourceKeyForText = "TextDocumento"
        m_frmMeMDI.MenuArchivoBuscarPersona.ResourceKeyForText = "TextPersona"
        m_frmMeMDI.MenuArchivoBuscarOrganismo.ResourceKeyForText = "TextOrganismo"
        m_frmMeMDI.MenuArchivoBuscarEncargante.ResourceKeyForText = "TextEncargante"
        m_frmMeMDI.MenuArchivoBuscarColegio.ResourceKeyForText = "TextColegio"
        m_frmMeMDI.MenuArchivoBuscarBanco.ResourceKeyForText = "TextBanco"
        m_frmMeMDI.MenuArchivoBuscarOficinaBancaria.ResourceKeyForText = "TextOficinaBancaria"
        m_frmMeMDI.MenuArchivoBuscarRegistro.ResourceKeyForText = "TextRegistro"
        m_frmMeMDI.MenuArchivoColaVisado.ResourceKeyForText = "TextUltimosDocumentos"
        m_frmMeMDI.MenuArchivoSalir.ResourceKeyForText = "TextMenuArchivoSalir"

        m_frmMeMDI.MenuInformes.ResourceKeyForText = "TextMenuInformes"
        m_frmMeMDI.MenuInformesSolicitar.ResourceKeyForText = "TextMenuInformesSolicitar"
        m_frmMeMDI.MenuInformesMisInformes.ResourceKeyForText = "TextMenuInformesMisInformes"

        m_frmMeMDI.MenuHerramientas.ResourceKeyForText = "TextMenuHerramientas"
        m_frmMeMDI.MenuHerramientasEditorHTML.ResourceKeyForText = "TextHtmlEditor"
        m_frmMeMDI.MenuHerramientasRTFVisor.ResourceKeyForText = "TextMenuRTFVisor"
        m_frmMeMDI.MenuHerramientasLogin.ResourceKeyForText = "TextCambiarLogin"
        m_frmMeMDI.MenuHerramientasCompruebaNuevaVersion.ResourceKeyForText = "TextCompruebaNuevaVersion"
        m_frmMeMDI.MenuHerramientasAltaAutorizado.ResourceKeyForText = "TextAltaAutorizado"
        m_frmMeMDI.MenuHerramientasSincronizaTablaCertificados.ResourceKeyForText = "TextSincronizaTablaCertificados"
        m_frmMeMDI.MenuHerramientasCambiarIdioma.ResourceKeyForText = "TextMenuHerramientasCambiarIdioma"
        m_frmMeMDI.MenuHerramientasBackup.ResourceKeyForText = "TextMenuHerramientasBackup"
        m_frmMeMDI.MenuHerramientasRestore.ResourceKeyForText = "TextMenuHerramientasRestore"
        m_frmMeMDI.MenuHerramientasValoresUsuario.ResourceKeyForText = "TextValoresTrabajoUsuario"
        m_frmMeMDI.MenuHerramientasRenuevaCertificado.ResourceKeyForText = "TextRenovarCertificado"
        m_frmMeMDI.MenuHerramientasRegistrarCapicom.ResourceKeyForText = "TextRegistrarCapicom"
        m_frmMeMDI.MenuHerramientasRotarPdfs.ResourceKeyForText = "TextHerramientasRotarPdfs"
        m_frmMeMDI.MenuHerramientasFirmarPdf.ResourceKeyForText = "TextHerramientasFirmarPdf"
        m_frmMeMDI.MenuHerramientasVerCertificados.ResourceKeyForText = "TextVerCertificadosVigentes"

        m_frmMeMDI.MenuAdministracion.ResourceKeyForText = "TextMenuAdministracion"
        m_frmMeMDI.MenuAdministracionPermisos.ResourceKeyForText = "TextPermisos"
        m_frmMeMDI.MenuAdministracionProteccionContrasena.ResourceKeyForText = "TextMenuHerramientasProteccionContrasena"
        m_frmMeMDI.MenuAdministracionAutenticacion.ResourceKeyForText = "TextUsuarios"
        ' "TextGestionAutorizados" is also assigned to MenuHerramientasGestionAutorizados below,
        ' so both items always show the same text.
        m_frmMeMDI.MenuAdministracionArqAutorizados.ResourceKeyForText = "TextGestionAutorizados"
        m_frmMeMDI.MenuAdministracionCertificados.ResourceKeyForText = "TextCertificados"
        m_frmMeMDI.MenuAdministracionComprobarActualizacionesVersion.ResourceKeyForText = "TextMenuComprobarActualizaciones"
        m_frmMeMDI.MenuAdministracionObtenerUltimosArchivosVersion.ResourceKeyForText = "TextMenuObtenerUltimosArchivosVersion"
        m_frmMeMDI.MenuVentana.ResourceKeyForText = "TextVentana"

        m_frmMeMDI.MenuAyuda.ResourceKeyForText = "TextAyuda"
        m_frmMeMDI.MenuAyudaFAQ.ResourceKeyForText = "TextFAQ"
        m_frmMeMDI.MenuAyudaContenidos.ResourceKeyForText = "TextContenidos"
        m_frmMeMDI.MenuAyudaOnline.ResourceKeyForText = "TextAyudaOnline"
        m_frmMeMDI.MenuAyudaAcercaDe.ResourceKeyForText = "TextAcercaDeTorneRa"

        m_frmMeMDI.MenuHerramientasGestionAutorizados.ResourceKeyForText = "TextGestionAutorizados"
        m_frmMeMDI.MenuActualizaciones.ResourceKeyForText = "TextActualizaciones"

        m_frmMeMDI.buttonCerrarTodo.ResourceKeyForImage = "ImageCloseAllTabs"
        m_frmMeMDI.buttonCerrarTodo.ResourceKeyForImageDown = "ImageCloseAllTabsDown"
        m_frmMeMDI.buttonCerrarTodo.ResourceKeyForImageOver = "ImageCloseAllTabsOver"
        ' The token picture and the status labels start on placeholder keys. ChangeLanguage later
        ' overwrites labelUsuario directly.
        m_frmMeMDI.pictureToken.ResourceKeyForImage = "imgIconoVacio"
        m_frmMeMDI.labelUsuario.ResourceKeyForText = "TextVacio"
        m_frmMeMDI.labelEstadoToken.ResourceKeyForText = "TextVacio"

        m_frmMeMDI.MenuVerExplorardorExpedientes.ResourceKeyForText = "TextVerExploradorExpedientes"

        m_frmMeMDI.MenuVacio.ResourceKeyForText = "TextVacio"

        m_frmMeMDI.MenuHerramientasColoresUsuario.ResourceKeyForText = "TextColoresTrabajoUsuario"

        m_frmMeMDI.WinLinkLabelAyudaEnLinea.ResourceKeyForText = "TextAyudaOnline"
        m_frmMeMDI.WinLinkLabelWeb.ResourceKeyForText = "TextWebTortafen"
        ' The language link and both bar labels get placeholder keys because ChangeLanguage writes
        ' their text directly.
        m_frmMeMDI.WinLinkLabelIdioma.ResourceKeyForText = "TextVacio"
        m_frmMeMDI.WinLabelBarra.ResourceKeyForText = "TextVacio"
        m_frmMeMDI.WinLabelBarra2.ResourceKeyForText = "TextVacio"

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Inicializa la barra de herramientas con sus botones correspondientes.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Sub IniciaBarraDeHerramientas()
        ' The order of Add calls fixes each button's position and index in ToolbarButtons: sync at
        ' 0, separator at 1, and the five search toggles at 2 to 6. Widths add up to 80 + 8 + 5 ×
        ' 48 = 328.
        Dim iAnchoIcono As Integer = 48
        Try
            With m_frmMeMDI
                Dim woBoton As WinToolbarButton

                woBoton = New WinToolbarButton
                woBoton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
                woBoton.ResourceKeyForImage = "imgSincro"
                woBoton.ResourceKeyForImageOver = "imgSincroOver"
                ' The pressed image reuses the normal "imgSincro" image, so only hover changes
                ' this button's look.
                woBoton.ResourceKeyForImageDown = "imgSincro"
                woBoton.Height = 34
                woBoton.Width = 80
                .toolBarMenu.ToolbarButtons.Add(woBoton)
                ' The tooltip gets a resource key rather than literal text, so it follows the
                ' current language.
                .WinToolTip1.AddControl(woBoton, "TextEnviarRecibir")


                woBoton = New WinToolbarButton
                ' The separator has no images and no tooltip; it is only a gap of 8 pixels.
                woBoton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator
                woBoton.Height = 32
                woBoton.Width = 8
                .toolBarMenu.ToolbarButtons.Add(woBoton)

                woBoton = New WinToolbarButton
                woBoton.ResourceKeyForImage = "botonBusquedaExpediente"
                woBoton.ResourceKeyForImageDown = "botonBusquedaExpedienteDown"
                woBoton.ResourceKeyForImageOver = "botonBusquedaExpedienteOver"
                woBoton.Height = 32
                ' All five search buttons share iAnchoIcono, so changing that one value resizes
                ' all of them.
                woBoton.Width = iAnchoIcono
                woBoton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
                .toolBarMenu.ToolbarButtons.Add(woBoton)
                .WinToolTip1.AddControl(woBoton, "TextBusquedaExp")

                woBoton = New WinToolbarButton
                woBoton.ResourceKeyForImage = "botonBusquedaDocumento"
                woBoton.ResourceKeyForImageDown = "botonBusquedaDocumentoDown"
                woBoton.ResourceKeyForImageOver = "botonBusquedaDocumentoOver"
                woBoton.Height = 32
                woBoton.Width = iAnchoIcono
                woBoton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
                .toolBarMenu.ToolbarButtons.Add(woBoton)
                .WinToolTip1.AddControl(woBoton, "TextBusquedaDoc")

                woBoton = New WinToolbarButton
                woBoton.ResourceKeyForImage = "botonBusquedaArquitecto"
                woBoton.ResourceKeyForImageDown = "botonBusquedaArquitectoDown"
                woBoton.ResourceKeyForImageOver = "botonBusquedaArquitectoOver"
                woBoton.Height = 32
                woBoton.Width = iAnchoIcono
                woBoton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
                .toolBarMenu.ToolbarButtons.Add(woBoton)
                .WinToolTip1.AddControl(woBoton, "TextBusquedaArq")

                woBoton = New WinToolbarButton
                woBoton.ResourceKeyForImage = "botonBusquedaEncargante"
                woBoton.ResourceKeyForImageDown = "botonBusquedaEncarganteDown"
                woBoton.ResourceKeyForImageOver = "botonBusquedaEncarganteOver"
                woBoton.Height = 32
                woBoton.Width = iAnchoIcono
                woBoton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
                .toolBarMenu.ToolbarButtons.Add(woBoton)
                .WinToolTip1.AddControl(woBoton, "TextBusquedaEncargantes")

                woBoton = New WinToolbarButton
                woBoton.ResourceKeyForImage = "botonBusquedaPersona"
                woBoton.ResourceKeyForImageDown = "botonBusquedaPersonaDown"
                woBoton.ResourceKeyForImageOver = "botonBusquedaPersonaOver"
                woBoton.Height = 32
                woBoton.Width = iAnchoIcono
                woBoton.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.ToggleButton
                .toolBarMenu.ToolbarButtons.Add(woBoton)
                .WinToolTip1.AddControl(woBoton, "TextBusquedaOtrosTecnicos")
            End With
        Catch exReport As LogSavedException
            ' Same convention as ChangeLanguage: an already-logged error passes through, and
            ' anything else is logged and replaced.
            Throw exReport
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     test.
    ''' </summary>
    ''' <remarks>
    '''     return true si el token actual es de TORTAFEN
    ''' </remarks>
    ''' -----------------------------------------------------------------------------

    Private Function bEsTokenTortafen() As Boolean

        ' The function name doubles as the return variable and starts as False. Certificate
        ' issuers at token slots 0, 1 and 2 are checked in turn, and checking stops at the first
        ' one containing "GALICIA-CA".
        Try
            Dim oGestorSeguridad As Generic.Security.Authentication
            Dim sCertificado As String
            Try
                oGestorSeguridad = New Generic.Security.Authentication
                ' A failure reading slot 0 jumps to the outer Catch, which logs it and returns
                ' False without trying slots 1 and 2.
                sCertificado = oGestorSeguridad.GetTokenCertificateIssuerCA(0)

                ' The test is a case-sensitive substring search anywhere in the issuer string. An
                ' empty issuer is rejected before IndexOf runs.
                If sCertificado <> "" AndAlso sCertificado.IndexOf("GALICIA-CA") <> -1 Then
                    bEsTokenTortafen = True
                End If

                If Not bEsTokenTortafen Then
                    Try
                        ' Errors reading slots 1 and 2 are swallowed without logging, so a missing
                        ' second or third certificate just leaves the result False.
                        sCertificado = oGestorSeguridad.GetTokenCertificateIssuerCA(1)

                        If sCertificado <> "" AndAlso sCertificado.IndexOf("GALICIA-CA") <> -1 Then
                            bEsTokenTortafen = True
                        End If
                    Catch ex As Exception

                    End Try
                End If
                If Not bEsTokenTortafen Then
                    Try
                        sCertificado = oGestorSeguridad.GetTokenCertificateIssuerCA(2)

                        If sCertificado <> "" AndAlso sCertificado.IndexOf("GALICIA-CA") <> -1 Then
                            bEsTokenTortafen = True
                        End If
                    Catch ex As Exception

                    End Try
                End If

            Catch ex As Exception
                LogClient.SaveErrorInRemoteLogFile(ex)
            End Try

        Finally

        End Try

    End Function
    Private Sub ComprobarVigenciaCertificadoToken()
        Dim oCAF As SolteVan.EvlaRex.Seguridad.FormAutenticacion
        Try

            ' The expiry check runs only when all four conditions hold: the user is an architect,
            ' the token is inserted, the token's entity id equals the user's, and the token
            ' certificate is recognised as TORTAFEN. Otherwise the method does nothing.
            If EstadoDeUsuario.UsuarioConectadoEsArquitecto Then
                If m_oControladorToken.EstadoDelToken = GestorToken.EstadoToken.Introducido Then
                    Dim oCA As New AutenticacionTorneRa
                    ' The AutenticacionTorneRa instance is cast to
                    ' SolteVan.EvlaRex.Seguridad.Autenticacion to call DameIdEntidadDeToken, which
                    ' is then compared with EstadoDeUsuario.IdEntidadUsuario.
                    If EstadoDeUsuario.IdEntidadUsuario = DirectCast(oCA, SolteVan.EvlaRex.Seguridad.Autenticacion). _
                    DameIdEntidadDeToken() Then
                        Dim oCerC As New SolteVan.EvlaRex.Seguridad.CertificadoTORTAFEN
                        If oCerC.CertificadoTokenEsTortafen() Then
                            oCAF = New SolteVan.EvlaRex.Seguridad.FormAutenticacion
                            ' The expiry check is delegated to a fresh FormAutenticacion. Any
                            ' exception it throws follows the usual log-and-replace handling
                            ' below.
                            oCAF.CompruebaCaducidadCertificado()
                        End If
                    End If
                End If
            End If
        Catch exReport As LogSavedException
            Throw exReport
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oCAF = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Raised by m_oControladorToken when the token is removed. Every token field in the shared
    ''' EstadoDeUsuario and EstadoDeToken goes back to its empty value, so code reading them
    ''' afterwards sees no token.
    ''' </summary>
    Private Sub m_oControladorToken_TokenExtraido() Handles m_oControladorToken.TokenExtraido

        Try

            EstadoDeUsuario.TokenIntroducido = False
            EstadoDeUsuario.TokenNif = ""
            EstadoDeUsuario.TokenCaducado = 0
            EstadoDeUsuario.TokenIdEntidad = 0
            EstadoDeUsuario.TokenPropietarioIntroducido = False
            EstadoDeUsuario.TokenValidado = False
            ' This cached-PIN entity id is reset to -1, while the other token counters and ids
            ' above are reset to 0.
            EstadoDeToken.IdEntidadCertificadoTokenPinCacheado = -1
            EstadoDeToken.CertificadoRegistradoEnWindows = 0
            ' Clearing the stored Pass means a later token does not inherit the value held for the
            ' removed one.
            EstadoDeToken.Pass = ""
            EstadoDeUsuario.TokenCertificadoPropiedadesLeidas = False

            ' The image refresh runs last, after all fields are cleared.
            ActualizarImagenToken()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unlike the other handlers, the log entry also records the current language name. The
            ' new LogSavedException carries the original message and keeps it as its
            ' InnerException.
            Dim astrArgs(0) As String
            astrArgs(0) = ResourcesPool.ActualLanguage.ToString
            LogClient.SaveErrorInRemoteLogFile(ex, astrArgs)

            Throw New LogSavedException(ex.Message, ex)
        End Try

    End Sub

End Class
