' Handles saving, cancelling and the checkbox events of an official-work contributions form, plus
' the private helpers that check, reset and fill its controls from the technical-data DataSet
' m_dSetDatosTecnicos. Saving checks the mandatory fields, optionally stores the document's
' technical data, updates the fee calculation through DatosTecnicos, commits the DataSet and then
' refills the controls. The refill runs with m_bLanzarEventos off so that the guarded checkbox
' handlers ignore programmatic changes. ComprobarDatosTecnicos derives the m_bHay… and
' m_bDocumento… flags from the DataSet's tables, and the Rellenar… helpers read those flags and
' each table's first row.
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Avisos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.EvlaRex.GuiCliente
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Log.Client

Partial Public Class FormObraOficialAportacionesCode

    'Aqui pondré el porcentaje en vez de estar buscandolo en BBDD porque lo usaremos MUCHO

#Region "Eventos"

    ''' <summary>
    ''' Runs the whole save sequence: guard, validation, optional storing of the technical data,
    ''' calculation update, optional confirmation and control refresh. Every exception leaves as
    ''' LogSavedException after being logged once.
    ''' </summary>
    Friend Sub buttonGuardar_Click()
        Dim oDatosTecnicos As DatosTecnicos
        ' The Documento instance is used here only for the complete-shipment lookup, and the
        ' Finally block releases it.
        Dim oDoc As New Documento

        Try
            ' Saving is blocked when TORNERA is on, the user is not "userwebcall"
            ' (compared case-insensitively) and the document belongs to a complete shipment.
            ' The lookup runs only when the first two conditions hold.
            If (TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") AndAlso (TORNERA And oDoc.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) <> 0) Then
                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                Exit Sub
            End If
            ' Technical data is validated before the calculation fields. If either check fails the
            ' method returns before any DataSet change or flag update, so nothing has to be rolled
            ' back.
            If ComprobarCamposObligatoriosDatosTecnicosObraOficial() = False Then Exit Sub
            If ComprobarCamposObligatoriosBaremacion() = False Then Exit Sub
            ' Si no estoy editando los honorarios
            If m_bEditandoHonorarios = False Then
                GuardarDocumentoDatosTecnicosObraOficial()
                GuardarDocumentoDatosTecnicos()
            End If
            oDatosTecnicos = New DatosTecnicos
            ' The DataSet is updated by ActualizarDataSet before it is passed, with the connected
            ' user, to ActualizaBaremacionEdificacion. That order makes the stored calculation
            ' match the current controls.
            ActualizarDataSet()
            oDatosTecnicos.ActualizaBaremacionEdificacion(m_dSetDatosTecnicos, EstadoDeUsuario.UsuarioConectado)
            ' The changes are committed only after the update call returns. The RejectChanges in
            ' the LogSavedException branch can therefore undo pending edits only when the failure
            ' happens before this line.
            m_dSetDatosTecnicos.AcceptChanges()
            ' The presence flags are set directly after a successful save instead of being
            ' recomputed from table row counts by ComprobarDatosTecnicos.
            m_bHayBaremacion = True
            m_bHayDocumentos = True
            m_bHayFases = True
            m_bHayHonorarios = True
            m_bHayPresupuestos = True

            ' Confirmation is asked only while the calculation is unconfirmed, and never under
            ' TORNERA. Answering No keeps it unconfirmed, so the next save asks
            ' again.
            If m_bBaremacionConfirmada = False And TORNERA = False Then
                If Gui.Forms.WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageConfirmarBaremacionAceptar"), System.Windows.Forms.MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.Yes Then
                    InsertarEstadoBaremacionConfirmada()
                    MostrarConfirmacionBaremacion(True)
                    m_bBaremacionConfirmada = True
                End If
            End If

            ' Events are switched off during the refill so that the VivSocial and Admin handlers
            ' do not rewrite the percentage label while controls are set from stored data. The
            ' Finally block switches them back on even after an exception or an early Exit Sub.
            m_bLanzarEventos = False
            'NoRefresco los conceptos cobrados cuando estoy editando los honorarios
            If m_bEditandoHonorarios = False Then
                RellenarControlesBaremacion()
                RellenarDatosTecnicos()
                RellenarDatosTecnicosObraOficialEstados()
                RellenarDatosTecnicosObraOficialDocumento()
                VisibilidadControlesSegunTipoBaremacion()
                ModoConsultaDatosTecnicosObraOficial()
                m_oFrm.groupCoeficientes.ChangeDisplayMode(Gui.DisplayModes.View)
            End If

            ' These view-mode and visibility calls run on both paths, so the calculation controls
            ' return to read-only even after a fee edit.
            ModoConsultaDatosTecnicosestados()
            ModoConsultaBaremacion()
            VisibilidadTextboxsLabelsChecksParaCalculoSegunTipoBaremacion()
            m_bLanzarEventos = True
            ' Fee-editing mode ends only after a full successful save. After a failure the flag
            ' keeps its value, and the next save again skips storing the technical data.
            m_bEditandoHonorarios = False
        Catch exLog As Generic.Log.LogSavedException
            Me.m_dSetDatosTecnicos.RejectChanges()
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            m_bLanzarEventos = True
            oDoc = Nothing
            oDatosTecnicos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling keeps no state of its own: Refrescar reloads the form, which discards the unsaved
    ''' edits.
    ''' </summary>
    Friend Sub buttonCancelar_Click()
        Try
            Refrescar()
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only after the form has loaded and while events are enabled. radio4 and radio7 become
    ''' visible, and radio4 becomes checked, to match the social-housing box. The percentage label
    ''' holds values ending in ";", and these are rewritten as text.
    ''' </summary>
    Friend Sub checkboxVivSocial_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_oFrm.m_bFormLoad = True And m_bLanzarEventos = True Then
                m_oFrm.radio4.Visible = m_oFrm.checkboxVivSocial.Checked
                m_oFrm.radio4.Checked = m_oFrm.checkboxVivSocial.Checked
                m_oFrm.radio7.Visible = m_oFrm.checkboxVivSocial.Checked
                If m_oFrm.checkboxVivSocial.Checked Then
                    ' When the box is checked, any "7;" and any PORCEN_IVA followed by ";" become
                    ' "4;". For example, a label containing "7;" reads "4;" after this pair of
                    ' calls.
                    m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, 7 & ";", 4 & ";", , , CompareMethod.Binary)
                    m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_IVA & ";", 4 & ";", , , CompareMethod.Binary)
                Else
                    ' When the box is unchecked, both "7;" and "4;" are turned back into
                    ' PORCEN_IVA followed by ";". The comparisons are exact, case-sensitive Binary
                    ' matches.
                    m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, 7 & ";", PORCEN_IVA & ";", , , CompareMethod.Binary)
                    m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, 4 & ";", PORCEN_IVA & ";", , , CompareMethod.Binary)
                End If
                m_oFrm.Refresh()
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same load and event guard as the VivSocial handler. It swaps the text
    ''' PORCEN_EXPEDIENTE_NO_ADMIN for PORCEN_EXPEDIENTE_ADMIN inside the percentage label, or the
    ''' reverse. Unlike the VivSocial rewrite, no ";" is required after the value.
    ''' </summary>
    Friend Sub CheckBoxAdmin_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If m_oFrm.m_bFormLoad = True And m_bLanzarEventos = True Then
                If m_oFrm.checkBoxAdmin.Checked = True Then
                    m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_EXPEDIENTE_NO_ADMIN, PORCEN_EXPEDIENTE_ADMIN, , , CompareMethod.Binary)
                Else
                    m_oFrm.labelPorcenAplicadoPc.Text = Replace(m_oFrm.labelPorcenAplicadoPc.Text, PORCEN_EXPEDIENTE_ADMIN, PORCEN_EXPEDIENTE_NO_ADMIN, , , CompareMethod.Binary)

                End If

            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' This handler has no load or event guard, so it also runs when the box is set from stored
    ''' data. A cancelled document makes the reasons box non-editable; otherwise the box is editable
    ''' but optional.
    ''' </summary>
    Friend Sub checkboxAnulado_CheckedChanged()
        Try
            If m_oFrm.checkboxAnulado.Checked Then
                m_oFrm.textboxRazones.CurrentEditionMode = Gui.EditionModes.None
            Else
                m_oFrm.textboxRazones.CurrentEditionMode = Gui.EditionModes.NotMandatory
            End If

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub
#End Region

