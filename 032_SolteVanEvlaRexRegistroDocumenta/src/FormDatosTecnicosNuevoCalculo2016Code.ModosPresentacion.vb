' Turns edits made in a per-row technical-data grid back into per-use surface rows ready for
' saving, switches the form's controls between read-only and editing layouts, and binds lookup
' combos to tables cached in m_dSetTipos. ActualizarDatasetSuperficiesParaGrabacion reads
' m_dtDatosTecnicosAdaptado, where each row carries one column per use, and writes to the
' TABLA_SUPERFICIES table of m_dSetDatosTecnicos, where each row holds a single use. ModoConsulta
' and ModoEdicion act on the same m_oFrm controls, and both clear m_bEditandoCalculo on the way
' out, so a caller wanting calculation fields editable must set it just before ModoEdicion. Every
' method logs unexpected exceptions remotely and rethrows them as Log.LogSavedException, letting
' ones already of that type pass unchanged.
Imports Gui
Imports Generic
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Entidades
Imports System.Data.DataTable
Imports SolteVan.ComponentesDeServidor

Imports MRG.Controls.UI

Imports SolteVan.EvlaRex.Entidades

Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes

Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region "Funciones auxiliares"
    ''' <summary>
    ''' Walks every row of m_dtDatosTecnicosAdaptado by its RowState and mirrors the change into the
    ''' surfaces table. Added rows are expanded into one surface row per positive use column,
    ''' Modified rows update, add or date-stamp the matching surface rows, and Deleted rows
    ''' date-stamp every surface row sharing their Id_Fila_Transformacion. Unchanged rows are
    ''' skipped. Surface rows are never removed here; removal is recorded by setting
    ''' Fecha_Eliminacion.
    ''' </summary>
    Private Sub ActualizarDatasetSuperficiesParaGrabacion()
        ' The counter is shared by the Added and Modified branches for the whole call, so
        ' temporary ids stay unique across rows: for example, a first new row with two positive
        ' uses gets -1 and -2, and the next row's first new use gets -3.
        Dim iIndice As Integer = 0 'Para poder poner códigos bajos a las filas que vamos a meter.
        Try
            ' Indexing by position also reaches Deleted rows, because they stay in the Rows
            ' collection until changes are accepted.
            For i As Integer = 0 To m_dtDatosTecnicosAdaptado.Rows.Count - 1
                Select Case m_dtDatosTecnicosAdaptado.Rows(i).RowState
                    Case DataRowState.Added

                        'Recorremos columnas de los usos.
                        For j As Integer = 18 To m_dtDatosTecnicosAdaptado.Columns.Count - 1 'Columnas de uso_pluscorrecto,..., Total que está en la columna 17.
                            ' The column name is the use's short name, used both as the key into
                            ' m_lUsos and as the value stored in column 8 of the surface row.
                            Dim nombreUso As String = m_dtDatosTecnicosAdaptado.Columns(j).ColumnName
                            ' The empty cell is written back as 0 so the CDbl on the next line
                            ' does not fail on DBNull; this also changes the adapted table itself.
                            If m_dtDatosTecnicosAdaptado.Rows(i)(j) Is System.DBNull.Value Then m_dtDatosTecnicosAdaptado.Rows(i)(j) = 0
                            ' Only uses with a positive area produce a surface row. For example,
                            ' use columns holding 120, 0 and 35 yield two rows, with Superficie
                            ' 120 and 35.
                            If CDbl(m_dtDatosTecnicosAdaptado.Rows(i)(nombreUso)) > 0 Then
                                'Creamos una nueva fila
                                Dim rFila As DataRow = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).NewRow
                                iIndice -= 1
                                ' Column 0 gets the negative temporary id, column 6 the value that
                                ' m_lUsos maps the use name to, column 8 the use name, and column
                                ' 17 the area. The loop below copies columns 1 to 17 from the
                                ' adapted row, except these three.
                                rFila(0) = iIndice
                                rFila(6) = m_lUsos(nombreUso)
                                rFila(8) = nombreUso
                                rFila(17) = CDbl(m_dtDatosTecnicosAdaptado.Rows(i)(nombreUso))
                                For k As Integer = 1 To 17 'Ver tabla DataRowSuperficiesTotalNombres.
                                    Select Case k
                                        Case 6, 8, 17
                                            'No hacer nada
                                        Case Else
                                            'Copiamos los datos que vienen sin ser de los usos.
                                            rFila(k) = m_dtDatosTecnicosAdaptado.Rows(i)(k)
                                    End Select
                                Next
                                ' Adding directly is possible here because, unlike the Modified
                                ' branch, this branch is not enumerating the surfaces table.
                                m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows.Add(rFila)
                            End If
                        Next

                    Case DataRowState.Modified
                        ' Records which uses already got a new row, because several surface rows
                        ' can share one Id_Fila_Transformacion, and each would otherwise create
                        ' the same new use again.
                        Dim listaUsosModificados As New ArrayList
                        'Creamos tabla vacia.
                        Dim dTablaNuevas As DataTable = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone
                        'Miramos las filas que corresponden con la fila modificada del set original y las actualizamos con las columnas de 5 a 16 (numeros de territorio, usos corto, etc)
                        For Each rFila As DataRow In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                            ' Comparison relies on late binding between the two Object values;
                            ' every surface row from the same adapted row matches.
                            If rFila("Id_Fila_Transformacion") = m_dtDatosTecnicosAdaptado.Rows(i)("Id_Fila_Transformacion") Then
                                'Ponemos los datos actualizados en las columnas de 5 a 16 (numeros de territorio, usos corto, etc).
                                For j As Integer = 5 To 16   'Columnas que se supone que no se pueden modificar.
                                    ' A column counts as changed when it had no original value or
                                    ' its current value differs; only those columns overwrite the
                                    ' surface row, so values not changed in the grid are left as
                                    ' they are.
                                    If m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) Is DBNull.Value OrElse m_dtDatosTecnicosAdaptado.Rows(i)(j) <> m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) Then 'Ha cambiado
                                        rFila(j) = m_dtDatosTecnicosAdaptado.Rows(i)(j)
                                    End If
                                Next
                                'Miramos a ver si hay algun dato modificado, en una columna de uso o con el Total
                                For j As Integer = 18 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                                    ' Same DBNull to 0 normalisation as in the Added branch,
                                    ' applied before comparing with the original version.
                                    If m_dtDatosTecnicosAdaptado.Rows(i)(j) Is System.DBNull.Value Then m_dtDatosTecnicosAdaptado.Rows(i)(j) = 0
                                    ' Use columns are handled only when changed. The three
                                    ' outcomes below depend on the original and current values:
                                    ' from empty or 0 to positive adds a row, from positive to 0
                                    ' dates the row, and anything else updates Superficie.
                                    If m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) Is DBNull.Value OrElse m_dtDatosTecnicosAdaptado.Rows(i)(j) <> m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) Then 'Ha cambiado
                                        Dim nombreUso As String = m_dtDatosTecnicosAdaptado.Columns(j).ColumnName
                                        ' For example, original 0 and current 80 goes here and
                                        ' creates one new row for that use, even when several
                                        ' matching surface rows reach this point.
                                        If CDbl(m_dtDatosTecnicosAdaptado.Rows(i)(j)) > 0 AndAlso (m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) Is DBNull.Value OrElse m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) = 0) Then
                                            'El original no estaba informado y ahora si. --> Crear nueva.
                                            If Not listaUsosModificados.Contains(nombreUso) Then
                                                'Crear nueva fila
                                                listaUsosModificados.Add(nombreUso)
                                                ' The new row is built exactly as in the Added
                                                ' branch, sharing the same decreasing iIndice.
                                                Dim rFilaNueva As DataRow = dTablaNuevas.NewRow
                                                iIndice -= 1
                                                rFilaNueva(0) = iIndice
                                                rFilaNueva(6) = m_lUsos(nombreUso)
                                                rFilaNueva(8) = nombreUso
                                                rFilaNueva(17) = CDbl(m_dtDatosTecnicosAdaptado.Rows(i)(nombreUso))
                                                For k As Integer = 1 To 17 'Ver tabla DataRowSuperficiesTotalNombres.
                                                    Select Case k
                                                        Case 6, 8, 17
                                                            'No hacer nada
                                                        Case Else
                                                            'Copiamos los datos que vienen sin ser de los usos.
                                                            rFilaNueva(k) = m_dtDatosTecnicosAdaptado.Rows(i)(k)
                                                    End Select
                                                Next
                                                dTablaNuevas.Rows.Add(rFilaNueva)
                                            End If
                                        Else
                                            ' For example, original 50 and current 0: only the
                                            ' surface row whose Uso_Corto equals this use gets
                                            ' Fecha_Eliminacion, and the row stays in the table.
                                            If CDbl(m_dtDatosTecnicosAdaptado.Rows(i)(j)) = 0 AndAlso m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) IsNot DBNull.Value AndAlso m_dtDatosTecnicosAdaptado.Rows(i)(j, DataRowVersion.Original) > 0 Then
                                                'El original valia algo y ahora no. --> Marcar como Borrada.
                                                If rFila("Uso_Corto") = nombreUso Then
                                                    ' Now uses the client's local clock.
                                                    rFila("Fecha_Eliminacion") = Now
                                                End If
                                            Else
                                                ' Covers a change between two positive values, and
                                                ' also an empty original with current 0, which sets
                                                ' Superficie to 0 on the matching row.
                                                If rFila("Uso_Corto") = nombreUso Then
                                                    rFila("Superficie") = CDbl(m_dtDatosTecnicosAdaptado.Rows(i)(j))
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        'Pasamos las nuevas al set original.
                        For j As Integer = 0 To dTablaNuevas.Rows.Count - 1
                            ' ImportRow copies each staged row into the real table, keeping its
                            ' Added state, now that enumeration of that table is over.
                            m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).ImportRow(dTablaNuevas.Rows(j))
                        Next
                    ' Values of a deleted row can only be read through DataRowVersion.Original,
                    ' which is why the comparison below asks for that version.
                    Case DataRowState.Deleted
                        'Miramos las filas que corresponden con la fila borrada y las marcamos con la fecha
                        For Each rFila As DataRow In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                            ' Rows whose original id is DBNull mark nothing.
                            If m_dtDatosTecnicosAdaptado.Rows(i)("Id_Fila_Transformacion", DataRowVersion.Original) IsNot DBNull.Value AndAlso rFila("Id_Fila_Transformacion") = m_dtDatosTecnicosAdaptado.Rows(i)("Id_Fila_Transformacion", DataRowVersion.Original) Then
                                rFila("Fecha_Eliminacion") = Now
                            End If
                        Next
                End Select
            Next
        Catch exLog As Log.LogSavedException
            ' Exceptions already logged pass up unchanged, so the same error is not logged twice.
            Throw exLog
        Catch ex As Exception
            ' Any other exception is logged remotely, then replaced by a LogSavedException, so
            ' callers only have to handle that one type.
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Modos de Presentacion"

    ''' <summary>
    ''' Puts the form into read-only view: data groups, price fields and the grid switch to View,
    ''' and only the refresh button and the surface-edit button stay available, with the
    ''' surface-edit button subject to the TORNERA rule below. It ends with m_bEditandoCalculo
    ''' cleared, and panelBotones disabled.
    ''' </summary>
    Friend Sub ModoConsulta()
        Try
            ' Raised for the duration of the switch, and the Finally block lowers it again even
            ' when a step throws.
            m_bCambiandoAModoConsulta = True

            'Modificaciones
            m_oFrm.GroupBoxTiposModificaciones.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxModificacions.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.rbtModificacionesBasicas.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxRequerimientoMunicipal.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.groupDatos.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.GroupBoxComplejidad.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtSuperficie.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtPEM.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtNumeroViviendas.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtNumeroViviendasAfectadas.ChangeDisplayMode(DisplayModes.View)
            'Superficie
            m_oFrm.txtSuperficie.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.GridSuperficies.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.GridSuperficies.EnableEdit = False
            ' The grid is left enabled while editing and adding rows are turned off, so it is
            ' read-only without being greyed out.
            m_oFrm.GridSuperficies.Enabled = True
            m_oFrm.GridSuperficies.EnableAddNew = False
            m_oFrm.checkboxDocumentacionParcialVisada.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxHayElementosSoloEnvolvente.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.LinkLabelSoloEnvolvente.Visible = False
            'Botones
            m_oFrm.m_oWCMAnadirUsos.Enabled = False
            ' In TORNERA, surfaces can no longer be edited once the document was sent
            ' complete (EnvioCompleto = 1) or the baremacion is confirmed.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso (m_oFrm.EnvioCompleto = 1 Or m_bBaremacionConfirmada) Then
                m_oFrm.m_oWCMEditarSuperficies.Enabled = False
            Else
                m_oFrm.m_oWCMEditarSuperficies.Enabled = True
            End If
            ' m_oWCMImportar may be Nothing, so it is checked first; the other buttons are used
            ' without a check.
            If m_oFrm.m_oWCMImportar IsNot Nothing Then m_oFrm.m_oWCMImportar.Enabled = False
            m_oFrm.m_oWCMrefrescar.Enabled = True
            m_oFrm.m_oWCMEliminarSuperficies.Enabled = False
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' Outside TORNERA, editing the calculation is offered only when m_bHayBaremacion
                ' is set, while deleting the baremacion is always offered.
                m_oFrm.m_oWCMEditarCalculo.Enabled = m_bHayBaremacion
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
            Else
                ' In TORNERA, deleting the baremacion is allowed only while the document
                ' is not in tramite.
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                'Si se ha confirmado y no ha llegado nunca al estado de enviado-completo, se muestran todos los botones
                If Not m_bDocumentoEnTramite Then
                    m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
                End If
            End If

            ' The motive combo is made not mandatory before it goes to View, so being empty does
            ' not count against it.
            m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory
            m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.groupBoxCaracteristicas.ChangeDisplayMode(DisplayModes.View)

            m_oFrm.GroupBoxDatosNoEdificacion.ChangeDisplayMode(DisplayModes.View)
            ' Called after the group boxes are switched to View, so the visibility it sets for the
            ' current m_iTipoCalculo is applied last.
            MostrarOcultarControlesSegunTipoCalculo(m_iTipoCalculo)
            m_oFrm.panelBotones.Enabled = False
            m_oFrm.WinLinkLabeInfo.Visible = False
            m_oFrm.LabelSuperficiesModificadas.Visible = False
            ' Leaves m_bEditandoCalculo False, so a later ModoEdicion call opens the calculation
            ' fields only if the flag is set again.
            m_bEditandoCalculo = False
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            m_bCambiandoAModoConsulta = False
        End Try
    End Sub

    ''' <summary>
    ''' Opens the data, complexity, dwelling and surface-grid controls for editing, and keeps the
    ''' modification groups read-only. Which price field becomes editable depends on Precio_Fijo and
    ''' on m_bEditandoCalculo, which is reset to False at the end, so the flag affects only this one
    ''' call.
    ''' </summary>
    Private Sub ModoEdicion()
        Try
            m_oFrm.groupDatos.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.GroupBoxComplejidad.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.GroupBoxTiposModificaciones.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.groupBoxCaracteristicas.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.txtSuperficie.ChangeDisplayMode(DisplayModes.View)
            ' Reads the first row of the document-type table, so that table must hold at least one
            ' row; an empty table ends in a logged LogSavedException.
            If m_dSetDatosTecnicos.Tables(TABLA_TIPOS_DOCUMENTOS_TITULOS).Rows(0)("Precio_Fijo") = 1 Then
                m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                If m_bEditandoCalculo Then
                    ' With a fixed price, only the final price can be edited, and only while a
                    ' calculation is being edited.
                    m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.Edit)
                End If
                m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)
            Else
                'Precios Variables
                m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                If m_bEditandoCalculo Then
                    ' With a variable price, only the final Cdv can be edited, and only while a
                    ' calculation is being edited.
                    m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.Edit)
                Else
                    m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)
                End If
            End If

            'Buscamos el motivo que lo ha produciado
            If m_bEditandoCalculo Then
                m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory
                m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.Edit)
            Else
                m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory
                m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.View)
            End If
            ' This block runs after the price settings above and overrides them. In
            ' TORNERA all four price fields and the motive combo end up read-only,
            ' whatever Precio_Fijo says.
            If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' No hay visado por lo tanto no podeos editar el tipo de cambio.
                m_oFrm.txtPrecio.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtPrecioFinal.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdv.ChangeDisplayMode(DisplayModes.View)
                m_oFrm.txtCdvFinal.ChangeDisplayMode(DisplayModes.View)

                m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.NotMandatory
                m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.View)
                ' With the motive combo forced to View in TORNERA, its label is hidden regardless
                ' of m_bEditandoCalculo.
                m_oFrm.labelMotivo.Visible = False
            Else
                If m_bEditandoCalculo Then
                    ' Outside TORNERA, the label follows m_bEditandoCalculo, just like the motive
                    ' combo above.
                    m_oFrm.labelMotivo.Visible = True
                Else
                    m_oFrm.labelMotivo.Visible = False
                End If

            End If

            'Superficie
            m_oFrm.txtPEM.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.txtNumeroViviendas.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.txtNumeroViviendasAfectadas.ChangeDisplayMode(DisplayModes.Edit)
            ' Editing, adding and removing rows are all turned on together; ModoConsulta turns off
            ' edit and add but does not touch EnableRemove.
            m_oFrm.GridSuperficies.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.GridSuperficies.EnableEdit = True
            m_oFrm.GridSuperficies.Enabled = True
            m_oFrm.GridSuperficies.EnableAddNew = True
            m_oFrm.GridSuperficies.EnableRemove = True
            m_oFrm.checkboxDocumentacionParcialVisada.ChangeDisplayMode(DisplayModes.Edit)
            m_oFrm.CheckBoxHayElementosSoloEnvolvente.ChangeDisplayMode(DisplayModes.Edit)
            ' The link is only ever shown here; when the check box is unchecked, its visibility is
            ' left as it was.
            If m_oFrm.GridSuperficies.EnableEdit AndAlso m_oFrm.CheckBoxHayElementosSoloEnvolvente.Checked Then m_oFrm.LinkLabelSoloEnvolvente.Visible = True

            'Botones
            m_oFrm.m_oWCMEditarSuperficies.Enabled = False
            m_oFrm.m_oWCMrefrescar.Enabled = False
            ' Adding, importing and deleting surfaces are tied to whether the surfaces group box
            ' is visible.
            m_oFrm.m_oWCMAnadirUsos.Enabled = m_oFrm.groupboxsuperficies.Visible
            If m_oFrm.m_oWCMImportar IsNot Nothing Then m_oFrm.m_oWCMImportar.Enabled = m_oFrm.groupboxsuperficies.Visible
            m_oFrm.m_oWCMEliminarSuperficies.Enabled = m_oFrm.groupboxsuperficies.Visible
            ' Deleting the baremacion is blocked while editing, in every configuration.
            m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                'Si no es prebaremacion no deberia poderse confirmar en la ficha desplegada
                m_oFrm.m_oWCMConfirmarBaremacion.Enabled = False
                'Si no es prebaremacion no deberia poderse editar en la ficha desplegada
                m_oFrm.m_oWCMEditarCalculo.Enabled = False
            End If

            m_oFrm.panelBotones.Enabled = True

            m_oFrm.GroupBoxDatosNoEdificacion.ChangeDisplayMode(DisplayModes.Edit)
            ' Called after the group boxes are switched to Edit, so its visibility rules for the
            ' current m_iTipoCalculo win.
            MostrarOcultarControlesSegunTipoCalculo(m_iTipoCalculo)

            'Modificaciones
            'Ponemos los valores de los combos
            If Not m_dSetDatosTecnicos Is Nothing AndAlso _
               Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES) Is Nothing AndAlso _
               m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows.Count > 0 AndAlso Not m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("sustancial") Is DBNull.Value Then
                ' Sustancial = 1 checks the substantial radio button; 0 leaves the radio buttons
                ' as they are. A missing table, no rows or a DBNull value unchecks it, through the
                ' Else branch.
                If m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = 1 Then
                    m_oFrm.rbtModificacionesSustanciales.Checked = True
                ElseIf m_dSetDatosTecnicos.Tables(TABLA_DOCUMENTO_TIPOS_MODIFICACIONES).Rows(0)("Sustancial") = 0 Then
                    'Nada
                End If
            Else
                m_oFrm.rbtModificacionesSustanciales.Checked = False
            End If

            m_oFrm.WinLinkLabeInfo.Visible = True
            m_oFrm.picIconoAyuda.Visible = (m_oFrm.GridSuperficies.Visible)
            ' Uses non-short-circuit And, so all three properties are read. The label is shown
            ' only when the grid is editable, modifications are checked and substantial is
            ' selected.
            m_oFrm.LabelSuperficiesModificadas.Visible = (m_oFrm.GridSuperficies.EnableEdit And m_oFrm.CheckBoxModificacions.Checked And m_oFrm.rbtModificacionesSustanciales.Checked)
            m_oFrm.LabelSuperficiesModificadas.ForeColor = Color.Blue

            ' Cleared here so that the next call does not reuse a stale request to edit the
            ' calculation.
            m_bEditandoCalculo = False
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

