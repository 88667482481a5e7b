' Copies the values on the technical-data form into the shared dataset m_dSetDatosTecnicos and
' sends that dataset to the server. GuardarCalculoDatosTecnicosComplejidad works through fixed
' sections in order: derived dwelling count, modification type, endorsed documentation, type of
' work with its dependent lists, surface area, technical data and fees. Single-row tables follow
' one pattern: edit their first row if one exists, otherwise build a new row and add it. Only
' after GuardarDatosSupervisionTecnica returns are pending changes accepted on the surfaces table
' and on m_dtDatosTecnicosAdaptado; any failure is logged once and surfaced as LogSavedException.
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Log.Client
Imports Generic.Log
Imports SolteVan.EvlaRex.Avisos
Imports Gui
Imports SolteVan.EvlaRex.Entidades

Partial Public Class FormDatosTecnicosCode


    ''' <summary>
    ''' Writes the form into the dataset and persists it; the derived values (affected dwellings,
    ''' surface) are computed first so the later copy steps pick them up.
    ''' </summary>
    Private Sub GuardarCalculoDatosTecnicosComplejidad()
        Dim odatosTecnicos As New SolteVan.ComponentesDeServidor.RegistroDocumental.DatosTecnicos
        Dim odocumento As New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento

        Try

            ' Only when the affected-dwellings box is optional, blank, and the total is filled in
            ' is a value derived. It must happen before the technical-data section copies
            ' txtNumeroViviendasAfectadas into the row.
            If m_oFrm.txtNumeroViviendasAfectadas.CurrentEditionMode = EditionModes.NotMandatory Then
                If m_oFrm.txtNumeroViviendasAfectadas.Text.Trim = "" AndAlso Not m_oFrm.txtNumeroViviendas.Text.Trim = "" Then
                    m_oFrm.txtNumeroViviendasAfectadas.Text = CalculoViviendasAfectadasEnModificado()
                End If
            End If


            '-------------------------
            ' MODIFICACIONES 
            If m_oFrm.GroupBoxSustanciales.Visible Then
                ' Only the first modification-type row is touched, and only if it exists. An empty
                ' table gets no new row here, so the flag is simply not saved.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                    If m_oFrm.rbtModificacionesSustanciales.Checked Then
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 1
                    Else
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = 0
                    End If
                End If
            Else
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 Then
                    ' With the substantial/non-substantial choice hidden, the stored flag is
                    ' cleared to null rather than left at an old 1 or 0.
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0).Item("Sustancial") = DBNull.Value
                End If
            End If

            '-------------------------
            ' DOCUMENTACION VISADA 
            If m_oFrm.GroupBoxDocumentacionParcial.Visible Then
                ' Called ahead of the per-item lookups below, because Select(...)(0) throws
                ' IndexOutOfRangeException when no row matches an id.
                CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA, TABLA_TIPOS_DOCUMENTACION_PARCIAL, "Id_Documentacion_Parcial")
                ' Every list item sets Valor on its matching row: 1 if its index appears in
                ' CheckedIndices, else 0. Example: items with ids 3, 5 and 7 where only index 1 is
                ' checked leave id 5 at 1 and ids 3 and 7 at 0.
                Dim i, value As Integer
                'En este caso se van a visar todo la documentación parcial
                For i = 0 To m_oFrm.checkedListDocumentacionVisada.Items.Count - 1
                    value = m_oFrm.checkedListDocumentacionVisada.Items(i).Item("Id_Documentacion_Parcial")
                    If m_oFrm.checkedListDocumentacionVisada.CheckedIndices.IndexOf(i) > -1 Then

                        ' The filter is built from the integer id, e.g. "Id_Documentacion_Parcial
                        ' = 5". Only the first matching row is updated.
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & value)(0).Item("Valor") = 1
                    Else
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_DOC_PARCIAL_VISADA).Select("Id_Documentacion_Parcial = " & value)(0).Item("Valor") = 0
                    End If
                Next i

            End If


            '-------------------------
            ' TIPO DE OBRA
            Dim rowTipoObra As DataRow
            ' When the type-of-work group is hidden, this whole block is skipped. In that case the
            ' work-type row, partial reforms, installations and singular elements all keep their
            ' previous values.
            If m_oFrm.GroupBoxTipoObra.Visible Then
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Count > 0 Then
                    rowTipoObra = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows(0)
                Else
                    ' NewRow only creates a detached row. The table count stays at zero, so the
                    ' check further down still detects that this row has to be added.
                    rowTipoObra = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).NewRow
                End If
                ' The six flags are written only when the building option is checked; otherwise
                ' the else branch zeroes all six. Inside this branch the Edificacion expression
                ' always yields 1.
                If m_oFrm.chkEdificacion.Checked Then
                    rowTipoObra.Item("Edificacion") = IIf(m_oFrm.chkEdificacion.Checked, 1, 0)
                    rowTipoObra.Item("Obra_nueva") = IIf(m_oFrm.chkObraNueva.Checked, 1, 0)
                    rowTipoObra.Item("Reforma_Completa") = IIf(m_oFrm.chkReformaCompleta.Checked, 1, 0)
                    rowTipoObra.Item("Reforma_Parcial") = IIf(m_oFrm.chkReformaParcial.Checked, 1, 0)
                    rowTipoObra.Item("Demolicion_Parcial") = IIf(m_oFrm.chkDemolicionParcial.Checked, 1, 0)
                    rowTipoObra.Item("Cambio_Uso") = IIf(m_oFrm.chkCambioUso.Checked, 1, 0)
                    '-------------------------
                    ' REFORMAS PARCIALES 
                    If m_oFrm.chkReformaParcial.Checked Then
                        ' Same checked-list-to-Valor mapping as the endorsed documentation,
                        ' applied to the partial-reform types.
                        CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_REFORMAS_PARCIALES, TABLA_TIPOS_REFORMAS_PARCIALES, "Id_Reforma_Parcial")
                        Dim i, value As Integer
                        For i = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                            value = m_oFrm.checkedListReformasParciales.Items(i).Item("Id_Reforma_Parcial")
                            If m_oFrm.checkedListReformasParciales.CheckedIndices.IndexOf(i) > -1 Then

                                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & value)(0).Item("Valor") = 1
                            Else
                                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Select("Id_Reforma_Parcial = " & value)(0).Item("Valor") = 0
                            End If
                        Next i
                        ' The installations table is filled out even when its list is hidden, so
                        ' that the hidden case below has a row per type to zero.
                        CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES, TABLA_TIPOS_REFORMAS_PARCIALES_INSTALACIONES, "Id_Reforma_Parcial_instalacion")
                        If m_oFrm.CheckedListTiposInstalaciones.Visible Then
                            For i = 0 To m_oFrm.CheckedListTiposInstalaciones.Items.Count - 1
                                value = m_oFrm.CheckedListTiposInstalaciones.Items(i).Item("Id_Reforma_Parcial_Instalacion")
                                If m_oFrm.CheckedListTiposInstalaciones.CheckedIndices.IndexOf(i) > -1 Then

                                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & value)(0).Item("Valor") = 1
                                Else
                                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Select("Id_Reforma_Parcial_Instalacion = " & value)(0).Item("Valor") = 0
                                End If
                            Next i

                        Else
                            ' Si no se visualiza lo ponemos todo a false
                            For Each configuracionNueva As DataRow In m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES_INSTALACIONES).Rows
                                ' A hidden installations list saves every installation as 0
                                ' instead of keeping checks made earlier.
                                configuracionNueva.Item("Valor") = 0
                            Next
                        End If

                    Else
                        ' Unchecking partial reform zeroes only the partial-reform rows. The
                        ' installation rows are left as they were.
                        For Each configuracionNueva As DataRow In m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_REFORMAS_PARCIALES).Rows
                            configuracionNueva.Item("Valor") = 0
                        Next
                    End If
                Else
                    ' Zeroes the six flags but not the reform, installation or singular-element
                    ' rows, which are handled separately.
                    rowTipoObra.Item("Edificacion") = 0
                    rowTipoObra.Item("Obra_nueva") = 0
                    rowTipoObra.Item("Reforma_Completa") = 0
                    rowTipoObra.Item("Reforma_Parcial") = 0
                    rowTipoObra.Item("Demolicion_Parcial") = 0
                    rowTipoObra.Item("Cambio_Uso") = 0


                End If
                ' Still zero only when the row came from NewRow above. The row then gets the
                ' expediente and document ids and joins the table; an existing row keeps its ids.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Count = 0 Then
                    rowTipoObra.Item("Id_Expediente") = m_iIdExpediente
                    rowTipoObra.Item("Id_Documento") = m_iIdDocumento
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPO_OBRA).Rows.Add(rowTipoObra)
                End If


                '-------------------------
                ' ELEMENTOS SINGULARES 

                If m_oFrm.chkElementosSingulares.Checked Then
                    ' Singular elements are processed whenever the type-of-work group is visible,
                    ' independent of the building checkbox. The checked box fills Valor from the
                    ' list; an unchecked box zeroes every row.
                    CompletarTablaDatosConTodosLosTipos(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES, TABLA_TIPOS_ELEMENTOS_SINGULARES, "Id_Elemento_Singular")
                    Dim i, value As Integer

                    For i = 0 To m_oFrm.CheckedListElementosSingulares.Items.Count - 1
                        value = m_oFrm.CheckedListElementosSingulares.Items(i).Item("Id_elemento_singular")
                        If m_oFrm.CheckedListElementosSingulares.CheckedIndices.IndexOf(i) > -1 Then
                            m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & value)(0).Item("Valor") = 1
                        Else
                            m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Select("Id_elemento_singular = " & value)(0).Item("Valor") = 0
                        End If

                    Next i


                Else
                    For Each configuracionNueva As DataRow In m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_ELEMENTOS_SINGULARES).Rows
                        configuracionNueva.Item("Valor") = 0
                    Next

                End If

            End If

            ' ACTUALIZAR SUPERFICIE
            If m_bPrecioFijo Or m_bDificultadFija Then
                ' With a fixed price or fixed difficulty the surface is recomputed into the
                ' textbox first, so the Superficie copy below stores the recomputed figure.
                m_oFrm.txtSuperficie.DecimalNumber = CalculaSuperficie()
            End If

            ' DATOS TECNICOS 
            ' Buscamos los datos tecnicos del documento
            Dim RowDatosTecnicos As DataRow
            ' Each column of the existing row is written only when it is null or differs from the
            ' form's DecimalNumber.
            If m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Count > 0 Then
                RowDatosTecnicos = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows(0)

                ' Numero de Viviendas Totales
                If RowDatosTecnicos.Item("Numero_Viviendas") Is DBNull.Value OrElse RowDatosTecnicos.Item("Numero_Viviendas") <> m_oFrm.txtNumeroViviendas.DecimalNumber Then
                    RowDatosTecnicos.Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber

                End If

                ' Numero de Viviendas Afectadas
                If RowDatosTecnicos.Item("Numero_Viviendas_Afectadas") Is DBNull.Value OrElse RowDatosTecnicos.Item("Numero_Viviendas_Afectadas") <> m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber Then
                    RowDatosTecnicos.Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber

                End If

                ' Pem
                If RowDatosTecnicos.Item("Pem") Is DBNull.Value OrElse RowDatosTecnicos.Item("Pem") <> m_oFrm.txtPEM.DecimalNumber Then
                    RowDatosTecnicos.Item("Pem") = m_oFrm.txtPEM.DecimalNumber

                End If
                ' Superficie
                If RowDatosTecnicos.Item("Superficie") Is DBNull.Value OrElse RowDatosTecnicos.Item("Superficie") <> m_oFrm.txtSuperficie.DecimalNumber Then
                    RowDatosTecnicos.Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber
                End If

            Else
                ' A new technical-data row takes all four form values directly; no comparison is
                ' needed because every column starts empty.
                RowDatosTecnicos = m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).NewRow
                RowDatosTecnicos.Item("Numero_Viviendas") = m_oFrm.txtNumeroViviendas.DecimalNumber
                RowDatosTecnicos.Item("Numero_Viviendas_Afectadas") = m_oFrm.txtNumeroViviendasAfectadas.DecimalNumber
                RowDatosTecnicos.Item("Pem") = m_oFrm.txtPEM.DecimalNumber
                RowDatosTecnicos.Item("Superficie") = m_oFrm.txtSuperficie.DecimalNumber

                m_dSetDatosTecnicos.Tables(TABLA_DATOS_TECNICOS).Rows.Add(RowDatosTecnicos)
            End If


            ' HONORARIOS 


            If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Count > 0 Then
                ' Dificultad
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") <> m_oFrm.txtCdv.DecimalNumber Then
                    ' Difficulty and price, base and final, follow the same compare-then-assign
                    ' rule as the technical data.
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber

                End If

                ' Dificultad Final
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") <> m_oFrm.txtCdvFinal.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber

                End If


                ' Precio
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") <> m_oFrm.txtPrecio.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio") = m_oFrm.txtPrecio.DecimalNumber

                End If

                ' Precio Final
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") <> m_oFrm.txtPrecioFinal.DecimalNumber Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber
                End If

                ' Honorarios de referencia
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") Is DBNull.Value Then
                    ' Reference and final fees are always left null in the saved row, whatever was
                    ' stored before.
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Referencia") = DBNull.Value
                End If

                ' Honorarios Finales
                If Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") Is DBNull.Value Then
                    m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Honorarios_Finales") = DBNull.Value

                End If

                ' Id Motivo
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") Is DBNull.Value OrElse m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") <> m_oFrm.comboMotivo.SelectedValue Then
                    ' SelectedValue is Nothing when the combo has no selection. It is stored as
                    ' DBNull.Value, since a DataRow column cannot hold Nothing.
                    If m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = DBNull.Value
                    Else
                        m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows(0).Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue

                    End If


                End If


            Else
                ' A new fee row carries the expediente and document ids plus the current form
                ' values, with both fee amounts null from the start.
                Dim rH As DataRow = m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).NewRow
                rH.Item("Id_Expediente") = m_iIdExpediente
                rH.Item("Id_Documento") = m_iIdDocumento
                rH.Item("Honorarios_Referencia") = DBNull.Value
                rH.Item("Honorarios_Finales") = DBNull.Value
                rH.Item("Dificultad") = m_oFrm.txtCdv.DecimalNumber
                rH.Item("Dificultad_Final") = m_oFrm.txtCdvFinal.DecimalNumber
                rH.Item("Precio") = m_oFrm.txtPrecio.DecimalNumber
                rH.Item("Precio_Final") = m_oFrm.txtPrecioFinal.DecimalNumber

                If Not m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                    rH.Item("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                Else
                    rH.Item("Id_Motivo") = DBNull.Value
                End If

                m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_HONORARIOS).Rows.Add(rH)
            End If

            ' The surface rows are prepared before the whole dataset is handed to the server
            ' together with the expediente, document and connected user.
            ActualizarDatasetSuperficiesParaGrabacion()
            odatosTecnicos.GuardarDatosSupervisionTecnica(m_iIdExpediente, m_iIdDocumento, m_dSetDatosTecnicos, EstadoDeUsuario.UsuarioConectado)
            ' accept loa cambios en el caso que se han guardado correctamente
            m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).AcceptChanges()
            ' These lines run only after the save returns, so a failed save leaves the surfaces
            ' and the adapted table with their pending changes. Other tables in the dataset are
            ' not accepted here.
            m_dtDatosTecnicosAdaptado.AcceptChanges()

        Catch ex As LogSavedException
            ' Already logged, so it is rethrown without logging again.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            ' Any other error is logged remotely and replaced by LogSavedException, so callers see
            ' a single exception type that is already recorded.
            Throw New LogSavedException
        Finally
            odatosTecnicos = Nothing
            odocumento = Nothing
        End Try
    End Sub

End Class
