Imports System.Security
Imports System.Security.Permissions
Imports System.IO
Imports System.Threading
Imports System.Text
Imports Gui.Forms
Imports Generic.UtilityForms
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.ServiceComponents.Wrapper
Imports Generic.Xml
Imports Generic.Security
Imports Generic.Security.Client
Imports Generic.AppUpdater
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.TorneRa
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.TorneRa.Avisos
Imports SolteVan.TorneRa.ColasTrabajo
Imports SolteVan.TorneRa.RegistroDocumental
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.TorneRa.Seguridad


''' ----------------------------------------------------------------------------------------------------
''' <summary>
''' 	MDICode For Form MDI
''' 	This Class Handles All Events, Tasks Related To The Form.
''' 	Code Can Be Added In Any Partial Class File.
''' </summary>
''' <remarks>
''' </remarks>
''' ----------------------------------------------------------------------------------------------------
Partial Public Class MDICode

#Region " Private Fields "

#End Region

    Private Sub m_oControladorToken_TokenIntroducido() Handles m_oControladorToken.TokenIntroducido
        Dim oEntidad As New Entidad
        Try
            Dim bTokenCaducado As Boolean
            Dim oTipo As TiposEntidadesCertificadorasReconocidas

            Dim iIdEntidad As Integer
            Dim sNifToken As String
            Dim oCertificado As New CertificadoTORTAFEN

            Dim oAdmin As ComponentesDeServidor.Seguridad.AdminSeguridad

            ' Only TokenCertificadoPropiedadesLeidas changes when the certificate cannot be
            ' read. The other token fields keep their previous values, and the toolbar is
            ' still repainted from them below.
            EstadoDeUsuario.TokenCertificadoPropiedadesLeidas = oCertificado.GetPropiedadesCertificadoToken(oTipo, sNifToken, bTokenCaducado)

            If EstadoDeUsuario.TokenCertificadoPropiedadesLeidas Then
                ' An empty NIF skips the lookup, so iIdEntidad stays 0 and the token state is
                ' cleared in the last branch.
                If sNifToken <> "" Then
                    oEntidad.ExisteNIF(sNifToken, iIdEntidad)
                End If
                If iIdEntidad <> 0 Then
                    EstadoDeUsuario.TokenIdEntidad = iIdEntidad
                    EstadoDeUsuario.TokenNif = sNifToken
                    ' The token belongs to the logged-in user's entity, so it counts as
                    ' introduced and authorised only if it has not expired. An expired own
                    ' token later shows the forbidden image.
                    If iIdEntidad = EstadoDeUsuario.IdEntidadUsuario Then
                        If bTokenCaducado = False Then
                            EstadoDeUsuario.TokenIntroducido = True
                            EstadoDeUsuario.TokenIntroducidoAutorizado = True
                            EstadoDeUsuario.TokenCaducado = 0
                        Else
                            EstadoDeUsuario.TokenIntroducido = False
                            EstadoDeUsuario.TokenIntroducidoAutorizado = False
                            EstadoDeUsuario.TokenCaducado = 1
                        End If
                        EstadoDeToken.CertificadoRegistradoEnWindows = 0
                    Else
                        ' The token belongs to another known entity. It is not marked as
                        ' introduced, but it stays authorised, so ActualizarImagenToken shows
                        ' the inserted image with that NIF rather than the forbidden one.
                        EstadoDeUsuario.TokenIntroducido = False
                        EstadoDeUsuario.TokenIntroducidoAutorizado = True
                        EstadoDeUsuario.TokenValidado = False
                        If bTokenCaducado = False Then
                            EstadoDeUsuario.TokenCaducado = 0
                        Else
                            EstadoDeUsuario.TokenCaducado = 1
                        End If
                        EstadoDeToken.CertificadoRegistradoEnWindows = 0

                    End If
                Else
                    ' The NIF matched no entity. Clearing TokenNif and TokenIdEntidad makes
                    ' ActualizarImagenToken fall through to the extracted-token image.
                    EstadoDeUsuario.TokenNif = ""
                    EstadoDeUsuario.TokenIdEntidad = 0
                    EstadoDeUsuario.TokenIntroducido = False
                    EstadoDeUsuario.TokenIntroducidoAutorizado = False
                    EstadoDeUsuario.TokenPropietarioIntroducido = False
                    EstadoDeUsuario.TokenValidado = False
                    EstadoDeToken.CertificadoRegistradoEnWindows = 0

                End If
            End If
            ' This runs on every path, including when the certificate could not be read.
            ActualizarImagenToken()
        Catch ex As LogSavedException
            ' An exception that is already logged is rethrown unchanged, so it is written to
            ' the remote log only once. Any other exception is logged here and then wrapped.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage.ToString)
            Throw New LogSavedException(ex.Message, ex)
        Finally
            oEntidad = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Actualiza el control que muestra el estado de login del token en la toolbar.
    ''' </summary>
    ''' <remarks>Debe verse como representación de un
    ''' estado. No desencadena lógica alguna de la aplicación.</remarks>
    ''' BUG INT-00274
    Private Sub ActualizarImagenToken()
        Dim bTokenTortafen As Boolean
        Dim bUsuarioConectado As Boolean
        Dim oAUtenticacion As New EvlaRex.Seguridad.Autenticacion
        Try
            '------------ Interfaz ---------------
            m_frmMeMDI.labelEstadoToken.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorPanelToolBar)
            ' The colours are reapplied on every refresh, because this method is also called
            ' outside MDI_Load.
            m_frmMeMDI.labelUsuario.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorPanelIzquierda)

            '-------------------------------------
            bUsuarioConectado = False
            'Capturamos el evento si el usuario está conectado.
            If Me.m_oControladorToken.EstadoDelToken = GestorToken.EstadoToken.Introducido Then
                bTokenTortafen = bEsTokenTortafen()
                If bTokenTortafen Then
                    If EstadoDeUsuario.TokenIntroducido AndAlso bTokenTortafen Then
                        m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_INTRODUCIDO
                        m_frmMeMDI.labelEstadoToken.Text = EstadoDeUsuario.TokenNif
                        bUsuarioConectado = True
                    ElseIf EstadoDeUsuario.TokenNif <> "" AndAlso bTokenTortafen Then
                        If EstadoDeUsuario.TokenIdEntidad <> 0 AndAlso EstadoDeUsuario.TokenIdEntidad = EstadoDeUsuario.IdEntidadUsuario And _
                                            EstadoDeUsuario.TokenCaducado = 0 Then
                            m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_INTRODUCIDO
                            m_frmMeMDI.labelEstadoToken.Text = EstadoDeUsuario.TokenNif
                            bUsuarioConectado = True
                        Else
                            If EstadoDeUsuario.TokenIntroducidoAutorizado Then
                                m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_INTRODUCIDO
                            Else
                                m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_ERRONEO

                            End If
                            m_frmMeMDI.labelEstadoToken.Text = EstadoDeUsuario.TokenNif
                            bUsuarioConectado = False
                        End If
                    Else
                        m_frmMeMDI.pictureToken.ResourceKeyForImage = KEY_IMAGEN_TOKEN_EXTRAIDO
                        m_frmMeMDI.labelEstadoToken.ResourceKeyForText = KEY_TEXTO_TOKEN_OUT
                        ' Setting ResourceKeyForText alone does not change the label.
                        ' ChangeLanguage resolves the key for the current language.
                        m_frmMeMDI.labelEstadoToken.ChangeLanguage(ResourcesPool.Manager)
                    End If
                Else
                    m_frmMeMDI.pictureToken.ResourceKeyForImage = "img_icono_vacio"
                    m_frmMeMDI.labelEstadoToken.ResourceKeyForText = "TextVacio"
                    m_frmMeMDI.labelEstadoToken.ChangeLanguage(ResourcesPool.Manager)
                End If

            Else
                'Capturamos el evento si el usuario NO está conectado.
                m_frmMeMDI.pictureToken.ResourceKeyForImage = "img_icono_vacio"
                m_frmMeMDI.labelEstadoToken.ResourceKeyForText = "TextVacio"
                m_frmMeMDI.labelEstadoToken.ChangeLanguage(ResourcesPool.Manager)
            End If
            ' This resolves whichever image key the branches above set.
            m_frmMeMDI.pictureToken.ChangeLanguage(ResourcesPool.Manager)

            m_frmMeMDI.labelUsuario.Text = ResourcesPool.GetString("textusuario") & ": " & EstadoDeUsuario.UsuarioConectado
        Catch olex As LogSavedException
            Throw olex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs in Finally, so the user label is shown even when the status update fails.
            m_frmMeMDI.labelUsuario.Visible = True
        End Try
    End Sub

    ''' <summary>
    ''' Carga un idioma de la aplicación
    ''' </summary>
    ''' <param name="iLanguage"></param>
    ''' <remarks>Lanzará una excepción si los datos son incorrectos.</remarks>
    Friend Sub CargarIdioma(ByVal iLanguage As LanguagesClass.Languages)
        ' Errors are reported to the user and not rethrown, so the caller carries on after a
        ' failed language load.
        Try
            ResourcesPool.LoadLanguage(iLanguage)

        Catch olex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, olex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage.ToString)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ResourcesPool.GetString("TextErrCargarIdioma") & ResourcesPool.ActualLanguage.ToString)
        End Try
    End Sub

    Friend Sub MDI_Load()
        Dim oCmd As IDbCommand
        Dim iPropietario As Integer
        Dim bResult As Boolean
        Dim EntidadCorrecta As Boolean

        Try


            Dim oHilo As System.Threading.Thread
            Dim oAdmin As ComponentesDeServidor.Seguridad.AdminSeguridad
            Dim oPerformance As New Generic.ServiceComponents.Stopwatch

            oPerformance = New Stopwatch

            InicializarEstilo()

            Me.m_frmMeMDI.Refresh()
            '-------------------------------------

            m_frmMeMDI.Cursor = System.Windows.Forms.Cursors.WaitCursor

            InicializarImageList()

            ' iPropietario is still 0 here. Its value is only read from DBCentral further
            ' down.
            InicializarPanelInicio(iPropietario)

            '' Se añade para que en el formulario mde la colección de 
            '' formularios tengan una referencia que le permita buscar 
            '' formularios por la colección. Se crea una propiedad
            '' promocionada que actualiza dicha colección.
            m_frmMeMDI.CommonInit()


            ' CInt of a missing setting gives 0. A non-numeric value throws, and the outer
            ' handler then disposes the main window.
            m_iNumeroResultadosPorPagina = CInt(Configuration.ConfigurationSettings.AppSettings.Get("TamañoPaginaBusqueda"))
            m_frmMeMDI.oBusquedaSencilla.ResultadosPorPagina = m_iNumeroResultadosPorPagina


            '------------------ Comprobación de lector --------------------
            If m_oControladorToken.EstadoDelToken = GestorToken.EstadoToken.Introducido Then
                ' The token handler is called directly so that a token already connected at
                ' startup gets the same state checks as one inserted later.
                m_oControladorToken_TokenIntroducido()
            End If
            '--------------------------------------------------------------


            oCmd = SolteVan.ComponentesDeServidor.Consultas.dbCmdSelectDatosInicialesPropietario()
            ' A value of 0 means the owner's data has not been entered yet. That case is
            ' handled after the window is shown.
            iPropietario = CType(Database("DBCentral").GetScalarFromQuery(oCmd), Integer)
            ' Set to True whatever iPropietario turns out to be.
            m_pnlInicio.bDatosPropietarioIntroducidos = True
            ActualizarImagenToken()
            m_frmMeMDI.ChangeLanguage(ResourcesPool.Manager)
            m_frmMeMDI.Refresh()
            ' The window is sized and placed on the primary screen's working area before it is
            ' maximised.
            m_frmMeMDI.Size = Screen.PrimaryScreen.WorkingArea.Size
            m_frmMeMDI.Top = 0
            m_frmMeMDI.Left = 0
            m_frmMeMDI.WindowState = FormWindowState.Maximized
            m_frmMeMDI.Refresh()
            '------------------------

            m_pnlInicio.HabilitarExpedientesRecientes(True)
            Me.m_pnlInicio.RecargarExpedientesRecientes()

            '--------------------------
            '' Lanzar el hilo Process Killer de TorneRa (Versión 1.1 o anterior).

            oPerformance.Start()
            ' 1- Creamos la referencia del método que creará el hilo 
            Dim mEliminadorProcesos As New Threading.ThreadStart( _
                    AddressOf HiloEliminadorTorneRa)
            ' The thread does not touch the form, so it can run alongside the rest of the
            ' load.
            oHilo = New System.Threading.Thread(mEliminadorProcesos)
            oHilo.Name = "MNProcessKiller TorneRa"
            ' marcamos el hilo como background. Cuando los hilos 
            '          background terminan, el tiempo de ejecución de .NET 
            '          detiene el proceso, independientemente de si hay hilos 
            '          en background en ejecución o no.
            oHilo.IsBackground = True
            ' A background thread does not keep the process alive when the window closes.
            ' Lowest priority keeps it from slowing the UI during startup.
            oHilo.Priority = Threading.ThreadPriority.Lowest
            'e iniciamos el hilo
            oHilo.Start()
            oPerformance.Stop("MDICode: Arranque del hilo eliminador de proceso app.start")
            '' Fin Lanzar el hilo Process Killer de TorneRa (Versión 1.1 o anterior).

            GenerarMenuVentana()

            m_bCapturaPantalla = True

            'Recuperamos del registro si debe verse o no el explorador
            'Y Buscamos cuanto tamaño tiene la pantalla que tiene el usuario.
            'Para asi adaptar el tamaño del  explorador
            Dim oCache As New CacheBDCliente
            ' The explorer is shown unless the cached attribute says otherwise. A missing
            ' attribute is stored as "1", so the next start reads the same default.
            Dim sExplorador As String = oCache.DameValorDeAtributo("VerExploraradorTortafenInicioAplicacion")
            If sExplorador = "" Then
                oCache.ActualizaValorDeAtributo("VerExploraradorTortafenInicioAplicacion", "1")
                sExplorador = "1"
            End If

            m_frmMeMDI.ResumeLayout()
            If sExplorador = "1" Then
                ' The width starts at 0 because InicializarTamañoExploradorSegunResolucion
                ' sets the real width just after.
                m_frmMeMDI.WinPanelExplorador.Width = 0
                m_frmMeMDI.WinPanelExplorador.Visible = True
                m_frmMeMDI.WinPanelExplorador.Refresh()
                m_frmMeMDI.WinSplitterExplorador.Enabled = m_frmMeMDI.WinPanelExplorador.Visible

                m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Text = ""
            End If

            'Nos adapatamos al tamaño de la pantalla del usuario.
            InicializarTamañoExploradorSegunResolucion()

            m_frmMeMDI.WinLabelBarra.Text = "|"
            m_frmMeMDI.WinLabelBarra2.Text = "|"

            ActualizarImagenToken()

            SustituirEjecutableFramework1()

            ' With no owner, the user is asked for the owner's data. A user who has synced
            ' before, with a positive entity id or a negative id as a non-architect, gets no
            ' prompt. Everyone else is asked to sync first, but only when InstalacionFirma is
            ' set.
            If iPropietario = 0 Then
                IntroducirDatosColegiadoPropietario()
            ElseIf EstadoDeUsuario.FechaUltimaSincro <> "" And (EstadoDeUsuario.IdEntidadUsuario > 0 OrElse (EstadoDeUsuario.IdEntidadUsuario < 0 And EstadoDeUsuario.UsuarioConectadoEsArquitecto = False)) Then

            Else
                If EstadoDeUsuario.InstalacionFirma <> "" Then
                    PreguntarSiSincronizarAntesAnadirNuevaInformacion()
                End If
            End If

            m_frmMeMDI.KeyPreview = True

            ' m_bLoad is set before the window becomes visible, so handlers that fire on
            ' showing see the load as finished.
            Me.m_bLoad = True
            m_frmMeMDI.Visible = True

            RefrescarMenus()
            'El panel de inicio tendrá el foco de inicio de la aplicación.
            m_pnlInicio.Focus()

            'Comprobaciones primer comienzo de la aplicación:
            ComprobarVigenciaCertificadoToken()

            If EstadoDeUsuario.InstalacionFirma <> "" Then

                ' Tracing starts only when ActivarTraza is exactly 1. A missing setting gives
                ' 0, and a non-numeric one throws into the handler that disposes the window.
                If CDbl(Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza")) = 1 Then
                    RunThreadLLamadaInicialServidor()
                End If

            End If


        Catch oLog As LogSavedException
            ' Any failure during load closes the main window after the error message is shown.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oLog.Message)
            m_frmMeMDI.Dispose()
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
            m_frmMeMDI.Dispose()
        Finally
            m_frmMeMDI.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub

    Private Sub HiloEliminadorTorneRa()
        Try
            'Matamos los posible procesos que pueda haber de TorneRa
            'Para no tener problemas con los Updates.
            Dim oPerformance As New Generic.ServiceComponents.Stopwatch
            oPerformance.Start()
            Try
                ''TorneRa o TorneRa.App En la versión reescrita de Visual y Framework .Net 2.
                If Utilities.IsProcessRunning("TorneRa") Then
                    ' Any process with this name is killed so that it cannot interfere with
                    ' updates. A failure here is swallowed so that the timing is still
                    ' recorded.
                    Utilities.KillProcess("TorneRa", True)
                End If

            Catch ex As Exception

            End Try
            oPerformance.Stop("KillProcess TorneRa")
        Catch olog As Generic.Log.LogSavedException
            'No grabamo ningún log.
        Catch ex As Exception
            ' This runs on the background thread, so it only logs and never shows a message.
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Debe ser lanzado desde el Load del formulario principal. Antes que cualquier
    ''' nuevo formulario.
    ''' </summary>
    ''' <remarks>Si se ve necesario puede reimplementarse usando FormManager para buscar
    ''' el formulario principal.</remarks>
    Friend Sub PreguntarAbrirEnvioDocumentosEnvioCompletoObsoletos()
        Dim dTableEnvios As DataTable
        Dim oDoc As New Documento
        Dim fechaEntradaNuevoCalculo As Date

        Dim oFormSeleccionAvisos As FormSeleccionElementos
        Dim oMej As MejoraEnviarRecibir
        Try
            '--------------------------------------
            'Avisamos de los expediente con la comprobación nueva trámites modificado
            'Versión 0.7 (02/07/2010)
            'Mantis 0000605
            'Evitamos que aparezca 2 veces el formulario

            If Utilidades.DameValorDeAtributo("AvisarRetenerDocumentosObsoletos") = "0" Then
                'Indicamos que no haga mas falta realizar esta comprobación
                Utilidades.ActualizaValorDeAtributo("AvisarRetenerDocumentosObsoletos", "1")
                Try
                    ' A missing or unparsable setting falls back to the fixed date below.
                    ' CDate parses both with the current culture.
                    fechaEntradaNuevoCalculo = CDate(Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculo"))
                Catch ex As Exception
                    fechaEntradaNuevoCalculo = CDate("01/03/2010")
                End Try


                dTableEnvios = oDoc.DameDocumentosConEnvioCompletoDeDocumentosConTituloObsoletoEnTramite(fechaEntradaNuevoCalculo).Tables(0)
                ' With no matching documents, no dialog is shown, but the flag is still set to
                ' "1".
                If dTableEnvios.Rows.Count > 0 Then

                    oFormSeleccionAvisos = New FormSeleccionElementos(dTableEnvios, True, ResourcesPool.GetString("TextLeyendaAvisoAbrirEnvioDeDocumentosConTituloObsoletoEnTramite"), New String() {"Abrir Envío"})
                    oFormSeleccionAvisos.ChangeLanguage(ResourcesPool.Manager)
                    oFormSeleccionAvisos.BringToFront()
                    ' Only OK applies the selection. Any other result leaves the documents
                    ' untouched.
                    If oFormSeleccionAvisos.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        Me.m_frmMeMDI.Refresh()
                        oFormSeleccionAvisos.AceptarCambios()
                        oMej = New MejoraEnviarRecibir
                        Dim strNif As String
                        Dim strToken As String
                        ' strNif and strToken are sent to the marking step only when this
                        ' call succeeds.
                        If Util_EnviarRecibir.bComprobarAutenticacion(strNif, strToken) AndAlso oMej.MarcarDocumentosComoPendienteModificacionTecnica(strNif, strToken, oFormSeleccionAvisos.dTableSeleccion) Then
                            ' The send/receive window opens only if the marking succeeded.
                            Me.MenuEnviarRecibir()
                        End If

                    Else
                        'Cancelamos el envió cuando me ha dicho que no
                    End If
                End If
            End If

        Catch olog As LogSavedException
            'No grabamo ningún log.

        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex, ResourcesPool.ActualLanguage.ToString)
        Finally
            oMej = Nothing
            If oFormSeleccionAvisos IsNot Nothing Then oFormSeleccionAvisos.Dispose()
            'Evitamos que aparezca 2 veces el formulario
            Utilidades.ActualizaValorDeAtributo("AvisarRetenerDocumentosObsoletos", "1")

        End Try
    End Sub

    Private Sub InicializarEstilo()
        Dim oEstilo As WinStyle
        Try
            ' Inicializca el estilo a usar en toda la aplicación.
            oEstilo = New WinStyle
            oEstilo.BorderColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorPanelRedondoBorde)
            oEstilo.FillColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorPanelRedondo)

            ' Stored globally for every form to use. MDI_Load calls this first, before any
            ' panel is built.
            EvlaRex.Constantes.oEstilo = oEstilo

            'efine el estilo de toda la aplicación (Colores.ColorPanelRedondo).
            m_frmMeMDI.labelUsuario.BackColor = Utilities.ColorStringToRGB(Gui.Forms.ColoresDeUsuario.ColorPanelIzquierda)

        Catch olog As LogSavedException
            Throw olog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    Friend Sub RefrescarMenus()
        Try


            ' With no sync yet, only the plain caption is shown. After a sync, an architect or
            ' a user with an introduced token gets the user name in the caption. Any other
            ' user is labelled as a non-architect.
            If EstadoDeUsuario.FechaUltimaSincro <> "" Then
                If EstadoDeUsuario.UsuarioConectadoEsArquitecto Or EstadoDeUsuario.TokenIntroducido Then
                    ' An architect with a non-positive entity id and no introduced token gets
                    ' the plain caption.
                    If (EstadoDeUsuario.IdEntidadUsuario > 0 Or EstadoDeUsuario.TokenIntroducido) Then
                        m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa") & " (Usuario: " & EstadoDeUsuario.UsuarioConectado & ")"
                    Else
                        '---- Si bien el arquitecto es el mismo que el Propietario
                        m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa")
                    End If
                Else
                    m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa") & " (Usuario " & ResourcesPool.GetString("TextNo").ToLower() & " " & ResourcesPool.GetString("TextArquitecto") & ": " & EstadoDeUsuario.UsuarioConectado & ")"
                End If

            Else
                m_frmMeMDI.Text = ResourcesPool.GetString("TextCaptionMDITorneRa")
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