#End Region

#Region "Rellenar combos"

    ''' <summary>
    ''' Loads the tramite types for the current language through the client cache, and binds the
    ''' combo to the table of that name in m_dSetTipos, showing Nombre.
    ''' </summary>
    Private Sub RellenarComboTipoTramite()
        Try
            Dim oCache As CacheBDCliente = New CacheBDCliente
            oCache.DameTablaEnIdioma(m_dSetTipos, "tipos_documentos_visadotramite", "Id_Visado_Tramite", ResourcesPool.ActualLanguage)
            ' DataSource must be cleared before Items.Clear, because a bound ComboBox throws when
            ' its Items collection is changed. The combo is then bound again to the refreshed
            ' table.
            m_oFrm.comboTipoTramite.DataSource = Nothing
            m_oFrm.comboTipoTramite.Items.Clear()
            m_oFrm.comboTipoTramite.DataSource = m_dSetTipos.Tables("tipos_documentos_visadotramite")
            m_oFrm.comboTipoTramite.DisplayMember = "Nombre"
            m_oFrm.comboTipoTramite.ValueMember = "tipos_documentos_visadotramite.Id_Visado_Tramite"
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same load-then-bind sequence for the thematic work groups; unlike the tramite combo, the
    ''' previous DataSource is replaced directly, without clearing Items.
    ''' </summary>
    Private Sub RellenarComboTiposGruposObra()
        Dim oCache As CacheBDCliente
        Try
            oCache = New CacheBDCliente
            oCache.DameTablaEnIdioma(m_dSetTipos, "Tipos_Wizard_Grupos_Tematicos", "id_tipo_grupo_tematico", ResourcesPool.ActualLanguage)
            m_oFrm.comboboxTipoGrupoObra.DataSource = m_dSetTipos.Tables("Tipos_Wizard_Grupos_Tematicos")
            m_oFrm.comboboxTipoGrupoObra.DisplayMember = "Nombre"
            m_oFrm.comboboxTipoGrupoObra.ValueMember = "Tipos_Wizard_Grupos_Tematicos.Id_Tipo_Grupo_tematico"

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Releases the cache reference in Finally, on both the success and the failure path.
            oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Binds the documentation phase combo to TIPOS_WIZARD_FASES in the current language, showing
    ''' Nombre.
    ''' </summary>
    Private Sub RellenarComboFasesDocumentacion()
        Dim oCache As CacheBDCliente
        Try
            oCache = New CacheBDCliente
            oCache.DameTablaEnIdioma(m_dSetTipos, "TIPOS_WIZARD_FASES", "id_Tipo_fase", ResourcesPool.ActualLanguage)
            m_oFrm.ComboFaseDocumentacion.DataSource = m_dSetTipos.Tables("TIPOS_WIZARD_FASES")
            m_oFrm.ComboFaseDocumentacion.DisplayMember = "Nombre"
            m_oFrm.ComboFaseDocumentacion.ValueMember = "TIPOS_WIZARD_FASES.id_Tipo_fase"
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Binds the municipal authorisation combo to TIPOS_AUTORIZACION_MUNICIPAL in the current
    ''' language, showing Nombre.
    ''' </summary>
    Private Sub RellenarComboTiposAutorizacionMunicipal()
        Dim oCache As CacheBDCliente
        Try
            oCache = New CacheBDCliente
            oCache.DameTablaEnIdioma(m_dSetTipos, "TIPOS_AUTORIZACION_MUNICIPAL", "id_Tipo_Autorizacion_Municipal", ResourcesPool.ActualLanguage)
            m_oFrm.comboTipoTramiteMunicipal.DataSource = m_dSetTipos.Tables("TIPOS_AUTORIZACION_MUNICIPAL")
            m_oFrm.comboTipoTramiteMunicipal.DisplayMember = "Nombre"
            m_oFrm.comboTipoTramiteMunicipal.ValueMember = "TIPOS_AUTORIZACION_MUNICIPAL.Id_Tipo_Autorizacion_Municipal"

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Loads only the interval rows whose id_parametro is 187, using DameTabla rather than the
    ''' language-aware variant. The combo shows each row's Concepto and returns its valor.
    ''' </summary>
    Private Sub RellenarComboUsoCaracteristico()
        Try
            Dim oCache As CacheBDCliente = New CacheBDCliente
            ' The filter text is built by concatenation, producing " id_parametro = 187".
            oCache.DameTabla(m_dSetTipos, "TIPOS_Baremacion_OtrosTrabajos_Parametros_Intervalos", " id_parametro = " & 187, False)
            m_oFrm.ComboBoxUsocaracteristico.DataSource = Nothing
            m_oFrm.ComboBoxUsocaracteristico.Items.Clear()
            m_oFrm.ComboBoxUsocaracteristico.DataSource = m_dSetTipos.Tables("TIPOS_Baremacion_OtrosTrabajos_Parametros_Intervalos")
            m_oFrm.ComboBoxUsocaracteristico.DisplayMember = "Concepto"
            m_oFrm.ComboBoxUsocaracteristico.ValueMember = "valor"

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Only delegates to ModoConsulta. Since ModoConsulta already turns its errors into
    ''' LogSavedException, those normally pass straight through the first Catch.
    ''' </summary>
    Private Sub ControlesModoConsultaDelegacion()
        Try
            ModoConsulta()
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Sub

End Class
