' Expands the pivoted technical-data table, where each row holds one column per use from index 14
' onward, into per-use surface rows. This happens either as a detached copy for calculation or as
' changes written into the dataset's surface table before saving. Both surface methods share one
' mapping: a use column above zero becomes one surface row with a negative temporary id, the use
' looked up in m_lUsos, the value in column 13, the two flags in columns 11 and 12, and positional
' copies of the other leading columns. Saving depends on each adapted row's RowState and original
' values, so it has to run before AcceptChanges clears them. ModoConsulta separately switches the
' form's controls and commands to read-only query mode.
#Region " Imports "

Imports System.Data.SqlClient
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Seguridad
Imports Generic.Log
Imports Generic.Log.Client
Imports VB = Microsoft.VisualBasic

#End Region

Partial Public Class FormDatosTecnicosCode

#Region "Declaraciones"


#End Region

#Region "Datatable de superficies y utilidades"

#End Region

#Region "LiquidarFinalBaremacion"
    ''' <summary>
    ''' Builds a surface table for calculation without touching the dataset's own surface table.
    ''' Clone copies only the schema, and the result gets one Added row per positive use value in
    ''' each non-deleted adapted row. Example: an adapted row with one use column at 120, another at
    ''' 0 and a third null yields a single row with id -1 and 120 in column 13, and the null cell is
    ''' written back into the adapted table as 0.
    ''' </summary>
    Private Function GetDataTableSuperficiesParaCalculo()
        Try
            Dim dTableSuperficie As DataTable
            Dim drFila As DataRow, drRow As DataRow
            Dim sUso As String
            Dim i As Integer, j As Integer
            ' Temporary ids count down from -1 and stay distinct within one call; the saving
            ' method keeps its own counter, so ids from the two methods can repeat.
            Dim IdFilaTransf As Integer = 0
            dTableSuperficie = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone

            ' Deleted rows are skipped because their current values cannot be read.
            For Each drFila In m_dtDatosTecnicosAdaptado.Rows
                If drFila.RowState <> DataRowState.Deleted Then
                    ' Columns before index 14 hold the row's shared fields; every column from 14
                    ' on is a use whose column name is the key into m_lUsos.
                    For i = 14 To ( _
                        m_dtDatosTecnicosAdaptado.Columns.Count - 1)
                        sUso = m_dtDatosTecnicosAdaptado.Columns(i).ColumnName
                        ' The null is replaced in the adapted row itself, not in the copy, so CDbl
                        ' below never sees DBNull and later reads of this cell get 0.
                        If drFila.Item(i) Is DBNull.Value Then _
                            drFila.Item(i) = 0
                        ' Zero or negative values produce no surface row.
                        If CDbl(drFila(sUso)) > 0 Then
                            drRow = dTableSuperficie.NewRow
                            IdFilaTransf -= 1
                            drRow(0) = IdFilaTransf
                            drRow(6) = m_lUsos(sUso)
                            drRow(8) = sUso
                            drRow(13) = CDbl(drFila(sUso))
                            'Campo actuacion cdv
                            If drFila("Es_reforma") Is DBNull.Value Then
                                drRow(11) = 0
                            Else
                                drRow(11) = drFila("Es_reforma")
                            End If
                            'Campo No requiere revision normativa
                            If drFila("Es_sup_no_requiere_rev_normativa") Is DBNull.Value Then
                                drRow(12) = 0
                            Else
                                drRow(12) = drFila("es_sup_no_requiere_rev_normativa")
                            End If
                            ' Columns 1 to 13 are copied by position, which relies on the adapted
                            ' table's leading columns lining up with the surface table's; 6, 8,
                            ' 11, 12 and 13 are skipped because they were already filled from the
                            ' use and the two flags.
                            For j = 1 To 13
                                If j <> 6 AndAlso _
                                    j <> 8 AndAlso _
                                    j <> 13 AndAlso _
                                    j <> 11 AndAlso _
                                    j <> 12 Then
                                    drRow(j) = drFila(j)
                                End If
                            Next
                            dTableSuperficie.Rows.Add(drRow)
                        End If
                    Next
                End If
            Next
            Return dTableSuperficie
        Catch lseException As LogSavedException
            ' An exception that was already logged is passed on unchanged so it is not logged
            ' twice; any other is logged remotely once and replaced by a LogSavedException, which
            ' is the type callers receive.
            Throw lseException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

#Region "Actualizar dataset"
    ''' <summary>
    ''' Writes adapted-table changes into the dataset's surface table according to each adapted
    ''' row's RowState: Added rows expand into new surface rows, Modified rows update, add or
    ''' date-stamp matching surface rows, and Deleted rows date-stamp all their surface rows.
    ''' Surface rows are not removed here; deletion is recorded by setting Fecha_Eliminacion to Now.
    ''' </summary>
    Private Sub ActualizarDatasetSuperficiesParaGrabacion()
        Try
            Dim iFilaAdaptado As Integer, iColumnaAdaptado As Integer, iColFila As Integer
            Dim drFila As DataRow
            Dim dtTablaCopiaSuperficies As DataTable
            Dim drFilaPorBorrarEliminada As DataRow
            Dim IdFilaTransf As Integer = 0
            Dim sUso As String
            Dim lFilasEliminar As ArrayList
            ' Indexing reaches every row in Rows, Deleted ones included, so each Case below can
            ' occur.
            For iFilaAdaptado = 0 To (m_dtDatosTecnicosAdaptado.Rows.Count - 1)

                Select Case m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).RowState
                    ' Same expansion as GetDataTableSuperficiesParaCalculo, but the new rows go
                    ' straight into the dataset's surface table in Added state.
                    Case DataRowState.Added
                        'Si la fila esta insertada insertar todas las superficies
                        For iColumnaAdaptado = 14 To (m_dtDatosTecnicosAdaptado.Columns.Count - 1)
                            sUso = m_dtDatosTecnicosAdaptado.Columns(iColumnaAdaptado).ColumnName
                            If m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColumnaAdaptado) Is DBNull.Value Then _
                                m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColumnaAdaptado) = 0

                            If CDbl(m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(sUso)) > 0 Then
                                drFila = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).NewRow
                                ' The counter is shared by all adapted rows in this call, so three
                                ' new surfaces across two added rows get -1, -2 and -3 rather than
                                ' restarting at -1.
                                IdFilaTransf -= 1
                                drFila(0) = IdFilaTransf
                                drFila(6) = m_lUsos(sUso)
                                drFila(8) = sUso
                                drFila(13) = CDbl(m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(sUso))
                                'Campo actuacion cdv
                                If m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Es_reforma") Is DBNull.Value Then
                                    drFila(11) = 0
                                Else
                                    drFila(11) = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Es_reforma")
                                End If
                                'Campo No requiere revision normativa
                                If m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Es_sup_no_requiere_rev_normativa") Is DBNull.Value Then
                                    drFila(12) = 0
                                Else
                                    drFila(12) = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("es_sup_no_requiere_rev_normativa")
                                End If
                                For iColFila = 1 To 13
                                    If iColFila <> 6 AndAlso iColFila <> 8 AndAlso iColFila <> 13 AndAlso iColFila <> 11 AndAlso iColFila <> 12 Then
                                        drFila(iColFila) = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColFila)
                                    End If
                                Next
                                m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows.Add(drFila)
                            End If
                        Next
                    Case DataRowState.Modified
                        'Si la fila se ha modificado hay que actualizar las superficies ya existentes
                        'las eliminadas y las insertadas
                        lFilasEliminar = New ArrayList
                        'Creamos un dataTable auxiliar para añadir las filas nuevas que se han metido
                        dtTablaCopiaSuperficies = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone
                        ' New rows are collected in the clone because adding to the surface table
                        ' while this For Each enumerates it would throw an
                        ' InvalidOperationException; they are imported after the loop ends.
                        For Each drFilaSuperficie As DataRow In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                            'La fila del dataset de superficies es igual a la fila modificada luego hay que modificarla
                            If drFilaSuperficie("Id_Fila_Transformacion") = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Id_Fila_Transformacion") Then
                                'Copiamos todos los campos que no son usos
                                For iColFila = 5 To 13
                                    ' A shared column is copied only when it has no original value
                                    ' or differs from it, so unchanged fields keep what the
                                    ' surface row already holds.
                                    If (m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColFila, DataRowVersion.Original) Is DBNull.Value) OrElse _
                                        m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColFila) <> m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColFila, DataRowVersion.Original) Then

                                        drFilaSuperficie(iColFila) = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColFila)

                                    End If
                                Next

                                For iIndexColumns As Integer = 14 To m_dtDatosTecnicosAdaptado.Columns.Count - 1

                                    ' Null use cells become 0 in the adapted row so the
                                    ' comparisons below work on numbers.
                                    If m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns) Is DBNull.Value Then
                                        m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns) = 0
                                    End If

                                    ' Only a use whose value changed, or has no original, leads to
                                    ' any change; sUso is assigned only on this path.
                                    If ((m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns, DataRowVersion.Original) Is DBNull.Value) OrElse _
                                        m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns) <> m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns, DataRowVersion.Original)) Then

                                        sUso = m_dtDatosTecnicosAdaptado.Columns(iIndexColumns).ColumnName

                                        ' Three outcomes follow. A positive value whose original
                                        ' was null or 0 is a new use and gets a new surface row; a
                                        ' value dropped to 0 from a positive original date-stamps
                                        ' the matching surface row; any other change overwrites
                                        ' Superficie. Example: 0 to 80 adds a row, 50 to 0 sets
                                        ' Fecha_Eliminacion, 50 to 65 writes 65.
                                        If CDbl(m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns)) > 0 AndAlso (m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns, DataRowVersion.Original) Is DBNull.Value OrElse ( _
                                       m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns, DataRowVersion.Original) = 0)) Then
                                            'La superficie convertido en actuacion ha sido cambiada y el original es 0 luego estamos ante una superficie nueva en un uso nuevo
                                            If Not lFilasEliminar.Contains(sUso) Then
                                                lFilasEliminar.Add(sUso)
                                                drFila = dtTablaCopiaSuperficies.NewRow
                                                IdFilaTransf -= 1
                                                drFila(0) = IdFilaTransf
                                                drFila(6) = m_lUsos(sUso)
                                                drFila(8) = sUso
                                                drFila(13) = CDbl(m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(sUso))
                                                'Campo actuacion cdv
                                                If m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Es_reforma") Is DBNull.Value Then
                                                    drFila(11) = 0
                                                Else
                                                    drFila(11) = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Es_reforma")
                                                End If
                                                'Campo No requiere revision normativa
                                                If m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Es_sup_no_requiere_rev_normativa") Is DBNull.Value Then
                                                    drFila(12) = 0
                                                Else
                                                    drFila(12) = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Es_sup_no_requiere_rev_normativa")
                                                End If
                                                'Campos por defecto
                                                For iColFila = 1 To 13
                                                    If iColFila <> 6 AndAlso iColFila <> 8 AndAlso iColFila <> 13 AndAlso iColFila <> 11 AndAlso iColFila <> 12 Then
                                                        drFila(iColFila) = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iColFila)

                                                    End If
                                                Next
                                                dtTablaCopiaSuperficies.Rows.Add(drFila)
                                            End If
                                        Else
                                            If CDbl(m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns)) = 0 AndAlso m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns, DataRowVersion.Original) IsNot DBNull.Value AndAlso m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns, DataRowVersion.Original) > 0 Then
                                                ' Only the surface row for this use is stamped;
                                                ' other uses of the same adapted row are handled in
                                                ' their own column iterations.
                                                If drFilaSuperficie("Uso_Corto") = sUso Then
                                                    drFilaSuperficie("Fecha_Eliminacion") = Now
                                                    'Esta borrada
                                                End If
                                            Else
                                                ' Reached when a use changes between two non-zero
                                                ' values; only the surface row for this use takes
                                                ' the current value.
                                                If drFilaSuperficie("Uso_Corto") = sUso Then
                                                    drFilaSuperficie("Superficie") = CDbl(m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item(iIndexColumns))

                                                End If
                                            End If
                                        End If
                                    End If

                                Next

                            End If
                        Next

                        'Insertemos las filas nuevas que se han ido añadiendo
                        For iIndexTablaSuperficieCopia As Integer = 0 To dtTablaCopiaSuperficies.Rows.Count - 1
                            ' ImportRow keeps each row's values and its Added state, so the later
                            ' save treats them as inserts.
                            m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).ImportRow(dtTablaCopiaSuperficies.Rows(iIndexTablaSuperficieCopia))
                        Next
                    Case DataRowState.Deleted
                        'Si la fila esta eliminada actualizar todas las superficies que sean de la misma fila
                        For Each drFilaPorBorrarEliminada In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                            ' A Deleted row's current values cannot be read, so the id comes from
                            ' the Original version; a null original id matches nothing and leaves
                            ' the surface rows untouched.
                            If m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Id_Fila_Transformacion", DataRowVersion.Original) IsNot DBNull.Value AndAlso drFilaPorBorrarEliminada("Id_Fila_Transformacion") = m_dtDatosTecnicosAdaptado.Rows(iFilaAdaptado).Item("Id_Fila_Transformacion", DataRowVersion.Original) Then
                                'Esta filaSuperficie hay que actualizarla
                                drFilaPorBorrarEliminada("Fecha_Eliminacion") = Now
                            End If
                        Next
                End Select

            Next

        Catch lseException As LogSavedException
            Throw lseException
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region


#Region "Modos de operacion"
    ''' <summary>Cambia la rejilla a modo consulta</summary>
    ''' <remarks></remarks>
    Friend Sub ModoConsulta()
        Try
            ' The flag is True only while the controls are being switched; the Finally block
            ' clears it even when an exception escapes.
            m_bCambiandoAModoConsulta = True
            m_oFrm.GroupBoxTiposModificaciones.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxModificacions.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxCambiosEdif.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxAdicional.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.CheckBoxCambiosNonEdif.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.GroupBoxTipoObra.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.GroupBoxDocumentacionParcial.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.groupDatos.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.GroupBoxComplejidad.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtSuperficie.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtCdv.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtCdvFinal.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtPrecio.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtPrecioFinal.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtPEM.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtNumeroViviendas.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtNumeroViviendasAfectadas.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.txtSuperficie.ChangeDisplayMode(Gui.DisplayModes.View)
            m_oFrm.GridSuperficies.ChangeDisplayMode(Gui.DisplayModes.View)
            ' The grid stays enabled while editing and adding rows are turned off.
            m_oFrm.GridSuperficies.EnableEdit = False
            m_oFrm.GridSuperficies.Enabled = True
            m_oFrm.GridSuperficies.EnableAddNew = False
            'Obras menores
            'La funcionalidad de AnadirUsos ha pasado a formar parte de las baremaciones,
            'esto significa que se va a eliminar esta funcionalidad
            m_oFrm.m_oWCMAnadirUsos.Enabled = False
            ' In TORNERA, surface editing is locked once EnvioCompleto is 1 or the
            ' scoring is confirmed. In every other case it stays available in query mode.
            If ComponentesDeServidor.Constantes.TORNERA AndAlso (m_oFrm.EnvioCompleto = 1 Or m_bBaremacionConfirmada) Then
                m_oFrm.m_oWCMEditarSuperficies.Enabled = False
            Else
                m_oFrm.m_oWCMEditarSuperficies.Enabled = True
            End If
            ' Import and surface deletion are always off in query mode, while refresh is always
            ' on.
            m_oFrm.m_oWCMImportar.Enabled = False
            m_oFrm.m_oWCMrefrescar.Enabled = True
            m_oFrm.m_oWCMEliminarSuperficies.Enabled = False
            'Solo se activa editarCalculo si hay Baremacion y si no es el Tornera
            'que se han activado los teletexdos

            If Not ComponentesDeServidor.Constantes.TORNERA Then
                ' Outside TORNERA, editing the calculation follows m_bHayBaremacion; in TORNERA
                ' this command keeps its previous state.
                m_oFrm.m_oWCMEditarCalculo.Enabled = m_bHayBaremacion
                ' Comprobacion para arreglar el control de tramitaciones
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
            Else
                ' In TORNERA, deleting the scoring ends up enabled only when m_bDocumentoEnTramite
                ' is False; outside TORNERA it is always enabled.
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                If Not m_bDocumentoEnTramite Then
                    'Si no existe tramitación sin registrar
                    'activamos la eliminación
                    m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
                End If

            End If
            m_oFrm.checkedListReformasParciales.ForeColor = Drawing.Color.Gray
            m_oFrm.CheckedListTiposInstalaciones.ForeColor = Drawing.Color.Gray
            m_oFrm.checkedListDocumentacionVisada.ForeColor = Drawing.Color.Gray
            ' The label color is passed as an "R,G,B" string built from Color.Gray, which gives
            ' "128,128,128".
            m_oFrm.txtReformasParciales.LabelDisplaymodeViewForeColor = Drawing.Color.Gray.R & "," & Drawing.Color.Gray.G & "," & Drawing.Color.Gray.B
            m_oFrm.txtTiposInstalaciones.LabelDisplaymodeViewForeColor = Drawing.Color.Gray.R & "," & Drawing.Color.Gray.G & "," & Drawing.Color.Gray.B
            m_oFrm.TxtElementosSingulares.LabelDisplaymodeViewForeColor = Drawing.Color.Gray.R & "," & Drawing.Color.Gray.G & "," & Drawing.Color.Gray.B
            m_oFrm.comboMotivo.CurrentEditionMode = Gui.EditionModes.NotMandatory
            m_oFrm.comboMotivo.ChangeDisplayMode(Gui.DisplayModes.View)
            ' The elements combo is always hidden and disabled here; when the checkbox is
            ' unchecked, the checked list is hidden too and the combo text is cleared.
            m_oFrm.cmbElementosSingulares.Visible = False
            m_oFrm.CheckedListElementosSingulares.ForeColor = Drawing.Color.Gray
            m_oFrm.cmbElementosSingulares.Enabled = False
            If Not m_oFrm.chkElementosSingulares.Checked Then
                m_oFrm.cmbElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = False
                m_oFrm.cmbElementosSingulares.Text = ""
            End If
            m_oFrm.panelBotones.Enabled = False

            ' Grid column 12 is unhidden only for new construction combined with a complete or
            ' partial reform; otherwise its hidden state is left as it was.
            If m_oFrm.chkObraNueva.Checked AndAlso (m_oFrm.chkReformaCompleta.Checked Or m_oFrm.chkReformaParcial.Checked) Then
                m_oFrm.GridSuperficies.SetColHidden(12, 12, False)

            End If

            If m_oFrm.chkDireccionVisada.Visible Then
                m_oFrm.chkDireccionVisada.ChangeDisplayMode(Gui.DisplayModes.View)
            End If
            ' In view mode the editable checked lists are always hidden and read-only text boxes
            ' and labels take their place, each visible only when its checkbox is ticked; if the
            ' work-type group is hidden, all of them are hidden.
            If m_oFrm.GroupBoxTipoObra.Visible Then
                m_oFrm.TxtElementosSingulares.Visible = m_oFrm.chkElementosSingulares.Checked
                m_oFrm.CheckedListElementosSingulares.Visible = False
                m_oFrm.txtReformasParciales.Visible = m_oFrm.chkReformaParcial.Checked
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = m_oFrm.chkReformaParcial.Checked
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                ' Installation types show when the first item of the partial-reform list is
                ' checked, so that list needs at least one item or GetItemChecked throws.
                m_oFrm.txtTiposInstalaciones.Visible = m_oFrm.checkedListReformasParciales.GetItemChecked(0)
                m_oFrm.LabeltipoInstalaciones.Visible = m_oFrm.txtTiposInstalaciones.Visible
            Else
                m_oFrm.TxtElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = False
                m_oFrm.txtReformasParciales.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.txtTiposInstalaciones.Visible = False
                m_oFrm.LabeltipoInstalaciones.Visible = False
            End If
            m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Enabled = False

            ' Unconfirming needs either permission, a confirmed scoring and a document not yet
            ' processed. In TORNERA this command's state is left as it was.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                'No es tortafen estudio
                If (Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestionYRegistroDeDocumentos) Or _
                    Permisos.PermisosUsuario.TienePermisosPara(Permisos.Funcionalidades.GestorEconomico)) _
                AndAlso m_bBaremacionConfirmada AndAlso Not m_bDocumentoTramitado Then
                    m_oFrm.m_oWCMDesconfirmarBaremacion.Enabled = True
                Else
                    m_oFrm.m_oWCMDesconfirmarBaremacion.Enabled = False
                End If
            End If
            ' Switching to query mode also ends calculation editing, so m_bEditandoCalculo is
            ' False after every call that completes.
            m_bEditandoCalculo = False

        Catch ex As LogSavedException
            ' Same logging rule as the surface methods; the Finally block still clears
            ' m_bCambiandoAModoConsulta.
            Throw ex
        Catch exc As Exception
            LogClient.SaveErrorInRemoteLogFile(exc)
            Throw New LogSavedException
        Finally
            m_bCambiandoAModoConsulta = False
        End Try
    End Sub

#End Region

End Class
