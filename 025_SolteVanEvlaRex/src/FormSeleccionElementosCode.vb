' Runs a row-selection dialog over a DataTable held by the form. The constructor adds an integer
' selection column for each configured name and seeds its 0/1 values. Load then adjusts those
' values, binds the table to an editable grid with checkbox and hidden columns, and wires the
' buttons. Aceptar copies every row whose selection columns contain a 1 into a clone of the table,
' and grid clicks can keep one checked row per column or spread a "retener" value across rows.
' Each method logs unexpected exceptions remotely and rethrows them as LogSavedException.
Imports System.Data.SqlClient
Imports Generic.DataManager
Imports Generic.Log.Client
Imports Generic.Log
Imports Gui
Imports Gui.Forms
Imports Generic.Resources
Imports Syncfusion.Windows.Forms.Grid


Friend Class FormSeleccionElementosCode

#Region "Member variables"

    ''' <summary>
    ''' Form whose fields (source table, column-name arrays, flags and result table) are both the
    ''' input and the output of every method here.
    ''' </summary>
    Private m_oform As FormSeleccionElementos

#End Region

#Region "Initialization"

    Friend Sub New(ByRef frmFormSeleccionElementos As FormSeleccionElementos)

        Try

            ' The form must be stored before AñadirColumnaSeleccion runs, because it reads and
            ' alters the form's table. The added columns must exist before Load indexes them.
            m_oform = frmFormSeleccionElementos

            AñadirColumnaSeleccion()

        Catch ex As LogSavedException
            ' An already-logged error is passed on unchanged, so it is written to the remote log
            ' only once. Any other exception is logged and then replaced.
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "FormSeleccionElementos Methods"

    Friend Sub FormSeleccionElementos_Load()

        Try
            'Altura y anchura del formulario
            If m_oform.FormHeight <> 0 Then
                m_oform.Height = m_oform.FormHeight
            End If
            If m_oform.FormWidth <> 0 Then
                m_oform.Width = m_oform.FormWidth
            End If

            ' Selection values are settled before binding, so the grid shows the final 0/1 state.
            SeleccionaItems()

            m_oform.labelTexto.Text = m_oform.m_sLeyenda

            RellenarGrid()

            m_oform.buttonCancelar.Enabled = Not (m_oform.DisabledButtonCancelar)
            m_oform.buttonAceptar.Enabled = Not (m_oform.DisabledButtonAceptar)

            ' Escape is mapped to Cancelar only while that button is enabled.
            If m_oform.buttonCancelar.Enabled Then m_oform.CancelButton = m_oform.buttonCancelar

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub RellenarGrid()

        Try
            With m_oform.GridElementos

                .EnableAddNew = False
                .EnableEdit = True
                .EnableRemove = False

                m_oform.GridElementos.Bind(m_oform.m_dTableOriginal)
                .ChangeDisplayMode(DisplayModes.Edit)

                Dim i As Integer

                'Fuerzo a que las columnas sean modificables
                For i = 0 To m_oform.m_dTableOriginal.Columns.Count - 1
                    ' Every column starts as a text box. Selection columns are then switched to
                    ' checkboxes by the loop below.
                    .SetColumnCellType(i, WinDataGrid.CellTypes.TextBox)
                Next

                If Not m_oform.m_sNombresColumnasSeleccion Is Nothing Then
                    'Habilitamos los checkboxes
                    For i = 0 To m_oform.m_sNombresColumnasSeleccion.Length - 1
                        .SetColumnCellType(m_oform.m_dTableOriginal.Columns.IndexOf(m_oform.m_sNombresColumnasSeleccion(i)), WinDataGrid.CellTypes.CheckBox)

                    Next
                End If

                If Not m_oform.ColumnasOcultas Is Nothing Then
                    'Ocultamos columnas
                    For i = 0 To m_oform.ColumnasOcultas.Length - 1
                        ' Names that are not in the table return -1 and are skipped. Grid columns
                        ' are one higher than DataTable ordinals, so DataTable column 2 is grid
                        ' column 3.
                        If Not (m_oform.m_dTableOriginal.Columns.IndexOf(m_oform.ColumnasOcultas(i)) = -1) Then
                            .SetColHidden(m_oform.m_dTableOriginal.Columns.IndexOf(m_oform.ColumnasOcultas(i)) + 1, m_oform.m_dTableOriginal.Columns.IndexOf(m_oform.ColumnasOcultas(i)) + 1, True)
                        End If
                    Next
                End If

                ' When a visible-columns list is given, it overrides the hidden list. A range of
                ' columns is hidden first, and then only the listed names that exist are shown
                ' again.
                If Not m_oform.ColumnasVisibles Is Nothing Then

                    'Ocultamos todas las columnas
                    For i = 0 To m_oform.ColumnasVisibles.Length - 1
                        .SetColHidden(1, m_oform.m_dTableOriginal.Columns.Count() - 1, True)
                    Next
                    'Mostramos solo las designadas como visibles
                    For i = 0 To m_oform.ColumnasVisibles.Length - 1
                        If Not (m_oform.m_dTableOriginal.Columns.IndexOf(m_oform.ColumnasVisibles(i)) = -1) Then
                            .SetColHidden(m_oform.m_dTableOriginal.Columns.IndexOf(m_oform.ColumnasVisibles(i)) + 1, m_oform.m_dTableOriginal.Columns.IndexOf(m_oform.ColumnasVisibles(i)) + 1, False)
                        End If
                    Next
                End If

                .Properties.RowHeaders = False
                .Properties.DisplayHorzLines = False
                .Properties.DisplayVertLines = False

                .AllowResizeToFit = True
                ' Widths are fitted after visibility is final, so hidden columns do not affect the
                ' layout.
                .Model.ColWidths.ResizeToFit(GridRangeInfo.Table)

                .Show()
                .ShowHandCursor = False

                .Refresh()
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub Aceptar()

        Try

            'Clonamos el dtable original
            m_oform.m_dTableSeleccionados = New DataTable
            ' Clone copies the schema without rows, so the result has the same columns and
            ' ordinals as the source, including the selection columns.
            m_oform.m_dTableSeleccionados = m_oform.m_dTableOriginal.Clone

            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim oRow As DataRow

            ' With no selection columns, the result stays an empty table.
            If Not m_oform.m_sNombresColumnasSeleccion Is Nothing Then
                Dim bExisteValorConfigurado As Boolean

                For i = 0 To m_oform.dTableOriginal.Rows.Count - 1
                    bExisteValorConfigurado = False

                    For k = 0 To m_oform.m_sNombresColumnasSeleccion.Length - 1
                        ' A row is kept if any of its selection columns equals 1. For example,
                        ' with two selection columns holding 0 and 1 the row is copied, and with 0
                        ' and 0 it is skipped.
                        If m_oform.m_dTableOriginal.Rows(i).Item(m_oform.m_sNombresColumnasSeleccion(k)) = 1 Then
                            bExisteValorConfigurado = True

                        End If
                    Next

                    If bExisteValorConfigurado Then
                        oRow = m_oform.m_dTableSeleccionados.NewRow
                        For j = 0 To m_oform.dTableOriginal.Columns.Count - 1
                            ' Values are copied by ordinal, which lines up because the target is a
                            ' clone.
                            oRow(j) = m_oform.m_dTableOriginal.Rows(i).Item(j)
                        Next
                        m_oform.m_dTableSeleccionados.Rows.Add(oRow)

                    End If
                Next
            End If

            ' The result is published before validation, so it holds the empty table even when the
            ' dialog stays open below.
            m_oform.dTableSeleccion = m_oform.m_dTableSeleccionados

            If m_oform.RequerirAlmenosUnElementoSeleccionado Then
                If m_oform.dTableSeleccion.Rows.Count = 0 Then
                    ' The error message is shown and no DialogResult is set, so the user can
                    ' correct the selection.
                    WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageNoHaySeleccionRealizada"))
                    Exit Sub
                Else
                    m_oform.DialogResult = System.Windows.Forms.DialogResult.OK
                    m_oform.Close()

                End If
            Else
                m_oform.DialogResult = System.Windows.Forms.DialogResult.OK
                m_oform.Close()

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Friend Sub Cerrar()

        Try

            ' Cancel tells the caller to ignore dTableSeleccion.
            m_oform.DialogResult = System.Windows.Forms.DialogResult.Cancel
            m_oform.Close()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Adds one Int16 column per selection name unless a column with that name already exists.
    ''' Every such column gets DefaultValue 1, so rows added later start selected.
    ''' </summary>
    Private Sub AñadirColumnaSeleccion()

        Try
            Dim i, j As Integer

            If Not m_oform.m_sNombresColumnasSeleccion Is Nothing Then

                For i = 0 To m_oform.m_sNombresColumnasSeleccion.Length - 1
                    'Añadimos una columna para cada elemento de la lista
                    If Not m_oform.m_dTableOriginal.Columns.Contains(m_oform.m_sNombresColumnasSeleccion(i)) Then
                        m_oform.m_dTableOriginal.Columns.Add(m_oform.m_sNombresColumnasSeleccion(i), System.Type.GetType("System.Int16"))
                    End If
                    m_oform.m_dTableOriginal.Columns(m_oform.m_sNombresColumnasSeleccion(i)).DefaultValue = 1

                Next

                'Le damos un valor inicial a todos los elementos
                For i = 0 To m_oform.m_dTableOriginal.Rows.Count - 1
                    For j = 0 To m_oform.m_sNombresColumnasSeleccion.Length - 1
                        m_oform.m_dTableOriginal.Rows(i).Item(m_oform.m_sNombresColumnasSeleccion(j)) = IIf(m_oform.m_bValoresInicialesElementosSeleccionados(j) = True, 1, 0)

                    Next
                Next

            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

    Private Sub SeleccionaItems()
        Dim i As Integer
        Dim j As Integer
        Dim oRow As DataRow

        Try

            ' In table mode, selection column j copies the row's value from the column named at
            ' the same index in m_sNombresColumnasValoresSeleccion. Both name arrays must be set
            ' and paired by index.
            If m_oform.SeleccionElementosPorTabla Then
                For Each oRow In m_oform.m_dTableOriginal.Rows
                    For j = 0 To m_oform.m_sNombresColumnasSeleccion.Length - 1
                        oRow(m_oform.m_sNombresColumnasSeleccion(j)) = oRow(m_oform.m_sNombresColumnasValoresSeleccion(j))
                    Next
                Next
            End If

            ' ItemsSeleccionados holds zero-based row positions, and when present its result
            ' replaces any values set above. Listed rows get the initial flag value and unlisted
            ' rows get the opposite. With flag True a listed row becomes 1 and others 0; with flag
            ' False a listed row becomes 0 and others 1.
            If Not m_oform.ItemsSeleccionados Is Nothing Then

                For i = 0 To m_oform.m_dTableOriginal.Rows.Count - 1

                    'Buscamos si el elemento debe estar seleccionado
                    If m_oform.ItemsSeleccionados.Contains(i) Then
                        For j = 0 To m_oform.m_sNombresColumnasSeleccion.Length - 1
                            m_oform.m_dTableOriginal.Rows(i).Item(m_oform.m_sNombresColumnasSeleccion(j)) = IIf(m_oform.m_bValoresInicialesElementosSeleccionados(j) = True, 1, 0)
                        Next
                    Else
                        For j = 0 To m_oform.m_sNombresColumnasSeleccion.Length - 1
                            m_oform.m_dTableOriginal.Rows(i).Item(m_oform.m_sNombresColumnasSeleccion(j)) = IIf(m_oform.m_bValoresInicialesElementosSeleccionados(j) = True, 0, 1)
                        Next
                    End If
                Next

            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub
