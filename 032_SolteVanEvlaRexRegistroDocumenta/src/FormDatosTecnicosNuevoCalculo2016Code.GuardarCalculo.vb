' Copies the values of the technical-data form into the shared dataset m_dSetDatosTecnicos, saves
' that dataset on the server and moves between documents of the same expediente. The full save
' first completes blank form values and writes the modification flags. It then runs the
' ActualizarDataset helpers, which update existing rows from the controls or add rows when a table
' is empty. Only after that does it pass the whole dataset to
' DatosTecnicos.GuardarDatosSupervisionTecnicaTrabajos and call AcceptChanges. Next and previous
' navigation ask Documento for the neighbouring document, then raise FormShow with the window that
' Utilidades.IrADatosTecnicos returns. Every method writes unexpected exceptions to the remote log
' and rethrows them as LogSavedException, and lets an incoming LogSavedException pass through
' unchanged.
Imports Gui
Imports Gui.Forms
Imports Generic.DataManager
Imports Generic.Log

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Generic.Log.Client.LogClient
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor
Imports Generic.Resources
Imports Generic.Security

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region "Declaraciones"

    'Variables de acceso al exterior

    'Honorarios

    ' Calculo solo envolvente

#End Region 'Declaraciones

#Region "PUBLIC EVENTS"

#End Region

#Region "TOOL BAR EVENTS CODE"

    ''' <summary>
    ''' Opens the technical data of the document that follows the current one. Only the first row
    ''' returned by CompruebaDocumentoSiguienteDatos is used, and an empty result raises no event,
    ''' so the current form stays as it is.
    ''' </summary>
    Friend Sub MenuSiguiente()
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            oDocumento = New Documento
            Dim oWndFormTitulo As Form
            Dim dtDocumentoSiguientes As DataTable

            dtDocumentoSiguientes = oDocumento.CompruebaDocumentoSiguienteDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)

            If dtDocumentoSiguientes.Rows.Count > 0 Then
                ' The fourth argument is the part of ExpedienteCodigo before its first comma:
                ' "125,3" gives "125". A code without a comma makes IndexOf return -1, Substring
                ' then throws, and the generic catch below handles it. Only
                ' id_tipo_documento_titulo goes through IsNull with "-99" as the fallback before
                ' CInt; the other columns are converted directly.
                oWndFormTitulo = Utilidades.IrADatosTecnicos(CDate(dtDocumentoSiguientes.Rows(0).Item("fecha_entrada")), m_iIdExpediente, CInt(dtDocumentoSiguientes.Rows(0).Item("id_documento")),
                                                  m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")),
                                                  CInt(dtDocumentoSiguientes.Rows(0).Item("id_tipo_trabajo")),
                                                  CInt(dtDocumentoSiguientes.Rows(0).Item("id_tratamiento_Formato")),
                                                  CInt(dtDocumentoSiguientes.Rows(0).Item("enviocompleto")),
                                                  CInt(IsNull(dtDocumentoSiguientes.Rows(0).Item("id_tipo_documento_titulo"), CStr(-99))),
                                                  CInt(dtDocumentoSiguientes.Rows(0).Item("id_delegacion_tramite")),
                                                  0)
                RaiseEvent FormShow(CType(oWndFormTitulo, WinForm), True)
            End If

        Catch ex As LogSavedException
            ' A LogSavedException means the error is already in the remote log, so it is passed up
            ' without being logged again.
            Throw ex
        Catch ex As Exception
            ' Any other exception is logged once here and replaced by LogSavedException, so
            ' callers only have to deal with that one type.
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Works like MenuSiguiente but for the preceding document, using
    ''' CompruebaDocumentoAnteriorDatos. It also routes id_tipo_trabajo through IsNull with "-99" as
    ''' the fallback.
    ''' </summary>
    Friend Sub MenuAnterior()
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Dim oWndFormTitulo As Form
        Dim dtDocumentoSiguientes As DataTable
        Try
            oDocumento = New Documento

            dtDocumentoSiguientes = oDocumento.CompruebaDocumentoAnteriorDatos(m_oFrm.IdExpediente, m_oFrm.IdDocumento)

            If dtDocumentoSiguientes.Rows.Count > 0 Then
                oWndFormTitulo = Utilidades.IrADatosTecnicos(CDate(dtDocumentoSiguientes.Rows(0).Item("fecha_entrada")), m_iIdExpediente, CInt(dtDocumentoSiguientes.Rows(0).Item("id_documento")),
                                                  m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(",")),
                                                  CInt(IsNull(dtDocumentoSiguientes.Rows(0).Item("id_tipo_trabajo"), CStr(-99))),
                                                  CInt(dtDocumentoSiguientes.Rows(0).Item("id_tratamiento_Formato")),
                                                  CInt(dtDocumentoSiguientes.Rows(0).Item("enviocompleto")),
                                                  CInt(IsNull(dtDocumentoSiguientes.Rows(0).Item("id_tipo_documento_titulo"), CStr(-99))),
                                                  CInt(dtDocumentoSiguientes.Rows(0).Item("id_delegacion_tramite")),
                                                  0)
                RaiseEvent FormShow(CType(oWndFormTitulo, WinForm), True)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' EnableRemove is switched on only around DeleteSelectedRows and switched off again
    ''' afterwards, so row removal stays disabled outside this menu action.
    ''' </summary>
    Friend Sub MenuEliminarLineasSuperficies()
        Try
            If Me.m_oFrm.GridSuperficies.Binder.RecordCount > 0 Then
                Me.m_oFrm.GridSuperficies.EnableRemove = True
                Me.m_oFrm.GridSuperficies.DeleteSelectedRows()
                Me.m_oFrm.GridSuperficies.Refresh()
                Me.m_oFrm.GridSuperficies.EnableRemove = False
            End If
            ' ActualizarDatosComplejidad is called even when the grid had no records to delete.
            ActualizarDatosComplejidad()
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region


