' Converts between the technical-data grid, where each use is a column from index 14 onward
' holding a surface quantity, and the surfaces table of m_dSetDatosTecnicos, where each used
' surface is its own row. It also switches the form into read-only consultation mode. One path
' builds a detached surfaces table for the baremación calculation, and the other applies the
' grid's added, modified and deleted rows to the dataset table. Both depend on one layout: grid
' columns 1 to 13 match the same positions in a surfaces row, except 6, 8, 11, 12 and 13, which
' take the use id from m_lUsos, the use name, the two flags and the quantity. Unexpected errors
' are logged through LogClient and rethrown as LogSavedException, while an already logged one
' passes through unchanged.
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.Entidades
Imports System.Data.SqlClient
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Log.Client

Partial Public Class FormDatosTecnicosNuevoCalculoCode

#Region "Declaraciones de variables a nivel de formulario"

    'pero columnas extras para poder almacenar también los valores de las superficies,
    'necesarias para realizar la baremación

    'con lo cual no actualizaremos el datasource del control que muestra las superficies

    'al nombre largo del uso al crear este

#End Region

#Region "Constantes"
#End Region

    ''' <summary>
    ''' Builds a new table with the surfaces schema and fills it with one row per use whose quantity
    ''' is above zero, in each grid row that is not deleted; the dataset itself is not touched, but
    ''' null use cells in the grid are written back as 0. Example: if a grid row has 120 in the
    ''' first use column, 0 in the second and null in the third, only one row is produced (id -1,
    ''' quantity 120), and a following row with two positive uses gives ids -2 and -3.
    ''' </summary>
    Private Function GetDataTableSuperficiesParaCalculo()
        Try

            Dim dtSuperficiesCalculo As DataTable
            Dim dr, drCalculo As DataRow
            Dim strUso As String
            Dim i, j As Integer
            Dim intIdFila As Integer = 0


            ' Clone copies the columns but no rows, so positional indexes 0 to 13 refer to the
            ' same columns as in the dataset table.
            dtSuperficiesCalculo = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone
            'actualizo la tabla de superficies
            'recorre las filas y actualizo
            For Each dr In m_dtDatosTecnicosAdaptado.Rows
                ' Reading the current values of a deleted row would throw
                ' DeletedRowInaccessibleException, so such rows are skipped.
                If dr.RowState = DataRowState.Deleted Then Continue For
                ' Every column from 14 onward is a use; its column name is the key into m_lUsos
                ' and is also stored as the use name in column 8.
                For i = 14 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                    strUso = m_dtDatosTecnicosAdaptado.Columns(i).ColumnName
                    'si la cantidad es null ponemos a 0
                    If dr.Item(i) Is DBNull.Value Then dr.Item(i) = 0

                    ' The null check just before guarantees CDbl gets a number; zero or negative
                    ' quantities produce no surface row.
                    If CDbl(dr.Item(strUso)) > 0 Then

                        'agrego nueva superficie
                        drCalculo = dtSuperficiesCalculo.NewRow


                        ' Temporary ids count down from -1 within one call, so every row built
                        ' here gets a distinct id.
                        intIdFila -= 1
                        drCalculo.Item(0) = intIdFila

                        'el ID_USo se copia siempre
                        drCalculo.Item(6) = m_lUsos.Item(strUso)

                        drCalculo.Item(8) = strUso
                        drCalculo.Item(13) = CDbl(dr.Item(strUso))

                        ' A null flag is stored as 0, so columns 11 and 12 are never left null.
                        If dr.Item("Es_reforma") Is DBNull.Value Then
                            drCalculo.Item(11) = 0
                        Else : drCalculo.Item(11) = dr.Item("Es_reforma")
                        End If

                        If dr.Item("Es_sup_no_requiere_rev_normativa") Is DBNull.Value Then
                            drCalculo.Item(12) = 0
                        Else : drCalculo.Item(12) = dr.Item("es_sup_no_requiere_rev_normativa")
                        End If


                        'se copian los valores del resto de columnas de datos técnicos (que no son datos de superficies)
                        For j = 1 To 13
                            ' Columns 6, 8, 11, 12 and 13 were already filled above, and column 0
                            ' holds the temporary id; the rest are copied by position, so the
                            ' grid's first 14 columns must keep the surfaces table's order.
                            If j <> 6 And j <> 8 And j <> 13 And j <> 11 And j <> 12 Then
                                drCalculo.Item(j) = dr.Item(j)
                            End If
                        Next

                        dtSuperficiesCalculo.Rows.Add(drCalculo)
                    End If

                Next i
            Next

            Return dtSuperficiesCalculo
        Catch exLogged As Generic.Log.LogSavedException
            ' An exception that has already been logged is rethrown as it is, so it is not logged
            ' a second time.
            Throw exLogged
        Catch ex As Exception
            ' Any other error is sent to the remote log and replaced by a new LogSavedException,
            ' so its details remain only in that log.
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Pushes the grid's pending changes into the surfaces table by looking at each grid row's
    ''' RowState and comparing current with Original values. Unchanged rows are ignored, so this
    ''' must run before AcceptChanges is called on the grid table, or every change would be lost. A
    ''' single negative id counter is shared by the Added and Modified branches across the whole
    ''' call.
    ''' </summary>
    Private Sub ActualizarDatasetSuperficiesParaGrabacion()
        Try


            Dim i As Int32
            Dim j As Integer
            Dim drNuevo, drMod, drElim As DataRow
            Dim intIdFila As Integer = 0

            ' An index loop is used instead of For Each, so deleted rows are still visited and can
            ' be handled in their own branch.
            For i = 0 To m_dtDatosTecnicosAdaptado.Rows.Count - 1

                Select Case m_dtDatosTecnicosAdaptado.Rows(i).RowState
                    ' New grid rows follow the same rules as the calculation table, except that
                    ' their surfaces go straight into the dataset table.
                    Case DataRowState.Added 'añadir superficie al datatable de superficies si cantidad <>0
                        For j = 14 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                            'si el uso tiene cantidad>0
                            Dim strUso As String
                            strUso = m_dtDatosTecnicosAdaptado.Columns(j).ColumnName
                            If m_dtDatosTecnicosAdaptado.Rows(i).Item(j) Is DBNull.Value Then m_dtDatosTecnicosAdaptado.Rows(i).Item(j) = 0
                            If CDbl(m_dtDatosTecnicosAdaptado.Rows(i).Item(strUso)) > 0 Then
                                'agrego nueva superficie
                                drNuevo = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).NewRow
                                intIdFila -= 1
                                drNuevo.Item(0) = intIdFila
                                drNuevo.Item(6) = m_lUsos.Item(strUso)
                                drNuevo.Item(8) = strUso
                                drNuevo.Item(13) = CDbl(m_dtDatosTecnicosAdaptado.Rows(i).Item(strUso))
                                If m_dtDatosTecnicosAdaptado.Rows(i).Item("Es_reforma") Is DBNull.Value Then
                                    drNuevo.Item(11) = 0
                                Else : drNuevo.Item(11) = m_dtDatosTecnicosAdaptado.Rows(i).Item("Es_reforma")
                                End If
                                If m_dtDatosTecnicosAdaptado.Rows(i).Item("Es_sup_no_requiere_rev_normativa") Is DBNull.Value Then
                                    drNuevo.Item(12) = 0
                                Else : drNuevo.Item(12) = m_dtDatosTecnicosAdaptado.Rows(i).Item("es_sup_no_requiere_rev_normativa")
                                End If


                                'se copian los valores del resto de columnas de datos técnicos (que no son datos de superficies)
                                For u = 1 To 13
                                    If u <> 6 And u <> 8 And u <> 13 And u <> 11 And u <> 12 Then
                                        drNuevo.Item(u) = m_dtDatosTecnicosAdaptado.Rows(i).Item(u)
                                    End If
                                Next

                                'se añade la nueva superficie
                                m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows.Add(drNuevo)
                            End If
                        Next

                    ' For an edited grid row, each surface row sharing its Id_Fila_Transformacion
                    ' is updated in place; uses that went from empty to positive become new rows.
                    Case DataRowState.Modified
                        'recorro las superficies que han cambiado buscando si existe alguna nueva o se ha eliminado alguna
                        'añadiendo como nuevas
                        Dim arUsos As New ArrayList
                        Dim dtSupNueva As DataTable
                        ' New surfaces are collected in a clone and imported only after the For
                        ' Each ends, because adding rows to the collection being enumerated would
                        ' throw InvalidOperationException.
                        dtSupNueva = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone
                        For Each drMod In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                            If drMod.Item("Id_Fila_Transformacion") = m_dtDatosTecnicosAdaptado.Rows(i).Item("Id_Fila_Transformacion") Then
                                ' Columns 5 to 13 are copied when they have no original value or
                                ' the value differs from the original.
                                For j = 5 To 13
                                    ' OrElse stops at a null original, so the inequality test only
                                    ' runs when an original value exists.
                                    If m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) Is DBNull.Value OrElse m_dtDatosTecnicosAdaptado.Rows(i).Item(j) <> m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) Then
                                        drMod.Item(j) = m_dtDatosTecnicosAdaptado.Rows(i).Item(j)
                                    End If
                                Next
                                'comprobar que no hay superficies nuevas
                                For j = 14 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                                    ' Writing 0 changes only the current value; the Original
                                    ' version stays null, so the tests below still see the cell as
                                    ' changed.
                                    If m_dtDatosTecnicosAdaptado.Rows(i).Item(j) Is DBNull.Value Then m_dtDatosTecnicosAdaptado.Rows(i).Item(j) = 0
                                    If m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) Is DBNull.Value OrElse _
                                    m_dtDatosTecnicosAdaptado.Rows(i).Item(j) <> m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) Then
                                        Dim strUso As String
                                        strUso = m_dtDatosTecnicosAdaptado.Columns(j).ColumnName
                                        ' Cases by original and current quantity: original null or
                                        ' 0 and now 50 adds a new surface; original 80 and now 0
                                        ' stamps the removal date; original 80 and now 95 sets
                                        ' Superficie to 95.
                                        If CDbl(m_dtDatosTecnicosAdaptado.Rows(i).Item(j)) > 0 AndAlso (m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) Is DBNull.Value OrElse m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) = 0) Then
                                            'si no se había procesado, lo hacemos porque he detectado superficies inicialmente con null para uso, 
                                            'pero luego lo pasaban a 0 y lo duplicaba
                                            If Not arUsos.Contains(strUso) Then
                                                ' The new-use test repeats for every existing
                                                ' surface row of the same grid row, so without
                                                ' arUsos a grid row with three surfaces would add
                                                ' the same new use three times; arUsos is rebuilt
                                                ' for each grid row.
                                                arUsos.Add(strUso)
                                                'agrego nueva superficie
                                                drNuevo = dtSupNueva.NewRow
                                                intIdFila -= 1
                                                drNuevo.Item(0) = intIdFila
                                                drNuevo.Item(6) = m_lUsos.Item(strUso)
                                                drNuevo.Item(8) = strUso
                                                drNuevo.Item(13) = CDbl(m_dtDatosTecnicosAdaptado.Rows(i).Item(strUso))
                                                If m_dtDatosTecnicosAdaptado.Rows(i).Item("Es_reforma") Is DBNull.Value Then
                                                    drNuevo.Item(11) = 0
                                                Else : drNuevo.Item(11) = m_dtDatosTecnicosAdaptado.Rows(i).Item("Es_reforma")
                                                End If
                                                If m_dtDatosTecnicosAdaptado.Rows(i).Item("Es_sup_no_requiere_rev_normativa") Is DBNull.Value Then
                                                    drNuevo.Item(12) = 0
                                                Else : drNuevo.Item(12) = m_dtDatosTecnicosAdaptado.Rows(i).Item("Es_sup_no_requiere_rev_normativa")
                                                End If


                                                'se copian los valores del resto de columnas de datos técnicos (que no son datos de superficies)
                                                For u = 1 To 13
                                                    If u <> 6 And u <> 8 And u <> 13 And u <> 11 And u <> 12 Then
                                                        drNuevo.Item(u) = m_dtDatosTecnicosAdaptado.Rows(i).Item(u)
                                                    End If
                                                Next

                                                dtSupNueva.Rows.Add(drNuevo)
                                            End If

                                        ElseIf CDbl(m_dtDatosTecnicosAdaptado.Rows(i).Item(j)) = 0 AndAlso (m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) IsNot DBNull.Value AndAlso _
                                              m_dtDatosTecnicosAdaptado.Rows(i).Item(j, DataRowVersion.Original) > 0) Then
                                            'cantidad a 0 y uso Eliminado
                                            If drMod.Item("Uso_Corto") = strUso Then drMod.Item("Fecha_Eliminacion") = Now
                                        Else 'cantidad diferente de nula y mayor que cero, uso Modificado
                                            ' Every surface row of the grid row is visited, so the
                                            ' Uso_Corto match limits each update, like the removal
                                            ' date above, to the surface of this use.
                                            If drMod.Item("Uso_Corto") = strUso Then drMod.Item("Superficie") = CDbl(m_dtDatosTecnicosAdaptado.Rows(i).Item(j))
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        ' ImportRow keeps each row's Added state, so the imported surfaces still
                        ' count as new rows in the dataset table.
                        For j = 0 To dtSupNueva.Rows.Count - 1
                            m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).ImportRow(dtSupNueva.Rows(j))
                        Next

                    ' A deleted grid row is not removed from the surfaces table; each matching
                    ' surface row gets Fecha_Eliminacion set instead.
                    Case DataRowState.Deleted

                        'eliminar superficie
                        For Each drElim In m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Rows
                            ' A deleted row only exposes its Original version, and checking for a
                            ' null id first prevents comparing against DBNull.
                            If m_dtDatosTecnicosAdaptado.Rows(i).Item("Id_Fila_Transformacion", DataRowVersion.Original) IsNot DBNull.Value AndAlso _
                               drElim.Item("Id_Fila_Transformacion") = m_dtDatosTecnicosAdaptado.Rows(i).Item("Id_Fila_Transformacion", DataRowVersion.Original) Then
                                drElim.Item("Fecha_Eliminacion") = Now
                            End If
                        Next
                End Select
            Next

        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Puts the form into read-only mode: data-entry controls switch to View, surface menu items
    ''' are enabled or disabled by the TORNERA constant and the form's state flags, and checked
    ''' lists are replaced by read-only text fields.
    ''' </summary>
    Friend Sub ModoConsulta()
        Try
            ' The flag stays True while the controls change and is cleared in the Finally block,
            ' whether or not an error occurs.
            m_bCambiandoAModoConsulta = True
            'poner todos los controles de entrada de datos y de superficie en modo consulta
            m_oFrm.GroupBoxTiposModificaciones.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxModificacions.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxCambiosEdif.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxAdicional.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.CheckBoxCambiosNonEdif.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.GroupBoxTipoObra.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.GroupBoxDocumentacionParcial.ChangeDisplayMode(DisplayModes.View)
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
            m_oFrm.txtSuperficie.ChangeDisplayMode(DisplayModes.View)

            ' The grid shows values only, with editing and adding turned off, but it stays Enabled
            ' so rows can still be scrolled and selected.
            m_oFrm.GridSuperficies.ChangeDisplayMode(DisplayModes.View)
            m_oFrm.GridSuperficies.EnableEdit = False
            m_oFrm.GridSuperficies.Enabled = True
            m_oFrm.GridSuperficies.EnableAddNew = False

            'deshabilitar añadir superficies
            m_oFrm.m_oWCMAnadirUsos.Enabled = False
            'deshabilitar editar superficies
            If (ComponentesDeServidor.Constantes.TORNERA AndAlso (m_oFrm.EnvioCompleto = 1 Or m_bBaremacionConfirmada)) Then

                ' Editing surfaces is disabled only when TORNERA is True and either EnvioCompleto
                ' equals 1 or m_bBaremacionConfirmada is True; in every other case it stays
                ' enabled.
                m_oFrm.m_oWCMEditarSuperficies.Enabled = False

            Else
                m_oFrm.m_oWCMEditarSuperficies.Enabled = True
            End If

            'deshabilitar importar superficies
            m_oFrm.m_oWCMImportar.Enabled = False
            'dejar activado el refrescar que nos servirá para calcular la baremación
            m_oFrm.m_oWCMrefrescar.Enabled = True
            'deshabilitar eliminar superficies
            m_oFrm.m_oWCMEliminarSuperficies.Enabled = False
            ' When TORNERA is False, EditarCalculo follows m_bHayBaremacion and EliminarBaremacion
            ' is always enabled; when it is True, EliminarBaremacion is enabled only while
            ' m_bDocumentoEnTramite is False.
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                'habilitar cálculo sólo si hay baremación
                m_oFrm.m_oWCMEditarCalculo.Enabled = m_bHayBaremacion
                'habilitar eliminar cálculo
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
            Else
                'en CDA se debe poder añadir o editar baremación con el documento cerrado
                m_oFrm.m_oWCMEliminarBaremacion.Enabled = False
                If Not m_bDocumentoEnTramite Then
                    m_oFrm.m_oWCMEliminarBaremacion.Enabled = True
                End If
            End If

            m_oFrm.checkedListReformasParciales.ForeColor = Color.Gray
            m_oFrm.CheckedListTiposInstalaciones.ForeColor = Color.Gray
            m_oFrm.checkedListDocumentacionVisada.ForeColor = Color.Gray

            ' This property takes an "R,G,B" string, so Color.Gray produces "128,128,128".
            m_oFrm.txtReformasParciales.LabelDisplaymodeViewForeColor = Color.Gray.R.ToString & "," & Color.Gray.G.ToString & "," & Color.Gray.B.ToString

            m_oFrm.txtTiposInstalaciones.LabelDisplaymodeViewForeColor = Color.Gray.R.ToString & "," & Color.Gray.G.ToString & "," & Color.Gray.B.ToString

            m_oFrm.TxtElementosSingulares.LabelDisplaymodeViewForeColor = Color.Gray.R.ToString & "," & Color.Gray.G.ToString & "," & Color.Gray.B.ToString

            m_oFrm.comboMotivo.CurrentEditionMode = EditionModes.None
            m_oFrm.comboMotivo.ChangeDisplayMode(DisplayModes.View)
            ' The combo is hidden in every case; if the checkbox is unchecked, its checked list is
            ' hidden too and the combo text is cleared.
            m_oFrm.cmbElementosSingulares.Visible = False
            m_oFrm.CheckedListElementosSingulares.ForeColor = Color.Gray
            m_oFrm.cmbElementosSingulares.Enabled = False


            If Not m_oFrm.chkElementosSingulares.Checked Then
                m_oFrm.cmbElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = False
                m_oFrm.cmbElementosSingulares.Text = ""

            End If
            ' Disabling the panel turns off every button inside it together.
            m_oFrm.panelBotones.Enabled = False

            'tener en cuenta las reformas para mostrar campo factor de ajuste y precio de ejecución material de la última inversión
            If m_oFrm.chkObraNueva.Checked AndAlso (m_oFrm.chkReformaCompleta.Checked Or m_oFrm.chkReformaParcial.Checked) Then
                ' The range 12 to 12 shows only grid column 12, and only for new construction
                ' combined with a full or partial reform.
                m_oFrm.GridSuperficies.SetColHidden(12, 12, False)
            End If

            'Ocultar checkbox de visada de dirección
            If m_oFrm.chkDireccionVisada.Visible Then m_oFrm.chkDireccionVisada.ChangeDisplayMode(DisplayModes.View)

            'Mostrar u ocultar los label y listas en función del tipo de obra

            If m_oFrm.GroupBoxTipoObra.Visible Then
                'Mostrar los elementos singulares seleccionados en un campo de sólo lectura


                m_oFrm.TxtElementosSingulares.Visible = m_oFrm.chkElementosSingulares.Checked
                ' In this branch the checked lists are always hidden, and read-only text fields
                ' show the selections only when the matching option is checked.
                m_oFrm.CheckedListElementosSingulares.Visible = False
                'Las reformas parciales
                m_oFrm.txtReformasParciales.Visible = m_oFrm.chkReformaParcial.Checked
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = m_oFrm.chkReformaParcial.Checked
                'Y los tipos de instalaciones
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                ' The installation types text is shown only when EsReformaInstalaciones finds that
                ' partial-reform type checked, and its label follows the text field.
                m_oFrm.txtTiposInstalaciones.Visible = EsReformaInstalaciones()
                m_oFrm.LabeltipoInstalaciones.Visible = m_oFrm.txtTiposInstalaciones.Visible
            Else
                ' When the work-type group is hidden, every related text field, list and label is
                ' hidden as well.
                m_oFrm.TxtElementosSingulares.Visible = False
                m_oFrm.CheckedListElementosSingulares.Visible = False
                'Las reformas parciales
                m_oFrm.txtReformasParciales.Visible = False
                m_oFrm.checkedListReformasParciales.Visible = False
                m_oFrm.LabelTipoReformaParcial.Visible = False
                'Y los tipos de instalaciones
                m_oFrm.CheckedListTiposInstalaciones.Visible = False
                m_oFrm.txtTiposInstalaciones.Visible = False
                m_oFrm.LabeltipoInstalaciones.Visible = False
            End If
            ' The flag is cleared at the end of the Try, so it stays unchanged if an error occurs
            ' earlier.
            m_oFrm.ChkSuperficiesNoRequierenRevisionNormativa.Enabled = False
            m_bEditandoCalculo = False
        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs even when an error is rethrown, so the form never stays marked as switching
            ' modes.
            m_bCambiandoAModoConsulta = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the partial-reforms list has a checked item whose Id_Reforma_Parcial
    ''' equals the Instalaciones type. Otherwise the function result keeps its default False, as it
    ''' does for an empty list. The loop does not stop at a match, so every item is checked.
    ''' </summary>
    Friend Function EsReformaInstalaciones() As Boolean
        Try
            ' The Integer counter lets an empty list skip the loop without any conversion
            ' error.
            Dim niIndice As Integer

            For niIndice = 0 To m_oFrm.checkedListReformasParciales.Items.Count - 1
                ' An item is only counted if its index appears in CheckedIndices. For example, an
                ' Instalaciones item at index 2 gives True when index 2 is checked and False when
                ' it is not.
                If m_oFrm.checkedListReformasParciales.Items(niIndice)("Id_Reforma_Parcial") = DatosTecnicos.TiposReformasNuevoCalculo.Instalaciones And _
                m_oFrm.checkedListReformasParciales.CheckedIndices.Contains(niIndice) Then
                    EsReformaInstalaciones = True
                End If
            Next
        Catch exLogged As Generic.Log.LogSavedException
            Throw exLogged
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

End Class
