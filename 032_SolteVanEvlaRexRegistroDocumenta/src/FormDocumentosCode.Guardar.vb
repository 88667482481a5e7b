' Saves the document form and opens its technical-data window. The visado-date handler stores the
' new date, regenerates the certificate and reloads the visado details. The main save handler runs
' a set of validations that clear one save flag, settles the baremación when the title or
' modification types change, and then creates or updates the document. The server's returned
' dataset replaces m_dSetDocumento and sets m_iIdDocumento. After a new document is saved,
' MuestraDatosTecnicos opens the technical-data form and chains the next step through that form's
' delegates and Closed handler. Every method logs unexpected errors remotely and rethrows them as
' LogSavedException, so callers only ever receive that type.
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Log.Client
Imports SolteVan.EvlaRex.RegistroDocumental.Properties
Imports Syncfusion.Windows.Forms.Grid
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.Security
Imports Gui
Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports System.Data.SqlClient
Imports Generic.DataManager.Client
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.RegistroDocumental.Resources1
Imports SolteVan.EvlaRex.GestionEconomica
Imports Generic.Log
Imports Generic.UtilityForms
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports WinControls.ListView
Imports Gui.FormsC
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Class FormDocumentosCode

#Region "Codigo"
    ''' <summary>
    ''' Changing the visado date requires regenerating the certificate. It is only offered
    ''' outside TORNERA and after the user confirms.
    ''' </summary>
    Friend Sub buttonGuardarFechaVisado_Click()
        ' The Finally block always restores the default cursor, even when the user answers No and
        ' nothing runs. A LogSavedException is passed on untouched so it is not logged twice,
        ' while any other exception is logged first and then replaced.
        Try
            If ComponentesDeServidor.Constantes.TORNERA = False Then
                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageCambiarFechaVisadoImplicaRegenerarCertificado"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                    ' The new date is stored before the certificate is regenerated, so the
                    ' regenerated certificate is built after the date change. The visado info is
                    ' then reloaded into m_dSetDocumento before RellenarLabelFechaVisado reads it.
                    m_oDocumento.MarcarDocumentoVisado(m_frm.IdExpediente, m_frm.IdDocumento, m_frm.dtFechaVisado.Value, New Object() {EstadoDeUsuario.UsuarioConectado})
                    Me.m_frm.Cursor = Cursors.WaitCursor
                    m_frm.SuspendLayout()
                    ' The seal id is read from the first row of the Documento table, so that row
                    ' must already be loaded. A DBNull in id_Sello makes CType throw, and that
                    ' error is logged and rethrown.
                    m_oDocumento.ReGenerarCertificado(m_iIdExpediente, m_iIdDocumento, CType(Me.m_dSetDocumento.Tables("Documento").Rows(0)("id_Sello"), Integer), "", New Object() {EstadoDeUsuario.UsuarioConectado})
                    DeshabilitarBotones()
                    m_oDocumento.DameDocumentoInfoVisado(Me.m_frm.IdExpediente, Me.m_frm.IdDocumento, Me.m_dSetDocumento)
                    RellenarLabelFechaVisado()
                    ' Once the certificate has been rebuilt, the form goes back to view mode and
                    ' the date picker is hidden. Any further edit has to go through this handler
                    ' again.
                    m_frm.ChangeDisplayMode(DisplayModes.View)
                    m_frm.dtFechaVisado.Visible = False
                    m_frm.ResumeLayout(True)
                End If
            End If
        Catch here As LogSavedException
            Throw here
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 only when the document has been saved. In every other case it returns the Byte
    ''' default of 0: a validation failed, the user declined, or the submission is already complete.
    ''' </summary>
    Friend Function buttonGuardar_Click() As Byte
        Dim sNombreCarpeta As String
        Dim sNombreTitulo As String
        Dim iidTitulo As Int32
        Dim ubicacionCombo As Int32
        ' This is the save gate. It starts True, and any failed check sets it to False. Checks
        ' guarded by AndAlso MandarFormEnModoNuevo are skipped once the gate is already closed.
        ' The unguarded checks always run, so their messages can all appear in one attempt.
        Dim MandarFormEnModoNuevo As Boolean
        ' This instance is used only for the DameDocumentosEnvioCompleto check in the condition
        ' below. The Finally block releases it.
        Dim oDocumentoAux As New Documento
        Dim oDatosTecnicosAux As DatosTecnicos
        Try
            ' And binds tighter than OrElse, so the last clause reads TORNERA And (no
            ' complete submission). DameDocumentosEnvioCompleto is only called when every
            ' earlier clause is false. When the whole test fails, saving is refused and the
            ' save button is disabled.
            If (Me.m_frm.bEsDocumentoNuevo Or ComponentesDeServidor.Constantes.TORNERA = False) OrElse (EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall") _
                    OrElse ComponentesDeServidor.Constantes.TORNERA And oDocumentoAux.DameDocumentosEnvioCompleto(m_iIdExpediente, m_iIdDocumento) = 0 Then

                'Comprobar que no hay ningun control vacio
                MandarFormEnModoNuevo = True
                ' A new document whose authors or commissioners are still being entered cannot be
                ' saved. The error message is shown, but the remaining checks still run.
                If Me.m_frm.bEditandoEncargantesNuevoDocumento = True Or Me.m_frm.bEditandoColegiadosNuevoDocumento = True Then
                    MandarFormEnModoNuevo = False
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageInsertandoColegiadosEncargantesNuevoDocumento"))
                End If
                If ComprobarCamposObligatorios() = False Then
                    MandarFormEnModoNuevo = False
                End If
                ' The physical-document permission is checked in two cases: a new document in
                ' paper format, or an existing document whose selected title differs from
                ' IdTituloDocumento.
                If (Me.m_frm.bEsDocumentoNuevo = True And Me.m_frm.comboTratamiento.SelectedValue = ComponentesDeServidor.Constantes.TiposFormatos.Papel) OrElse _
                    (Me.m_frm.bEsDocumentoNuevo = False AndAlso Me.m_frm.comboTitulo.SelectedValue <> m_frm.IdTituloDocumento) Then
                    If ComprobarDocumentoFisicoPermitido() = False Then
                        MandarFormEnModoNuevo = False
                    End If
                End If
                'No se pueden seleccionar modificaciones sin tipo de obra, ni tipos de obras sin tipo de modificacion
                If MandarFormEnModoNuevo AndAlso ComprobarTiposModificaciones() = False Then
                    MandarFormEnModoNuevo = False
                End If
                If MandarFormEnModoNuevo AndAlso m_bNuevoModeloTrabajos AndAlso ComprobarTiposObraAutorizacionMunicipal() = False Then
                    MandarFormEnModoNuevo = False
                End If
                ' The non-short-circuit Or runs both colegiado checks. It blocks the save only for
                ' documents that already exist.
                If Me.m_frm.bEsDocumentoNuevo = False And (ComprobarSiFaltanFuncionesDeColegiados() Or ComprobarSiFaltanChecksDeColegiadoFirmanteEnSociedades() = True) Then
                    MandarFormEnModoNuevo = False
                End If

                'Tiene que estar seleccionado el titulo
                If (m_bModoNuevosTitulos AndAlso Me.m_frm.comboTitulo.SelectedValue Is Nothing) _
                        OrElse Me.m_frm.comboTitulo.SelectedValue = -1 Then
                    MandarFormEnModoNuevo = False
                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoTituloLista"))
                    m_frm.comboTitulo.Focus()
                End If

                'Comprovamos si el tipo de modificación corresponde al baremado
                If Me.m_frm.bEsDocumentoNuevo = False AndAlso Me.m_dSetDocumento IsNot Nothing Then
                    'Comprobación sólo en documentos no visados pero si que se haya baremado
                    With Me.m_dSetDocumento.Tables("Documento")
                        ' This only applies to an existing document that has been baremado but not
                        ' visado. It does not read MandarFormEnModoNuevo, so the prompts below can
                        ' appear even when the save is already blocked.
                        If (.Rows.Count > 0) AndAlso (Not .Rows(0).Item("Documento_Visado")) AndAlso CType(.Rows(0).Item("Documento_Baremado"), Boolean) = True Then
                            ' The user is only asked when the stored title is a real title
                            ' (neither DBNull nor CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE) and it
                            ' differs from the one now selected. For example, stored 8 and
                            ' selected 12 triggers the prompt.
                            If Me.m_frm.comboTitulo.SelectedValue IsNot Nothing AndAlso .Rows(0).Item("id_Tipo_Documento_Titulo") IsNot System.DBNull.Value AndAlso .Rows(0).Item("id_Tipo_Documento_Titulo") <> CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE AndAlso .Rows(0).Item("id_tipo_Documento_Titulo") <> Me.m_frm.comboTitulo.SelectedValue Then

                                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageCambioTituloDocumentoEliminarBaremacion"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                    Me.m_frm.Refresh()
                                    Me.m_frm.Cursor = Cursors.WaitCursor
                                    oDatosTecnicosAux = New DatosTecnicos
                                    ' The server deletes the baremación. The local
                                    ' Documento_Baremado flag is then cleared so the dataset
                                    ' matches, and so the modification-type prompt below is not
                                    ' raised a second time.
                                    oDatosTecnicosAux.EliminaBaremacion(Me.m_iIdExpediente, Me.m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                                    .Rows(0).Item("Documento_Baremado") = False
                                Else
                                    ' If the user declines, the title, phases, values, attributes
                                    ' and modification checkboxes are all refilled from the loaded
                                    ' data. This puts the form back on the stored title.
                                    RellenarTitulo()
                                    MostrarFasesDocumento()
                                    SeleccionarValores()
                                    RellenarAtributos()
                                    RellenarCheckBoxTiposDocumentoModificaciones()
                                    'Se ha cancelado la operacion de modificacion
                                End If
                            End If
                            'Comprobamos si se han seleccionado otras modificaciones
                            If (Not .Rows(0).Item("Documento_Visado")) AndAlso CType(.Rows(0).Item("Documento_Baremado"), Boolean) = True _
                                    AndAlso Me.m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Count > 0 AndAlso CompruebaHuboCambiosEnTiposModificaciones() Then
                                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageCambioModificacionesAfectanEdificacionDocumentoEliminarComplejidad"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                    Me.m_frm.Refresh()
                                    Me.m_frm.Cursor = Cursors.WaitCursor
                                    oDatosTecnicosAux = New DatosTecnicos
                                    oDatosTecnicosAux.EliminaBaremacion(Me.m_iIdExpediente, Me.m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                                    .Rows(0).Item("Documento_Baremado") = False
                                Else
                                    ' If the user declines, only the modification checkboxes are
                                    ' refilled from the dataset. This undoes the user's change to
                                    ' them.
                                    RellenarCheckBoxTiposDocumentoModificaciones()
                                    'Se ha cancelado la operacion de modificacion
                                End If
                            End If
                        End If
                    End With
                End If

                'Comprobamos si ya hay un documento con el mismo envio abierto
                If MandarFormEnModoNuevo AndAlso Me.m_frm.bEsDocumentoNuevo = True AndAlso ComponentesDeServidor.Constantes.TORNERA AndAlso Me.m_frm.comboTitulo.SelectedValue IsNot Nothing Then
                    ' In TORNERA, a new document whose title already has an open
                    ' submission needs confirmation. Declining clears bEsDocumentoNuevo and
                    ' closes the form, and the method then runs on to its end without saving.
                    If Me.m_oDocumento.bComprobarSiExisteDocumentoIgualTituloEnvioAbiertoEnTorneRa(m_iIdExpediente, Me.m_frm.comboTitulo.SelectedValue) Then
                        If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageExisteDocumentoEnvioAbiertoIgualTitulo"), MessageBoxButtons.YesNo) <> DialogResult.Yes Then
                            MandarFormEnModoNuevo = False
                            Me.m_frm.Refresh()
                            Me.m_frm.bEsDocumentoNuevo = False
                            Me.m_frm.Close()
                            Me.m_frm.Dispose()
                        End If
                    End If
                End If

                Me.m_frm.Refresh()
                ' The registration/visado permission is checked only under the new work model, and
                ' only after every other check has passed.
                If MandarFormEnModoNuevo AndAlso m_bNuevoModeloTrabajos AndAlso CompruebaRegistroVisadoPermitido() = False Then
                    MandarFormEnModoNuevo = False
                End If

                'Guardamos el documento
                If MandarFormEnModoNuevo Then

                    ' sNombreCarpeta stays Nothing when a folder is already selected. It holds the
                    ' typed text when no folder value is selected. The save call receives both
                    ' this name and the folder value.
                    sNombreCarpeta = Nothing
                    'Miramos si esta seleccionada alguna carpeta. 
                    If Me.m_frm.comboCarpeta.SelectedValue Is Nothing OrElse Me.m_frm.comboCarpeta.SelectedValue = -1 Then
                        sNombreCarpeta = Me.m_frm.comboCarpeta.Text
                        ' If the typed name exactly matches a listed folder, that folder is
                        ' selected, so typing an existing name behaves the same as choosing it
                        ' from the list.
                        ubicacionCombo = CType(m_frm.comboCarpeta, ComboBox).FindStringExact(sNombreCarpeta)
                        If ubicacionCombo <> -1 Then
                            Me.m_frm.comboCarpeta.SelectedValue = CType(CType(m_frm.comboCarpeta, ComboBox).Items(ubicacionCombo), Gui.Forms.WinComboBoxItem).Value
                        End If
                    End If

                    ' A title is resolved the same way as a folder. If the typed text matches an
                    ' item, its value becomes iidTitulo. If nothing matches, iidTitulo becomes
                    ' CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE, and the save call still receives
                    ' the typed text as the title name.
                    If Me.m_frm.comboTitulo.SelectedValue Is Nothing OrElse Me.m_frm.comboTitulo.SelectedValue = -1 Then
                        sNombreTitulo = Me.m_frm.comboTitulo.Text
                        ubicacionCombo = CType(m_frm.comboTitulo, ComboBox).FindStringExact(sNombreTitulo)
                        If ubicacionCombo <> -1 Then
                            'Hay circunstancias en las que si se lanza el evento en el momento de cargar el titulo
                            'resetea el control de la baremacion y se ha de hacer antes de guardar.
                            'Por requerimiento, los baremos quedan de manera dependiente del titulo principal
                            'y si lo modifica se resetea la baremacion
                            Me.m_bLanzarEvento = False
                            Me.m_frm.comboTitulo.SelectedValue = CType(CType(m_frm.comboTitulo, ComboBox).Items(ubicacionCombo), Gui.Forms.WinComboBoxItem).Value
                            Me.m_bLanzarEvento = True
                            iidTitulo = CType(Me.m_frm.comboTitulo.SelectedValue, Integer)
                        Else
                            iidTitulo = CODIGO_TIPO_DOCUMENTO_TITULO_INEXISTENTE
                        End If
                    Else
                        sNombreTitulo = Me.m_frm.comboTitulo.Text
                        iidTitulo = CType(Me.m_frm.comboTitulo.SelectedValue, Integer)
                    End If

                    'obtiene (modifica) los checks de modificaciones seleccionados
                    ActualizarInfoTiposDocumentoModificaciones()

                    'Establecer delegacion de entrega
                    If ComponentesDeServidor.Constantes.TORNERA = False Then
                        If Me.m_dSetDocumento IsNot Nothing Then
                            If Me.m_frm.ComboBoxEntregadoEn.SelectedValue IsNot Nothing Then
                                If Me.m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                                    ' An existing document stores the delivery delegation directly
                                    ' in its Documento row.
                                    Me.m_dSetDocumento.Tables("documento").Rows(0).Item("Id_delegacion_entrega") = Me.m_frm.ComboBoxEntregadoEn.SelectedValue
                                Else
                                    If Me.m_frm.IdDocumento = -1 Then
                                        ' A new document has no Documento row yet, so the
                                        ' delivery delegation goes in a separate one-row
                                        ' table. One left by an earlier save that failed is
                                        ' removed first, since Tables.Add fails if a table with
                                        ' this name is already in the dataset.
                                        If Me.m_dSetDocumento.Tables.Contains("Delegacion_entrega") Then
                                            Me.m_dSetDocumento.Tables.Remove("Delegacion_entrega")
                                        End If
                                        Me.m_dSetDocumento.Tables.Add("Delegacion_entrega")
                                        Me.m_dSetDocumento.Tables("Delegacion_entrega").Columns.Add("Id_Delegacion_Entrega")
                                        Me.m_dSetDocumento.Tables("Delegacion_entrega").Rows.Add(Me.m_frm.ComboBoxEntregadoEn.SelectedValue)

                                    End If
                                End If

                            End If
                        End If
                    End If

                    Me.m_frm.Cursor = Cursors.WaitCursor

                    ' Both branches replace m_dSetDocumento with the dataset the server returns.
                    ' Everything that follows reads only this returned dataset. The update call
                    ' converts the folder value with CInt, while the new-document call passes it
                    ' unconverted.
                    If (m_frm.bEsDocumentoNuevo) Then
                        Me.m_dSetDocumento = Me.m_oDocumento.GuardarDocumentoNuevo(Me.m_iIdExpediente, Me.m_frm.comboTratamiento.SelectedValue, _
                                                                                       iidTitulo, Me.m_frm.comboTitulo.Text, _
                                                                                       Me.m_frm.TextoBoxTituloComplementario.Text, _
                                                                                       Me.m_frm.textBoxObservaciones.Text, CType(Me.m_frm.comboTrabajoDe.SelectedValue, ComponentesDeServidor.Constantes.TiposTrabajos), _
                                                                                       CType(Me.m_frm.comboTipoTramite.SelectedValue, ComponentesDeServidor.Constantes.tiposTramite), _
                                                                                       CType(Me.m_frm.dtPickerFechaEntrada.Value, Date), Me.m_frm.comboCarpeta.SelectedValue, sNombreCarpeta, Me.m_dSetDocumento, _
                                                                                       EstadoDeUsuario.CodigoDelegacion, CByte(IIf(Me.m_frm.CheckBoxEnvioAdministracion.Checked, 1, 0)), _
                                                                                       New Object() {EstadoDeUsuario.UsuarioConectado}, ResourcesPool.ActualLanguage)
                    Else ' se actualiza el documento por que ya exisitia
                        Me.m_dSetDocumento = Me.m_oDocumento.ActualizarDocumento(Me.m_iIdExpediente, Me.m_iIdDocumento, Me.m_frm.comboTratamiento.SelectedValue, _
                                                                                     iidTitulo, Me.m_frm.comboTitulo.Text, _
                                                                                     Me.m_frm.TextoBoxTituloComplementario.Text, _
                                                                                     Me.m_frm.textBoxObservaciones.Text, CType(Me.m_frm.comboTrabajoDe.SelectedValue, ComponentesDeServidor.Constantes.TiposTrabajos), _
                                                                                     CType(Me.m_frm.comboTipoTramite.SelectedValue, ComponentesDeServidor.Constantes.tiposTramite), _
                                                                                     CType(Me.m_frm.dtPickerFechaEntrada.Value, Date), CInt(Me.m_frm.comboCarpeta.SelectedValue), sNombreCarpeta, Me.m_dSetDocumento, _
                                                                                     EstadoDeUsuario.CodigoDelegacion, CByte(IIf(Me.m_frm.CheckBoxEnvioAdministracion.Checked, 1, 0)), _
                                                                                     New Object() {EstadoDeUsuario.UsuarioConectado}, ResourcesPool.ActualLanguage)
                    End If
                    ' For a new document, this is where m_iIdDocumento first gets the id the
                    ' server assigned. The returned dataset must therefore contain a Documento
                    ' row.
                    Me.m_iIdDocumento = CType(Me.m_dSetDocumento.Tables("Documento").Rows(0).Item("id_doc"), Integer)

                    'Comprobamos si es reivsado o baremado y las modificaciones son distintas avisamos
                    If (Me.m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo") IsNot System.DBNull.Value) AndAlso _
                                (CType(Me.m_dSetDocumento.Tables("Documento").Rows(0).Item("Documento_Baremado"), Boolean) Or CType(Me.m_dSetDocumento.Tables("Documento").Rows(0).Item("Documento_Visado"), Boolean)) Then
                        ' When the returned document is baremado or visado, the requested title is
                        ' compared with the stored one. For example, a request for 12 that comes
                        ' back with 8 shows the message. A change in the modification types also
                        ' shows it.
                        If (iidTitulo <> CType(Me.m_dSetDocumento.Tables("Documento").Rows(0).Item("id_tipo_documento_titulo"), Integer) OrElse CompruebaHuboCambiosEnTiposModificaciones()) Then
                            Me.m_frm.Cursor = Cursors.Default
                            WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoNoSePuedeCambiarTitulo"))
                            Me.m_frm.Refresh()
                        End If
                    End If

                    If m_frm.bEsDocumentoNuevo = True Then
                        ' The document id is appended to the file number. For example, "2301" with
                        ' a new id of 7 becomes "2301, 7". MuestraDatosTecnicos later reads back
                        ' the part before the comma.
                        Me.m_frm.textBoxExpediente.Text += ", " & CType(Me.m_iIdDocumento, String)
                        m_sCodigoDocumento = Me.m_frm.textBoxExpediente.Text
                        ' FormId combines the file id and the new document id, for example "Doc.
                        ' 2301,7" when IdExpediente is 2301.
                        Me.m_frm.FormId = "Doc. " & Me.m_frm.IdExpediente & "," & Me.m_iIdDocumento
                        m_frm.Text = ResourcesPool.GetString("TextDoc") & m_frm.textBoxExpediente.Text


                        Me.m_frm.EstablecerTitulo("Trab.: " & Me.m_frm.textBoxExpediente.Text & " """ & Me.m_frm.comboTitulo.Text & """")

                        If ComponentesDeServidor.Constantes.TORNERA = False Then
                            MostrarAltaColegiado()
                        End If

                        'Si se muestran colegiados tambien se muestran los encargantes
                        MostrarColegiadosEncargantesDatosTecnicos(True)

                        ' Cancel is disabled because the document now exists on the server.
                        ' Closing the form no longer undoes the creation.
                        Me.m_frm.ButtonCancelar.Enabled = False
                        m_frm.Cursor = Cursors.Default
                    Else
                        m_frm.Cursor = Cursors.Default
                        ' An existing document returns to view mode, and the controls are refilled
                        ' from the returned dataset. This means the form shows what the server
                        ' stored rather than what was typed.
                        m_frm.bEsDocumentoNuevo = False
                        m_frm.ChangeDisplayMode(DisplayModes.View)
                        RellenarControlesDocumento()
                        m_frm.dtFechaVisado.Visible = False
                        DeshabilitarBotones()
                    End If
                    'Nos situamos sobre la carpeta donde esta el nuevo doc.
                    If sNombreCarpeta IsNot Nothing AndAlso sNombreCarpeta <> "" Then
                        ' The folder list is reloaded so that a folder created by this save can be
                        ' found. The entry whose name matches exactly is then selected.
                        Call RellenarComboCarpetas()
                        ubicacionCombo = CType(m_frm.comboCarpeta, ComboBox).FindStringExact(sNombreCarpeta)
                        Me.m_frm.comboCarpeta.SelectedValue = CType(CType(m_frm.comboCarpeta, ComboBox).Items(ubicacionCombo), Gui.Forms.WinComboBoxItem).Value
                    End If
                    'si hasta aqui ha ido bien se retorna un 1, lo cual significa que todo el proceso se ha realizado con exito
                    buttonGuardar_Click = 1
                    ' DialogResult is set to OK so that a modal caller can detect the successful
                    ' save.
                    Me.m_frm.DialogResult = DialogResult.OK
                    ' With modal work windows in TORNERA, a successful save also
                    ' closes the form.
                    If ComponentesDeServidor.Constantes.TORNERA AndAlso ValoresTrabajoUsuario.TrabajosEnVentanaModal Then 'Si estamos en ventana modal se cierra la ventana al guardar
                        m_frm.Close()
                    End If
                End If
            Else
                ' The guard failed, meaning the submission is already complete. Saving is refused
                ' and the save button is disabled for this form.
                WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageDocumentoEnvioCompleto"))
                Me.m_frm.ButtonGuardar.Enabled = False
            End If
            ' This runs after every path that does not throw, whether the save succeeded, was
            ' blocked or was refused.
            Me.m_frm.listViewDatosTecnicos.Visible = Not ComponentesDeServidor.Constantes.TORNERA 'No mostramos el menu de datos tecnicos porque pueden ser muchos tipos diferentes

        Catch here As LogSavedException
            Throw here
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The helper instances are released and the cursor is reset on every exit path,
            ' including exceptions.
            oDatosTecnicosAux = Nothing
            oDocumentoAux = Nothing
            m_frm.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Opens the technical-data form for the current document. For a new document, it also wires up
    ''' what happens when that form finishes or closes. If no form is returned, it calls the
    ''' new-document close handler directly.
    ''' </summary>
    Friend Sub MuestraDatosTecnicos()
        Dim sNumeroDocumento As String
        Dim frmDatosTecnicos As WinForm
        Dim iMostrarDatosConceptosEconomicos As Byte
        Dim oCacheBd As CacheBDCliente
        Dim oDatosTecnicosAux As New DatosTecnicos

        Try

            m_frm.Cursor = Cursors.WaitCursor
            m_frm.m_WXPContextMenuGroup.Refresh()
            m_frm.Refresh()

            ' sNumeroDocumento takes the text before the first comma. For example, "2301, 7" gives
            ' "2301". With no comma, or a comma at position 0, it stays Nothing.
            If m_frm.textBoxExpediente.Text.IndexOf(",") > 0 Then
                sNumeroDocumento = Me.m_frm.textBoxExpediente.Text.Substring(0, m_frm.textBoxExpediente.Text.IndexOf(","))
            End If

            ' Utilidades.IrADatosTecnicos chooses the form and may return Nothing. The returned
            ' type decides which branch of the Select Case statements below applies.
            frmDatosTecnicos = Utilidades.IrADatosTecnicos(m_frm.dtPickerFechaEntrada.Value, m_iIdExpediente, m_iIdDocumento, sNumeroDocumento, m_frm.comboTrabajoDe.SelectedValue, m_frm.TipoFormato, m_frm.EnvioCompleto, m_frm.comboTitulo.SelectedValue, m_frm.IdDelegacionTramite, 0)

            If Not frmDatosTecnicos Is Nothing Then
                If m_frm.bEsDocumentoNuevo = False Then
                    ' For an existing document, closing the technical-data form only refreshes the
                    ' technical-data menu. No follow-up steps are chained.
                    AddHandler CType(frmDatosTecnicos, Form).Closed, AddressOf Me.m_frm.RefrescarMenuDatosTecnicos
                Else
                    If ComponentesDeServidor.Constantes.TORNERA Then
                        ' TORNERA reads the attribute through the server utilities,
                        ' the rest through the client cache. CByte fails on a non-numeric
                        ' value, and that error is logged and rethrown.
                        iMostrarDatosConceptosEconomicos = CByte(ComponentesDeServidor.Utilidades.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento"))
                    Else
                        oCacheBd = New CacheBDCliente
                        ' Outside TORNERA, the same attribute is read through the client cache.
                        iMostrarDatosConceptosEconomicos = CByte(oCacheBd.DameValorDeAtributo("IntroduccionDatosEconomicosNuevoDocumento"))
                    End If


                    ' The byte read from the attribute is compared with "1". When the work accrues
                    ' and the attribute is 1, finishing the technical data leads on to the
                    ' economic concepts, and the form's before-close step is the economic-data
                    ' editor.
                    If Me.m_frm.bComprobarDevenga() AndAlso iMostrarDatosConceptosEconomicos = "1" Then
                        'Si el trabajo genera nota de encargo a colegio y se debe realizar la nota antes de los datos tecnicos
                        'miramos si tiene habilitada la opcion de hacerlo asi

                        Select Case frmDatosTecnicos.GetType.FullName
                            Case "SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicos"
                                CType(frmDatosTecnicos, FormDatosTecnicos).FinalizingDelegate = New FormDatosTecnicos.FinalizingAction(AddressOf MuestraConceptosEconomicos)
                                CType(frmDatosTecnicos, FormDatosTecnicos).BeforeCloseActionDelegate = New FormDatosTecnicos.BeforeCloseAction(AddressOf m_frm.EditandoDatosEconomicosNuevoDocumento)

                            Case "SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicosNuevoCalculo2016"
                                CType(frmDatosTecnicos, FormDatosTecnicosNuevoCalculo2016).FinalizingDelegate = New FormDatosTecnicosNuevoCalculo2016.FinalizingAction(AddressOf MuestraConceptosEconomicos)
                                CType(frmDatosTecnicos, FormDatosTecnicosNuevoCalculo2016).BeforeCloseActionDelegate = New FormDatosTecnicosNuevoCalculo2016.BeforeCloseAction(AddressOf m_frm.EditandoDatosEconomicosNuevoDocumento)

                            Case "SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicosOtrosTrabajos"
                                CType(frmDatosTecnicos, FormDatosTecnicosOtrosTrabajos).FinalizingDelegate = New FormDatosTecnicosOtrosTrabajos.FinalizingAction(AddressOf MuestraConceptosEconomicos)
                                CType(frmDatosTecnicos, FormDatosTecnicosOtrosTrabajos).BeforeCloseActionDelegate = New FormDatosTecnicosOtrosTrabajos.BeforeCloseAction(AddressOf m_frm.EditandoDatosEconomicosNuevoDocumento)

                        End Select

                    Else
                        Select Case frmDatosTecnicos.GetType.FullName
                            Case "SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicos"
                                ' In this branch, the before-close step is the technical-data
                                ' editor. Outside TORNERA, no finishing step is chained.
                                CType(frmDatosTecnicos, FormDatosTecnicos).BeforeCloseActionDelegate = New FormDatosTecnicos.BeforeCloseAction(AddressOf m_frm.EditandoDatosTecnicosNuevoDocumento)
                                If ComponentesDeServidor.Constantes.TORNERA Then
                                    ' In TORNERA, finishing technical data then shows
                                    ' the document structure.
                                    CType(frmDatosTecnicos, FormDatosTecnicos).FinalizingDelegate = New FormDatosTecnicos.FinalizingAction(AddressOf MostrarEstructuraDocumental)
                                End If

                            Case "SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicosNuevoCalculo2016"
                                CType(frmDatosTecnicos, FormDatosTecnicosNuevoCalculo2016).BeforeCloseActionDelegate = New FormDatosTecnicosNuevoCalculo2016.BeforeCloseAction(AddressOf m_frm.EditandoDatosTecnicosNuevoDocumento)
                                If ComponentesDeServidor.Constantes.TORNERA Then
                                    CType(frmDatosTecnicos, FormDatosTecnicosNuevoCalculo2016).FinalizingDelegate = New FormDatosTecnicosNuevoCalculo2016.FinalizingAction(AddressOf MostrarEstructuraDocumental)
                                End If

                            Case "SolteVan.EvlaRex.RegistroDocumental.FormDatosTecnicosOtrosTrabajos"
                                CType(frmDatosTecnicos, FormDatosTecnicosOtrosTrabajos).BeforeCloseActionDelegate = New FormDatosTecnicosOtrosTrabajos.BeforeCloseAction(AddressOf m_frm.EditandoDatosTecnicosNuevoDocumento)
                                If ComponentesDeServidor.Constantes.TORNERA Then
                                    CType(frmDatosTecnicos, FormDatosTecnicosOtrosTrabajos).FinalizingDelegate = New FormDatosTecnicosOtrosTrabajos.FinalizingAction(AddressOf MostrarEstructuraDocumental)
                                End If

                        End Select
                    End If
                    ' Every technical-data form for a new document gets this Closed handler. It is
                    ' added after the delegates, and the editing flag is raised before the form is
                    ' shown.
                    AddHandler CType(frmDatosTecnicos, Form).Closed, AddressOf Me.m_frm.CerrarAltaDatosTecnicosNuevoDocumento
                    Me.m_frm.bEditandoDatosTecnicosNuevoDocumento = True
                End If
                ' The form is handed to the FormShow event for display, with True as the second
                ' argument.
                RaiseEvent FormShow(CType(frmDatosTecnicos, Gui.Forms.WinForm), True)
            Else
                ' When no technical-data form exists, the editing flag is raised and the close
                ' handler is called directly with Nothing arguments. The flow then continues as if
                ' the form had been shown and closed, and this happens whether or not the document
                ' is new.
                m_frm.Refresh()
                Me.m_frm.bEditandoDatosTecnicosNuevoDocumento = True
                Call m_frm.CerrarAltaDatosTecnicosNuevoDocumento(Nothing, Nothing)
            End If

        Catch here As LogSavedException
            Throw here
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            m_frm.Cursor = Cursors.Default
            oDatosTecnicosAux = Nothing
        End Try
    End Sub

#End Region


End Class
