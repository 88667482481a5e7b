' Handles the menu and button actions of the building technical-data form: opening the previous
' document, starting or computing the baremación, deleting it, recalculating when inputs change,
' editing fees by hand, saving and cancelling. The methods share the partial class's state, mainly
' the m_bHay… and m_bDocumento… flags, m_iTipoBaremacion, m_dSetDatosTecnicos and
' m_blanzarEventos, and they reach the controls through m_oFrm. Other screens are opened by
' raising FormShow instead of being shown here. Each method logs an unexpected exception remotely
' and rethrows it as LogSavedException, while an exception that is already a LogSavedException is
' rethrown without logging again. m_blanzarEventos is turned off while controls are filled in
' code, so those changes do not start a recalculation.
Imports Gui.Forms

Partial Public Class FormDatosTecnicosEdificacionCode

#Region " ATRIBUTOS "

#End Region


#Region " PROPIEDADES "

    ' PARA EL CALCULO DE DATOS BAREMACION


#End Region

#Region "Mensajes"


#End Region

#Region " METODOS "

    ''' <summary>
    ''' Looks up the document that comes before the current one in the same expediente. If the
    ''' lookup returns any rows, only row 0 is used to build that document's technical-data form,
    ''' which is then shown through FormShow. An empty result does nothing.
    ''' </summary>
    Friend Sub MenuAnterior()
        Try
            Dim objDocumento As New ComponentesDeServidor.RegistroDocumental.Documento
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer
            Dim ofrmDatosTecnicos As System.Windows.Forms.Form
            Dim dtDocumentosAnterior As DataTable
            Dim dFechaEntrada As Date

            dtDocumentosAnterior = objDocumento.CompruebaDocumentoAnteriorDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)

            If dtDocumentosAnterior.Rows.Count > 0 Then
                dFechaEntrada = CType(dtDocumentosAnterior.Rows(0).Item("fecha_entrada"), Date)
                ' The expediente id comes from the class field m_iIdExpediente, although the
                ' lookup above used m_oFrm.IdExpediente.
                iIdExpediente = m_iIdExpediente
                ' In the call below, the expediente code is cut at its first comma, so "123,4"
                ' passes "123". A code with no comma makes Substring throw, and that exception is
                ' logged and rethrown. A null id_tipo_trabajo or id_tipo_documento_titulo is
                ' passed as -99.
                iIdDocumento = CType(dtDocumentosAnterior.Rows(0).Item("id_documento"), Integer)
                ''Se usa la funcion iSNull sobre un valor nulletable.
                ofrmDatosTecnicos = Utilidades.IrADatosTecnicos(dFechaEntrada, _
                                            iIdExpediente, _
                                            iIdDocumento, _
                                            m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")), _
                                            CType(IsNull(dtDocumentosAnterior.Rows(0)("id_tipo_trabajo"), -99), Integer), _
                                            CType(dtDocumentosAnterior.Rows(0)("id_tratamiento_Formato"), ComponentesDeServidor.Constantes.TiposFormatos), _
                                            CType(dtDocumentosAnterior.Rows(0)("enviocompleto"), Integer), _
                                            CType(IsNull(dtDocumentosAnterior.Rows(0)("id_tipo_documento_titulo"), -99), Integer), _
                                            CType(dtDocumentosAnterior.Rows(0)("id_delegacion_tramite"), Integer), _
                                            0)
                RaiseEvent FormShow(ofrmDatosTecnicos, True)
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            ' Unexpected errors are logged once here and replaced by LogSavedException, so callers
            ' further up know the error has already been logged.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Refreshes surfaces, baremación and messages, in that order. If the form's Tag is "-1", the
    ''' form is closed and disposed straight after the refresh.
    ''' </summary>
    Friend Sub Refrescar()

        Try
            RefrescarSuperficies()
            RefrescarBaremacion()
            Mensajes()
            If m_oFrm.Tag = "-1" Then
                m_oFrm.Close()
                m_oFrm.Dispose()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try

    End Sub


    ''' <summary>
    ''' Reads and checks the technical data. If the document has already been charged, the user must
    ''' answer Yes before going on. Documents that are not complementary documentation open the
    ''' baremación wizard. Complementary documentation skips the wizard and is calculated directly
    ''' as type 0.
    ''' </summary>
    Friend Sub MenuEditarDatosTecnicosEdificacion(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Try
            Dim bGuardar As Boolean
            DameDatosTecnicosEdificacion()
            ComprobarDatosTecnicos()
            bGuardar = True
            If m_bDocumentoCobrado Then
                If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                    bGuardar = False
                End If
            End If

            If bGuardar Then
                If Not m_bDocumentodeDocComplementaria Then
                    m_oFormWizardBaremacion = Utilidades.GetWizardBaremacion(m_iIdExpediente, _
                                                                             m_iIdDocumento, _
                                                                             m_oFrm.ExpedienteCodigo, _
                                                                             m_dSetDatosTecnicos, _
                                                                             m_dSetTipos)

                    ' The finishing delegate is set before the wizard is shown, so when the wizard
                    ' ends it reopens the technical-data form through VolverAFormularioActual.
                    m_oFormWizardBaremacion.FinalizingDelegate = New Generic.UtilityForms.FormWizard.FinalizingAction(AddressOf VolverAFormularioActual)
                    RaiseEvent FormShow(m_oFormWizardBaremacion, False)


                Else
                    ' Passing Nothing as the choices only works for types 0 and 4, because cases
                    ' 1–3 of CalcularDatosTecnicosEdificacion read keys from the Hashtable.
                    m_iTipoBaremacion = 0
                    CalcularDatosTecnicosEdificacion(Nothing)
                    MostrarCalculo()
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new FormDatosTecnicosEdificacion with the current form's expediente, document,
    ''' code, work type, format, submission, title and delegation values, and shows it instead of
    ''' reusing m_oFrm.
    ''' </summary>
    Private Sub VolverAFormularioActual()

        Try
            Dim ofrmDatosTecnicos As FormDatosTecnicosEdificacion
            ofrmDatosTecnicos = New FormDatosTecnicosEdificacion(m_oFrm.IdExpediente, m_oFrm.IdDocumento, m_oFrm.ExpedienteCodigo, m_oFrm.IdTipoTrabajo, m_oFrm.TipoFormato, m_oFrm.EnvioCompleto, m_oFrm.IdTituloDocumento, m_oFrm.DelegacionTramite)
            RaiseEvent FormShow(ofrmDatosTecnicos, True)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the baremación only when the document is neither processed (tramitado) nor charged
    ''' (cobrado), a baremación exists, and the user confirms. If none of these blocks it but there
    ''' is no baremación, nothing happens and no message is shown.
    ''' </summary>
    Friend Sub MenuEliminarDatosTecnicosEdificacion()

        Try
            Dim objDatosTecnicos As ComponentesDeServidor.RegistroDocumental.DatosTecnicos

            If Not m_bDocumentoTramitado And Not m_bDocumentoCobrado AndAlso m_bHayBaremacion Then

                If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_BAREMACION_ELIMINAR), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then

                    objDatosTecnicos = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos()
                    ' The server record is deleted first. The local dataset and controls are reset
                    ' only after that call returns, so a failed delete leaves the screen
                    ' unchanged.
                    objDatosTecnicos.EliminaBaremacionEdificacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)

                    ResetDataSetDatosTecnicos()

                    'QUITAMOS EVENT HANDLER
                    m_blanzarEventos = False
                    ' ResetControles runs with m_blanzarEventos off, so
                    ' MenuReCalcularDatosTecnicosEdificacion and CalcularCoeficientesActualizacion
                    ' ignore the control changes it makes.
                    ResetControles()
                    m_blanzarEventos = True

                    ' PONERLOS DE NUEVO A FALSE
                    m_bHayPresupuestos = False
                    m_bHayHonorarios = False
                    m_bHayBaremacion = False
                    MostrarConfirmacionBaremacion(False)
                    m_bBaremacionConfirmada = False
                    ModoConsultaBaremacion()
                End If

            Else
                ' The charged case is checked first, so a document that is both charged and
                ' processed shows the charged message.
                If m_bDocumentoCobrado Then
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO))
                    Exit Sub
                ElseIf m_bDocumentoTramitado Then
                    WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_TRAMITADO))
                    Exit Sub
                End If
            End If


            Exit Sub
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Gathers the pre-calculation inputs from the given module, coefficients and MC values into
    ''' m_bDatosCalculoIniciales. It then runs the calculation routine for the current
    ''' m_iTipoBaremacion.
    ''' </summary>
    Friend Sub ReCalcularDatosTecnicosEdificacion(iIdModulo As Integer, dCa As Double, dCaAnual As Double, dMcPositivo As Double, dMcNegativo As Double, dMcAnterior As Double)
        Try

            m_bDatosCalculoIniciales = DameDatosPreCalculo(iIdModulo, dCa, dCaAnual, dMcPositivo, dMcNegativo, dMcAnterior)

            m_oFrm.WinLabelDetalle.Visible = False

            ' Types 0, 1 and 4 use the normal calculation here. Any other value leaves
            ' the previous result in place, though the detail label is still hidden.
            If m_iTipoBaremacion = 0 Or m_iTipoBaremacion = 1 Or m_iTipoBaremacion = 4 Then
                BaremacionCalculoNormal()
            ElseIf m_iTipoBaremacion = 2 Then
                '''MODIFICACION X BASICO
                BaremacionCalculoBasicoModificado()
            ElseIf m_iTipoBaremacion = 3 Then
                '''MODIFICACION X EJECUCION
                BaremacionCalculoEjecucionModificado()
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs only while m_blanzarEventos is on. With a module selected, it recalculates from the
    ''' current textbox values, refills the computed controls and shows the detail. Save is enabled
    ''' only when a module is selected and disabled otherwise.
    ''' </summary>
    Friend Sub MenuReCalcularDatosTecnicosEdificacion()
        Try

            ' ESTO ES NECESARIO SI ESTAMOS EN L EDICION DE DATOS TECNICOS
            If m_blanzarEventos Then

                If Not m_oFrm.comboModulos.SelectedValue Is Nothing Then
                    ReCalcularDatosTecnicosEdificacion(CType(m_oFrm.comboModulos.SelectedValue, Integer),
                                                       m_oFrm.textboxCa.DecimalNumber,
                                                       m_oFrm.textboxCaAnual.DecimalNumber,
                                                       m_oFrm.textboxMcPositivo.DecimalNumber,
                                                       m_oFrm.textboxMcNegativo.DecimalNumber,
                                                       m_oFrm.textboxMcAnterior.DecimalNumber)

                    RellenarBaremacionControlesCalculados()
                    MostrarDetalleCalculo()
                    m_oFrm.buttonGuardar.Enabled = True
                Else
                    m_oFrm.buttonGuardar.Enabled = False
                End If
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the cached coefficient-interval table and returns True if any row has id_periodo = 2.
    ''' When no row matches, the function ends without a Return and so gives the default, False.
    ''' </summary>
    Friend Function ComprobarSegundoPeriodoIntervalosBaremacion() As Boolean
        Dim objCache As CacheBDCliente = New CacheBDCliente()
        Dim dsPeriodo As DataSet = New DataSet()
        Dim drPeriodo As DataRow()
        Try
            ' DameTabla fills dsPeriodo with a table of that same name, which the Select below
            ' reads by name.
            objCache.DameTabla(dsPeriodo, "Tipos_baremacion_intervalos_coeficientes")

            Try
                drPeriodo = dsPeriodo.Tables("Tipos_baremacion_intervalos_coeficientes").Select("id_periodo=2")
            Catch ex As Exception
            End Try

            If drPeriodo.GetLength(0) > 0 Then
                Return True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
            objCache = Nothing
            dsPeriodo = Nothing
        End Try
    End Function

#End Region

#Region "BOTONES"
    ''' <summary>
    ''' Unlocks the fee fields for manual editing, but only when a baremación exists. A charged
    ''' document first needs a Yes. Cancel, Save and the button panel are enabled, and
    ''' m_bEditandoHonorarios records that the user is editing fees.
    ''' </summary>
    Friend Sub MenuHonorariosManuales()
        Try
            Dim bGuardar As Boolean = True
            If m_bHayBaremacion Then
                If m_bDocumentoCobrado Then
                    If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_BAREMACION_DOCUMENTO_COBRADO), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bGuardar = False
                    End If
                End If
                If bGuardar Then
                    'Se aadio condicion para no entrar en ediacion de los campos que no se usan en COA estudio
                    'El motivo vuelve a aparecer como editable cuando se pulsa el boton "editar honorarios"
                    m_oFrm.SuspendLayout()
                    ' Under TORNERA only the real-fee box becomes editable. Otherwise the final
                    ' fees, real fees and reason combo all become editable.
                    If Not ComponentesDeServidor.Constantes.TORNERA Then
                        m_oFrm.textboxHonorariosFinales.ChangeDisplayMode(Gui.DisplayModes.Edit)
                        m_oFrm.textboxHonorariosReales.ChangeDisplayMode(Gui.DisplayModes.Edit)
                        m_oFrm.comboMotivo.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    Else
                        m_oFrm.textboxHonorariosReales.ChangeDisplayMode(Gui.DisplayModes.Edit)
                    End If
                    m_oFrm.buttonCancelar.Enabled = True
                    m_oFrm.buttonGuardar.Enabled = True
                    m_oFrm.panelBotones.Enabled = True
                    ' The changes are made between SuspendLayout and ResumeLayout, so the form
                    ' lays out once instead of after each control change.
                    m_oFrm.ResumeLayout()
                    m_bEditandoHonorarios = True
                End If
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Works out the update coefficient from the entry date and the current coefficient from today.
    ''' The textboxes are changed and a recalculation runs only when either value differs from what
    ''' is shown.
    ''' </summary>
    Friend Sub CalcularCoeficientesActualizacion()

        Dim objDatosTecnicos As BaremacionEdificacion

        Try
            If m_blanzarEventos = True Then
                Dim dCoeficienteActualizacion As Double
                Dim dCoeficienteActualizacionVigente As Double

                objDatosTecnicos = New BaremacionEdificacion()

                ' An entry date in a future year is replaced by Now. For example, an entry date
                ' next year gives the same coefficient as today's date. The current coefficient
                ' uses Now in both branches.
                If m_oFrm.dtPickerFechaEntrada.Value.Year <= Now.Year Then
                    dCoeficienteActualizacion = objDatosTecnicos.dCalcula_CoefActualizacionDireccion(m_oFrm.dtPickerFechaEntrada.Value)
                Else
                    dCoeficienteActualizacion = objDatosTecnicos.dCalcula_CoefActualizacionDireccion(Now)
                End If

                If m_oFrm.dtPickerFechaEntrada.Value.Year <= Now.Year Then
                    dCoeficienteActualizacionVigente = objDatosTecnicos.dCalcula_CoefActualizacionVigente(Now)
                Else
                    dCoeficienteActualizacionVigente = objDatosTecnicos.dCalcula_CoefActualizacionVigente(Now)
                End If

                If dCoeficienteActualizacion <> m_oFrm.textboxCa.DecimalNumber Or
                        dCoeficienteActualizacionVigente <> m_oFrm.textboxCaAnual.DecimalNumber Then

                    ' Both textboxes are written before MenuReCalcularDatosTecnicosEdificacion
                    ' runs, because that method reads its inputs from them.
                    m_oFrm.textboxCa.DecimalNumber = dCoeficienteActualizacion
                    m_oFrm.textboxCaAnual.DecimalNumber = dCoeficienteActualizacionVigente

                    MenuReCalcularDatosTecnicosEdificacion()
                End If

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
            objDatosTecnicos = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Shows the error text, then selects all of the textbox's contents and gives it focus, so the
    ''' user can type a new value straight over the bad one.
    ''' </summary>
    Friend Sub TextIsNotNumberException(TextboxObject As Gui.Forms.WinTextBox, sMessage As String)

        Try
            ' alert
            Gui.Forms.WinMsgForm.ShowError(sMessage)
            m_oFrm.Refresh()
            ' mark entry
            TextboxObject.SelectionStart = 0
            TextboxObject.SelectionLength = Len(TextboxObject.Text)
            TextboxObject.Focus()

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' When the final fees are a number that differs from the recommended fees
    ''' (textboxHonorariosRec), the reason combo becomes mandatory and is cleared. For example, a
    ''' final value of 900 against a recommended 1000 forces a reason. Equal values make it
    ''' optional. Non-numeric text leaves the combo as it is.
    ''' </summary>
    Friend Sub TextBaseFinal_LostFocus()

        Try
            If IsNumeric(m_oFrm.textboxHonorariosFinales.Text) Then
                If m_oFrm.textboxHonorariosFinales.DecimalNumber <> m_oFrm.textboxHonorariosRec.DecimalNumber Then
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.Mandatory)
                    m_oFrm.comboMotivo.SelectedValue = Nothing
                Else
                    m_oFrm.comboMotivo.ChangeEditionMode(Gui.EditionModes.NotMandatory)
                End If

            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Saves the baremación after checking the required fields, copying the controls into the
    ''' dataset and sending the dataset to the server. A save blocked by the complete-submission
    ''' rule or by missing data only shows a message.
    ''' </summary>
    Friend Sub buttonGuardar_Click()


        Dim objDatosTecnicos As ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Dim objDocumentos As New ComponentesDeServidor.RegistroDocumental.Documento()

        Try
            ' Saving is allowed outside TORNERA or for the user "userwebcall"
            ' (case-insensitive). In TORNERA mode, any other user may save only while the
            ' document has no complete-submission documents.
            If Not (ComponentesDeServidor.Constantes.TORNERA AndAlso EstadoDeUsuario.UsuarioConectado.ToLower() <> "userwebcall") OrElse (ComponentesDeServidor.Constantes.TORNERA And objDocumentos.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0) Then
                If (ComprobarCamposObligatoriosBaremacion()) Then
                    objDatosTecnicos = New ComponentesDeServidor.RegistroDocumental.DatosTecnicos()
                    ActualizarDataSet()
                    objDatosTecnicos.ActualizaBaremacionEdificacion(m_dSetDatosTecnicos, EstadoDeUsuario.UsuarioConectado)

                    ' AcceptChanges marks the saved rows as the new baseline, so a later
                    ' RejectChanges goes back to this state and not to the state before the save.
                    m_dSetDatosTecnicos.AcceptChanges()

                    ' After a successful save every existence flag is True and fee editing ends.
                    ' The form then switches back to query mode and shows the calculation detail.
                    m_bHayBaremacion = True
                    m_bHayDocumentos = True
                    m_bHayFases = True
                    m_bHayHonorarios = True
                    m_bHayPresupuestos = True
                    m_bEditandoHonorarios = False

                    ModoConsultaBaremacion()
                    MostrarDetalleCalculo()

                    ' The confirmation prompt appears only while unconfirmed and outside
                    ' TORNERA. Answering No leaves it unconfirmed, so the prompt appears
                    ' again on the next save.
                    If Not m_bBaremacionConfirmada And Not ComponentesDeServidor.Constantes.TORNERA Then

                        If WinMsgForm.ShowQuestion(Generic.Resources.ResourcesPool.GetString("TextMessageConfirmarBaremacionAceptar"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                            InsertarEstadoBaremacionConfirmada()
                            MostrarConfirmacionBaremacion(True)
                            m_bBaremacionConfirmada = True
                        End If
                    End If
                Else
                    WinMsgForm.ShowError(Generic.Resources.ResourcesPool.GetString("TextFaltanDatos"))
                End If
            Else
                WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
            End If
        Catch ex As Generic.Log.LogSavedException
            ' Dataset edits are rolled back only for an already-logged exception. Other exceptions
            ' leave the pending changes in place.
            m_dSetDatosTecnicos.RejectChanges()
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
            objDocumentos = Nothing
            objDatosTecnicos = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Throws away edits by refilling the controls from the stored data with m_blanzarEventos off,
    ''' so no recalculation runs. It then returns to query mode and ends fee editing.
    ''' </summary>
    Friend Sub buttonCancelar_Click()

        Try
            m_blanzarEventos = False
            RellenarControles()
            ModoConsultaBaremacion()
            MostrarDetalleCalculo()
            m_bEditandoHonorarios = False
            m_blanzarEventos = True
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
#End Region


#Region "METODOS PRIVADOS"

    ''' <summary>
    ''' Sets up the calculation state from the dataset and, for types 1–3, from the wizard choices
    ''' in hChoice. It then runs the routine for m_iTipoBaremacion. Each case calculates only when
    ''' m_bDatosCalculoIniciales is True. If m_bHayDocumentos is False, that flag keeps the value it
    ''' had before.
    ''' </summary>
    Private Sub CalcularDatosTecnicosEdificacion(hChoice As Hashtable)

        Try
            ' A null Mc_Anterior or Id_Municipio is read as 0, and a null Fecha_Entrada as Now.
            ' Only the first row of each table is read.
            If m_bHayDocumentos Then
                ' ANTES PREGUNTARIA SI EL ARRAY LIST DEL wizard del tipo complementaria (CIDI) TENIA ALGUN DOCUMENTO SELECCIONADO, AHORA ESO NO PASA
                m_bDatosCalculoIniciales = DameDatosPreCalculo(m_dSetDatosTecnicos.Tables("BAREMACION_MCPOSITIVO").Rows(0).Item(0),
                                                               m_dSetDatosTecnicos.Tables("BAREMACION_MCNEGATIVO").Rows(0).Item(0),
                                                               CType(IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0).Item("Mc_Anterior"), "0"), Double),
                                                               CType(IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0).Item("Id_Municipio"), "0"), Integer),
                                                               CType(IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0).Item("Fecha_Entrada"), Now), Date))
            End If

            Select Case m_iTipoBaremacion
                Case 0 ' COMPLEMENTERIA

                    ' Types 0 and 4 set the previous MC to zero before the normal calculation, so
                    ' no earlier document's MC is carried over.
                    If m_bDatosCalculoIniciales Then
                        m_dMcAnterior = 0
                        BaremacionCalculoNormal()

                    End If

                Case 1 ' DIRECCION

                    m_iArraylistDocumentos = hChoice.Item("DOCUMENTO_MODIFICAR")


                    ' A module id of 0 or more means the wizard chose a module, and its MC sum,
                    ' entry date and module are used. A negative id falls back to the dataset's
                    ' positive MC and today's date, and sets the module to -1 and 0.
                    If hChoice.Item(ID_MODULO) >= 0 Then
                        m_dMcPositivo = hChoice.Item("SUMA_MC")
                        m_dFechaEntrada = hChoice.Item("Fecha_Entrada_Doc")

                        m_dRowModulo(ID_MODULO) = hChoice.Item(ID_MODULO)
                        m_dRowModulo(MODULO) = hChoice.Item(MODULO)

                        ' The current PMB value is read from the choices only when more than one
                        ' document was picked for modification.
                        If m_iArraylistDocumentos.Count > 1 Then
                            m_dPMbActual = hChoice.Item("Pmb_Actual")
                        End If

                    Else
                        m_dMcPositivo = CType(m_dSetDatosTecnicos.Tables("BAREMACION_MCPOSITIVO").Rows(0).Item(0), Double)

                        m_dFechaEntrada = Now

                        m_dRowModulo(ID_MODULO) = -1
                        m_dRowModulo(MODULO) = 0

                    End If

                    If m_bDatosCalculoIniciales Then
                        BaremacionCalculoDireccion()
                    End If
                ' Stores the previous document's MC sum, module, coefficients and entry date for
                ' the modified-basic calculation.
                Case 2
                    'BASICO MODIFICADO


                    m_dMcAnterior = hChoice.Item("SUMA_MC")

                    m_iArraylistDocumentos = hChoice.Item("DOCUMENTO_MODIFICAR")

                    m_dRowModuloDocAnterior = m_dRowModulo
                    m_dRowModuloDocAnterior(ID_MODULO) = hChoice.Item(ID_MODULO)
                    m_dRowModuloDocAnterior(MODULO) = hChoice.Item(MODULO)

                    m_dCaDocAnterior = hChoice.Item("Ca")
                    m_dCaAnualDocAnterior = hChoice.Item("Ca_Anual")
                    ' The same Ca_Anual choice fills both the previous annual coefficient and the
                    ' previous entry annual coefficient.
                    m_dCaAnualEntradaDocAnterior = hChoice.Item("Ca_Anual")

                    m_dFechaEntradaDocAnterior = hChoice.Item("Fecha_Entrada_Doc")

                    If m_bDatosCalculoIniciales Then
                        BaremacionCalculoBasicoModificado()
                    End If

                ' Stores the same previous-document fields as case 2 and differs only in running
                ' the modified-execution routine.
                Case 3
                    'EJECUCION MODIFICADO
                    m_dMcAnterior = hChoice.Item("SUMA_MC")
                    m_iArraylistDocumentos = hChoice.Item("DOCUMENTO_MODIFICAR")


                    m_dRowModuloDocAnterior = m_dRowModulo
                    m_dRowModuloDocAnterior(ID_MODULO) = hChoice.Item(ID_MODULO)
                    m_dRowModuloDocAnterior(MODULO) = hChoice.Item(MODULO)

                    m_dCaDocAnterior = hChoice.Item("Ca")
                    m_dCaAnualDocAnterior = hChoice.Item("Ca_Anual")
                    m_dCaAnualEntradaDocAnterior = hChoice.Item("Ca_Anual")

                    m_dFechaEntradaDocAnterior = hChoice.Item("Fecha_Entrada_Doc")

                    If m_bDatosCalculoIniciales Then
                        BaremacionCalculoEjecucionModificado()
                    End If

                Case 4
                    '/// Baremacion modificado por complementaria
                    If m_bDatosCalculoIniciales Then
                        m_dMcAnterior = 0
                        BaremacionCalculoNormal()
                    End If
            End Select

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Fills the computed controls and switches the form to edit mode. It then checks whether the
    ''' initial baremación can be saved and shows the calculation detail.
    ''' </summary>
    Private Sub MostrarCalculo()

        Try

            RellenarBaremacionControlesCalculados()
            ModoEdicionBaremacion()

            ComprobarSiPodemosGuardarBaremacionInicial()

            MostrarDetalleCalculo()
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)

            Throw New Generic.Log.LogSavedException()
        Finally
        End Try
    End Sub
#End Region

End Class
