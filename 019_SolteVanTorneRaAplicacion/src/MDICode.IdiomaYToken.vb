' Handles the main window's interface language and the display of the security token state.
' ChangeLanguage clears the client database cache and retranslates the form, its menus and its
' tabs from the resource keys that SetResourceKeys stores, so the keys must be set before a
' translation pass can use them. The token events from m_oControladorToken update the flags in
' EstadoDeUsuario and then call ActualizarImagenToken, which reads those flags to pick the token
' image and label. IniciaBarraDeHerramientas builds the toolbar buttons, and CargarIdioma loads a
' language's resources. Most methods pass a LogSavedException through unchanged and turn any other
' exception into a LogSavedException after logging it remotely, so each error is logged only once;
' CargarIdioma instead shows the error to the user.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad

Imports Generic.Resources.LanguagesClass
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Log
Imports Generic.log.client

Partial Public Class MDICode


#Region " Members "




#End Region


#Region " Properties "

#End Region

#Region " Multilenguaje "

    '''-----------------------------------------------------------------------------
    ''' Procedure:	ChangeLangugage
    ''' Description:	Change the language of the interface
    ''' Arguemnts:  oMultiLanguage -> Resources Pool with the new language
    '''-----------------------------------------------------------------------------
    Friend Sub ChangeLanguage(ByVal oMultiLanguage As Generic.Resources.ResourcesPool)

        Try
            'Antes de cargar las traducciones, habrá que limpiar la cache
            SolteVan.EvlaRex.CacheBDCliente.LimpiarCache()
            ' This instance is used only to recheck the token's identity when deciding whether to
            ' skip the token status label below.
            Dim AuthC As New AutenticacionTorneRa()
            ' Layout is suspended while many texts change, so the form does not lay itself out
            ' again for each control; ResumeLayout(True) further down runs one layout pass with
            ' all the changes.
            ctype(m_frmMeMDI, System.Windows.Forms.Control).SuspendLayout()
            'Set the text of the form.
            If Not m_frmMeMDI.ResourceKeyForText Is Nothing Then _
                m_frmMeMDI.Text = ResourcesPool.GetString(m_frmMeMDI.ResourceKeyForText)

            'Set the translation of all controls that support IMultiLanguage interface
            Dim oControl As Control
            ' Only the direct children of the form are enumerated here.
            For Each oControl In ctype(m_frmMeMDI, Control).Controls
                ' When a token is in and its identity checks out, the token status label is
                ' skipped, so its resource key "TextVacio" does not replace the user name it
                ' shows.
                If oControl.Name = CONST_LABEL_ESTADO_TOKEN AndAlso EstadoDeUsuario.TokenIntroducido Then
                    If AuthC.CompruebaIdentidadToken(0) Then
                        Continue For
                    End If
                End If
                ' Child controls that are WinForm instances are left out of this pass; the forms
                ' shown in tab pages are handled further down.
                If TypeOf oControl Is IMultiLanguage AndAlso Not TypeOf oControl Is WinForm Then
                    CType(oControl, IMultiLanguage).ChangeLanguage(oMultiLanguage)
                Else
                End If
            Next

            'Set the translation of the Menu
            ' Error que salta => intento de pasar un WinContextMenu por un WinMainMenu !!
            If TypeOf ctype(m_frmMeMDI, Form).Menu Is WinMainMenu Then _
                CType(ctype(m_frmMeMDI, Form).Menu, WinMainMenu).ChangeLanguage(oMultiLanguage)

            'Set the translation of the context menu
            If TypeOf ctype(m_frmMeMDI, Control).ContextMenu Is WinContextMenu Then _
                CType(ctype(m_frmMeMDI, Control).ContextMenu, WinContextMenu).ChangeLanguage(oMultiLanguage)

            ' From here on the texts are set directly or belong to tab forms, so the layout of the
            ' main form can be resumed.
            ctype(m_frmMeMDI, System.Windows.Forms.Control).ResumeLayout(True)

            'Set the translation of all the tabpages
            Dim oForm As WinForm
            ' Without this guard, SelectedTab would be Nothing when there are no tabs, and the
            ' cast and FormToShow access would fail.
            If m_frmMeMDI.tabctlpestanias.TabPages.Count > 0 Then
                ' Only the form in the selected tab is fully retranslated; the other tabs only
                ' refresh their titles. For example, with three tabs and index 1 selected, the
                ' form at 1 is translated and the forms at 0 and 2 just call
                ' ActualizarTituloSolapa if they implement ISolapa.
                CType(m_frmMeMDI.tabctlpestanias.SelectedTab, WinTabPage).FormToShow.ChangeLanguage(oMultiLanguage)
                Dim i As Integer
                For i = 0 To m_frmMeMDI.tabctlpestanias.TabPages.Count - 1
                    If i <> m_frmMeMDI.tabctlpestanias.SelectedIndex Then
                        oForm = CType(m_frmMeMDI.tabctlpestanias.TabPages.Item(i), WinTabPage).FormToShow
                        If TypeOf oForm Is EvlaRex.ISolapa Then CType(oForm, EvlaRex.ISolapa).ActualizarTituloSolapa()
                    End If
                Next
            End If

            ' With a token in, the status label shows the connected user's name instead of
            ' translated text, whichever way the loop above handled it.
            If EstadoDeUsuario.TokenIntroducido Then
                m_frmMeMDI.labelEstadoToken.Text = EstadoDeUsuario.UsuarioConectado
            End If

            ' The recent-files panel is enabled and reloaded only when m_bLoad is set.
            If m_bLoad Then
                m_pnlInicio.HabilitarExpedientesRecientes(True)
                m_pnlInicio.RecargarExpedientesRecientes(True)
            End If

            ' The separators and the language link have the resource key "TextVacio", so their
            ' texts are set by hand after the translation pass. The language name is written in
            ' that language; for any language other than Spanish or Galego, the link keeps
            ' whatever the translation pass gave it.
            m_frmMeMDI.WinLabelBarra.Text = "|"
            m_frmMeMDI.WinLabelBarra2.Text = "|"
            If ResourcesPool.ActualLanguage = Languages.Spanish Then
                m_frmMeMDI.WinLinkLabelIdioma.Text = "Castellano"
            Else
                If ResourcesPool.ActualLanguage = Languages.Galego Then
                    m_frmMeMDI.WinLinkLabelIdioma.Text = "Galego"
                End If
            End If

        Catch oLogEx As Generic.Log.LogSavedException
            ' Already logged, so it is rethrown as it is and not logged a second time.
            Throw oLogEx
        Catch oEx As Exception
            ' Any other exception is logged remotely and then replaced by a LogSavedException with
            ' no message and no inner exception.
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try

    End Sub


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Establece las claves de recursos multiidioma utilizadas en el formulario
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub SetResourceKeys()
        'Set the title of the form
        m_frmMeMDI.ResourceKeyForText = "TextCaptionMDITorneRa"

        'Set the Archivo menu labels 
        m_frmMeMDI.MenuArchivo.ResourceKeyForText = "TextMenuArchivo"
        ' These lines only store resource keys and change no visible text; the texts appear when
        ' ChangeLanguage or a control's own ChangeLanguage resolves the keys. Several items share
        ' a key, such as "TextArquitecto" for both the Nuevo and Buscar submenus.
        m_frmMeMDI.MenuEnviarRecibir.ResourceKeyForText = "TextEnviarRecibir"
        m_frmMeMDI.MenuImportarExpediente.ResourceKeyForText = "TextImportarExpediente"
        m_frmMeMDI.MenuArchivoNuevo.ResourceKeyForText = "TextNuevo"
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
        ' This is the only menu item here that also gets an image key.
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


        'Set the Menú Informes labels
        m_frmMeMDI.MenuInformes.ResourceKeyForText = "TextMenuInformes"
        ' The Informes submenu items use keys named after the menu path, as the top-level menus
        ' do.
        m_frmMeMDI.MenuInformesSolicitar.ResourceKeyForText = "TextMenuInformesSolicitar"
        m_frmMeMDI.MenuInformesMisInformes.ResourceKeyForText = "TextMenuInformesMisInformes"

        'Set the Herramientas menu labels 
        m_frmMeMDI.MenuHerramientas.ResourceKeyForText = "TextMenuHerramientas"
        ' Each Herramientas item gets its own key; the key strings do not always follow the
        ' property names, so keep the strings as they are when renaming items.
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

        'Set the Administracion menu labels
        m_frmMeMDI.MenuAdministracion.ResourceKeyForText = "TextMenuAdministracion"
        ' The protection item under Administracion uses a key from the Herramientas naming scheme,
        ' and the same "TextGestionAutorizados" key is reused by the hidden Herramientas item
        ' below.
        m_frmMeMDI.MenuAdministracionPermisos.ResourceKeyForText = "TextPermisos"
        m_frmMeMDI.MenuAdministracionProteccionContrasena.ResourceKeyForText = "TextMenuHerramientasProteccionContrasena"
        m_frmMeMDI.MenuAdministracionAutenticacion.ResourceKeyForText = "TextUsuarios"
        m_frmMeMDI.MenuAdministracionArqAutorizados.ResourceKeyForText = "TextGestionAutorizados"
        m_frmMeMDI.MenuAdministracionCertificados.ResourceKeyForText = "TextCertificados"
        m_frmMeMDI.MenuVentana.ResourceKeyForText = "TextVentana"
        'Set the Help menu labels
        m_frmMeMDI.MenuAyuda.ResourceKeyForText = "TextAyuda"
        m_frmMeMDI.MenuAyudaFAQ.ResourceKeyForText = "TextFAQ"
        m_frmMeMDI.MenuAyudaContenidos.ResourceKeyForText = "TextContenidos"
        m_frmMeMDI.MenuAyudaOnline.ResourceKeyForText = "TextAyudaOnline"
        m_frmMeMDI.MenuAyudaAcercaDe.ResourceKeyForText = "TextAcercaDeTorneRa"

        'Set the Archivo Hidden menus labels
        m_frmMeMDI.MenuHerramientasGestionAutorizados.ResourceKeyForText = "TextGestionAutorizados"

        'Set the Imagen CerrarTodo 
        m_frmMeMDI.buttonCerrarTodo.ResourceKeyForImage = "ImageCloseAllTabs"
        ' The close-all button gets separate images for its normal, pressed and hover states.
        m_frmMeMDI.buttonCerrarTodo.ResourceKeyForImageDown = "ImageCloseAllTabsDown"
        m_frmMeMDI.buttonCerrarTodo.ResourceKeyForImageOver = "ImageCloseAllTabsOver"

        'Set the Imagen del Token
        m_frmMeMDI.pictureToken.ResourceKeyForImage = "imgTokenOut"
        ' This is only the starting key for the token label; ActualizarImagenToken later replaces
        ' it with the IN, KO or OUT key.
        m_frmMeMDI.labelEstadoToken.ResourceKeyForText = "TextVacio"

        m_frmMeMDI.MenuVerExplorardorExpedientes.ResourceKeyForText = "TextVerExploradorExpedientes"
        m_frmMeMDI.MenuVacio.ResourceKeyForText = "TextVacio"
        m_frmMeMDI.MenuHerramientasColoresUsuario.ResourceKeyForText = "TextColoresTrabajoUsuario"

        m_frmMeMDI.WinLinkLabelAyudaEnLinea.ResourceKeyForText = "TextAyudaOnline"
        m_frmMeMDI.WinLinkLabelWeb.ResourceKeyForText = "TextWebTortafen"

        ' These three labels get "TextVacio" because ChangeLanguage sets their real text by hand
        ' after translating.
        m_frmMeMDI.WinLinkLabelIdioma.ResourceKeyForText = "TextVacio"
        m_frmMeMDI.WinLabelBarra.ResourceKeyForText = "TextVacio"
        m_frmMeMDI.WinLabelBarra2.ResourceKeyForText = "TextVacio"

    End Sub


#End Region

#Region " public functions "


#Region " Iniciaciones "

    ''' <summary>
    ''' Appends six buttons to toolBarMenu in this order: synchronise, separator, then the
    ''' expediente, documento, arquitecto and encargante search buttons. Nothing clears
    ''' ToolbarButtons first, so calling this twice would add a second set of buttons. Tooltips are
    ''' registered with resource keys, not texts.
    ''' </summary>
    Friend Sub IniciaBarraDeHerramientas()
        Try

            With m_frmMeMDI
                'Botón de sincronizacion.
                Dim buttonSincro As New WinToolbarButton()

                ' Image style buttons draw their resource images instead of a text caption.
                buttonSincro.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Image

                buttonSincro.ResourceKeyForImage = "imgSincro"
                buttonSincro.ResourceKeyForImageOver = "imgSincroOver"
                ' The pressed image is the same as the normal one, so this button only changes
                ' look on hover.
                buttonSincro.ResourceKeyForImageDown = "imgSincro"


                ' The synchronise button is 80 pixels wide, against 32 for the search buttons.
                buttonSincro.Height = 34
                buttonSincro.Width = 80


                .toolBarMenu.ToolbarButtons.Add(buttonSincro)
                .WinToolTip1.AddControl(buttonSincro, "TextEnviarRecibir")


                'Separador
                Dim Separator1 As New WinToolbarButton()


                ' The separator is an 8 by 32 spacer with no image or tooltip.
                Separator1.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Separator

                Separator1.Height = 32
                Separator1.Width = 8
                .toolBarMenu.ToolbarButtons.Add(Separator1)

                'Botones para buscar Expedientes, Documentos y Arquitectos
                Dim BusquedaExpediente As New WinToolbarButton()
                ' The search buttons follow one pattern: three state images, a 32 by 32 size,
                ' image style, then Add and a tooltip key.
                BusquedaExpediente.ResourceKeyForImage = "botonBusquedaExpediente"
                BusquedaExpediente.ResourceKeyForImageDown = "botonBusquedaExpedienteDown"
                BusquedaExpediente.ResourceKeyForImageOver = "botonBusquedaExpedienteOver"
                BusquedaExpediente.Height = 32
                BusquedaExpediente.Width = 32
                BusquedaExpediente.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Image
                .toolBarMenu.ToolbarButtons.Add(BusquedaExpediente)
                .WinToolTip1.AddControl(BusquedaExpediente, "TextBusquedaExp")

                Dim BusquedaDocumento As New WinToolbarButton()
                BusquedaDocumento.ResourceKeyForImage = "botonBusquedaDocumento"
                BusquedaDocumento.ResourceKeyForImageDown = "botonBusquedaDocumentoDown"
                BusquedaDocumento.ResourceKeyForImageOver = "botonBusquedaDocumentoOver"
                BusquedaDocumento.Height = 32
                BusquedaDocumento.Width = 32
                BusquedaDocumento.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Image
                .toolBarMenu.ToolbarButtons.Add(BusquedaDocumento)
                .WinToolTip1.AddControl(BusquedaDocumento, "TextBusquedaDoc")

                Dim BusquedaArquitecto As New WinToolbarButton()
                BusquedaArquitecto.ResourceKeyForImage = "botonBusquedaArquitecto"
                BusquedaArquitecto.ResourceKeyForImageDown = "botonBusquedaArquitectoDown"
                BusquedaArquitecto.ResourceKeyForImageOver = "botonBusquedaArquitectoOver"
                BusquedaArquitecto.Height = 32
                BusquedaArquitecto.Width = 32
                BusquedaArquitecto.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Image
                .toolBarMenu.ToolbarButtons.Add(BusquedaArquitecto)
                .WinToolTip1.AddControl(BusquedaArquitecto, "TextBusquedaArq")

                Dim BusquedaEncargante As New WinToolbarButton()
                BusquedaEncargante.ResourceKeyForImage = "botonBusquedaEncargante"
                BusquedaEncargante.ResourceKeyForImageDown = "botonBusquedaEncarganteDown"
                BusquedaEncargante.ResourceKeyForImageOver = "botonBusquedaEncarganteOver"
                BusquedaEncargante.Height = 32
                BusquedaEncargante.Width = 32
                BusquedaEncargante.ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.Image
                .toolBarMenu.ToolbarButtons.Add(BusquedaEncargante)
                .WinToolTip1.AddControl(BusquedaEncargante, "TextBusquedaEncargantes")

            End With

        Catch oError As LogSavedException
            ' Already logged, so it is passed on unchanged.
            Throw oError
        Catch ex As Exception
            ' Other errors are logged remotely and replaced with a LogSavedException.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#End Region

#Region " Token Introducido/Extraido "

    ''' <summary>
    ''' Removing the token clears all three token flags before the refresh, because
    ''' ActualizarImagenToken reads TokenIntroducido to choose between the valid and the error
    ''' display.
    ''' </summary>
    Private Sub m_oControladorToken_TokenExtraido() Handles m_oControladorToken.TokenExtraido
        Try
            EstadoDeUsuario.TokenIntroducido = False

            EstadoDeUsuario.TokenPropietarioIntroducido = False

            EstadoDeUsuario.TokenValidado = False

            ActualizarImagenToken()
        Catch oLogEx As Generic.Log.LogSavedException
            Throw oLogEx
        Catch oEx As Exception
            ' The current language name is sent along with the error to the remote log, and the
            ' original exception is kept as the inner exception of the one rethrown.
            LogClient.SaveErrorInRemoteLogFile(oEx, ResourcesPool.ActualLanguage.ToString())
            Throw New LogSavedException(oEx.Message, oEx)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the inserted token against the connected user. If the ids match, the token is
    ''' accepted. If not, the user may sign in as the token's owner, and the session then switches
    ''' to that user. If the token fails the identity check, the state is cleared as on removal.
    ''' </summary>
    Private Sub m_oControladorToken_TokenIntroducido() Handles m_oControladorToken.TokenIntroducido
        Dim bAutenticacionCancelada As Boolean
        Dim oFormAutenticacion As FormAutenticacion
        Dim oArquitecto As ComponentesDeServidor.Arquitectos.Arquitecto

        Try
            ' The whole handler is skipped while an authorised user is being registered.
            If m_bAltaAutorizadoEnProceso = False Then
                'Añadimos aquí esta variable para que no entre cuando estamos dando de alta a un arquitecto o administrativo autorizado.
                Dim m_oAdminAuten As New AutenticacionTorneRa
                ' iDNI starts at 0 and is compared with entity ids after CompruebaIdentidadToken,
                ' so it is expected to hold the token owner's id at that point.
                Dim iDNI As Integer  ' Para que los controles lanzados a partir de un token tengan disponible el User Id

                'Creamos la instancia manualmente, para conservar el valor estático DNIUserToken
                If m_oAdminAuten.CompruebaIdentidadToken(iDNI) Then
                    'Token válido.
                    'El ID_ENTIDAD del usuario indentificado en el token tiene q coincidir con ID_ENTIDAD de la persona conectada.
                    If iDNI = EstadoDeUsuario.IdEntidadUsuario Then
                        ' The token belongs to the connected user: the flag is set and the image
                        ' refreshed, but the menus are not refreshed in this branch.
                        EstadoDeUsuario.TokenIntroducido = True
                        ActualizarImagenToken()
                        ' A.- Si el Usuario que se ha conectado a la aplicación no es el nuestro pero es Propietario
                        ' de la instalación, tiene que poder dar de alta
                    Else
                        ' The ids differ. A new authentication form is created, and the
                        ' InstanciaActiva check keeps a second one from being shown when one is
                        ' already active.
                        oFormAutenticacion = New FormAutenticacion
                        'Se debe verificar si el formulario de autenticación no estaba ya mostrado para mostrarlo.
                        'Esto se realiza mediante la propiedad InstanciaActiva de la clase WinForm.

                        'Si el usuario conectado va a ser validado por la tarjeta actual, se valida
                        If Not oFormAutenticacion.InstanciaActiva Then
                            ' The form is translated into the current language before it is used.
                            oFormAutenticacion.ChangeLanguage(ResourcesPool.Manager)


                            ' bAutenticacionCancelada is read afterwards to tell a cancelled
                            ' dialog apart from a failed sign-in.
                            If oFormAutenticacion.Autenticado(bAutenticacionCancelada) Then
                                'Se debe verificar que el usuario conectado es el usuario del Token
                                'Si no es el usuario del token, se mostrará el mensaje ya creado de "USUARIO NO AUTORIZADO
                                If iDNI = oFormAutenticacion.IdEntidadUsuario Then
                                    ' The user who signed in is the token's owner, so the session
                                    ' switches to them: name, entity id, owner flag and architect
                                    ' flag are all replaced.
                                    EstadoDeUsuario.TokenIntroducido = True
                                    EstadoDeUsuario.UsuarioConectado = oFormAutenticacion.Usuario
                                    EstadoDeUsuario.IdEntidadUsuario = oFormAutenticacion.IdEntidadUsuario
                                    Dim oAdminSeguridad As New ComponentesDeServidor.Seguridad.AdminSeguridad
                                    ' The owner flag is looked up again for the new user and not
                                    ' carried over from the previous one.
                                    EstadoDeUsuario.UsuarioConectadoEsPropietario = oAdminSeguridad.EsPropietario(oFormAutenticacion.IdEntidadUsuario)

                                    'Is an Arquitecto?? si no lo es no puede estar autorizado.
                                    oArquitecto = New ComponentesDeServidor.Arquitectos.Arquitecto
                                    ' The boolean result of GetIdColegiadoFromIdEntidad decides
                                    ' the architect flag; a user without a colegiado id is not
                                    ' treated as an architect.
                                    If oArquitecto.GetIdColegiadoFromIdEntidad( _
                                        EstadoDeUsuario.IdEntidadUsuario) Then
                                        EstadoDeUsuario.UsuarioConectadoEsArquitecto = True
                                    Else
                                        EstadoDeUsuario.UsuarioConectadoEsArquitecto = False
                                    End If

                                    'Comprobamos si el usuario conectado tiene un certificado caducado.
                                    'Ahora lo realizamos solo si es arquitecto
                                    If EstadoDeUsuario.UsuarioConectadoEsArquitecto Then
                                        ' The certificate expiry check runs only for architects.
                                        oFormAutenticacion.CompruebaCaducidadCertificado()
                                    End If

                                Else
                                    ' Someone signed in, but not the token's owner: only a message
                                    ' is shown, and the session state stays as it was.
                                    WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXT_IDENTIDAD_TOKEN_NO_COINCIDE))
                                End If


                                ' The image and the menus are refreshed after any successful
                                ' sign-in, whether or not the ids matched.
                                ActualizarImagenToken()
                                RefrescarMenus()
                            Else
                                'Si el usuario del token está autorizado para trabajar con la aplicación
                                'no mostrar mensaje de "usuario no autorizado" .
                                If Not bAutenticacionCancelada Then
                                    ' A failed sign-in shows the not-authorised error, but a
                                    ' cancelled dialog shows nothing.
                                    WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextUsuarioNoAutorizado"))
                                End If
                            End If
                        End If
                    End If
                Else
                    ' The token failed the identity check, so the state is cleared exactly as when
                    ' the token is removed.
                    EstadoDeUsuario.TokenIntroducido = False
                    EstadoDeUsuario.TokenPropietarioIntroducido = False
                    EstadoDeUsuario.TokenValidado = False
                    ActualizarImagenToken()
                End If
            End If


        Catch oLogEx As Generic.Log.LogSavedException
            Throw oLogEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx, ResourcesPool.ActualLanguage.ToString())
            Throw New LogSavedException(oEx.Message, oEx)
        Finally
            ' Runs on every exit, including when the handler skipped all its work, and leaves
            ' oArquitecto with a fresh instance.
            oArquitecto = New ComponentesDeServidor.Arquitectos.Arquitecto
        End Try
    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''   Realiza las operaciones necesarias para actualizar la imagen del token
    ''' </summary>
    ''' <remarks>
    '''   Comprueba primero si el usuario conectado y el usuario del token son los mismos
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub ActualizarImagenToken()
        Dim bTokenValidado As Boolean
        Dim oAutenticacion As New SolteVan.EvlaRex.Seguridad.Autenticacion

        Try

            bTokenValidado = False

            ' Three outcomes: token IN with TokenIntroducido shows the inserted image and the user
            ' name; token IN without the flag shows the error image and the KO text; any other
            ' token state shows the removed image and the OUT text.
            If m_oControladorToken.EstadoDelToken = SolteVan.EvlaRex.GestorToken.EstadoToken.IN Then
                ' Si el Estado del Token es IN comprueo si es del Usuario
                If SolteVan.EvlaRex.EstadoDeUsuario.TokenIntroducido Then
                    m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_INTRODUCIDO
                    m_frmMeMDI.labelEstadoToken.ResourceKeyForText = KEY_TEXTO_TOKEN_IN
                    bTokenValidado = True

                Else
                    'El Token no coincide con el usuario conectado
                    m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_ERRONEO
                    m_frmMeMDI.labelEstadoToken.ResourceKeyForText = KEY_TEXTO_TOKEN_KO
                End If
            Else
                'El Estado del Token es OUT
                m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_EXTRAIDO
                m_frmMeMDI.labelEstadoToken.ResourceKeyForText = KEY_TEXTO_TOKEN_OUT
            End If

            ' The label's background is set from the user's left-panel colour string on every
            ' refresh.
            m_frmMeMDI.labelEstadoToken.BackColor = Generic.ServiceComponents.Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)
            ' The picture loads the image for the key it was just given.
            m_frmMeMDI.pictureToken.ChangeLanguage(ResourcesPool.Manager)

            ' A validated token shows the user name; translating the label would overwrite it, so
            ' the label is translated only when the token is not validated.
            If bTokenValidado Then
                m_frmMeMDI.labelEstadoToken.Text = EstadoDeUsuario.UsuarioConectado
            Else
                m_frmMeMDI.labelEstadoToken.ChangeLanguage(ResourcesPool.Manager)
            End If

        Catch oLogEx As Generic.Log.LogSavedException
            Throw oLogEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException()
        Finally
            ' The label is made visible even when the refresh failed part way through.
            m_frmMeMDI.labelEstadoToken.Visible = True
        End Try
    End Sub

#End Region

#Region " Language "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Carga un idioma concreto
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Friend Sub CargarIdioma(ByVal iLanguage As Generic.Resources.LanguagesClass.Languages)

        Try
            ' Only the resources are loaded here; nothing in this method retranslates the form,
            ' which is the work of ChangeLanguage.
            ResourcesPool.LoadLanguage(iLanguage)

        Catch oEx As LogSavedException
            ' Unlike the other methods in this class, errors here are shown to the user and not
            ' rethrown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx, ResourcesPool.ActualLanguage.ToString())
            ' The error text is built from the "TextErrCargarIdioma" resource followed by the name
            ' in ActualLanguage.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCargarIdioma") & ResourcesPool.ActualLanguage.ToString())
        End Try

    End Sub

#End Region

End Class
