Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Text

Imports SolteVan.EvlaRex
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.TorneRa.ColasTrabajo

Imports Generic.ServiceComponents
Imports Generic.Security

Imports Gui.Forms
Imports Generic.Resources
Imports Generic.Resources.ResourcesPool
Imports Generic.Log.Client.LogClient
Imports Generic.Log


Imports IConfiguration = SolteVan.ComponentesDeServidor.Entidades.IConfiguration


Partial Public Class MDICode

    ' -------------------------------------------------------------------------------
    ' CONSTRUYE MENU
    ' -------------------------------------------------------------------------------
    Friend Sub ConstruyeMenu()
        ' Builds the whole main menu and assigns it to the form. Errors are logged and shown here,
        ' not passed up, so the form can carry on with a partly built or unassigned menu.
        Try

               '------------------------------CREACION DE LOS ELEMENTOS DEL MENU ---------------------------------

            'Menu principal
            m_frmMeMDI.MenuPrincipal = New WinMainMenu()
            'Menu "Archivo"
            m_frmMeMDI.MenuArchivo = New WinMenuItem()
            m_frmMeMDI.MenuEnviarRecibir = New WinMenuItem()
            m_frmMeMDI.MenuImportarExpediente = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevo = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevoArquitecto = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevoExpediente = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevoPersona = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevoOrganismo = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevoBanco = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevoColegio = New WinMenuItem()
            m_frmMeMDI.MenuArchivoNuevoRegistro = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscar = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarArquitecto = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarExpediente = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarDocumento = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarPersona = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarOrganismo = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarEncargante = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarColegio = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarBanco = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarOficinaBancaria = New WinMenuItem()
            m_frmMeMDI.MenuArchivoBuscarRegistro = New WinMenuItem()
            m_frmMeMDI.MenuArchivoColaVisado = New WinMenuItem()
            m_frmMeMDI.MenuArchivoSalir = New WinMenuItem()
            'Menu "WEB TORTAFEN"
            m_frmMeMDI.MenuWebTORTAFEN = New WinMenuItem()
            'Menu "Informes"
            m_frmMeMDI.MenuInformes = New WinMenuItem()
            m_frmMeMDI.MenuInformesSolicitar = New WinMenuItem()
            m_frmMeMDI.MenuInformesMisInformes = New WinMenuItem()
            'Menu "Herramientas"
            m_frmMeMDI.MenuHerramientas = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasEditorHTML = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasRTFVisor = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasLogin = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasSincronizaTablaCertificados = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasCompruebaNuevaVersion = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasAltaAutorizado = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasGestionAutorizados = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasCambiarIdioma = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasBackup = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasRestore = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasValoresUsuario = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasRenuevaCertificado = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasRotarPdfs = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasRegistrarCapicom = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasFirmarPdf = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasVerCertificados = New WinMenuItem()
            m_frmMeMDI.MenuVerExplorardorExpedientes = New WinMenuItem()
            m_frmMeMDI.MenuHerramientasColoresUsuario = New WinMenuItem()
            'Menu "Administracion"
            m_frmMeMDI.MenuAdministracion = New WinMenuItem()
            m_frmMeMDI.MenuAdministracionPermisos = New WinMenuItem()
            m_frmMeMDI.MenuAdministracionAutenticacion = New WinMenuItem()
            m_frmMeMDI.MenuAdministracionProteccionContrasena = New WinMenuItem()
            m_frmMeMDI.MenuAdministracionArqAutorizados = New WinMenuItem()
            m_frmMeMDI.MenuAdministracionCertificados = New WinMenuItem()
            m_frmMeMDI.MenuAdministracionComprobarActualizacionesVersion = New WinMenuItem()
            m_frmMeMDI.MenuAdministracionObtenerUltimosArchivosVersion = New WinMenuItem()
            'Menu "Ayuda"
            m_frmMeMDI.MenuAyuda = New WinMenuItem()
            m_frmMeMDI.MenuAyudaFAQ = New WinMenuItem()
            m_frmMeMDI.MenuAyudaAcercaDe = New WinMenuItem()
            m_frmMeMDI.MenuAyudaOnline = New WinMenuItem()
            m_frmMeMDI.MenuAyudaContenidos = New WinMenuItem()
            'Menu Ventana
            m_frmMeMDI.MenuVentana = New WinMenuItem()
            'Menu vacio
            m_frmMeMDI.MenuVacio = New WinMenuItem()
            'Menu actualizaciones
            m_frmMeMDI.MenuActualizaciones = New WinMenuItem()
            'FIN CREACION

            '----- Construye el menu principal -----
            With m_frmMeMDI.MenuPrincipal
                ' This list fixes the order of the top-level menus. The .Index values set below
                ' (Archivo 0 through Ayuda 5) match it, so adding a new top menu means updating
                ' the indexes after it. MenuVacio stays last.
                .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivo, m_frmMeMDI.MenuHerramientas, m_frmMeMDI.MenuAdministracion, m_frmMeMDI.MenuActualizaciones, m_frmMeMDI.MenuVentana, m_frmMeMDI.MenuAyuda, m_frmMeMDI.MenuVacio})
            End With
            '---Fin Construccion del Menu Principal ----

            '----- Construye el menu "Archivo" -----
            With m_frmMeMDI.MenuArchivo
                .Index = 0
                .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivoNuevo, _
                                                       m_frmMeMDI.MenuArchivoBuscar, m_frmMeMDI.MenuEnviarRecibir, m_frmMeMDI.MenuArchivoColaVisado, m_frmMeMDI.MenuVerExplorardorExpedientes, m_frmMeMDI.MenuArchivoSalir})
                .Text = ""
                m_frmMeMDI.MenuVerExplorardorExpedientes.Text = ""
                m_frmMeMDI.MenuVerExplorardorExpedientes.Shortcut = Shortcut.F11

            End With
            'Menu "Archivo/Nuevo"
            With m_frmMeMDI.MenuArchivoNuevo
                .Index = 0 'Necesario esto para ponerlos en orden
                .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivoNuevoExpediente, m_frmMeMDI.MenuArchivoNuevoPersona, m_frmMeMDI.MenuArchivoNuevoOrganismo})
                .Text = ""
                m_frmMeMDI.MenuArchivoNuevoExpediente.Shortcut = Shortcut.CtrlE
            End With

            ' menu "Archivo/Buscar"
            With m_frmMeMDI.MenuArchivoBuscar
                .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuArchivoBuscarArquitecto, m_frmMeMDI.MenuArchivoBuscarExpediente, m_frmMeMDI.MenuArchivoBuscarDocumento, m_frmMeMDI.MenuArchivoBuscarPersona, m_frmMeMDI.MenuArchivoBuscarOrganismo, m_frmMeMDI.MenuArchivoBuscarEncargante})
                .Text = ""
            End With

            ' menu "Cola Visado"
            m_frmMeMDI.MenuArchivoColaVisado.Text = "Cola Visado"

            'Menu "Archivo"
            m_frmMeMDI.MenuEnviarRecibir.Text = "Enviar/Recibir"
            '----- Fin Construye el menu "Archivo" -----

            '----- Construye el menu "Herramientas" -----
            With m_frmMeMDI.MenuHerramientas
                .Index = 1 'Necesario esto para ponerlos en orden
                .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuHerramientasCambiarIdioma, _
                                    m_frmMeMDI.MenuHerramientasLogin, m_frmMeMDI.MenuHerramientasRotarPdfs, m_frmMeMDI.MenuHerramientasFirmarPdf, _
                                    m_frmMeMDI.MenuHerramientasBackup, m_frmMeMDI.MenuHerramientasRestore, _
                                    m_frmMeMDI.MenuHerramientasSincronizaTablaCertificados, m_frmMeMDI.MenuHerramientasRenuevaCertificado, m_frmMeMDI.MenuHerramientasVerCertificados})
                .Text = ""
            End With
            'ToolsMenu Items
            m_frmMeMDI.MenuHerramientasCambiarIdioma.Text = ""
            m_frmMeMDI.MenuHerramientasCambiarIdioma.Shortcut = Shortcut.F12

            '----- Construye el menu "Administracion" -----

            If EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
                With m_frmMeMDI.MenuAdministracion
                    .Index = 2 'Necesario esto para ponerlos en orden
                    .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuHerramientasAltaAutorizado, m_frmMeMDI.MenuHerramientasValoresUsuario, m_frmMeMDI.MenuAdministracionAutenticacion, m_frmMeMDI.MenuAdministracionArqAutorizados})
                    .Text = ""
                End With
            Else
                With m_frmMeMDI.MenuAdministracion
                    .Index = 2 'Necesario esto para ponerlos en orden
                    ' The web-call user gets the same items as everyone else, plus
                    ' MenuAdministracionCertificados at the end.
                    .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuHerramientasAltaAutorizado, m_frmMeMDI.MenuHerramientasValoresUsuario, m_frmMeMDI.MenuAdministracionAutenticacion, m_frmMeMDI.MenuAdministracionArqAutorizados, m_frmMeMDI.MenuAdministracionCertificados})
                    .Text = ""
                End With
            End If

            If EstadoDeUsuario.UsuarioConectado.ToLower <> "userwebcall" Then
            Else
                ' Only the web-call user gets MenuHerramientasColoresUsuario. It is added after
                ' the certificates item, so it comes last.
                m_frmMeMDI.MenuAdministracion.MenuItems.Add(m_frmMeMDI.MenuHerramientasColoresUsuario)
                m_frmMeMDI.MenuHerramientasColoresUsuario.Text = ""
            End If
            m_frmMeMDI.MenuAdministracionAutenticacion.Enabled = True
            '----- Fin Construye el menu "Administracion" -----

            '----- Construye el menu "Actualizar" -----
            With m_frmMeMDI.MenuActualizaciones
                .Index = 3 'Necesario esto para ponerlos en orden
                .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuAdministracionComprobarActualizacionesVersion, m_frmMeMDI.MenuHerramientasCompruebaNuevaVersion, m_frmMeMDI.MenuAdministracionObtenerUltimosArchivosVersion})
                .Text = ""
            End With
            '----- Fin Construye el menu "Actualizar" -----

            '----- Construye el menu "Ventana" -----
            With m_frmMeMDI.MenuVentana
                .Index = 4 'Necesario esto para ponerlos en orden
                .Text = ""
            End With
            '----- Fin Construye el menu "Ventana" -----

            '----- Construye el menu "Ayuda" -----
            With m_frmMeMDI.MenuAyuda
                .Index = 5 'Necesario esto para ponerlos en orden
                .MenuItems.AddRange(New WinMenuItem() {m_frmMeMDI.MenuAyudaOnline, m_frmMeMDI.MenuAyudaFAQ, m_frmMeMDI.MenuAyudaAcercaDe})
                .Text = ""
            End With
            'Ayuda menu item
            m_frmMeMDI.MenuAyudaOnline.Index = 0
            m_frmMeMDI.MenuAyudaOnline.Text = ""
            m_frmMeMDI.MenuAyudaFAQ.Index = 1
            m_frmMeMDI.MenuAyudaFAQ.Text = ""
            m_frmMeMDI.MenuAyudaAcercaDe.Index = 2
            m_frmMeMDI.MenuAyudaAcercaDe.Text = ""

            '----- Fin Construye el menu "Ayuda" -----

            'Asigna el menu principal al formulario
            m_frmMeMDI.Menu = m_frmMeMDI.MenuPrincipal

            'Este es un truco para ocultar la cabecera del menu
            m_frmMeMDI.MenuVacio.Text = ""
            m_frmMeMDI.MenuVacio.Enabled = False

        Catch ExcepAvisada As LogSavedException
            'El problema ya se registro.
            'La capa de presentacion lanza este aviso y debe avisar al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ExcepAvisada.Message)
        Catch ex As Exception
            'Guardamos el error en el log remoto.
            SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, _
                ResourcesPool.GetString("TextErrCargarMenu"))
        End Try
    End Sub


    ' Regenerar la lista de formularios activos en el menú Ventana
    Friend Sub GenerarMenuVentana()

        ' Rebuilds the Window menu from tabctlpestanias with one item per tab and the selected tab
        ' checked. When no tab is open it shows a single disabled item.
        Dim intFor As Integer
        Dim menuTemporal As WinMenuItem
        Dim pestania As WinTabPage

        Try
            'Destruyo todos los hijos del menu
            m_frmMeMDI.MenuVentana.MenuItems.Clear()

            'Por cada ventana hija añado un nuevo item del tipo del conjunto
            If m_frmMeMDI.tabctlpestanias.TabPages.Count > 0 Then
                For intFor = 0 To m_frmMeMDI.tabctlpestanias.TabPages.Count - 1

                    pestania = CType(m_frmMeMDI.tabctlpestanias.TabPages(intFor), WinTabPage)
                    menuTemporal = New WinMenuItem()

                    '  No se ejecuta OnSelect hasta que realmente se ha cargado, y por lo tanto hay que
                    '  poner el texto directamente para que durante la carga ponga "Cargando..."
                    If pestania.FormToShow.FormTitle = ResourcesPool.GetString("TextForm") Then
                        menuTemporal.Text = pestania.Text
                    Else
                        menuTemporal.Text = pestania.FormToShow.FormTitle
                    End If

                    If pestania Is m_frmMeMDI.tabctlpestanias.SelectedTab Then
                        menuTemporal.Checked = True
                    Else
                        menuTemporal.Checked = False
                    End If
                    menuTemporal.ResourceKeyForText = "TextVacio"
                    ' This stores the tab's position as it is now, and MenuVentanaHijo_Click
                    ' selects by this number. The menu must be rebuilt whenever tabs are opened,
                    ' closed or moved, or a click may select the wrong tab or fail with an index
                    ' out of range.
                    menuTemporal.Tag = intFor
                    'En la propiedad tag pasamos la posicion de la pestaña
                    AddHandler menuTemporal.Click, AddressOf MenuVentanaHijo_Click
                    ' Inserting at intFor keeps the Window menu in the same order as the tabs. For
                    ' example, the third tab (intFor = 2) becomes the third item.
                    m_frmMeMDI.MenuVentana.MenuItems.Add(intFor, menuTemporal)

                Next intFor
            Else
                menuTemporal = New WinMenuItem()
                menuTemporal.Text = ResourcesPool.GetString("TextNoVentanasAbiertas")
                menuTemporal.ResourceKeyForText = "TextVacio"
                menuTemporal.Enabled = False
                ' intFor is never assigned on this branch, so it is 0 and the placeholder goes in
                ' as the only item at position 0.
                m_frmMeMDI.MenuVentana.MenuItems.Add(intFor, menuTemporal)
            End If

        Catch ExcepAvisada As LogSavedException
            'El problema ya se registro.
            'La capa de presentacion lanza este aviso y debe avisar al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            'Guardamos el error en el log remoto.
            SaveErrorInRemoteLogFile(ex)
            ' The error has just been logged, so it is passed up as LogSavedException. Callers
            ' that catch this type only show a message and do not log it again.
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub MenuVentanaHijo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim menuHijo As WinMenuItem

        Try
            menuHijo = CType(sender, WinMenuItem)
            ' Tag holds the tab position as an Object and is used here as the index. A stale
            ' position raises an error that is logged and passed up as LogSavedException.
            m_frmMeMDI.tabctlpestanias.SelectedTab = m_frmMeMDI.tabctlpestanias.TabPages.Item(menuHijo.Tag)

        Catch ExcepAvisada As LogSavedException
            'El problema ya se registro.
            'La capa de presentacion lanza este aviso y debe avisar al usuario
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            'Guardamos el error en el log remoto.
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


