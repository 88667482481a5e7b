' Fills the document form's controls from client-cache lookup tables and from the document's
' DataSet held in m_dSetDocumento, and checks whether the chosen procedure type is allowed. Two
' methods bind combo boxes to lookup tables in the current UI language. Others copy the stored
' visado date, the reviewer state and name, and the modification flags into labels, checkboxes and
' radio buttons, showing or hiding controls as they go. CompruebaRegistroVisadoPermitido reads the
' four combo selections, so those combos must be filled first. It may also delete the document's
' scoring on the server after the user confirms.
Imports Generic
Imports Generic.Resources
Imports Gui
Imports Gui.Forms
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Partial Public Class FormDocumentosCode

#Region "Rellenar controles"

    ''' <summary>
    ''' Binds comboTipoTramiteMunicipal to the municipal authorization types, read through the
    ''' client cache in the current UI language, showing the Nombre column.
    ''' </summary>
    Private Sub RellenarComboTiposAutorizacionMunicipal()
        Dim objCache As CacheBDCliente
        Dim dsTiposAutorizacionMunicipal As New DataSet
        Try
            objCache = New CacheBDCliente
            ' DameTablaEnIdioma receives the DataSet and a table name, and the bindings below read
            ' the table under that same name, so the two strings must change together.
            objCache.DameTablaEnIdioma(dsTiposAutorizacionMunicipal, "TIPOS_AUTORIZACION_MUNICIPAL", "id_Tipo_Autorizacion_Municipal", ResourcesPool.ActualLanguage)
            m_frm.comboTipoTramiteMunicipal.DataSource = dsTiposAutorizacionMunicipal.Tables("TIPOS_AUTORIZACION_MUNICIPAL")
            m_frm.comboTipoTramiteMunicipal.DisplayMember = "Nombre"
            m_frm.comboTipoTramiteMunicipal.ValueMember = "TIPOS_AUTORIZACION_MUNICIPAL.Id_Tipo_Autorizacion_Municipal"
        Catch exnew As Log.LogSavedException
            Throw exnew
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Only the local references are dropped. The table stays reachable through the combo's
            ' DataSource.
            objCache = Nothing
            dsTiposAutorizacionMunicipal = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the municipal combo, for the documentation phases shown in
    ''' ComboFaseDocumentacion.
    ''' </summary>
    Private Sub RellenarComboFasesDocumentacion()
        Dim objCache As CacheBDCliente
        Dim dsTiposWisardFase As New DataSet
        Try
            objCache = New CacheBDCliente
            objCache.DameTablaEnIdioma(dsTiposWisardFase, "TIPOS_WIZARD_FASES", "id_Tipo_fase", ResourcesPool.ActualLanguage)
            m_frm.ComboFaseDocumentacion.DataSource = dsTiposWisardFase.Tables("TIPOS_WIZARD_FASES")
            m_frm.ComboFaseDocumentacion.DisplayMember = "Nombre"
            m_frm.ComboFaseDocumentacion.ValueMember = "TIPOS_WIZARD_FASES.id_Tipo_fase"
        Catch exnew As Log.LogSavedException
            Throw exnew

        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException

        Finally
            objCache = Nothing
            dsTiposWisardFase = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True unless a rule rejects the selected procedure type. It checks only when
    ''' m_bNuevoModeloTrabajos is set and comboTipoTramite has a selection; otherwise it returns
    ''' True without looking. Only the first matching rules row is used, and no matching row means
    ''' allowed. Each later test starts with bPermitido, so at most one error message is shown.
    ''' </summary>
    Private Function CompruebaRegistroVisadoPermitido() As Boolean
        Dim objCache As CacheBDCliente
        Dim dsTiposWisardDoby As New DataSet
        Dim sFiltro As String
        Dim drFila() As DataRow
        Dim bPermitido As Boolean = True

        Try
            If m_bNuevoModeloTrabajos = True Then
                If m_frm.comboTipoTramite.SelectedValue Is Nothing = False Then

                    objCache = New CacheBDCliente
                    objCache.DameTabla(dsTiposWisardDoby, "TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS")
                    ' The filter is built by text concatenation. For example, group 3,
                    ' authorization 2, title 15 and phase 1 give "id_tipo_grupo_tematico=3 and
                    ' id_tipo_autorizacion_municipal=2 and id_tipo_documento_titulo=15 And
                    ' id_tipo_fase=1". A combo with no selection adds empty text after "=", Select
                    ' then throws, and the caller gets a LogSavedException.
                    sFiltro = "id_tipo_grupo_tematico=" & m_frm.comboTipoGrupoObra.SelectedValue & " and id_tipo_autorizacion_municipal=" & m_frm.comboTipoTramiteMunicipal.SelectedValue & " and id_tipo_documento_titulo=" & m_frm.comboTitulo.SelectedValue & " And id_tipo_fase=" & m_frm.ComboFaseDocumentacion.SelectedValue
                    drFila = dsTiposWisardDoby.Tables("TIPOS_WIZARD_DOCUMENTOS_GRUPOS_TEMATICOS").Select(sFiltro)
                    If drFila.GetLength(0) <> 0 Then
                        ' A row with visado_obrigatorio = 1 accepts only the Visado procedure.
                        If (drFila(0)("visado_obrigatorio") = 1 And m_frm.comboTipoTramite.SelectedValue <> ComponentesDeServidor.Constantes.tiposTramite.Visado) Then
                            bPermitido = False
                            WinMsgForm.ShowError(" Para este tipo de " + ResourcesPool.GetString("Textdocumento") + " o trámite debe ser visado")
                        End If
                        ' A row with rexistro_obrigatorio = 1 accepts only the Registro procedure.
                        If (bPermitido AndAlso drFila(0)("rexistro_obrigatorio") = 1 And m_frm.comboTipoTramite.SelectedValue <> ComponentesDeServidor.Constantes.tiposTramite.Registro) Then
                            bPermitido = False
                            WinMsgForm.ShowError(" Para este tipo de " + ResourcesPool.GetString("Textdocumento") + " o trámite debe ser " + ResourcesPool.GetString("TextRegistro"))
                        End If
                        ' A null rexistro column means registration is not enabled for this
                        ' combination, so choosing Registro is refused. The next check does the
                        ' same for a null visado column and Visado.
                        If (bPermitido AndAlso drFila(0)("rexistro") Is DBNull.Value And m_frm.comboTipoTramite.SelectedValue = ComponentesDeServidor.Constantes.tiposTramite.Registro) Then
                            bPermitido = False
                            WinMsgForm.ShowError("Para este tipo de " + ResourcesPool.GetString("Textdocumento") + " " + ResourcesPool.GetString("TextRegistro").ToLower() + " " + ResourcesPool.GetString("TextNo").ToLower() + " habilitado ")
                        End If
                        If (bPermitido AndAlso drFila(0)("visado") Is DBNull.Value And m_frm.comboTipoTramite.SelectedValue = ComponentesDeServidor.Constantes.tiposTramite.Visado) Then
                            bPermitido = False
                            WinMsgForm.ShowError("Para este tipo de " + ResourcesPool.GetString("Textdocumento") + " visado " + ResourcesPool.GetString("TextNo").ToLower() + " habilitado ")
                        End If


                        ' Compares the selection with id_visado_tramite stored on the first
                        ' documento row, so that table must have a row. Only a change from
                        ' Registro to Visado is handled; any other change passes.
                        If (bPermitido AndAlso m_frm.comboTipoTramite.SelectedValue <> m_dSetDocumento.Tables("documento").Rows(0)("id_visado_tramite")) Then
                            If (m_dSetDocumento.Tables("documento").Rows(0)("id_visado_tramite") = ComponentesDeServidor.Constantes.tiposTramite.Registro AndAlso m_frm.comboTipoTramite.SelectedValue = ComponentesDeServidor.Constantes.tiposTramite.Visado) Then
                                ' En caso de cambiar el documento de registro a visado, se debe eliminar la baremación, en caso de que la hubiera
                                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageCambioTramiteDeRegistroAVisado"), MessageBoxButtons.YesNo) = DialogResult.Yes Then
                                    ' Repaints the form after the question box closes, then shows
                                    ' the wait cursor during the server call.
                                    m_frm.Refresh()
                                    m_frm.Cursor = Cursors.WaitCursor
                                    Dim objDatosTecnicos As New SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos()
                                    ' Removes the scoring on the server for this expediente and
                                    ' document under the connected user. The local
                                    ' Documento_Baremado is then set to False so the in-memory row
                                    ' matches without a reload.
                                    objDatosTecnicos.EliminaBaremacion(m_iIdExpediente, m_iIdDocumento, EstadoDeUsuario.UsuarioConectado)
                                    m_dSetDocumento.Tables("documento").Rows(0)("Documento_Baremado") = False
                                Else
                                    ' Answering No keeps the scoring and returns False, so the
                                    ' procedure change is refused.
                                    bPermitido = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch exnew As Log.LogSavedException
            Throw exnew
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            objCache = Nothing
            dsTiposWisardDoby = Nothing
        End Try

        ' Reached only when no exception escaped, because every failure is rethrown from the Catch
        ' blocks.
        Return bPermitido
    End Function
    ''' <summary>
    ''' Only an existing document with a Documento row is touched. A new document or a missing
    ''' DataSet leaves the label, the date picker and the menu as they were.
    ''' </summary>
    Private Sub RellenarLabelFechaVisado()
        Dim sFechaVisado As String
        Try
            If Not m_frm.bEsDocumentoNuevo Then
                If m_dSetDocumento IsNot Nothing Then
                    If m_dSetDocumento.Tables("Documento").Rows.Count > 0 Then
                        ' A null date shows "-", clears the picker and disables the date-change
                        ' menu. The menu exists only on some form setups, hence the Nothing
                        ' checks.
                        If m_dSetDocumento.Tables("Documento").Rows(0)("fecha_visado") Is DBNull.Value Then
                            m_frm.labelMuestraFechaVisado.Text = "-"
                            m_frm.dtFechaVisado.Text = ""
                            If m_frm.WinMenuCambioFechaVisado IsNot Nothing Then m_frm.WinMenuCambioFechaVisado.Enabled = False
                        Else
                            ' ToShortDateString formats the date in the current culture, and the
                            ' picker gets the same value as a Date.
                            sFechaVisado = CDate(m_dSetDocumento.Tables("Documento").Rows(0)("fecha_visado")).ToShortDateString()
                            m_frm.labelMuestraFechaVisado.Text = sFechaVisado
                            m_frm.dtFechaVisado.Value = CDate(m_dSetDocumento.Tables("Documento").Rows(0)("fecha_visado"))
                            ' The date-change menu is enabled only when the user has
                            ' document-manager permissions and the document's format is
                            ' Electronico.
                            If m_frm.WinMenuCambioFechaVisado IsNot Nothing Then m_frm.WinMenuCambioFechaVisado.Enabled = (m_frm.bPermisosGestorDocumental And m_frm.TipoFormato = ComponentesDeServidor.Constantes.TiposFormatos.Electronico)
                        End If
                    End If
                End If
            End If
        Catch exnew As Log.LogSavedException
            Throw exnew
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Shows the state and reviewer name from the first Visador row. With no rows, both are
    ''' cleared. If the DataSet or the Visador table is missing, the controls keep their previous
    ''' values.
    ''' </summary>
    Private Sub RellenarLabelVisador()
        Dim dsVisador As DataSet
        Dim objCache As CacheBDCliente
        Dim idEstado As Object

        Try
            dsVisador = New DataSet
            objCache = New CacheBDCliente

            If m_dSetDocumento IsNot Nothing Then
                If m_dSetDocumento.Tables("Visador") IsNot Nothing Then
                    If m_dSetDocumento.Tables("Visador").Rows.Count > 0 Then
                        idEstado = m_dSetDocumento.Tables("Visador").Rows(0)("Id_Estado_Documento")
                        ' Selects the state item whose value equals Id_Estado_Documento. The value
                        ' is passed as read, with no conversion.
                        m_frm.ComboEstados.SelectedValue = idEstado
                        ' The reviewer name is cleared first. It is only filled when
                        ' TORNERA is False and the stored name is not null.
                        m_frm.TextBoxUsuarioVisador.Text = ""
                        If ComponentesDeServidor.Constantes.TORNERA = False Then
                            If Not m_dSetDocumento.Tables("Visador").Rows(0)("Id_nombre_usuario") Is DBNull.Value Then
                                ' The stored name is trimmed, so padding from the column does not
                                ' show in the text box.
                                m_frm.TextBoxUsuarioVisador.Text = CType(m_dSetDocumento.Tables("Visador").Rows(0)("Id_nombre_usuario"), String).Trim()
                            End If
                        End If
                    Else
                        m_frm.ComboEstados.SelectedValue = Nothing
                        m_frm.TextBoxUsuarioVisador.Text = ""
                    End If
                End If
            End If
            ' Both controls go to view mode whichever branch ran above, so the user cannot edit
            ' them on this form.
            m_frm.ComboEstados.ChangeDisplayMode(DisplayModes.View)
            m_frm.TextBoxUsuarioVisador.ChangeDisplayMode(DisplayModes.View)
        Catch exnew As Log.LogSavedException
            Throw exnew
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            dsVisador.Dispose()
            dsVisador = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies the first Tipos_Modificaciones row into one of two control sets: the older checkboxes
    ''' when m_bNuevoModeloTrabajos is False, and the NuevoCalculo controls when it is True.
    ''' m_bLanzarEvento stays False for the whole fill and is set back to True in Finally, even when
    ''' an error is rethrown.
    ''' </summary>
    Private Sub RellenarCheckBoxTiposDocumentoModificaciones()
        Try

            m_bLanzarEvento = False
            If Not m_bNuevoModeloTrabajos Then
                If (m_dSetDocumento IsNot Nothing AndAlso m_dSetDocumento.Tables("Tipos_Modificaciones") IsNot Nothing AndAlso m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Count > 0) Then
                    ' Flags are stored as numbers. IIf maps 1 to True and any other non-null value
                    ' to False.
                    m_frm.CheckBoxNuevoDocumento.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("nuevo_documento") = 1, True, False)

                    m_frm.CheckBoxModificacions.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("modificaciones") = 1, True, False)

                    ' For final-works certificate titles the stored flags are overridden:
                    ' modifications is hidden and unchecked, and new document is checked.
                    If ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo"))) = True Then
                        m_frm.CheckBoxModificacions.Visible = False
                        m_frm.CheckBoxModificacions.Checked = False
                        m_frm.CheckBoxNuevoDocumento.Checked = True
                    End If

                    ' With modifications checked, the three sub-type checkboxes are shown and
                    ' loaded, unless the title has a fixed price and difficulty, in which case
                    ' they are hidden.
                    If m_frm.CheckBoxModificacions.Checked = True Then
                        If bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento() Then
                            OcultarCheckBoxesTipoModificaciones()
                        Else
                            m_frm.CheckBoxAdicional.Visible = True
                            m_frm.CheckBoxCambiosEdif.Visible = True
                            m_frm.CheckBoxCambiosNonEdif.Visible = True


                            m_frm.CheckBoxAdicional.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("documentacion_adicional") = 1, True, False)
                            m_frm.CheckBoxCambiosEdif.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("afectan_edificacion") = 1, True, False)
                            m_frm.CheckBoxCambiosNonEdif.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("no_afectan_edificacion") = 1, True, False)
                        End If
                    Else
                        OcultarCheckBoxesTipoModificaciones()
                    End If

                    If CInt(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Modificaciones")) = 1 Then
                        If CInt(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Afectan_Edificacion")) = 1 Then
                            m_frm.GroupBoxSustanciales.Visible = True
                            m_frm.rbtModificacionesNoSustanciales.Visible = True
                            m_frm.rbtModificacionesSustanciales.Visible = True

                            ' Sustancial 1 selects substantial and 0 selects non-substantial. Any
                            ' other value leaves both radios as they were, and null clears both.
                            If (m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") IsNot DBNull.Value) Then
                                If (m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = 1) Then
                                    m_frm.rbtModificacionesSustanciales.Checked = True
                                ElseIf (m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("Sustancial") = 0) Then
                                    m_frm.rbtModificacionesNoSustanciales.Checked = True
                                End If
                            Else
                                m_frm.rbtModificacionesNoSustanciales.Checked = False
                                m_frm.rbtModificacionesSustanciales.Checked = False
                            End If
                        Else
                            OcultarMostrarGroupBoxSustancial(False)
                        End If
                    Else
                        OcultarMostrarGroupBoxSustancial(False)
                    End If
                Else
                    ' Without a row, new document is unchecked and the sub-types and substantial
                    ' group are hidden. CheckBoxModificacions keeps its current state.
                    m_frm.CheckBoxNuevoDocumento.Checked = False

                    m_frm.CheckBoxAdicional.Visible = False
                    m_frm.CheckBoxCambiosEdif.Visible = False
                    m_frm.CheckBoxCambiosNonEdif.Visible = False

                    OcultarMostrarGroupBoxSustancial(False)
                End If
            Else
                If (m_dSetDocumento IsNot Nothing AndAlso m_dSetDocumento.Tables("Tipos_Modificaciones") IsNot Nothing AndAlso m_dSetDocumento.Tables("Tipos_Modificaciones").Rows.Count > 0) Then
                    m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("nuevo_documento") = 1, True, False)

                    m_frm.CheckBoxNuevoCalculoModificaciones.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("modificaciones") = 1, True, False)

                    ' Title 219 gets the same override as certificates. In this model the
                    ' modifications checkbox is also disabled, so the user cannot turn it back on.
                    If (ComponentesDeServidor.Utilidades.CompruebaEsDocumentoTipoCertificadoFinalObra(CInt(m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo"))) Or m_dSetDocumento.Tables("Documento").Rows(0)("Id_Tipo_Documento_Titulo") = 219) Then
                        m_frm.CheckBoxNuevoCalculoModificaciones.Visible = False
                        m_frm.CheckBoxNuevoCalculoModificaciones.Checked = False
                        m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked = True
                        m_frm.CheckBoxNuevoCalculoModificaciones.Enabled = False
                    End If

                    ' The correction-type group shows only for modifications without a fixed price
                    ' and difficulty.
                    If m_frm.CheckBoxNuevoCalculoModificaciones.Checked Then

                        If bCompruebaPrecioFijoDificultadFijaSegunTipoDocumento() Then
                            m_frm.GroupBoxNuevoCalculoTipoCorreccion.Visible = False
                        Else
                            m_frm.GroupBoxNuevoCalculoTipoCorreccion.Visible = True
                            ' The basic radio is checked when afectan_edificacion is 0, and the
                            ' substantial radio when sustancial is 1.
                            m_frm.rbtNuevoCalculoModificacionesBasicas.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("afectan_edificacion") = 0, True, False)
                            m_frm.rbtNuevoCalculoModificacionesSustanciales.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("sustancial") = 1, True, False)
                            ' OrElse keeps a null requerido_administracion out of the comparison.
                            ' Null or 0 leaves the checkbox unchecked; any other value checks it.
                            m_frm.CheckBoxRequerimientoMunicipal.Checked = IIf(m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("requerido_administracion") Is DBNull.Value OrElse m_dSetDocumento.Tables("Tipos_Modificaciones").Rows(0)("requerido_administracion") = 0, False, True)
                        End If
                    Else
                        m_frm.GroupBoxNuevoCalculoTipoCorreccion.Visible = False
                    End If
                Else
                    ' Without a row, both checkboxes are cleared and the correction-type group is
                    ' hidden.
                    m_frm.checkBoxNuevoCalculoNuevoDocumento.Checked = False
                    m_frm.CheckBoxNuevoCalculoModificaciones.Checked = False
                    m_frm.GroupBoxNuevoCalculoTipoCorreccion.Visible = False

                End If

            End If
        Catch exnew As Log.LogSavedException
            Throw exnew
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Restored in Finally, so the flag is True again whether the fill succeeded or an
            ' exception was rethrown.
            m_bLanzarEvento = True
        End Try
    End Sub


#End Region

End Class