#Region "PRIVATE AND FRIEND CODE"

    ''' <summary>
    ''' Keeps m_bSoloEnvolventeTipo1, m_bSoloEnvolventeTipo2 and the link label in step with the
    ''' checkbox. While m_bRefrescando is True the method returns without changing anything.
    ''' </summary>
    Friend Sub CheckSoloEnvolvente(Optional bModoEdicion As Boolean = False)
        Try
            If m_bRefrescando = True Then Exit Sub
            If m_oFrm.CheckBoxHayElementosSoloEnvolvente.Checked = True Then
                ' The dialog opens with the stored types, so the user edits the earlier choice
                ' instead of starting from empty.
                Dim frm As New FormSeleccionTipoElementosSoloEnvolvente
                frm.Tipo1 = m_bSoloEnvolventeTipo1
                frm.Tipo2 = m_bSoloEnvolventeTipo2

                frm.ChangeLanguage(ResourcesPool.Manager)
                ' Only OK copies the dialog's types back into the fields and shows the link. The
                ' types are stored even if both are False.
                If frm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    m_bSoloEnvolventeTipo1 = frm.Tipo1
                    m_bSoloEnvolventeTipo2 = frm.Tipo2
                    m_oFrm.LinkLabelSoloEnvolvente.Visible = True
                Else
                    ' On cancel the stored flags stay as they were. The checkbox is unchecked and
                    ' the link hidden only when the dialog ends with neither type selected. For
                    ' example, cancelling a first check with nothing chosen reverts the box, while
                    ' cancelling after an earlier choice leaves it checked.
                    If frm.Tipo1 = False And frm.Tipo2 = False Then
                        m_oFrm.CheckBoxHayElementosSoloEnvolvente.Checked = False
                        m_oFrm.LinkLabelSoloEnvolvente.Visible = False
                    End If
                End If
            Else
                ' When bModoEdicion is True the stored types survive an unchecked box; otherwise
                ' both are reset to False. The link is hidden in both cases.
                If bModoEdicion = False Then
                    m_bSoloEnvolventeTipo1 = False
                    m_bSoloEnvolventeTipo2 = False
                End If
                m_oFrm.LinkLabelSoloEnvolvente.Visible = False
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Full save. The steps run in this order: form defaults, modification flags, the dataset
    ''' helpers, one server call, then AcceptChanges. The server call has to come after every helper
    ''' because it receives the dataset as it stands. AcceptChanges is reached only when the call
    ''' succeeds, so after a failure the pending changes remain for the next attempt. Only the
    ''' surfaces table and m_dtDatosTecnicosAdaptado are accepted; the other tables keep their row
    ''' states.
    ''' </summary>
    Private Sub GuardarCalculoDatosTecnicosComplejidad()
        Dim oFasesTrabajos As DatosTecnicos = New DatosTecnicos

        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento = New ComponentesDeServidor.RegistroDocumental.Documento
        Try

            ' Suppose affected dwellings are optional and left blank, but a number of dwellings is
            ' given. The blank field is then filled from CalculoViviendasAfectadasEnModificado.
            ' This happens before ActualizarDatasetDatosTecnicosComplejidad copies the textbox
            ' into Numero_Viviendas_Afectadas.
            If m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.NotMandatory Then
                If m_oFrm.txtNumeroViviendasAfectadas.Text.Trim = "" Then
                    If m_oFrm.txtNumeroViviendas.Text.Trim <> "" Then
                        m_oFrm.txtNumeroViviendasAfectadas.Text = CStr(CalculoViviendasAfectadasEnModificado())
                    End If
                End If
            End If

            ' Guardamos si es Nuevo Documento, es modificacion sustancial, basica, no sustancial o no basica
            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                ' The flags are stored as 1 or 0, and only row 0 is written. If the table has no
                ' row, these flags are not saved by this method.
                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Nuevo_Documento") = IIf(m_oFrm.CheckBoxNuevoDocumento.Checked = True, 1, 0)
                If m_oFrm.CheckBoxModificacions.Checked = True Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Modificaciones") = 1
                    ' Sustancial and Afectan_edificacion both follow
                    ' rbtModificacionesSustanciales, while No_afectan_edificacion follows
                    ' rbtModificacionesBasicas.
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = IIf(m_oFrm.rbtModificacionesSustanciales.Checked = True, 1, 0)
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Afectan_edificacion") = IIf(m_oFrm.rbtModificacionesSustanciales.Checked = True, 1, 0)
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("No_afectan_edificacion") = IIf(m_oFrm.rbtModificacionesBasicas.Checked = True, 1, 0)
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("requerido_administracion") = IIf(m_oFrm.CheckBoxRequerimientoMunicipal.Checked = True, 1, 0)
                Else
                    ' With modifications unchecked, every sub-flag is written as 0 whatever state
                    ' the radio buttons and the municipal checkbox still show.
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Modificaciones") = 0
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Afectan_edificacion") = 0
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("No_afectan_edificacion") = 0
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = 0
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("requerido_administracion") = 0
                End If
            End If

            ' Under a fixed price or fixed difficulty, the surface textbox is first reset from
            ' CalculaSuperficie. This matters because the helper below copies that textbox into
            ' the Superficie column.
            If m_bPrecioFijo = True Or m_bDificultadFija = True Then
                m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()
            End If

            ' Guardar los datos complementarios al cálculo que no pertenecen a la edificación (Uso principal o usos ...)
            ActualizarDatasetDatosCalculoNoEdificacion()

            ' Actualizamos los datos técnicos
            ActualizarDatasetDatosTecnicosComplejidad()

            ' Actualizamos las superficies
            ActualizarDatasetSuperficiesParaGrabacion()

            ' Añadimos la documentación preciamente visada
            ActualizarDocumentacionTecnicaInstPreviamenteVisada()

            'Grabamos los elementos singulares de la opcion solo envolvente
            ActualizarElementosSingularesSoloEnvolvente()
            ' Guardamos el cálculo
            oFasesTrabajos.GuardarDatosSupervisionTecnicaTrabajos(m_iIdExpediente, m_iIdDocumento, m_dSetDatosTecnicos, EstadoDeUsuario.UsuarioConectado)


            ' Actualizamos el dataset para quitar el changes
            m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).AcceptChanges()

            ' Actualizamos el datatable para quitar los changes
            m_dtDatosTecnicosAdaptado.AcceptChanges()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFasesTrabajos = Nothing
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shorter save that refreshes only technical data and fees through
    ''' ActualizarDatasetDatosTecnicosComplejidad before sending the whole dataset. Modification
    ''' flags, Baremacion_Parametros and surfaces are not refreshed from the form here, and
    ''' afterwards only the surfaces table is accepted.
    ''' </summary>
    Private Sub GuardarDatosTecnicosComplejidad()
        Dim oFasesTrabajos As DatosTecnicos = New DatosTecnicos
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento = New ComponentesDeServidor.RegistroDocumental.Documento
        Try
            If m_bPrecioFijo = True Or m_bDificultadFija = True Then
                m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()
            End If

            ' Actualizamos los datos técnicos
            ActualizarDatasetDatosTecnicosComplejidad()

            ' Runs after the dataset copy, so it updates the textbox whether or not price or
            ' difficulty are fixed. The Superficie column keeps the value copied above.
            m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()

            ' Guardamos el cálculo
            oFasesTrabajos.GuardarDatosSupervisionTecnicaTrabajos(m_iIdExpediente, m_iIdDocumento, m_dSetDatosTecnicos, EstadoDeUsuario.UsuarioConectado)

            ' Actualizamos el dataset para quitar el changes
            m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).AcceptChanges()


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFasesTrabajos = Nothing
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Copies form values into row 0 of TABLA_DATOS_TECNICOS and TABLA_DOCUMENTO_HONORARIOS, or
    ''' adds a row when a table is empty. A column is assigned only when it holds DBNull or differs
    ''' from its control, so an unchanged value does not touch the row.
    ''' </summary>
    Private Sub ActualizarDatasetDatosTecnicosComplejidad()
        Dim oFasesTrabajos As DatosTecnicos = New DatosTecnicos
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento = New ComponentesDeServidor.RegistroDocumental.Documento

        Try
            If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Count > 0 Then
                ' Example: stored 12 and field 12 means no assignment; stored DBNull or 14 with
                ' field 12 means the column is set to 12. The same test is repeated for each
                ' column below.
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas") Is DBNull.Value OrElse _
                        m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas") <> m_oFrm.txtNumeroViviendas.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas_Afectadas") Is DBNull.Value OrElse
                        m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas_Afectadas") <> m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Pem") Is DBNull.Value OrElse _
                        m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Pem") <> m_oFrm.txtPEM.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Pem") = m_oFrm.txtPEM.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Superficie") Is DBNull.Value OrElse _
                        m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Superficie") <> m_oFrm.txtSuperficie.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
                End If
            Else
                ' An empty table gets a new row with just these four columns set; every other
                ' column keeps its default.
                Dim dr As DataRow
                dr = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).NewRow
                dr("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
                dr("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
                dr("Pem") = m_oFrm.txtPEM.DecimalNumber
                dr("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
                m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Add(dr)
            End If


            ' Actualizamos los datos de honorarios:
            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                ' The same compare-then-assign rule applies to the fee row: Dificultad and Precio
                ' come from txtCdv and txtPrecio, and their _Final columns come from txtCdvFinal
                ' and txtPrecioFinal.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad") Is DBNull.Value OrElse _
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad") <> m_oFrm.txtCdv.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad") = m_oFrm.txtCdv.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad_Final") Is DBNull.Value OrElse _
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad_Final") <> m_oFrm.txtCdvFinal.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio") Is DBNull.Value OrElse _
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio") <> m_oFrm.txtPrecio.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio") = m_oFrm.txtPrecio.DecimalNumber
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio_Final") Is DBNull.Value OrElse _
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio_Final") <> m_oFrm.txtPrecioFinal.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber
                End If

                ' Honorarios_Referencia and Honorarios_Finales are cleared to DBNull on every
                ' pass, whatever the other fields hold. The IsNot test avoids assigning when they
                ' are already null.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Honorarios_Referencia") IsNot DBNull.Value Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Honorarios_Referencia") = DBNull.Value
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Honorarios_Finales") IsNot DBNull.Value Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Honorarios_Finales") = DBNull.Value
                End If
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Id_Motivo") Is DBNull.Value OrElse _
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Id_Motivo") <> m_oFrm.comboMotivo.SelectedValue Then
                    ' An empty combo selection is written as DBNull; otherwise the selected value
                    ' is stored.
                    If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Id_Motivo") = DBNull.Value
                    Else
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0)("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                    End If
                End If
            Else
                ' A new fee row carries Id_Expediente and Id_Documento, both fee amounts start as
                ' DBNull, and Id_Motivo follows the same empty-selection rule as above.
                Dim dr As DataRow
                dr = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).NewRow

                dr("Id_Expediente") = m_iIdExpediente
                dr("Id_Documento") = m_iIdDocumento
                dr("Honorarios_Referencia") = DBNull.Value
                dr("Honorarios_Finales") = DBNull.Value
                dr("Dificultad") = m_oFrm.txtCdv.DecimalNumber
                dr("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
                dr("Precio") = m_oFrm.txtPrecio.DecimalNumber
                dr("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber
                If Not m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                    dr("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                Else
                    dr("Id_Motivo") = DBNull.Value
                End If
                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Add(dr)
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFasesTrabajos = Nothing
            oDocumento = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Stores the non-building calculation parameters in Baremacion_Parametros according to
    ''' m_iTipoCalculo. Calculation types other than Planeamento and Derrubo leave the table
    ''' untouched.
    ''' </summary>
    Private Sub ActualizarDatasetDatosCalculoNoEdificacion()
        Dim oFasesTrabajos As DatosTecnicos = New DatosTecnicos

        Try
            'Parametros para el calculo de uso principal

            If (m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Planeamento _
               Or m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Planeamento) Then
                ' Existing rows are updated by position: row 0 holds the gross surface, row 1 the
                ' edificabilidad and row 2 the uso caracteristico. This is the same order in which
                ' the else branch adds them with their id_parametro. With fewer than three rows
                ' the index fails and the generic catch handles it.
                If m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows.Count > 0 Then
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(0)("valor") = m_oFrm.TextboxSuperficiebruta.DecimalNumber
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(1)("valor") = m_oFrm.TextBoxEdificabilidad.DecimalNumber
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(2)("valor") = m_oFrm.ComboBoxUsocaracteristico.SelectedValue
                Else
                    ' On a first save three rows are created, each tagged with the expediente, the
                    ' document and an id_parametro from ParametrosTrabajosUrbanismoYPlaneamiento.
                    Dim dr As DataRow
                    dr = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").NewRow
                    dr("Id_Expediente") = m_iIdExpediente
                    dr("Id_Documento") = m_iIdDocumento
                    dr("id_parametro") = ComponentesDeServidor.RegistroDocumental.DatosTecnicos.ParametrosTrabajosUrbanismoYPlaneamiento.SuperficieBruta
                    dr("Valor") = m_oFrm.TextboxSuperficiebruta.DecimalNumber
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows.Add(dr)

                    dr = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").NewRow
                    dr("Id_Expediente") = m_iIdExpediente
                    dr("Id_Documento") = m_iIdDocumento
                    dr("id_parametro") = ComponentesDeServidor.RegistroDocumental.DatosTecnicos.ParametrosTrabajosUrbanismoYPlaneamiento.Edificabilidad
                    dr("Valor") = m_oFrm.TextBoxEdificabilidad.DecimalNumber
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows.Add(dr)

                    dr = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").NewRow
                    dr("Id_Expediente") = m_iIdExpediente
                    dr("Id_Documento") = m_iIdDocumento
                    dr("id_parametro") = ComponentesDeServidor.RegistroDocumental.DatosTecnicos.ParametrosTrabajosUrbanismoYPlaneamiento.UsoCaracteristico
                    dr("Valor") = m_oFrm.ComboBoxUsocaracteristico.SelectedValue
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows.Add(dr)
                End If
            End If

            'Parametros para el calculo de demolicion total
            If (m_iTipoCalculo = ComponentesDeServidor.RegistroDocumental.Constantes.Tipo_Calculo_Grupos_Tematicos.Derrubo) Then
                ' For Derrubo only row 0 is used, and it holds the demolition volume from
                ' textboxVolumenDemolicion.
                If m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows.Count > 0 Then
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows(0)("valor") = m_oFrm.textboxVolumenDemolicion.DecimalNumber
                Else
                    ' When the table is empty, a single row is added with the Volumen parameter id
                    ' and the expediente and document ids.
                    Dim dr As DataRow
                    dr = m_dSetDatosTecnicos.Tables("Baremacion_Parametros").NewRow
                    dr("Id_Expediente") = m_iIdExpediente
                    dr("Id_Documento") = m_iIdDocumento
                    dr("id_parametro") = ComponentesDeServidor.RegistroDocumental.DatosTecnicos.ParametrosTrabajosDemolicion.Volumen
                    dr("Valor") = m_oFrm.textboxVolumenDemolicion.DecimalNumber
                    m_dSetDatosTecnicos.Tables("Baremacion_Parametros").Rows.Add(dr)
                End If
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oFasesTrabajos = Nothing
        End Try

    End Sub

#End Region 'PRIVATE AND FRIEND CODE

End Class
