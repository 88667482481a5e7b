' Handles the event handlers and menu actions of a form that edits an official-work document's
' technical data and its fee calculation ("baremación"). Refrescar reloads the data in a fixed
' order with m_bLanzarEventos cleared, so handlers guarded by that flag do not recalculate while
' controls are being refilled. The menu methods switch the form between edit and consult modes,
' delete or confirm the baremación, and recalculate fees from the Ca, CaAnual, Pmb and hr
' textboxes. They also open related forms by raising FormShow. Lower methods log unexpected
' exceptions remotely and rethrow them as LogSavedException, and the UI event handlers catch that
' exception and only display it.
Imports System.Configuration
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor

Partial Public Class FormObraOficialAportacionesCode



#Region "Control del formulario"


    'Para refrescar los datos

    Friend Sub buttonCalcHr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Acts only once the owning form's m_bFormLoad flag is set, so clicks during loading are
        ' ignored; hr is shown first and then the screen is recalculated from it.
        Try
            If m_oFrm.m_bFormLoad Then
                MuestraHr()
                RecalcularEnPantalla()
            End If
        Catch oEx As LogSavedException
            ' A LogSavedException has already been written to the remote log further down the
            ' chain, so only its message is shown; any other exception is logged here first and
            ' then shown with the default text alone.
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub textbohb_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Pressing Enter in the box runs the same hr display and recalculation as the button, but
        ' without checking m_bFormLoad.
        Try
            If e.KeyCode = Windows.Forms.Keys.Enter Then
                MuestraHr()
                RecalcularEnPantalla()
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    'Para el tema del IVA del Total
    Friend Sub checkboxIva_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If m_oFrm.m_bFormLoad And m_bLanzarEventos Then
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub radio4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If m_oFrm.m_bFormLoad And m_bLanzarEventos Then
                ' Swaps tokens in the label text that end in ";" to "4;": both a "7;" token and
                ' the PORCEN_IVA token are rewritten, so "x 7;" becomes "x 4;", while a number at
                ' the end of the text with no semicolon is left unchanged.
                m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, 7 & ";", 4 & ";")
                m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_IVA & ";", 4 & ";")
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try

    End Sub

    Friend Sub radio7_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If m_oFrm.m_bFormLoad And m_bLanzarEventos Then
                ' Mirror of radio4: the "4;" token and the PORCEN_IVA token both become "7;", e.g.
                ' "x 4;" turns into "x 7;".
                m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, 4 & ";", 7 & ";")
                m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_IVA & ";", 7 & ";")
            End If
        Catch oEx As LogSavedException
            WinMsgForm.ShowError(ResourcesPool.DefaultError, oEx.Message)
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            WinMsgForm.ShowError(ResourcesPool.DefaultError)
        End Try
    End Sub

    Friend Sub Refrescar()

        Try

            ' Events stay off while the controls are refilled so handlers guarded by
            ' m_bLanzarEventos do not recalculate on half-loaded data; the Finally block turns
            ' them back on even if loading fails.
            m_bLanzarEventos = False

            ' (1) Recoger datos del documento

            'Así nos ahorramos en todos los momentos poner la delegacion del expediente
            DameDatosTecnicosEdificacionObraOficial()

            ' Needs at least one row in Baremacion_Documentos. A null Fecha_Entrada is replaced by
            ' Now, so a document without an entry date gets the configured FactorNuevoBaremo
            ' whenever today is on or after m_dtFechaInicialNuevoBaremo; earlier dates use 1.0,
            ' which leaves amounts unscaled.
            If IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)("Fecha_Entrada"), Now) >= m_dtFechaInicialNuevoBaremo Then
                m_dFactorNuevoBaremo = System.Configuration.ConfigurationSettings.AppSettings("FactorNuevoBaremo")
            Else
                m_dFactorNuevoBaremo = 1.0
            End If

            ComprobarDatosTecnicos()

            ' With stored official-work technical data, the type and the coefficient date come
            ' from the first row of that table; otherwise type 1 and today's date are used as
            ' defaults.
            If m_bHayDatosTecnicosObraOficial Then

                m_iTipo = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL).Rows(0)("Id_Tipo")
                ObtenerCoeficientesCaAplicacion(m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL).Rows(0)("FECHA"))

            Else
                m_iTipo = 1
                ObtenerCoeficientesCaAplicacion(Now)
            End If

            VisibilidadControlesSegunTipoBaremacion()


            ' Controls are filled first, then the menu and confirmation checks and label texts are
            ' applied, and finally every section is put back into consult mode with the
            ' calculation controls shown for the current type.
            RellenarDatosTecnicosObraOficialDocumento()
            RellenarDatosTecnicos()
            RellenarDatosTecnicosObraOficialEstados()
            RellenarControlesBaremacion()

            ComprobarMenuDatosEconomicosVisado()
            ComprobarConfirmacionBaremacion()
            ConfigurarTextoLabelsSegunBaremacion()
            ModoConsultaBaremacion()
            ModoConsultaDatosTecnicosObraOficial()
            ModoConsultaDatosTecnicosestados()
            VisibilidadTextboxsLabelsChecksParaCalculoSegunTipoBaremacion()

            m_bLanzarEventos = True

            ' Ends any manual fee edit started by MenuHonorariosManuales, since the reload has
            ' overwritten those values.
            m_bEditandoHonorarios = False

        Catch oEx As LogSavedException

            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Wrapping in LogSavedException after logging tells callers higher up that the error
            ' is already recorded, so they only display it.
            Throw New LogSavedException
        Finally
            m_bLanzarEventos = True
        End Try

    End Sub