#Region "Funciones privadas"

    ''' <summary>
    ''' Recomputes every flag from the current DataSet and copies the document attributes from the
    ''' first Baremacion_Documentos row. Callers must have loaded all tables named here, because a
    ''' missing table fails at its access.
    ''' </summary>
    Private Sub ComprobarDatosTecnicos()

        Dim oComp As DatosTecnicos

        Try

            ' Cargo todas las variables booleanas que comprueban si hay datos de cálculo en la baremación para filtrar el resto del código
            ' de las funciones.
            m_bHayPresupuestos = False
            m_bHayBaremacion = False
            m_bHayDocumentos = False
            m_bHayFases = False
            m_bHayHonorarios = False
            m_bHayCambioMc = False
            m_bDocumentoCobrado = False
            m_bDocumentoTramitado = False
            m_bDocumentoVisado = False
            m_bDocumentoDatosEconomicos = False
            ' m_bHayDatosTecnicosObraOficial and m_bHayDatosTecnicos are not reset here because
            ' both branches below assign them. The tramitado, visado and datos-económicos flags
            ' stay False when their tables are empty.
            m_bExpedienteVPO = False
            ' Compruebo que hay datos en cada una de las tablas hijo del dataset
            With m_dSetDatosTecnicos

                If .Tables("Baremacion_Honorarios").Rows.Count > 0 Then
                    m_bHayHonorarios = True
                End If
                If .Tables("BAREMACION_PRESUPUESTOS").Rows.Count > 0 Then
                    m_bHayPresupuestos = True
                    m_bHayBaremacion = True

                End If
                If .Tables("Baremacion_Documentos").Rows.Count > 0 Then
                    m_bHayDocumentos = True
                    ' Only the first document row is read. A null title is stored as -1, and a
                    ' null calculation type as 0 through IsNull. The other three columns are
                    ' assigned without a null check.
                    m_iIdEnvioCompleto = .Tables("Baremacion_Documentos").Rows(0).Item("enviocompleto")
                    m_iIdTipoTrabajoDocumento = .Tables("Baremacion_Documentos").Rows(0).Item("id_tipo_trabajo")
                    If .Tables("Baremacion_Documentos").Rows(0).Item("id_tipo_documento_titulo") Is DBNull.Value = False Then
                        m_iIdTituloDocumento = .Tables("Baremacion_Documentos").Rows(0).Item("id_tipo_documento_titulo")
                    Else
                        m_iIdTituloDocumento = -1
                    End If
                    m_iIdTipoFormato = .Tables("Baremacion_Documentos").Rows(0).Item("id_tratamiento_Formato")
                    m_iTipoBaremacion = CInt(IsNull(.Tables("Baremacion_Documentos").Rows(0).Item(ID_TIPO_BAREMACION), 0))
                End If
                If .Tables("Baremacion_Fases").Rows.Count > 0 Then
                    m_bHayFases = True
                End If
                ' The first cell of the first Baremacion_Conceptos_Cobrados row is used as a
                ' Boolean, and no row count is checked, so that table must hold at least one row.
                If .Tables("Baremacion_Conceptos_Cobrados").Rows(0).Item(0) Then
                    m_bDocumentoCobrado = True
                End If
                If .Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL).Rows.Count > 0 Then
                    m_bHayDatosTecnicosObraOficial = True
                Else
                    m_bHayDatosTecnicosObraOficial = False
                End If
                If .Tables("Documentos_Datos_Tecnicos").Rows.Count > 0 Then
                    m_bHayDatosTecnicos = True
                Else
                    m_bHayDatosTecnicos = False
                End If

                ' A first cell of 0 means not processed, and any other value means processed. The
                ' visado and datos-económicos tables below follow the same rule.
                If m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows.Count > 0 Then
                    If m_dSetDatosTecnicos.Tables("Documento_Tramitado").Rows(0).Item(0) = 0 Then
                        m_bDocumentoTramitado = False
                    Else
                        m_bDocumentoTramitado = True
                    End If

                End If
                If m_dSetDatosTecnicos.Tables("Documento_Visado").Rows.Count > 0 Then
                    If m_dSetDatosTecnicos.Tables("Documento_Visado").Rows(0).Item(0) = 0 Then
                        m_bDocumentoVisado = False
                    Else
                        m_bDocumentoVisado = True
                    End If
                End If
                If m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows.Count > 0 Then
                    If m_dSetDatosTecnicos.Tables("Documento_DatosEconomicos_Introducidos").Rows(0).Item(0) = 0 Then
                        m_bDocumentoDatosEconomicos = False
                    Else
                        m_bDocumentoDatosEconomicos = True
                    End If
                End If

            End With

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oComp = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Returns False, and shows a message with focus on the control to fix, unless the final fees
    ''' are filled in and the shown result matches a fresh recalculation. m_iTipo 1 checks Hr, and
    ''' any other type checks Pmb.
    ''' </summary>
    Private Function ComprobarCamposObligatoriosBaremacion() As Boolean
        Try
            Dim bHayQueGuardar As Boolean = True
            If m_oFrm.textboxHonorariosFinales.Text = "" Then
                bHayQueGuardar = False
                m_oFrm.textboxHonorariosFinales.Focus()
            End If

            If bHayQueGuardar = False Then Gui.Forms.WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))

            If bHayQueGuardar Then
                'Necesito haber calculado el Pmb
                If m_iTipo <> 1 Then
                    ' Both sides are rounded to 2 decimals before comparing. For example, a shown
                    ' 1234.567 and a recalculated 1234.571 both round to 1234.57 and pass, while
                    ' 1234.58 fails and asks the user to recalculate.
                    If Generic.ServiceComponents.Utilities.Round(m_oFrm.textboxPmb.DecimalNumber, 2) <> Generic.ServiceComponents.Utilities.Round(CalcularPmb, 2) Then
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCalcularPmb"))
                        bHayQueGuardar = False
                        m_oFrm.buttonCalcPMb.Focus()
                    End If
                    If (bHayQueGuardar) Then
                        If m_bEditandoHonorarios = False Then
                            ' Outside fee editing, the phase results table must also exist. It is
                            ' set to Nothing by the reset helpers, so any reset forces a new Pmb
                            ' calculation before the next save.
                            If m_dTableResultadoFases Is Nothing Then
                                bHayQueGuardar = False
                                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCalcularPmb"))
                            End If
                        End If
                    End If
                Else
                    If Generic.ServiceComponents.Utilities.Round(m_oFrm.textboxhr.DecimalNumber, 2) <> Generic.ServiceComponents.Utilities.Round(CalcularHr, 2) Then
                        Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageCalcularHr"))
                        bHayQueGuardar = False
                        m_oFrm.buttonCalcHr.Focus()
                    End If
                End If
            End If
            Return bHayQueGuardar
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Clears the calculated values in columns 6 and 7 of every phase row, drops the phase results
    ''' and redraws the phase grid. It then blanks every calculation input and state checkbox and
    ''' sets the entry date to the current time.
    ''' </summary>
    Private Sub ResetControles()
        Try
            'Primero vacio el Dataset y lo cargo con el nuevo tipo
            If Not IsNothing(m_dSetDatosTecnicos) Then
                Dim iComp As Integer
                For iComp = 0 To m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows.Count - 1
                    m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows(iComp).Item(6) = DBNull.Value
                    m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows(iComp).Item(7) = DBNull.Value
                Next
                'Si se ha cambiado el tipo de formato Oficial, Estudio o Proyecto limpio
                m_dTableResultadoFases = Nothing
            End If
            'Borro el grid
            If m_dSetDatosTecnicos.Tables("Baremacion_Fases") Is Nothing = False Then RellenarGridFases(m_dSetDatosTecnicos.Tables("Baremacion_Fases"))
            m_oFrm.textboxPmbActual.Text = ""
            m_oFrm.textboxPmbActual.DecimalNumber = 0
            m_oFrm.textBoxPmbAplicacion.Text = ""
            m_oFrm.textBoxPmbAplicacion.DecimalNumber = 0
            m_oFrm.textBoxPmbEntrada.Text = ""
            m_oFrm.textBoxPmbEntrada.DecimalNumber = 0
            m_oFrm.dtPickerFechaEntrada.Value = Now
            m_oFrm.textboxHonorariosFinales.Text = ""
            m_oFrm.textboxHonorariosFinales.DecimalNumber = 0
            m_oFrm.textboxHonorariosReales.Text = ""
            m_oFrm.textboxHonorariosReales.DecimalNumber = 0
            m_oFrm.textboxHonorariosRec.Text = ""
            m_oFrm.textboxHonorariosRec.DecimalNumber = 0
            m_oFrm.textboxHb.Text = ""
            m_oFrm.textboxPc.Text = ""
            m_oFrm.textboxPmb.Text = ""
            m_oFrm.textboxhr.Text = ""
            m_oFrm.textboxPmb.DecimalNumber = 0
            m_oFrm.textboxhr.DecimalNumber = 0
            m_oFrm.checkboxVivSocial.Checked = False
            m_oFrm.radio4.Visible = False
            m_oFrm.radio7.Visible = False
            m_oFrm.checkBoxAdmin.Checked = False
            m_oFrm.CheckBoxCobrado.Checked = False
            m_oFrm.checkBoxConfirmar.Checked = False
            m_oFrm.checkBoxError.Checked = False
            m_oFrm.checkboxRecalculo.Checked = False
            m_oFrm.checkboxAnulado.Checked = False
            m_oFrm.textboxRazones.Text = ""
            m_oFrm.comboMotivo.SelectedIndex = -1
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Works like ResetControles, except that the entry date, Hb, Pc, the state checkboxes and the
    ''' reasons text are kept. The phase results are dropped even when the DataSet is Nothing.
    ''' </summary>
    Private Sub ResetControlesPorCambioOpcion()
        Try
            'Primero vacio el Dataset y lo cargo con el nuevo tipo
            If Not IsNothing(m_dSetDatosTecnicos) Then
                Dim iComp As Integer
                For iComp = 0 To m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows.Count - 1
                    m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows(iComp).Item(6) = DBNull.Value
                    m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows(iComp).Item(7) = DBNull.Value
                Next
            End If
            'Si se ha cambiado el tipo de formato Oficial, Estudio o Proyecto limpio
            m_dTableResultadoFases = Nothing
            'Borro el grid
            If m_dSetDatosTecnicos.Tables("Baremacion_Fases") Is Nothing = False Then RellenarGridFases(m_dSetDatosTecnicos.Tables("Baremacion_Fases"))
            m_oFrm.textboxPmbActual.Text = ""
            m_oFrm.textboxPmbActual.DecimalNumber = 0
            m_oFrm.textBoxPmbEntrada.Text = ""
            m_oFrm.textBoxPmbEntrada.DecimalNumber = 0
            m_oFrm.textBoxPmbAplicacion.Text = ""
            m_oFrm.textBoxPmbAplicacion.DecimalNumber = 0
            m_oFrm.textboxHonorariosFinales.Text = ""
            m_oFrm.textboxHonorariosFinales.DecimalNumber = 0
            m_oFrm.textboxHonorariosReales.Text = ""
            m_oFrm.textboxHonorariosReales.DecimalNumber = 0
            m_oFrm.textboxHonorariosRec.Text = ""
            m_oFrm.textboxHonorariosRec.DecimalNumber = 0
            m_oFrm.textboxPmb.Text = ""
            m_oFrm.textboxhr.Text = ""
            m_oFrm.textboxPmb.DecimalNumber = 0
            m_oFrm.textboxhr.DecimalNumber = 0
            m_oFrm.checkboxVivSocial.Checked = False
            m_oFrm.radio4.Visible = False
            m_oFrm.radio7.Visible = False
            m_oFrm.checkBoxAdmin.Checked = False
            m_oFrm.comboMotivo.SelectedIndex = -1
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub


    ''' <summary>
    ''' Empties the phase, budget and fee tables and drops the phase results. Without results,
    ''' ComprobarCamposObligatoriosBaremacion blocks saving until the values are recalculated.
    ''' </summary>
    Private Sub ResetDataSetDatosTecnicos()
        Dim iComp As Integer
        Try
            'Primero vacio el Dataset y lo cargo con el nuevo tipo
            If Not IsNothing(m_dSetDatosTecnicos) Then
                m_dSetDatosTecnicos.Tables("Baremacion_Fases").Rows.Clear()
                m_dSetDatosTecnicos.Tables("BAREMACION_PRESUPUESTOS").Rows.Clear()
                m_dSetDatosTecnicos.Tables("Baremacion_Honorarios").Rows.Clear()
                ' AcceptChanges commits every pending edit in the whole DataSet. A later
                ' RejectChanges, such as the one in the save handler, can therefore roll back only
                ' to this point.
                m_dSetDatosTecnicos.AcceptChanges()
            End If
            m_dTableResultadoFases = Nothing
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub



    ''' <summary>
    ''' Fills PEM and the two dwelling counts from the first Documentos_Datos_Tecnicos row when the
    ''' flag set by ComprobarDatosTecnicos says data exists, and otherwise blanks them.
    ''' </summary>
    Private Sub RellenarDatosTecnicos()
        Dim oDt As DataTable
        Try
            If m_bHayDatosTecnicos Then
                oDt = m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos")
                ' A null PEM leaves the box empty instead of showing 0. The dwelling counts map
                ' null to an empty string through IsNull.
                If oDt.Rows(0).Item("PEM") Is DBNull.Value Then
                    m_oFrm.TextBoxPem.Text = ""
                Else
                    m_oFrm.TextBoxPem.DecimalNumber = oDt.Rows(0).Item("PEM")
                End If
                m_oFrm.textboxNumeroViviendas.Text = IsNull(oDt.Rows(0).Item("Numero_Viviendas"), "")
                m_oFrm.textboxNumeroViviendasAfectadas.Text = IsNull(oDt.Rows(0).Item("Numero_Viviendas_Afectadas"), "")
                oDt = Nothing
                ' Dwellings stop being mandatory only when stored technical data exists. The else
                ' branch leaves this flag unchanged.
                m_bObligatorioEspecificarViviendas = False
            Else
                m_oFrm.TextBoxPem.Text = ""
                m_oFrm.textboxNumeroViviendas.Text = ""
                m_oFrm.textboxNumeroViviendasAfectadas.Text = ""
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets the five state checkboxes from the first row of the official-work table, treating null
    ''' as unchecked and converting any other value with CBool.
    ''' </summary>
    Private Sub RellenarDatosTecnicosObraOficialEstados()
        Dim oDt As DataTable

        Try
            If m_bHayDatosTecnicosObraOficial Then
                oDt = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL)
                If oDt.Rows(0).Item("Anulado") Is DBNull.Value Then
                    m_oFrm.checkboxAnulado.Checked = False
                Else
                    m_oFrm.checkboxAnulado.Checked = CBool(oDt.Rows(0).Item("Anulado"))
                End If
                If oDt.Rows(0).Item("Cobrado") Is DBNull.Value Then
                    m_oFrm.CheckBoxCobrado.Checked = False
                Else
                    m_oFrm.CheckBoxCobrado.Checked = CBool(oDt.Rows(0).Item("Cobrado"))
                End If
                If oDt.Rows(0).Item("Pendiente_Confirmar") Is DBNull.Value Then
                    m_oFrm.checkBoxConfirmar.Checked = False
                Else
                    m_oFrm.checkBoxConfirmar.Checked = CBool(oDt.Rows(0).Item("Pendiente_Confirmar"))
                End If
                If oDt.Rows(0).Item("Error_objetivo") Is DBNull.Value Then
                    m_oFrm.checkBoxError.Checked = False
                Else
                    m_oFrm.checkBoxError.Checked = CBool(oDt.Rows(0).Item("Error_objetivo"))
                End If
                If oDt.Rows(0).Item("Recalculo") Is DBNull.Value Then
                    m_oFrm.checkboxRecalculo.Checked = False
                Else
                    m_oFrm.checkboxRecalculo.Checked = CBool(oDt.Rows(0).Item("Recalculo"))
                End If

                oDt = Nothing
            Else
                m_oFrm.CheckBoxCobrado.Checked = False
                m_oFrm.checkBoxConfirmar.Checked = False
                m_oFrm.checkBoxError.Checked = False
                m_oFrm.checkboxRecalculo.Checked = False
                m_oFrm.checkboxAnulado.Checked = False
                m_oFrm.textboxRazones.Text = ""
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

End Class
