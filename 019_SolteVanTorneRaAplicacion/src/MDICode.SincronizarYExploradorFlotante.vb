' Runs the MDI form's synchronisation prompts, the locking and unlocking of menus, the
' registration of authorised colegiados, the token and PIN checks, the closing of tabs and the
' switching between the docked and the floating expediente explorer. All of it works on the shared
' m_frmMeMDI form, the m_pnlInicio start panel and the session values in EstadoDeUsuario. Closing
' the floating explorer first copies its contents into the docked explorer and then disposes it
' and sets m_oExplorador to Nothing. MenuVerOcultarExplorador relies on that Nothing to choose
' between the docked panel and the floating window. Most methods log unexpected errors remotely
' and rethrow them as LogSavedException, while event handlers and menu entry points show the error
' instead.
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.RegistroDocumental
Imports Generic.Resources
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client
Imports Generic.Security
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.TorneRa.Seguridad
Imports System.Configuration
Imports SolteVan.TorneRa.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.TorneRa.Entidades
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Sincronizacion
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.TorneRa.Avisos
Imports Generic.ServiceComponents

Partial Public Class MDICode


#Region "Private Members"
#End Region


#Region "FUNCIONES PRIVADAS"

    ''' <summary>
    ''' Asks whether to synchronise now that the initial data has been saved; only a Yes answer
    ''' starts MenuEnviarRecibir, and any other answer returns without action.
    ''' </summary>
    Private Sub PreguntarSiSincronizar()
        Try
            Dim sTexto As String
            sTexto = ResourcesPool.GetString("TextDatosInicialesGuardados")
            Dim iRespuesta As System.Windows.Forms.DialogResult
            iRespuesta = WinMsgForm.ShowQuestion(sTexto, Windows.Forms.MessageBoxButtons.YesNo)
            If iRespuesta = Windows.Forms.DialogResult.Yes Then
                MenuEnviarRecibir()
            End If
        Catch ex As LogSavedException
            ' An exception that has already been logged passes up unchanged so it is not logged
            ' twice; any other exception is written to the remote log and replaced by
            ' LogSavedException. Methods below that rethrow use the same pattern.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This overload does not force synchronisation, so the user gets both OK and Cancel.
    ''' </summary>
    Private Sub PreguntarSiSincronizarAntesAnadirNuevaInformacion()
        Try
            PreguntarSiSincronizarAntesAnadirNuevaInformacion(False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' With bObligar True the dialog offers only an OK button, so the user has no Cancel choice;
    ''' with False, Cancel skips synchronisation.
    ''' </summary>
    Private Sub PreguntarSiSincronizarAntesAnadirNuevaInformacion(ByVal bObligar As Boolean)
        Try
            Dim sTexto As String
            sTexto = ResourcesPool.GetString("TextAunNoSeHaSincronizado")

            Dim iRespuesta As System.Windows.Forms.DialogResult
            Dim TipoBoton As MessageBoxButtons
            If bObligar Then
                TipoBoton = MessageBoxButtons.OK
            Else
                TipoBoton = MessageBoxButtons.OKCancel
            End If
            iRespuesta = WinMsgForm.ShowQuestion(sTexto, TipoBoton)
            ' Only OK starts send/receive; Cancel or any other result leaves without
            ' synchronising.
            If iRespuesta = Windows.Forms.DialogResult.OK Then
                MenuEnviarRecibir()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub ActualizarExpedientes()
        Try
            m_pnlInicio.RecargarExpedientesRecientes()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region




    ''' <summary>
    ''' Turns the main menus, the toolbar and the docked explorer on or off together, including the
    ''' exit item, so passing False also blocks leaving through the menu.
    ''' MuestraPanelInicioExploradorTrasEnviarRecibir passes True to restore them.
    ''' </summary>
    Public Sub HabilitarMenusYBarra(ByVal bTipoDeHabilitacion As Boolean)
        Try
            Me.m_frmMeMDI.MenuAdministracion.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuVentana.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuHerramientas.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuArchivoNuevo.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuArchivoBuscar.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuArchivoColaVisado.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuArchivoSalir.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuEnviarRecibir.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuImportarExpediente.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuWebTORTAFEN.Enabled = bTipoDeHabilitacion
            Me.m_frmMeMDI.MenuAyuda.Enabled = bTipoDeHabilitacion


            Me.m_frmMeMDI.toolBarMenu.Enabled = bTipoDeHabilitacion
            ' The explorer control is switched through its own Activo property rather than
            ' Enabled.
            Me.m_frmMeMDI.UcExploradorExpedientes1.Activo = bTipoDeHabilitacion

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' IniciarFormulario returns the identity to register; 0 means nothing was chosen, and the form
    ''' is then disposed with no further action.
    ''' </summary>
    Private Sub IntroducirDatosAltaColegiadoAutorizado()
        Dim frmForm As FormFichaArquitectoAutorizado
        Dim iIdentidad As Integer

        Try
            frmForm = New FormFichaArquitectoAutorizado

            iIdentidad = frmForm.IniciarFormulario()

            If iIdentidad <> 0 Then

                'Comprobamos que no exista el arquitecto
                Dim oArq As New Arquitecto
                ' For a colegiado not yet known, the form is shown modally for full data entry,
                ' then the token image and menus are refreshed; for an existing one, only the
                ' form's data transactions run and the form is never shown.
                If oArq.ExisteColegiado(iIdentidad) = False Then
                    frmForm.ChangeColor()
                    frmForm.ChangeLanguage(ResourcesPool.Manager)
                    frmForm.StartPosition = FormStartPosition.CenterParent
                    frmForm.ControlBox = False
                    frmForm.Text = "Datos Arquitecto autorizado"
                    frmForm.ShowDialog()

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDatosAutorizados"))
                    ActualizarImagenToken()
                    RefrescarMenus()
                Else
                    frmForm.TransaccionesDeDatosArqAutorizado()
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextDatosAutorizados"))
                End If
            Else
                frmForm.Dispose()
                frmForm = Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Disposes the form on every path; in the zero-identity branch frmForm is already
            ' Nothing, so this guard skips a second Dispose.
            If Not frmForm Is Nothing Then
                frmForm.Dispose()
            End If
            frmForm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the identity stored on the token and returns whatever CompruebaIdentidadToken answers
    ''' for it.
    ''' </summary>
    Private Function bUsuarioDeTokenAutorizado() As Boolean
        Dim oGestAut As Autenticacion
        Dim iIdentidad As Integer
        Try
            oGestAut = New Autenticacion
            iIdentidad = oGestAut.DameIdEntidadDeToken()
            bUsuarioDeTokenAutorizado = oGestAut.CompruebaIdentidadToken(iIdentidad)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Restores the interface after send/receive: re-enables menus and recent expedientes, marks
    ''' the owner data as entered and reloads the recent list.
    ''' </summary>
    Private Sub MuestraPanelInicioExploradorTrasEnviarRecibir()
        Dim oBDCliente As New CacheBDCliente
        Try
            HabilitarMenusYBarra(True)
            m_pnlInicio.HabilitarExpedientesRecientes(True)
            m_pnlInicio.bDatosPropietarioIntroducidos = True
            m_pnlInicio.RecargarExpedientesRecientes()
            ' Layout is suspended while the explorer's code box is cleared and the explorer
            ' refreshed, so the changes are laid out once on ResumeLayout.
            Me.m_frmMeMDI.SuspendLayout()
            m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Text = ""
            m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Refresh()
            m_frmMeMDI.UcExploradorExpedientes1.Refrescar()
            Me.m_frmMeMDI.ResumeLayout()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBDCliente = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the digital delegation id from the application settings, looks up its code and stores
    ''' both in EstadoDeUsuario. A setting that is not a valid integer makes CInt throw; the error
    ''' is logged and shown here, not propagated, and EstadoDeUsuario keeps its earlier values.
    ''' </summary>
    Friend Sub AltaDelegacionTramiteTorneRa()
        Dim iIdCodigoDelegacion As Integer
        Dim ds As DataSet
        Dim oDelegacion As Delegacion
        Try
            oDelegacion = New Delegacion
            iIdCodigoDelegacion = CInt(ConfigurationSettings.AppSettings.Get(DELEGACION_DIGITAL))
            EstadoDeUsuario.DelegacionCodigo = oDelegacion.GetCodigoDelegacion(iIdCodigoDelegacion)
            EstadoDeUsuario.CodigoDelegacion = iIdCodigoDelegacion
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError, "")
        Finally
            oDelegacion = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Outermost handler for the users form: errors are shown here rather than rethrown, and a
    ''' LogSavedException also shows its message.
    ''' </summary>
    Private Sub m_frmGestionUsuariosTorneRa_AltaPersonaClick(ByVal bModoUsuario As Boolean) Handles m_frmUsuarios.AltaPersona
        Try
            Me.MenuNuevaPersona(bModoUsuario)
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro)
        End Try
    End Sub

    Private Sub m_frmGestionUsuariosTorneRa_AltaAutorizadoClick() Handles m_frmUsuarios.AltaAutorizado
        Try
            Me.MenuHerramientasAltaAutorizado_Click()
            ' The user list is reloaded so a newly added authorised user appears at once.
            Me.m_frmUsuarios.RefrescarUsuarios()
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultErrorSincro)
        End Try
    End Sub


    ''' <summary>
    ''' Removes the selected tab only when at least one tab exists; the Finally resets m_bCerrando
    ''' to False on every path.
    ''' </summary>
    Friend Sub CerrarPestania()

        Dim bok As Boolean
        Dim arrayGenericos As ArrayList

        Try
            If Me.m_frmMeMDI.tabctlpestanias.TabCount > 0 Then
                arrayGenericos = New ArrayList

                Dim wtpPestaniaActual As WinTabPage
                wtpPestaniaActual = Me.m_frmMeMDI.tabctlpestanias.TabPages(Me.m_frmMeMDI.tabctlpestanias.SelectedIndex)
                If Not wtpPestaniaActual Is Nothing Then
                    Me.m_frmMeMDI.tabctlpestanias.RemoveTab(wtpPestaniaActual)
                End If
            End If

        Catch ex As LogSavedException
            m_bCerrando = False
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            m_bCerrando = False
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_bCerrando = False
            arrayGenericos = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Asks for the PIN in a masked input box and returns True only when the user confirms with OK,
    ''' the answer is not blank after trimming and CheckPIN accepts it for the token opened here.
    ''' Success also sets EstadoDeUsuario.TokenValidado. Cancel returns False silently, while a
    ''' blank or wrong PIN shows TextPinIncorrecto and returns False.
    ''' </summary>
    Private Function ConfirmarPin()
        Dim frmInputBox As FormInputBox
        Dim sRespuesta As String
        Try
            frmInputBox = New FormInputBox
            frmInputBox.ResourceKeyForQuestion = "TextIntroduzcaPIN"
            frmInputBox.IsPassword = True
            frmInputBox.StartPosition = FormStartPosition.CenterParent
            frmInputBox.ResourceKeyForTitle = "TextFormInputBoxPIN"
            frmInputBox.ChangeLanguage(ResourcesPool.Manager)
            System.Windows.Forms.Application.DoEvents()
            Dim bRetorno As Boolean
            If frmInputBox.ShowDialog() = Windows.Forms.DialogResult.OK Then
                sRespuesta = frmInputBox.Respuesta
                bRetorno = True
            Else
                bRetorno = False
            End If
            ' The dialog is hidden and pending messages are processed before the token check, so
            ' the MDI form repaints without the dialog while CheckPIN runs.
            frmInputBox.Visible = False
            System.Windows.Forms.Application.DoEvents()
            frmInputBox.Refresh()
            Me.m_frmMeMDI.Refresh()
            If bRetorno Then
                Dim oAuth As New Authentication
                Dim hToken As Integer = oAuth.TokenOpen()

                ' AndAlso stops at a blank answer, so CheckPIN is never called with it.
                If Not sRespuesta.Trim() = "" AndAlso oAuth.CheckPIN(sRespuesta, hToken) Then
                    EstadoDeUsuario.TokenValidado = True
                    Return True
                Else
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextPinIncorrecto"))
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Closes and disposes the input box on every path, including the early returns above.
            frmInputBox.Close()
            frmInputBox.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Switches the docked explorer to management type and imports the floating explorer's content,
    ''' so whatever was loaded in the floating window is kept when it closes.
    ''' </summary>
    Private Sub ActualizarExpMDIConElementosExpFlotante(ByVal ucExploradorexpedientesFlotante As UcExploradorExpedientes)
        Dim oCACHEBDCliente As CacheBDCliente
        Dim oNodoSeleccionado As TreeNode
        Try
            m_frmMeMDI.UcExploradorExpedientes1.TipoExplorador = UcExploradorExpedientes.EnTipoExplorador.eTEGestion
            m_frmMeMDI.UcExploradorExpedientes1.ImportaContenidoDeExploradorTortafen(ucExploradorexpedientesFlotante)
        Catch ex As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, ex.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    ''' <summary>
    ''' Has an event-handler signature so it can be attached to a form event, and it is also called
    ''' directly. Contents are copied before Dispose because the floating control is destroyed with
    ''' its form. Setting m_oExplorador to Nothing is what makes MenuVerOcultarExplorador treat the
    ''' explorer as docked afterwards.
    ''' </summary>
    Friend Sub CerrarExploradorFlotante(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                ActualizarExpMDIConElementosExpFlotante(Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1)

                Me.m_frmMeMDI.m_oExplorador.Dispose()
                Me.m_frmMeMDI.m_oExplorador = Nothing
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Passes Nothing for both sender and arguments; the handler overload uses neither.
    ''' </summary>
    Private Sub CerrarExploradorFlotante()
        Dim e As EventArgs
        Dim sender As Object
        Try
            CerrarExploradorFlotante(sender, e)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Remembers whether the floating code box had focus, closes the floating window, toggles the
    ''' docked explorer and then puts focus back on the docked code box, so typing continues in the
    ''' matching field.
    ''' </summary>
    Private Sub CerrarExploradorFlotanteMenuVerOcultarExplorador()

        Dim bCodExpTieneFocus As Boolean
        Dim e As EventArgs
        Dim sender As Object
        Try
            If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                If Me.m_frmMeMDI.m_oExplorador.UcExploradorExpedientes1.WinTextBoxCodExp.Focused Then
                    bCodExpTieneFocus = True
                End If
            End If
            CerrarExploradorFlotante(sender, e)
            MenuVerOcultarExplorador()
            If bCodExpTieneFocus Then
                m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Focus()
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Keys pressed in the floating explorer: F11 alternates between minimised and sent behind the
    ''' MDI form, or restored and brought to the front; F2 closes the window only when it is not
    ''' minimised.
    ''' </summary>
    Private Sub ExploradorFlotanteKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.F11 Then
                If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                    If Me.m_frmMeMDI.m_oExplorador.WindowState <> FormWindowState.Minimized Then
                        Me.m_frmMeMDI.Refresh()
                        Me.m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Minimized
                        Me.m_frmMeMDI.m_oExplorador.SendToBack()
                        Me.m_frmMeMDI.Focus()
                    Else
                        Me.m_frmMeMDI.Refresh()
                        Me.m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Normal
                        Me.m_frmMeMDI.m_oExplorador.BringToFront()
                    End If
                End If
            End If

            ' For this exact KeyData value, which compares the key together with its modifier
            ' bits, the floating explorer is folded into the docked panel and the docked explorer
            ' is toggled, without the focus restore done by
            ' CerrarExploradorFlotanteMenuVerOcultarExplorador.
            If CInt(e.KeyData) = 65658 Then
                CerrarExploradorFlotante(sender, e)
                MenuVerOcultarExplorador()
            End If

            If e.KeyCode = Keys.F2 Then
                If Not Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                    If Me.m_frmMeMDI.m_oExplorador.WindowState <> FormWindowState.Minimized Then
                        Me.m_frmMeMDI.m_oExplorador.Close()
                    End If
                End If
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Without a floating window it shows, hides or first sizes the docked panel; with one, it
    ''' toggles that window between minimised and normal. The wait cursor is reset in Finally on
    ''' every path.
    ''' </summary>
    Friend Sub MenuVerOcultarExplorador()
        Dim bShowFlotante As Boolean

        Try
            Me.m_frmMeMDI.Cursor = Cursors.WaitCursor

            If Me.m_frmMeMDI.m_oExplorador Is Nothing Then
                'mostramos / ocultamos
                If Me.m_frmMeMDI.WinPanelExplorador.Width = 0 Then
                    InicializarTamañoExploradorSegunResolucion()
                    'comprobamos el ancho, si es 0 ...
                    If Me.m_frmMeMDI.WinPanelExplorador.Width > 0 Then
                        bShowFlotante = True
                    Else
                        Me.MenuVerExploradorExpedientesFlotante()
                    End If
                Else
                    ' When the panel is already sized, its visibility is flipped and the splitter
                    ' is enabled only while the panel is visible, so a hidden panel cannot be
                    ' dragged open.
                    Me.m_frmMeMDI.WinPanelExplorador.Visible = Not Me.m_frmMeMDI.WinPanelExplorador.Visible
                    Me.m_frmMeMDI.WinSplitterExplorador.Enabled = Me.m_frmMeMDI.WinPanelExplorador.Visible
                    EstablecerTamañosSegunVisibilidadExplorador(Me.m_frmMeMDI.WinPanelExplorador.Visible)
                End If

                If bShowFlotante Then
                    m_frmMeMDI.UcExploradorExpedientes1.ControlesSegunModo(Me.m_frmMeMDI.UcExploradorExpedientes1.Modo)
                    m_frmMeMDI.UcExploradorExpedientes1.Focus()
                    EstablecerTamañosSegunVisibilidadExplorador(True)
                    Me.m_frmMeMDI.WinPanelExplorador.Visible = True
                    Me.m_frmMeMDI.WinSplitterExplorador.Enabled = Me.m_frmMeMDI.WinPanelExplorador.Visible
                    Me.m_frmMeMDI.UcExploradorExpedientes1.Visible = True
                    ' Focus follows Modo: with 0 it goes to the expedientes tree, or to the code
                    ' box when no node is selected; with 1 it goes to the documents tree. Any
                    ' other value keeps the focus set earlier on the control.
                    If Me.m_frmMeMDI.UcExploradorExpedientes1.Modo = 0 Then
                        If Me.m_frmMeMDI.UcExploradorExpedientes1.TreeView.SelectedNode Is Nothing Then
                            Me.m_frmMeMDI.UcExploradorExpedientes1.Focus()
                            Me.m_frmMeMDI.UcExploradorExpedientes1.WinTextBoxCodExp.Focus()
                        Else
                            Me.m_frmMeMDI.UcExploradorExpedientes1.TreeView.Focus()
                        End If
                    ElseIf Me.m_frmMeMDI.UcExploradorExpedientes1.Modo = 1 Then
                        Me.m_frmMeMDI.UcExploradorExpedientes1.TreeViewDocs.Focus()
                    End If
                End If
            Else
                ' The floating window exists, so the docked panel is left alone and the window
                ' alternates between minimised and normal, matching the F11 key.
                If Me.m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Minimized Then
                    Me.m_frmMeMDI.Refresh()
                    Me.m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Normal
                    Me.m_frmMeMDI.m_oExplorador.BringToFront()
                Else
                    Me.m_frmMeMDI.Refresh()
                    Me.m_frmMeMDI.m_oExplorador.WindowState = FormWindowState.Minimized
                    Me.m_frmMeMDI.m_oExplorador.SendToBack()
                    Me.m_frmMeMDI.Focus()
                End If

            End If
        Catch exLog As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, exLog.Message)
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        Finally
            Me.m_frmMeMDI.Cursor = Cursors.Default
        End Try
    End Sub
End Class