#End Region


#Region "Menus securizados"

    Friend Sub MenuEditarDatosTecnicosEdificacion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim bEntrar As Boolean
        Dim oDoc As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        ' And binds tighter than OrElse, so entry is allowed when TORNERA is off, when the user is
        ' "userwebcall" (case-insensitive), or when TORNERA is on and DameDocumentosEnvioCompleto
        ' returns 0. The server count is only queried in the last case; any other count shows the
        ' complete-submission message instead.
        Try
            'Metido para que en estudio estos datos solo los puedan dar los Web
            If Not (SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") _
                OrElse SolteVan.ComponentesDeServidor.Constantes.TORNERA _
                And oDoc.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0 Then
                ' (1) Obtener estado actual de los datos técnicos

                DameDatosTecnicosEdificacionObraOficial()

                ComprobarDatosTecnicos()

                'PROD-2544 al hacer pulsar sobre 'editar' en los datos económicos se muestra mensaje de documento cobrado
                bEntrar = True

                ' For a document already marked as cobrado the user must answer Yes; any other
                ' answer leaves every section in consult mode.
                If m_bDocumentoCobrado Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bEntrar = False
                    End If
                End If

                If bEntrar Then

                    ' (2) Poner en modo de edición los datos técnicos

                    ModoEdicionDatosTecnicosObraOficial()
                    ' Technical data, states and baremación are all switched to edit mode, and
                    ' visibility by type is applied after the modes are set.
                    ModoEdicionDatosTecnicosEstados()
                    ModoEdicionBaremacion()

                    VisibilidadControlesSegunTipoBaremacion()

                End If
            Else
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Private Sub VolverAFormularioActual()

        Try
            ' Builds a fresh technical-data form from the identifiers held by the current form,
            ' and the host shows it through FormShow.
            Dim oForm As New FormDatosTecnicosEdificacion(m_oFrm.IdExpediente, m_oFrm.IdDocumento, m_oFrm.ExpedienteCodigo, m_oFrm.IdTipoTrabajo, m_oFrm.TipoFormato, m_oFrm.EnvioCompleto, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)

            RaiseEvent FormShow(oForm, True)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuEliminarDatosTecnicosEdificacion()

        ' Deletion is only allowed while the document is neither tramitado nor cobrado; otherwise
        ' a message is shown, with cobrado checked first, so a document in both states gets the
        ' cobrado message.
        Try

            ' (2) Eliminar Baremacion

            If Not m_bDocumentoTramitado And Not m_bDocumentoCobrado Then

                ' Without an existing baremación nothing happens and no message is shown.
                If m_bHayBaremacion Then

                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_BAREMACION_ELIMINAR), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                        Dim oBase As New SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos
                        ' After the server deletion, the local dataset and controls are reset with
                        ' events off so the reset does not trigger recalculation. Every presence
                        ' flag and the confirmation are then cleared, leaving the form as if no
                        ' baremación had ever existed.
                        oBase.EliminaBaremacionEdificacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)

                        ResetDataSetDatosTecnicos()

                        m_bLanzarEventos = False

                        ResetControles()

                        m_bLanzarEventos = True

                        m_bHayPresupuestos = False
                        m_bHayHonorarios = False
                        m_bHayBaremacion = False
                        m_bHayDatosTecnicosObraOficial = False

                        MostrarConfirmacionBaremacion(False)
                        m_bBaremacionConfirmada = False

                        ModoConsultaBaremacion()

                    End If

                End If

            Else

                If m_bDocumentoCobrado Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO))
                ElseIf m_bDocumentoTramitado Then
                    WinMsgForm.ShowMsg(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_TRAMITADO))
                End If

            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Menús Baremación "
    Friend Sub ReCalcularDatosTecnicosEdificacion()

        Try
            ' Runs the normal baremación calculation inside the shared log-and-rethrow pattern.
            BaremacionCalculoNormal()
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Sub MenuReCalcularDatosTecnicosEdificacion()

        Try


            ' Does nothing while events are disabled, e.g. during Refrescar or a control reset.
            ' The result of SetDatosPreCalculo is kept in m_bDatosCalculoIniciales, the calculated
            ' controls are refilled, and Guardar is enabled so the result can be saved.
            If m_bLanzarEventos Then

                ' Sólo hay comprobar valores de Ca y hr, a partir de aquí se asume el error 
                m_bDatosCalculoIniciales = SetDatosPreCalculo(m_oFrm.textboxCa.DecimalNumber, m_oFrm.textboxCaAnual.DecimalNumber, m_oFrm.textboxPmb.DecimalNumber, m_oFrm.textboxhr.DecimalNumber)


                ReCalcularDatosTecnicosEdificacion()

                Me.RellenarBaremacionControlesCalculados()

                m_oFrm.buttonGuardar.Enabled = True

            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Sub MenuReCalcularHonorariosEdificacion()

        Try
            If m_bLanzarEventos Then

                ' The return value of SetDatosPreCalculo is not used here; the fee below reads
                ' m_dCa and m_dCaAnual as they stand after this call.
                SetDatosPreCalculo(m_oFrm.textboxCa.DecimalNumber, m_oFrm.textboxCaAnual.DecimalNumber, m_oFrm.textboxPmb.DecimalNumber, m_oFrm.textboxhr.DecimalNumber)

                ' Fees are rescaled as hr × CaAnual / Ca, e.g. hr 1000, Ca 1.10, CaAnual 1.21
                ' gives 1100; m_dCa must be non-zero for a finite result, and the final and
                ' recommended fee boxes receive the same value.
                m_oFrm.textboxHonorariosFinales.DecimalNumber = (m_oFrm.textboxhr.DecimalNumber * m_dCaAnual) / m_dCa
                m_oFrm.textboxHonorariosRec.DecimalNumber = (m_oFrm.textboxhr.DecimalNumber * m_dCaAnual) / m_dCa

                m_oFrm.buttonGuardar.Enabled = True

            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
    Friend Sub MenuHonorariosManuales()

        Try
            Dim bMensaje As Boolean = True

            ' Manual fees are only offered when a baremación exists, and a cobrado document needs
            ' a Yes answer first.
            If m_bHayBaremacion Then

                If m_bDocumentoCobrado Then

                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bMensaje = False
                    End If

                End If

                If bMensaje Then

                    ' Layout is suspended so the mode changes below are redrawn once, at
                    ' ResumeLayout.
                    m_oFrm.SuspendLayout()

                    ' Without TORNERA the final fees, real fees and reason combo become editable;
                    ' with TORNERA only the real fees do. In both cases hr stays read-only.
                    If Not ComponentesDeServidor.Constantes.TORNERA Then
                        ' Modo Edición de todos los controles relativos a Baremación (menos la hr)
                        m_oFrm.textboxHonorariosFinales.ChangeDisplayMode(Gui.DisplayModes.Edit)
                        m_oFrm.textboxHonorariosReales.ChangeDisplayMode(Gui.DisplayModes.Edit)
                        m_oFrm.comboMotivo.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    Else
                        ' Edición sólo para User.Webcall
                        ' [PE4902] como la textboxHonorariosReales no tiene Enable no funciona
                        m_oFrm.textboxHonorariosReales.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    End If

                    m_oFrm.buttonCancelar.Enabled = True
                    m_oFrm.buttonGuardar.Enabled = True
                    m_oFrm.panelBotones.Enabled = True

                    m_oFrm.ResumeLayout()

                    ' Marks a manual fee edit in progress; Refrescar clears it again.
                    m_bEditandoHonorarios = True

                End If

            End If


        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub ConfirmarBaremacion()

        Try
            ' The confirmed state is stored on the server before the UI changes, so if that insert
            ' throws, the confirmation mark and the flag stay unchanged.
            If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_CONFIRMAR_BAREMACION), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                InsertarEstadoBaremacionConfirmada()

                MostrarConfirmacionBaremacion(True)
                m_bBaremacionConfirmada = True

                ModoConsultaBaremacion()

            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region " Menus Generales "


    Friend Sub MuestraConceptosEconomicos()

        Try
            ' Opens the economic data form for this document using the delegation held in
            ' m_iIdDelegacionTramite, and the host displays it through FormShow.
            Dim oForm As New FormDatosEconomicos(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, -1, m_oFrm.TipoFormato, m_oFrm.EnvioCompleto, m_oFrm.IdTituloDocumento, m_iIdDelegacionTramite)

            RaiseEvent FormShow(oForm, True)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuIrAExpediente()

        Try

            ' Navigation menus only build the target form and let the host show it through
            ' FormShow.
            Dim oForm As New FormExpediente(m_iIdExpediente)

            RaiseEvent FormShow(oForm, True)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuIrADocumento()

        Try

            Dim oForm As New FormDocumentos(m_iIdExpediente, m_iIdDocumento)

            RaiseEvent FormShow(oForm, True)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Friend Sub MenuDocumentacion()

        Try

            Dim oEntidad As New SolteVan.ComponentesDeServidor.Entidad
            Dim sPath As String
            Dim sPathDescargados As String

            ' The documentation path comes from the server-side configuration entry, while the
            ' download folder comes from the local application settings.
            sPath = CType(oEntidad.GetPathConfig("DocumentacionDocumentos"), String)
            sPathDescargados = CType(System.Configuration.ConfigurationSettings.AppSettings.Get("DocumentacionDescargadaDocumentos"), String)

            ' The subfolder is "<ExpedienteCodigo>\<IdDocumento>", e.g. code "E-12" with document
            ' 345 gives "E-12\345"; the title appends the code to the resource text.
            Dim oForm As New FormDocumentacion(ResourcesPool.GetString("TextDocumentacionAsociada") & " " & m_oFrm.ExpedienteCodigo, sPath, sPathDescargados, m_oFrm.ExpedienteCodigo & "\" & m_oFrm.IdDocumento.ToString)

            RaiseEvent FormShow(oForm, True)

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region


    Friend Sub CalcularCoeficientesActualizacion()
        Dim oBaremo As BaremacionEdificacion
        Try
            Dim dCa As Double
            Dim dCaAnual As Double

            oBaremo = New BaremacionEdificacion

            ' An entry date in a later year than today is replaced by Now for Ca, so a date set in
            ' the next year yields today's coefficient.
            If m_oFrm.dtPickerFechaEntrada.Value.Year > Now.Year Then
                dCa = oBaremo.dCalcula_CoefActualizacionDireccion(Now)
            Else
                dCa = oBaremo.dCalcula_CoefActualizacionDireccion(m_oFrm.dtPickerFechaEntrada.Value)
            End If

            ' CaAnual is taken from Now in both branches, so it does not depend on the entry date.
            If m_oFrm.dtPickerFechaEntrada.Value.Year > Now.Year Then
                dCaAnual = oBaremo.dCalcula_CoefActualizacionVigente(Now)
            Else
                dCaAnual = oBaremo.dCalcula_CoefActualizacionVigente(Now)
            End If

            ' The boxes are only rewritten, and the screen only recalculated, when either
            ' coefficient actually changed; with events off the new values are written without a
            ' recalculation.
            If dCa <> m_oFrm.textboxCa.DecimalNumber Or dCaAnual <> m_oFrm.textboxCaAnual.DecimalNumber Then
                m_oFrm.textboxCa.DecimalNumber = dCa
                m_oFrm.textboxCaAnual.DecimalNumber = dCaAnual

                If m_bLanzarEventos Then
                    RecalcularEnPantalla()
                End If
            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBaremo = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Shows the message, selects the whole text and focuses the box so the user can retype the
    ''' number directly; Len of an empty text is 0, which selects nothing.
    ''' </summary>
    Friend Sub TextIsNotNumberException(ByVal TextboxObject As WinTextBox, ByVal sMessage As String)

        Try

            WinMsgForm.ShowError(sMessage)
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As System.Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub


End Class
