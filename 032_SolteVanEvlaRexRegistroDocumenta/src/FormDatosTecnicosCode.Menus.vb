' Menu and toolbar commands of the technical-data form, one Friend method per command, working on
' the shared state m_iIdExpediente, m_iIdDocumento, m_oFrm and the flags for confirmation,
' processing and payment. Each command either asks the user through WinMsgForm and then calls
' server objects such as Documento or DatosTecnicos and switches the form between consulta and
' edición modes, or builds another form and raises FormShow so the host displays it. Every method
' shares one error pattern: a LogSavedException passes through unchanged, while any other
' exception is written to the remote log and replaced by a new LogSavedException, so callers only
' ever receive that type.
Imports Generic.Log.Client.LogClient
Imports Generic.Log
Imports Generic.Resources
Imports Gui.Forms
Imports Gui
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Partial Public Class FormDatosTecnicosCode

#Region "Menu Herramientas"

    ''' <summary>
    ''' For a digital document the visado form opens only when Utilidades.MostrarPantallaVisado
    ''' returns True for this expediente, document and title type; otherwise nothing happens.
    ''' </summary>
    Friend Sub MenuVisar()
        Try
            If (m_iFormatoDocumento = TiposFormatos.DIGITAL) Then
                With New Documento()
                    'Miramos si tenemos que mostrar la pantalla de visado
                    If Utilidades.MostrarPantallaVisado(m_iIdExpediente, m_iIdDocumento, m_iIdTipoDocumentoTitulo) Then
                        Dim oFrmVisado As FormVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_iFormatoDocumento, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
                        RaiseEvent FormShow(oFrmVisado, True)
                    Else
                        'No tiene que visar el documento
                    End If
                End With
            ElseIf m_iFormatoDocumento = TiposFormatos.Digital Then
                If (m_bDocumentoVisado = False) Then
                    Dim oFrmEstructuraDocumental As FormEstructuraDocumental = New FormEstructuraDocumental(m_iIdExpediente)
                    RaiseEvent FormShow(oFrmEstructuraDocumental, True)
                Else
                    Dim oFrmVisado As FormVisado = New FormVisado(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True, m_iFormatoDocumento, m_iIdTipoDocumentoTitulo, m_iIdDelegacionTramite)
                    RaiseEvent FormShow(oFrmVisado, True)
                End If
            End If
        Catch exp As LogSavedException
            ' An exception that is already logged is rethrown as is, so it is not written to the
            ' remote log a second time.
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            ' The new LogSavedException is created without arguments, so the original details are
            ' kept only in the remote log entry written here.
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Confirms the baremación: the user must answer Yes, and the stored calculation must still
    ''' match the values on screen, before the confirmed state is saved and the form becomes
    ''' read-only.
    ''' </summary>
    Friend Sub ConfirmarCalculo()
        Try
            ' For title id 87 an extra notice is shown before the confirmation question.
            If m_oFrm.IdTituloDocumento = 87 Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageConfirmacionDatosTecnicosDocumentacionSeguimientoSS"))
                ' Redraws the form once the notice closes and before the question box opens.
                m_oFrm.Refresh()
            End If
            If (WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageConfirmarBaremacionPreguntar"), MessageBoxButtons.YesNo) = DialogResult.Yes) Then
                ' On a mismatch nothing is saved and the form returns to edit mode; answering No
                ' leaves everything unchanged.
                If CompruebaCalculoConValoresControles() = True Then
                    InsertarEstadoBaremacionConfirmada()
                    MostrarConfirmacionBaremacion(True)
                    m_bBaremacionConfirmada = True
                    ModoConsulta()
                Else
                    ModoEdicion()
                End If
            End If
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Reverses ConfirmarCalculo: removes the stored confirmed state, hides the indicator and
    ''' clears the flag before HabilitacionForm runs.
    ''' </summary>
    Friend Sub DesConfirmarCalculo()
        Try
            If (WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageDesConfirmarBaremacionPreguntar"), MessageBoxButtons.YesNo) = DialogResult.Yes) Then
                QuitarEstadoBaremacionConfirmada()
                MostrarConfirmacionBaremacion(False)
                ' Disabling the desconfirmar command stops it from being run again while the
                ' baremación is not confirmed.
                m_oFrm.m_oWCMDesconfirmarBaremacion.Enabled = False
                m_bBaremacionConfirmada = False
                HabilitacionForm()
            End If
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub


#Region "Menu Herramientas"

    ''' <summary>
    ''' Imports surfaces from earlier documents through a modal dialog, then reloads the grid,
    ''' updates complexity data and saves, but only when the user accepts the dialog.
    ''' </summary>
    Friend Sub ImportarSuperficies()
        Try
            Dim _frm As FormDocumentosSuperficiesAnteriores = New FormDocumentosSuperficiesAnteriores(m_iIdExpediente, m_iIdDocumento, m_oFrm.ExpedienteCodigo, True)
            ' Language and colours are applied before ShowDialog so the dialog opens already
            ' translated and styled.
            _frm.ChangeLanguage(ResourcesPool.Manager)
            _frm.ChangeColor()
            If (_frm.ShowDialog = DialogResult.OK) Then
                m_oFrm.Refresh()
                RefrescarSuperficies()
                ' The imported values are adjusted to match the controls on screen before any
                ' check runs, so the checks below compare against the adjusted data.
                ModificarValoresSuperficiesImportadasParaCoherenciaConControlesEnPantalla()

                ' Complexity data is recalculated here only when surface editing is disabled and
                ' the complexity group is in view mode.
                If (m_oFrm.m_oWCMEditarSuperficies.Enabled = False And m_oFrm.GroupBoxComplejidad.DisplayMode = Gui.DisplayModes.View) Then
                    ActualizarDatosComplejidad()
                End If

                ' VB's And evaluates every operand, so all five checks run even after one fails;
                ' saving happens only when all return True.
                If (ComprobarDatos() And ComprobarCamposObligatoriosDatosTecnicos() And ComprobarCamposObligatoriosCalculoComplejidad() And CompruebaCalculoConValoresControles() And ControlHeuristicoViviendas()) Then
                    GuardarCalculoDatosTecnicosComplejidad()
                End If
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' after either answer.
            _frm.Dispose()
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub
#End Region

#Region "Menu Edicion"

#Region "Menu Estructura Documental"

    '21/01/2011 MPC Incidencia #0010374: Poder eliminar las superficies, usos y datos de baremación asociada al documento.
    Friend Sub MenuEliminarDatosTecnicosEdificacion()
        ' Deletion needs an existing baremación, a Yes answer, and a document that is neither
        ' processed nor paid; when both flags are set, the paid message wins because its branch is
        ' tested first.
        Try
            If Not m_bDocumentoTramitado And Not m_bDocumentoCobrado Then
                If (m_bHayBaremacion = True) Then
                    If (WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageBaremacionEliminar"), MessageBoxButtons.YesNo) = DialogResult.Yes) Then
                        Dim oDatosTecnicos As DatosTecnicos = New DatosTecnicos
                        ' The delete is recorded against the connected user; the form then reloads
                        ' and switches to consulta mode.
                        oDatosTecnicos.EliminaBaremacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                        Refrescar()
                        ModoConsulta()

                    End If
                End If
            ElseIf m_bDocumentoCobrado Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageBaremacionDocumentoCobrado"))
            ElseIf m_bDocumentoTramitado Then
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageBaremacionDocumentoTramitado"))
            End If

        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Opens the expediente form for the current expediente through the host's FormShow handler.
    ''' </summary>
    Friend Sub MenuIrAExpediente()
        Try
            Dim oFrmExpediente As FormExpediente = New FormExpediente(m_iIdExpediente)
            RaiseEvent FormShow(oFrmExpediente, True)
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the documents form positioned on the current document.
    ''' </summary>
    Friend Sub MenuIrADocumento()
        Try
            Dim oFrmDoc As FormDocumentos = New FormDocumentos(m_iIdExpediente, m_iIdDocumento)
            RaiseEvent FormShow(oFrmDoc, True)
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Deletes the selected surface rows, and then refreshes the complexity data whether or not the
    ''' grid had rows.
    ''' </summary>
    Friend Sub MenuEliminarLineasSuperficies()
        Try
            If m_oFrm.GridSuperficies.Binder.RecordCount > 0 Then
                ' Removal is enabled only around DeleteSelectedRows and switched off right after,
                ' so the grid blocks row removal the rest of the time.
                m_oFrm.GridSuperficies.EnableRemove = True
                m_oFrm.GridSuperficies.DeleteSelectedRows()
                m_oFrm.GridSuperficies.Refresh()
                m_oFrm.GridSuperficies.EnableRemove = False

            End If

            ActualizarDatosComplejidad()
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

#Region "Metodos Lista de detalle"

    ''' <summary>
    ''' Asks Documento for the document after the current one; an empty table means there is none
    ''' and the command does nothing.
    ''' </summary>
    Friend Sub NextDocumento()
        Try
            Dim oDocumento As Documento = New Documento()
            Dim oFrmNuevo As Form
            Dim dtDocumentoSiguiente As DataTable = oDocumento.CompruebaDocumentoSiguienteDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)
            If (dtDocumentoSiguiente.Rows.Count > 0) Then
                ' Only the first row is used; the code passed on is ExpedienteCodigo cut before
                ' its first comma, so "A-12,3" becomes "A-12", and a code without a comma makes
                ' Substring throw.
                oFrmNuevo = Utilidades.IrADatosTecnicos(dtDocumentoSiguiente.Rows(0)("fecha_entrada"), m_iIdExpediente, dtDocumentoSiguiente.Rows(0)("id_documento"), m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")), dtDocumentoSiguiente.Rows(0)("id_tipo_trabajo"), CType(dtDocumentoSiguiente.Rows(0)("id_tratamiento_Formato"), TiposFormatos), dtDocumentoSiguiente.Rows(0)("enviocompleto"), dtDocumentoSiguiente.Rows(0)("id_tipo_documento_titulo"), dtDocumentoSiguiente.Rows(0)("id_delegacion_tramite"), 0)
                RaiseEvent FormShow(oFrmNuevo, True)
            End If
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same as NextDocumento but moves to the previous document, using the table from
    ''' CompruebaDocumentoAnteriorDatos.
    ''' </summary>
    Friend Sub PreviousDocumento()
        Try
            Dim oDocumento As Documento = New Documento()
            Dim oFrmNuevo As Form
            Dim dtDocumentoAnterior As DataTable = oDocumento.CompruebaDocumentoAnteriorDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)
            If (dtDocumentoAnterior.Rows.Count > 0) Then
                ' Builds the technical-data form for the previous document from its first row,
                ' cutting the expediente code at its first comma as in NextDocumento.
                oFrmNuevo = Utilidades.IrADatosTecnicos(dtDocumentoAnterior.Rows(0)("fecha_entrada"), m_iIdExpediente, dtDocumentoAnterior.Rows(0)("id_documento"), m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")), dtDocumentoAnterior.Rows(0)("id_tipo_trabajo"), CType(dtDocumentoAnterior.Rows(0)("id_tratamiento_Formato"), TiposFormatos), dtDocumentoAnterior.Rows(0)("enviocompleto"), dtDocumentoAnterior.Rows(0)("id_tipo_documento_titulo"), dtDocumentoAnterior.Rows(0)("id_delegacion_tramite"), 0)
                RaiseEvent FormShow(oFrmNuevo, True)
            End If
        Catch exp As LogSavedException
            Throw exp
        Catch ex As Exception
            Dim logSaved As Boolean
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try
    End Sub

#End Region
End Class