#End Region

    Friend Sub WinDataGrid_CellClick(ByVal e As System.EventArgs)

        Dim i As Integer
        Dim j As Integer
        Dim cellcurrent As GridCurrentCell
        Dim idFirstRow As Integer
        Dim fila As Integer
        Dim valor As String = ""


        Try

            cellcurrent = m_oform.GridElementos.CurrentCell
            ' Grid row 0 is the header, so record rows are numbered from 1 to RecordCount.
            fila = cellcurrent.RowIndex


            ' In exclusive mode, clicking a cell that shows 1 clears every other 1 in that column.
            ' For example, if rows 2 and 5 show 1 and row 5 is clicked, row 2 becomes "0" and only
            ' row 5 stays checked.
            If m_oform.ModoCheckExclusivo Then
                If fila > 0 And m_oform.GridElementos.Item(fila, cellcurrent.ColIndex).Text = 1 Then
                    If Not m_oform.m_sNombresColumnasSeleccion Is Nothing Then
                        'Si pulso sobre una celda con el valor 1
                        For i = 1 To m_oform.GridElementos.Binder.RecordCount
                            If Not fila = i And m_oform.GridElementos.Item(i, cellcurrent.ColIndex).Text = "1" Then
                                m_oform.GridElementos.Item(i, cellcurrent.ColIndex).Text = "0"
                            End If
                        Next

                    End If
                    m_oform.GridElementos.Item(fila, cellcurrent.ColIndex).Text = "1"
                End If
                ' AcceptChanges commits the grid edits into the table, so they no longer count as
                ' pending changes.
                m_oform.m_dTableOriginal.AcceptChanges()
            End If

            'si estoy en el modo de retencion
            If m_oform.ModoRetencion Then
                ' This only applies when the clicked column is "retener", compared using the +1
                ' grid offset.
                If cellcurrent.ColIndex = m_oform.m_dTableOriginal.Columns.IndexOf("retener") + 1 Then
                    Dim retener As String = "0"
                    idFirstRow = m_oform.m_dTableOriginal.Columns.IndexOf("id_doc_encomenda")
                    'Recupero el valor  del primer documento
                    For i = 0 To m_oform.m_dTableOriginal.Rows.Count - 1
                        If m_oform.m_dTableOriginal.Rows(i).Item("id_tipo_documento_titulo") = 219 Then 'es el de mandamiento, en el resto pondre el mismo
                            retener = m_oform.m_dTableOriginal.Rows(i).Item("retener")
                        End If
                    Next
                    If Not m_oform.m_sNombresColumnasSeleccion Is Nothing Then
                        'Si pulso sobre una celda de un diferente documento pongo para todos los documentos de la penda el valor
                        For i = 1 To m_oform.GridElementos.Binder.RecordCount
                            ' Only rows with the same id_doc_encomenda as the clicked row are
                            ' touched. Cells showing "0" are set to retener only when that value
                            ' is 1, so this step can turn retention on but never off.
                            If m_oform.GridElementos.Item(i, idFirstRow + 1).Text = m_oform.GridElementos.Item(fila, idFirstRow + 1).Text Then
                                If retener = 1 And m_oform.GridElementos.Item(i, cellcurrent.ColIndex).Text = "0" Then
                                    m_oform.GridElementos.Item(i, cellcurrent.ColIndex).Text = retener
                                End If
                            End If
                        Next
                    End If
                    m_oform.m_dTableOriginal.AcceptChanges()
                End If

            End If


        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

End Class