#Region "Menu Archivo - Cola Visado"

    'Nueva gestión de visados => Cola de Visados
    Friend Sub MenuArchivoColaVisado_Click()
        Try
            m_frmMeMDI.Cursor = Cursors.WaitCursor
            ' Refresh paints the wait cursor before building the visa queue form blocks the UI
            ' thread.
            m_frmMeMDI.Refresh()

            Dim oFormGestionVisados As New ColasTrabajo.FormGestionVisado()
            MostrarFormulario(oFormGestionVisados, True)

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Restoring the cursor in Finally keeps it from staying a wait cursor when opening the
            ' form fails.
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

#End Region


#Region "Menu Archivo - Salir"
    ' ----------------------------------------------------------------------------------------------------------------
    ' MenuArchivoSalir_Click
    ' => Sale del programa.
    ' ----------------------------------------------------------------------------------------------------------------
    Friend Sub MenuArchivoSalir_Click()
        ' Cierra la ventana principal, lo que implica el cierre de toda la aplicación
        ' ya que el código realizará cleanup para finalizar correctamente
        Try
            ' Tag is set before Close() is called. Keep this order if anything reads Tag while the
            ' form closes.
            m_frmMeMDI.Tag = "Close"
            m_frmMeMDI.Close()
            m_frmMeMDI.Dispose()
            ' From here on m_frmMeMDI is Nothing, and any later step in this class that touches
            ' the form would throw NullReferenceException.
            m_frmMeMDI = Nothing

            'Eliminamos el Proceso del Hilo para eliminar riesgos con informes que no llegan a cerrarse.
            Try
                ' Every process with this name is killed, and GetProcessesByName takes the name
                ' without ".exe". If the running process has the same name it is ended too, so
                ' nothing placed after this loop can be relied on to run.
                Dim proceso() As Process = System.Diagnostics.Process.GetProcessesByName("SolteVan.TorneRa.Aplicacion")
                Dim cont As Integer
                For cont = 0 To proceso.GetLength(0) - 1
                    ' Each Kill has its own empty Catch, so a process that has already exited or
                    ' cannot be ended does not stop the loop over the rest.
                    Try
                        proceso(cont).Kill()
                    Catch

                    End Try
                Next
            Catch

            End Try

        Catch ExcepAvisada As LogSavedException
            'El problema ya se registro.
        Catch ex As Exception
            'Guardamos el error en el log remoto.
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

    ' **************************************** ENVIAR Y RECIBIR *****************************************

    Friend Function MenuEnviarRecibir() As Boolean
        ' Runs a send/receive sync only for the owner, and only after all tabs close and the
        ' owner's signing certificate checks as valid. Returns False for non-owners and when the
        ' certificate check fails.
        Dim resultado As Boolean
        Dim autenticacion As AutenticacionTorneRa

        Try
            ' Button 0 stays pressed for the whole call and is released in Finally whatever the
            ' outcome, exceptions included.
            m_frmMeMDI.toolBarMenu.ToolbarButtons(0).ButtonPushed = True
            LevantarBotonesToggleDistintosDelSeleccionado(0)
            ' A non-owner gets an error and resultado keeps its default of False.
            If Not EstadoDeUsuario.UsuarioConectadoEsPropietario Then
                WinMsgForm.ShowError(ResourcesPool.GetString("TextAvisoAutorizadosSincronizacion"))
            Else
                ' Set before closing the tabs, so when CerrarTodasPestaniasParaSincro returns
                ' False the function returns True without calling EnviarRecibir.
                resultado = True
                If CerrarTodasPestaniasParaSincro() Then
                    autenticacion = New AutenticacionTorneRa()
                    ' This result replaces the True set above, and EnviarRecibir runs only when it
                    ' is True.
                    resultado = autenticacion.ComprobarFirmaColegiadoPropietario()
                    ' The notice appears only when the signature check failed and
                    ' FechaUltimaSincro is not empty. With an empty value the failure shows no
                    ' message, yet EnviarRecibir is still skipped because resultado is False.
                    If Not (resultado OrElse EstadoDeUsuario.FechaUltimaSincro = "") Then
                        WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageCertificadoDixitalValidoNecesarioParaSincronizar"))
                        m_frmMeMDI.Refresh()
                    End If
                    If resultado Then
                        resultado = Me.EnviarRecibir()
                    End If
                End If
            End If

        Catch ex As BusinessException
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            'Guardamos el error en el log remoto.
            SaveErrorInRemoteLogFile(ex)
            Throw ex
        Finally
            m_frmMeMDI.toolBarMenu.ToolbarButtons(0).ButtonPushed = False
            autenticacion = Nothing
        End Try

        Return resultado
    End Function


End Class
