Imports System.Threading
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports System.Configuration
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports Generic.UtilityForms
Imports SolteVan.ComponentesDeServidor
Imports Gui
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Client
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic.Databases
Imports Generic.Resources

Partial Public Class MDICode

#Region " Atributos "

    'Indica si se pueden estar tomando capturas

    'flag para controlar el resize

#End Region

#Region " Propiedades Privadas "

#End Region

#Region " Métodos Privados "

    Friend Sub MDI_Load()
        Dim bHayLecRegistrado As Boolean
        Dim bCambioDeLocutor As Nullable(Of Boolean)
        Dim bComprobarIdLecturaRegistradoEnDBCentral As Boolean
        Dim oComandodbSelect As IDbCommand
        Dim iNumDatosPropEnBD As Integer
        Dim iIdentidadTkInsertada As Integer
        Dim oAutenticacion As AutenticacionTorneRa
        Dim bTkIntroducidoCorrecto As Boolean
        Dim sValorAtributo As String

        Try
            'Construcción de MDI
            InicializarEstilo()
            m_frmMeMDI.Refresh()
            m_frmMeMDI.Cursor = Cursors.WaitCursor

            'Inicialización de componentes que aún demoran
            InicializarImageList()

            'Inicialización de panelinicio
            InicializarPanelInicio(iNumDatosPropEnBD)
            m_frmMeMDI.CommonInit()

            ' A missing or non-numeric TamañoPaginaBusqueda throws, and the load ends with the
            ' form disposed.
            m_iNumeroResultadosPorPagina = CType(ConfigurationSettings.AppSettings.Get("TamañoPaginaBusqueda"), Integer)
            m_frmMeMDI.oBusquedaSencilla.ResultadosPorPagina = m_iNumeroResultadosPorPagina

            oAutenticacion = New AutenticacionTorneRa()
            ' AndAlso means CompruebaIdentidadToken runs only when the token is Reconocido.
            ' Otherwise iIdentidadTkInsertada keeps its default of 0. The If yields 1 or 0,
            ' and CBool turns that into True or False.
            bTkIntroducidoCorrecto = CBool(If((m_oControladorToken.EstadoDelToken = GestorToken.EstadoToken.Reconocido) AndAlso _
                    oAutenticacion.CompruebaIdentidadToken(iIdentidadTkInsertada), 1, 0))


            'Determinamos si hay token validado
            EstadoDeUsuario.TokenIntroducido = bTkIntroducidoCorrecto

            ' AndAlso evaluates the right side only when a token is present, so
            ' IdEntidadUsuario is converted to a number only in that case; if it does not
            ' convert, the load ends in the general catch and the form is disposed.
            If EstadoDeUsuario.TokenIntroducido AndAlso (CDbl(EstadoDeUsuario.IdEntidadUsuario) <> iIdentidadTkInsertada) Then

                EstadoDeUsuario.TokenIntroducido = False
                EstadoDeUsuario.TokenValidado = False

                WinMsgForm.ShowMsg(ResourcesPool.GetString(KEY_TEXT_IDENTIDAD_TOKEN_NO_COINCIDE))

            End If

            ActualizarImagenToken()

            'Si el panel de inicio no indica que los datos del propietario se hayan introducido,
            'por ejemplo, porque la instalación es original o porque se haya demorado la carga del panel de inicio,
            'hay que comprobarlo antes de presentar el panel de inicio
            'Si no se ha registrado al propietario del software, hay que hacer que se registre a sí mismo.
            oComandodbSelect = ComponentesDeServidor.Consultas.dbCmdSelectDatosInicialesPropietario()
            ' The row count of owner data decides below whether registration is forced. It
            ' must be read before that decision.
            iNumDatosPropEnBD = CInt(Database.Item("DBCentral").GetScalarFromQuery(oComandodbSelect))

            'Dado que se han presentado los lectores de manera aislada, se puede mostrar el panel
            m_pnlInicio.bPanelListoParaMostrar = True

            If iNumDatosPropEnBD = 0 Then
                m_pnlInicio.bDatosPropietarioIntroducidos = True

            Else
                m_pnlInicio.bDatosPropietarioIntroducidos = True
            End If

            'Comprobamos si debemos de actualizar las tarifas rebajadas automaticamente
            ComprobarActualizarTarifasRebajadasAutoEstudio()

            'Pasamos la cadena de recursos a los controles que estan en el MDI
            m_frmMeMDI.ChangeLanguage(ResourcesPool.Manager)

            m_frmMeMDI.Refresh()
            ' The bounds are set before maximizing; in WinForms they become the restored
            ' bounds if the window is in Normal state.
            m_frmMeMDI.Size = Screen.PrimaryScreen.WorkingArea.Size
            m_frmMeMDI.Top = 0
            m_frmMeMDI.Left = 0
            m_frmMeMDI.WindowState = FormWindowState.Maximized
            m_frmMeMDI.Refresh()

            'Al mismo tiempo que se carga el mdi, se cargan los expedientes recientes
            m_pnlInicio.HabilitarExpedientesRecientes(True)
            m_pnlInicio.RecargarExpedientesRecientes()

            Dim oStopWatch As New Generic.ServiceComponents.Stopwatch()
            oStopWatch.Start()

            'Lanzamos el hilo que matará cualquier posible instancia del tornera
            Dim oThread As New Threading.Thread(AddressOf HiloEliminadorTorneRa)
            ' The thread is background, so it never keeps the process alive on exit, and
            ' lowest priority, so it does not compete with the UI start.
            oThread.Name = "MNProcessKiller TorneRa"
            oThread.IsBackground = True
            oThread.Priority = ThreadPriority.Lowest
            oThread.Start()

            ' This times only the thread start, not the process check and kill.
            oStopWatch.Stop("MDICode: Arranque del hilo eliminador de proceso app.start")

            'Actualizar la imagen del token
            ActualizarImagenToken()

            GenerarMenuVentana()

            ' The capture flag goes up only once the menus exist; AddTabForm lowers it while
            ' its screenshot overlay is shown.
            m_bCapturaPantalla = True

            'si es la primera vez que se ejecuta el explorador de expedientes
            'se escribe el valor por defecto en la tabla Atributos. 

            'Utilizamos la tabla de atributos para el acceso a esta información

            Dim oCache As New CacheBDCliente()

            sValorAtributo = oCache.DameValorDeAtributo("VerExploraradorTortafenInicioAplicacion")
            ' An empty attribute means first run. The default "1" is stored, so the explorer
            ' is shown.
            If sValorAtributo = "" Then
                oCache.ActualizaValorDeAtributo("VerExploraradorTortafenInicioAplicacion", "1")
                sValorAtributo = "1"
            End If

            m_frmMeMDI.ResumeLayout()

            'se comprueba si el explorador de expedientes es visible 
            If sValorAtributo = "1" Then
                m_frmMeMDI.WinPanelExplorador.Width = 0
                m_frmMeMDI.WinPanelExplorador.Visible = True
                m_frmMeMDI.WinPanelExplorador.Refresh()
                ' The splitter is usable only while the explorer panel is visible.
                m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible

                'vaciamos el contenido del codigo del expediente que se muestra
                m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Text = ""
            End If

            InicializarTamañoExploradorSegunResolucion()

            'Barra del centro del toolbar y el explorador
            m_frmMeMDI.WinLabelBarra.Text = "|"

            'Barra del centro entre botón sincronizar y exp recientes.
            m_frmMeMDI.WinLabelBarra2.Text = "|"

            'Si no se ha registrado al propietario, hay que hacerlo
            If iNumDatosPropEnBD = 0 Then
                ' Registration takes precedence; when no owner row exists, no send and receive
                ' is offered.
                IntroducirDatosColegiadoPropietario()
            ElseIf Not EstadoDeUsuario.FechaUltimaSincro = "" AndAlso (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0 OrElse CDbl(EstadoDeUsuario.IdEntidadUsuario) < 0 AndAlso EstadoDeUsuario.UsuarioConectadoEsArquitecto = False) Then
                'Si se deja de introducir un token se elimina la variable de entidad de usuario y por tanto nos interesa hacerlo esto aunque se actualice
            ElseIf Not Boolean.Parse(ConfigurationSettings.AppSettings.Get("DebeActualizarse")) Then    'Nuevo mecanismo para ver si hay que actualizar o no
                'Si la versión de la BD es menor que la de la última versión actualizada no tiene que ofrecer enviar y recibir
            Else
                ' Reached only when the owner exists, the sync and user test above fails, and
                ' DebeActualizarse parses as True. Boolean.Parse throws on a missing or
                ' non-boolean value, which aborts the load.
                PreguntarSiSincronizarAntesAnadirNuevaInformacion()
            End If

            Me.m_frmMeMDI.KeyPreview = True
            ' Raised only at the end of a successful load; if any step above throws, it stays
            ' False.
            Me.m_bLoad = True
            m_frmMeMDI.Visible = True

            RefrescarMenus()

            m_pnlInicio.Focus()

        Catch LogEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, LogEx.Message)
            ' LogSavedException has already been logged, so it is only shown. In both catches
            ' the form is disposed rather than left half initialised.
            m_frmMeMDI.Dispose()

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            m_frmMeMDI.Dispose()
        Finally
            ' The cursor is reset on every path, including after an error.
            m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub HiloEliminadorTorneRa()
        Try
            Dim oStopWatch As New Generic.ServiceComponents.Stopwatch()
            oStopWatch.Start()

            ' Errors from the check or kill are swallowed, so the stopwatch still stops.
            Try
                ' Comprobar que el TorneRa.exe (versión 1) no esté en ejecución
                If Utilities.IsProcessRunning("TorneRa") Then
                    Utilities.KillProcess("TorneRa", True)
                End If
            Catch ex As Exception
            End Try

            oStopWatch.Stop("KillProcess TorneRa")

        Catch oEx As LogSavedException
        Catch oEx As Exception
            ' This runs on a background thread, where an unhandled exception would end the
            ' process, so errors are logged, not rethrown.
            LogClient.SaveErrorInRemoteLogFile(oEx, ResourcesPool.ActualLanguage.ToString)
        End Try
    End Sub

    Friend Sub PreguntarAbrirEnvioDocumentosEnvioCompletoObsoletos()

        Dim dTbDocEnvioCompleto As DataTable
        Dim dFechaEntradaNuevoCalculo As Date
        Dim oDocumento As New Documento
        Dim oFormSeleccionElementos As FormSeleccionElementos
        Dim oWebService As MejoraEnviarRecibir
        Dim sDBCliPwd As String
        Dim sLanguage As String

        Try
            ' Runs only when the attribute is exactly "0"; an empty or any other value skips
            ' the whole check.
            If SolteVan.ComponentesDeServidor.Utilidades.DameValorDeAtributo( _
            "AvisarRetenerDocumentosObsoletos") = "0" Then

                ' Set to "1" before the query, and again in Finally, so the prompt is shown at
                ' most once, even when the query or the service fails.
                SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo( _
                        "AvisarRetenerDocumentosObsoletos", _
                        "1")

                Try
                    dFechaEntradaNuevoCalculo = CDate(ConfigurationSettings.AppSettings.Item("FechaEntradaNuevoCalculo"))
                Catch eCargaFecha As Exception
                    ' CDate parses this string with the current culture. A day-first culture
                    ' reads it as 1 March 2010, a month-first culture as 3 January 2010.
                    dFechaEntradaNuevoCalculo = CDate("01/03/2010")
                End Try

                ' Only the first table of the returned set is used.
                dTbDocEnvioCompleto = oDocumento.DameDocumentosConEnvioCompletoDeDocumentosConTituloObsoletoEnTramite(dFechaEntradaNuevoCalculo).Tables.Item(0)

                'Preguntamos si queremos estos documentos:
                If dTbDocEnvioCompleto.Rows.Count > 0 Then

                    oFormSeleccionElementos = New FormSeleccionElementos(dTbDocEnvioCompleto, True, ResourcesPool.GetString("TextLeyendaAvisoAbrirEnvioDeDocumentosConTituloObsoletoEnTramite"), New String() {"Abrir Envío"})
                    oFormSeleccionElementos.ChangeLanguage(ResourcesPool.Manager)
                    oFormSeleccionElementos.BringToFront()

                    ' Only OK marks the selection and triggers send and receive; any other
                    ' result does nothing.
                    If oFormSeleccionElementos.ShowDialog() = DialogResult.OK Then

                        m_frmMeMDI.Refresh()
                        oFormSeleccionElementos.AceptarCambios()
                        oWebService = New MejoraEnviarRecibir()
                        'Recuperamos la CLAVE del Cliente Colegial para invocar a la WebService de Envio/Recepción
                        Util_EnviarRecibir.bComprobarAutenticacion(sLanguage, sDBCliPwd)

                        ' Send and receive runs only if the service reports the marking
                        ' succeeded.
                        If oWebService.MarcarDocumentosComoPendienteModificacionTecnica(sLanguage, sDBCliPwd, oFormSeleccionElementos.dTableSeleccion) Then
                            MenuEnviarRecibir()
                        End If

                    Else
                        'No hace nada
                    End If

                End If

            End If

        Catch eLogSaved As LogSavedException

        Catch e As Exception

            ' Errors are logged and swallowed; the caller is not told.
            LogClient.SaveErrorInRemoteLogFile(e, ResourcesPool.ActualLanguage.ToString)

        Finally
            oWebService = Nothing

            ' Runs on every path, including errors, so a failed attempt is not offered again.
            SolteVan.ComponentesDeServidor.Utilidades.ActualizaValorDeAtributo( _
                        "AvisarRetenerDocumentosObsoletos", "1")
        End Try
    End Sub

    Private Sub InicializarEstilo()
        Try
            Dim oEstilo As WinStyle
            oEstilo = New WinStyle()

            oEstilo.BorderColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondoBorde)
            oEstilo.FillColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelRedondo)

            ' The shared style is stored in Constantes for other forms to read.
            EvlaRex.Constantes.oEstilo = oEstilo

            'Inicializar el color del fondo del toolbar con servicio de intercambio, el del panel izquierdo.
            m_frmMeMDI.labelEstadoToken.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorPanelIzquierda)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Other exceptions are logged once and replaced by LogSavedException, so callers
            ' rethrow without logging again.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub RefrescarMenus()

        Try

            ' No previous sync means the plain caption, whatever the user state.
            If EstadoDeUsuario.FechaUltimaSincro <> "" Then
                ' The user name is added for an architect or token session when the id is
                ' positive or a token is present. A non-architect without a token gets the
                ' "Usuario no arquitecto" caption.
                If (EstadoDeUsuario.UsuarioConectadoEsArquitecto = True) Or _
                (EstadoDeUsuario.TokenIntroducido = True) Then
                    ' Si el toquen esta introducido y validado o se ha introducido la clave del coleg en modo arquitecto.
                    If (CDbl(EstadoDeUsuario.IdEntidadUsuario) > 0) Or (EstadoDeUsuario.TokenIntroducido = True) Then
                        'Si el sw está validado ponemos el caption
                        m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa") & " " & "(Usuario: " & EstadoDeUsuario.UsuarioConectado & ")"
                    Else
                        ' Any error here, including a failed CDbl, is swallowed and the
                        ' previous caption stays.
                        m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa")
                    End If
                Else
                    'Caption para la sesión de usuario no arquitecto.
                    m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa") & " " & _
                                        "(" & _
                                            "Usuario" & " " & _
                                            ResourcesPool.GetString("TextNo").ToLower & " " & _
                                            ResourcesPool.GetString("TextArquitecto") & ": " & _
                                            EstadoDeUsuario.UsuarioConectado & _
                                            ")"
                End If

            Else
                m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa")
            End If

        Catch ex As Exception

        End Try

    End Sub

    Friend Sub AddTabForm(ByVal frm As WinForm, ByVal iIndexIcono As Integer)

        'siempre y cuando no haya una hija con el mismo formId
        'la añade al tab
        Dim bYaAbierta As Boolean
        Dim ioBucle As Integer   ' indice del bucle para deshabilitar el resto
        Dim oCaptura As System.Drawing.Image
        Dim i As Integer   ' indice del bucle
        Dim pestania As WinTabPage

        Try
            m_bCapturaPantalla = False
            m_frmMeMDI.Refresh()

            'Captura de pantalla ajustando el ancho al ancho de la ventana de la aplicación menos el ancho del explorador y 
            'las dos barras divisorias
            oCaptura = Utilities.FormCapture(m_frmMeMDI.Handle, _
                                            m_frmMeMDI.ClientRectangle.Width - m_frmMeMDI.WinPanelExplorador.Width - 2, _
                                            m_frmMeMDI.ClientRectangle.Height)

            ' The screenshot covers the window while the tab control and panels change beneath
            ' it, and it is removed at the end. Its width is the client width minus the
            ' explorer and 2 pixels of divider bars, for example 1280 - 250 - 2 = 1028.
            m_frmMeMDI.imgCaptura = New WinPictureBox()
            m_frmMeMDI.imgCaptura.Image = oCaptura
            m_frmMeMDI.imgCaptura.Top = 0
            m_frmMeMDI.imgCaptura.Left = 0
            m_frmMeMDI.imgCaptura.Visible = True
            m_frmMeMDI.imgCaptura.Size = oCaptura.Size
            m_frmMeMDI.Controls.Add(m_frmMeMDI.imgCaptura)
            m_frmMeMDI.imgCaptura.BringToFront()
            m_pnlInicio.Visible = False

            m_frmMeMDI.buttonCerrarTodo.Show()

            'y presentamos el tabcontrol
            m_frmMeMDI.tabctlpestanias.Visible = True

            'Desactivamos el toolbar de menu.
            If TypeOf (frm) Is FormResults AndAlso Not TypeOf (frm) Is FormBusquedayResultados Then

                ' Opening a results form other than FormBusquedayResultados raises every
                ' pushed PushButton and hides the search panel.
                For ioBucle = 0 To m_frmMeMDI.toolBarMenu.ToolbarButtons.Count - 1

                    ' Desactivar el item del toolbar correspondiente a la entidad abierta
                    If m_frmMeMDI.toolBarMenu.ToolbarButtons.Item(ioBucle).ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.PushButton AndAlso _
                        m_frmMeMDI.toolBarMenu.ToolbarButtons.Item(ioBucle).ButtonPushed Then
                        m_frmMeMDI.toolBarMenu.ToolbarButtons.Item(ioBucle).ButtonPushed = False
                    End If

                Next

                'se oculta el panel de busquedas
                Me.PanelBusquedaVisible = False

            End If


            bYaAbierta = False
            ' Forms are matched by FormId only. A match selects the existing tab, and the new
            ' frm is disposed below, so callers must not use frm after this call.
            For i = 0 To m_frmMeMDI.tabctlpestanias.TabCount - 1
                pestania = CType(m_frmMeMDI.tabctlpestanias.TabPages(i), WinTabPage)
                If frm.FormId = pestania.FormToShow.FormId Then
                    bYaAbierta = True
                    m_frmMeMDI.tabctlpestanias.SelectedTab = pestania
                    Exit For
                End If
            Next

            If bYaAbierta = False Then
                'indicamos cual es su padre
                frm.MdiParent = m_frmMeMDI

                frm.ChangeLanguage(ResourcesPool.Manager)

                ' Atributo que indica que es un hijo de las pestañas

                frm.TabbedForm = True


                'Color del fondo del mdi.
                m_frmMeMDI.panelOcultarLineas1.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)
                m_frmMeMDI.panelOcultarLineas3.BackColor = Utilities.ColorStringToRGB(ColoresDeUsuario.ColorForm)

                ' The 6-pixel shift and the tab line apply only when no tab exists yet.
                If m_frmMeMDI.tabctlpestanias.TabCount = 0 Then
                    'Panel de la linea dibujada hasta el final del tabcontrol.

                    m_frmMeMDI.panelOcultarLineas3.Left += 6
                    m_frmMeMDI.panelOcultarLineas1.Left += 6

                    'Visible la linea que cubre el panel de cierre de todas las pestañas abiertas.
                    m_frmMeMDI.panelLineaPestania.Visible = True
                End If

                'Aparece el borde en forma de silla del control tab control. Se debe reducir la medida del panel izquierdo en el lado q aparece.
                m_frmMeMDI.panelSplitterIzq.Width = 6

                ' MdiParent, language and TabbedForm are all set before the form is added to
                ' the tab control.
                m_frmMeMDI.tabctlpestanias.AddTab(frm)

                If TypeOf (frm) Is TorneRa.RegistroDocumental.FormDatosTecnicos Then
                    ' FormDatosTecnicos gets its language applied again after being added.
                    frm.ChangeLanguage(ResourcesPool.Manager)
                End If


            Else
                ' The duplicate form is disposed here, never shown.
                frm.Dispose()
            End If
            'Quitar captura
            m_frmMeMDI.Controls.Remove(m_frmMeMDI.imgCaptura)
            m_frmMeMDI.imgCaptura.Visible = False
            m_frmMeMDI.imgCaptura.Image = Nothing
            m_frmMeMDI.imgCaptura.Dispose()
            oCaptura.Dispose()
            m_bCapturaPantalla = True
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try


    End Sub

    Friend Sub AddTabForm(ByVal frm As WinForm)
        Try
            AddTabForm(frm, -1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Friend Sub oBusquedaSencilla_CloseMe()
        PanelBusquedaVisible = False
    End Sub

    Friend Sub toolBarMenu_ButtonClick(ByVal sender As Gui.Forms.WinToolbarButton, ByVal iButtonIndex As Integer, ByVal ev As EventArgs)
        ' Mirar si esta o no pulsado. Abrir o cerrar Busqueda Sencilla

        Try
            If sender.ButtonPushed Then
                With m_frmMeMDI.oBusquedaSencilla
                    ' Toolbar positions are fixed: 0 send and receive, 2 Expediente, 3
                    ' Colegiado, 4 Documento, 5 Presentacion. Reordering the buttons changes
                    ' what each one searches, and other indices do nothing when pushed.
                    Select Case iButtonIndex
                        Case 4
                            .EntidadABuscar = ComponentesDeServidor.TiposEntidadesBuscables.Documento
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)

                        Case 2
                            .EntidadABuscar = ComponentesDeServidor.TiposEntidadesBuscables.Expediente
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)

                        Case 3
                            .EntidadABuscar = ComponentesDeServidor.TiposEntidadesBuscables.Colegiado
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)

                        Case 5
                            .EntidadABuscar = ComponentesDeServidor.TiposEntidadesBuscables.Presentacion
                            PanelBusquedaVisible = True
                            LevantarBotonesToggleDistintosDelSeleccionado(iButtonIndex)

                        ' Send and receive does not raise the other buttons. The
                        ' obsolete-title check runs only when MenuEnviarRecibir returns True.
                        Case 0
                            PanelBusquedaVisible = False

                            'se envia y se recibe
                            If MenuEnviarRecibir() Then

                                'Una vez enviados y recibidos los documentos comprobamos si existen documentos con título obsoleto
                                PreguntarAbrirEnvioDocumentosEnvioCompletoObsoletos()

                            End If

                    End Select
                End With

            Else
                ' Raising any button hides the search panel, whichever entity it was showing.
                PanelBusquedaVisible = False

            End If

        Catch ex As BusinessException
            ' BusinessException passes through unlogged, like LogSavedException.
            Throw ex
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub LevantarBotonesToggleDistintosDelSeleccionado(ByVal iIndiceBotonSeleccionadoEnToolbar As Integer)
        Dim ioBucle As Integer
        Try

            ' Levantar los botones de tipo push distintos del seleccionado
            For ioBucle = 0 To m_frmMeMDI.toolBarMenu.ToolbarButtons.Count - 1
                ' Raising every other PushButton-style button makes them behave as one
                ' exclusive group. Buttons of other styles keep their state.
                If ioBucle <> iIndiceBotonSeleccionadoEnToolbar AndAlso _
                m_frmMeMDI.toolBarMenu.ToolbarButtons.Item(ioBucle).ButtonStyle = WinToolbarButton.WinToolBarButtonStyle.PushButton Then

                    m_frmMeMDI.toolBarMenu.ToolbarButtons.Item(ioBucle).ButtonPushed = False
                End If
            Next

            m_frmMeMDI.toolBarMenu.Refresh()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The button index is logged as context.
            LogClient.SaveErrorInRemoteLogFile(ex, CStr(iIndiceBotonSeleccionadoEnToolbar))
            Throw New LogSavedException()
        End Try

    End Sub

#End Region

End Class
