' Moves economic data for one expediente/document between the shared dataset m_dSetConceptosInfo
' and the form's controls. The fee methods copy the first row of
' "Conceptos_Economicos_Info_Honorarios" into two textboxes and write the "reales" box back. The
' redistribution methods overwrite one column of every participant row with an equal share of 100.
' The grid methods bind the form's grids to tables of the same dataset and to lookup tables in
' m_dSetTipos, setting cell types, drop-down sources, widths and visibility. Every method handles
' errors the same way: an already logged LogSavedException passes through, and any other exception
' is logged remotely and replaced by a new LogSavedException.
Imports System.Windows.Forms
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Log.Client
Imports Gui.Data
Imports Generic.Resources
Imports Gui.Forms
Imports Generic.DataManager
Imports Generic.Log
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms.Grid.GridDropDownGrid
Imports Syncfusion.Windows.Forms
Imports Syncfusion.Windows.Forms.Tools
Imports System.Text

Partial Public Class FormDatosEconomicosCode
#Region "Private Properties"

#End Region

#Region "Private Constants"
#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Reads only row 0 of the fees table. m_bModoPreciosNoBases decides which source column feeds
    ''' the single "finales" textbox. Any DBNull field shows as 0.
    ''' </summary>
    Private Sub RellenarHonorarios()
        Try
            If (m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows.Count > 0) Then
                ' When the flag is False the box shows honorarios_finales, and when it is True it
                ' shows precio_final. The box is the same in both modes, so only one of the two
                ' values is ever visible.
                If Not m_bModoPreciosNoBases Then
                    If Not (IsDBNull(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("honorarios_finales"))) Then
                        m_oForm.textBoxHonorariosFinales.DecimalNumber = CDbl(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("honorarios_finales"))
                    Else : m_oForm.textBoxHonorariosFinales.DecimalNumber = 0
                    End If
                Else
                    If Not (IsDBNull(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("precio_final"))) Then
                        m_oForm.textBoxHonorariosFinales.DecimalNumber = CDbl(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("precio_final"))
                    Else : m_oForm.textBoxHonorariosFinales.DecimalNumber = 0
                    End If
                End If
                ' The "reales" value is read the same way in both modes.
                If Not (IsDBNull(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("honorarios_reales"))) Then
                    m_oForm.textBoxHonorariosReales.DecimalNumber = CDbl(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("honorarios_reales"))
                Else : m_oForm.textBoxHonorariosReales.DecimalNumber = 0
                End If
            Else
                ' With no fees row, both boxes are reset to 0 so they do not keep values from an
                ' earlier fill.
                m_oForm.textBoxHonorariosFinales.DecimalNumber = 0
                m_oForm.textBoxHonorariosReales.DecimalNumber = 0
            End If

        Catch ex As LogSavedException
            ' Exceptions already logged further down are passed up unchanged so they are not
            ' logged a second time.
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            ' Logs the original exception and then throws a new LogSavedException without
            ' arguments, so the caller gets no reference to ex and the details exist only in the
            ' remote log.
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Writes the "reales" textbox back into the fees table. It touches only Honorarios_Reales on
    ''' an existing row, and sets m_bHonorariosModificados only when the dataset actually changed.
    ''' </summary>
    Private Sub ActualizardTableHonorarios()
        Try
            Dim row As DataRow
            Dim dTable As DataTable
            dTable = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios")

            ' Resets the flag first so a True from an earlier call does not survive a call that
            ' changes nothing.
            m_bHonorariosModificados = False
            If dTable.Rows.Count > 0 Then
                ' IsNull(..., 0) treats a stored DBNull as 0, so a box showing 0 over a null value
                ' counts as unchanged. A stored 1500 against a box showing 1200 differs, so the
                ' value is written.
                If m_oForm.textBoxHonorariosReales.DecimalNumber <> CDbl(IsNull(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("Honorarios_Reales"), 0)) Then
                    ' A blank box stores DBNull instead of its DecimalNumber, which keeps "no
                    ' value" apart from an explicit zero.
                    If m_oForm.textBoxHonorariosReales.Text.Trim <> "" Then
                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("Honorarios_Reales") = m_oForm.textBoxHonorariosReales.DecimalNumber
                    Else
                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).Item("Honorarios_Reales") = DBNull.Value
                    End If
                    m_bHonorariosModificados = True
                End If
            Else
                ' With no fees row, a row is created only if the user typed something. A blank box
                ' adds nothing and leaves the flag False.
                If m_oForm.textBoxHonorariosReales.Text.Trim <> "" Then
                    row = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").NewRow
                    ' The new row is tied to the current expediente and document. Its reference
                    ' and final fees start at 0 and its motive is null.
                    row.Item("Id_Expediente") = m_iIdExpediente
                    row.Item("Id_Documento") = m_iIdDocumento
                    row.Item("Honorarios_Referencia") = 0
                    row.Item("Honorarios_Finales") = 0
                    If m_oForm.textBoxHonorariosReales.Text.Trim <> "" Then
                        row.Item("Honorarios_Reales") = m_oForm.textBoxHonorariosReales.DecimalNumber
                    Else
                        row.Item("Honorarios_Reales") = DBNull.Value
                    End If
                    row.Item("Id_Motivo") = DBNull.Value
                    ' Rows.Add leaves the row in Added state, so it stays a pending insert in the
                    ' dataset.
                    m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows.Add(row)
                    m_bHonorariosModificados = True
                End If
            End If
            dTable = Nothing
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Every colegiado gets the same share by writing into column index 6 of each row. Column 6 is
    ''' chosen by position, so it must stay the percentage column of that table.
    ''' </summary>
    Private Sub RedistribucionEquitativaColegiadosPorcentajes()
        Try
            ' Objetivo:
            '       Redistribuir el porcentaje de las minutas de forma equitativa para cada uno de los colegiados del expediente.
            '1º Obtener número de colegiados
            Dim iNumColegiados As Integer

            iNumColegiados = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count

            '2º Calculo del porcentaje de reparto igualitario
            Dim dbRepartoPorcentaje As Double
            ' "/" is floating-point division. With 3 colegiados each share is 33.333…, and the
            ' three need not add to exactly 100 in Double arithmetic. With 0 rows the result is
            ' Infinity, no exception is raised and the loop does not run.
            dbRepartoPorcentaje = 100 / iNumColegiados
            '3º Reparto Igualitario
            For iIndexCol = 0 To iNumColegiados - 1
                m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(iIndexCol)(6) = dbRepartoPorcentaje
            Next
            ' An equal split is taken as a valid distribution, so the colegiado percentage error
            ' flag is cleared.
            m_bErrorEnPorcentajesColegiados = False
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Works like the colegiados version but writes into column index 5 of the encargantes rows,
    ''' with no error flag to clear.
    ''' </summary>
    Private Sub RedistribucionEquitativaEncargantesPorcentajes()
        Try
            '1º Obtener número de encargantes
            Dim iNumEncargantes As Integer

            iNumEncargantes = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Rows.Count

            '2º Calculo del porcentaje de reparto igualitario
            Dim dbRepartoPorcentaje As Double
            ' With 4 encargantes each row gets 25. With none, the loop below does not run.
            dbRepartoPorcentaje = 100 / iNumEncargantes
            '3º Reparto Igualitario
            For iIndexEnc = 0 To iNumEncargantes - 1
                m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Rows(iIndexEnc)(5) = dbRepartoPorcentaje
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows the colegiados table in a grid with row add, edit and remove turned off. Columns 7, 8
    ''' and 10 become drop-downs that show names from m_dSetTipos for the ids stored in the rows.
    ''' The update and layout calls are paired so the grid redraws once at the end.
    ''' </summary>
    Private Sub RellenarGridColegiadosInfo()
        Try
            With m_oForm.GridColegiadosInfo
                .SuspendLayout()
                .BeginUpdate()
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .Bind(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados"))
                .Item(0, 6).Text = "TextColegiado"
                .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(3, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(6, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(7, WinDataGrid.CellTypes.DropDownGrid)
                .SetColumnCellType(8, WinDataGrid.CellTypes.DropDownGrid)
                .SetColumnCellType(10, WinDataGrid.CellTypes.DropDownGrid)
                .SetColumnCellType(11, WinDataGrid.CellTypes.TextBox)

                ' Columns 4 and 5 cannot be clicked. Column 7 is read-only and disabled as well,
                ' so its collection type can be seen but not changed.
                .Binder.InternalColumns(5).StyleInfo.Clickable = False
                .Binder.InternalColumns(4).StyleInfo.Clickable = False
                .Binder.InternalColumns(7).StyleInfo.ReadOnly = True
                .Binder.InternalColumns(7).StyleInfo.Clickable = False
                .Binder.InternalColumns(7).StyleInfo.Enabled = False

                ' Column 7 stores Id_Gestion_Cobro and shows NOMBRE. CellValueType Int16 makes
                ' cell values compare with the lookup ids as that type.
                .Binder.InternalColumns(7).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_GESTION_COBRO)
                .Binder.InternalColumns(7).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_GESTION_COBRO).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(7).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_GESTION_COBRO).Columns("Tipos_Gestion_cobro.Id_Gestion_Cobro").ColumnName
                .Binder.InternalColumns(7).StyleInfo.CellValueType = Type.GetType("System.Int16")
                ' ExclusiveChoiceList limits the cell to values in the list.
                .Binder.InternalColumns(7).StyleInfo.ExclusiveChoiceList = True

                ' Column 8 is the IRPF lookup, matched by ID_IRPF and shown by IRPF.
                .Binder.InternalColumns(8).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_IRPF)
                .Binder.InternalColumns(8).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_IRPF).Columns(IRPF).ColumnName
                .Binder.InternalColumns(8).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_IRPF).Columns(ID_IRPF).ColumnName
                .Binder.InternalColumns(8).StyleInfo.ExclusiveChoiceList = True

                ' Column 10 looks up channels by Id_Canal. It is set clickable here but hidden
                ' further down.
                .Binder.InternalColumns(10).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CANAL)
                .Binder.InternalColumns(10).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CANAL).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(10).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CANAL).Columns("Tipos_Canales_Operaciones.Id_Canal").ColumnName
                .Binder.InternalColumns(10).StyleInfo.ExclusiveChoiceList = True
                .Binder.InternalColumns(10).StyleInfo.Clickable = True

                ' Column 6 uses the monetary edit format. The redistribution methods write into
                ' row column 6 of this same table.
                .Binder.InternalColumns(6).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .SetColWidth(5, 5, 37)
                .SetColWidth(6, 6, 180)
                .SetColWidth(7, 7, 40)
                .SetColWidth(8, 8, 73)
                .SetColWidth(9, 9, 40)

                ' When TORNERA is set, column 11 gets width 0 and column 12 takes its 90 pixels
                ' (350 + 90 = 440), so the grid keeps the same total width.
                If Not TORNERA Then
                    .SetColWidth(12, 12, 350)
                    .SetColWidth(11, 11, 90)
                Else
                    .SetColWidth(12, 12, 440)
                    .SetColWidth(11, 11, 0)
                End If

                ' Columns 1 to 4 and 8 to 10 stay bound but hidden.
                .SetColHidden(1, 4, True)
                .SetColHidden(9, 9, True)
                .SetColHidden(10, 10, True)
                .SetColHidden(8, 8, True)

                .EndUpdate()
                .ResumeLayout()
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds the encargantes table the same way, read-only at grid level. Column 6 is still made a
    ''' clickable, enabled checkbox so it can be toggled per cell.
    ''' </summary>
    Private Sub RellenarGridEncargantesInfo()
        Try
            With m_oForm.gridEncargantesInfo
                .SuspendLayout()
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .Bind(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes"))
                .SetColumnCellType(0, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(1, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(6, WinDataGrid.CellTypes.CheckBox)
                .Binder.InternalColumns(6).StyleInfo.Clickable = True
                .Binder.InternalColumns(6).StyleInfo.ReadOnly = False
                .Binder.InternalColumns(6).StyleInfo.Enabled = True
                .Binder.InternalColumns(5).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .SetColWidth(4, 4, 70)
                .SetColWidth(5, 5, 120)
                .SetColWidth(6, 6, 40)
                .SetColWidth(7, 7, 35)
                ' Once the economic concepts have been generated, the checkbox column is hidden.
                ' Otherwise it is shown.
                If m_bConceptosEconomicosGenerados Then
                    .SetColHidden(6, 6, True)
                Else
                    .SetColHidden(6, 6, False)
                End If
                .SetColWidth(7, 7, 35)
                ' Columns 1 to 3 of the encargantes table stay bound but hidden.
                .SetColHidden(1, 3, True)
                .Refresh()
                .ResumeLayout()
            End With
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds m_dTableMinutasInfo, where rows can be added and removed. The colegiado and encargante
    ''' columns are drop-downs fed by the live tables of the same dataset, so those tables must
    ''' already hold their rows.
    ''' </summary>
    Private Sub RellenarGridMinutasInfo()
        Try
            With m_oForm.gridMinutasInfo
                .SuspendLayout()
                .BeginUpdate()
                .EnableAddNew = True
                .EnableEdit = False
                .EnableRemove = True
                .Bind(m_dTableMinutasInfo)
                .SetColumnCellType(2, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(3, WinDataGrid.CellTypes.DropDownGrid)
                .SetColumnCellType(4, WinDataGrid.CellTypes.TextBox)
                ' Column 2 is the amount. It uses the monetary format and rejects values below 0
                ' with a localized message, and it stays editable through its style even though
                ' grid-level edit is off.
                .Binder.InternalColumns(2).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(2).StyleInfo.ValidateValue.ErrorMessage = ResourcesPool.GetString("TextMessageImportePositivo")
                .Binder.InternalColumns(2).StyleInfo.ValidateValue.Minimum = 0
                .Binder.InternalColumns(2).StyleInfo.ReadOnly = False
                ' Column 0 stores column 2 of the colegiados table as Int32 and shows column 5.
                ' Both are chosen by position, so reordering that table's columns changes what is
                ' stored.
                .Binder.InternalColumns(0).StyleInfo.DataSource = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados")
                .Binder.InternalColumns(0).StyleInfo.DisplayMember = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Columns(5).ColumnName
                .Binder.InternalColumns(0).StyleInfo.ValueMember = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Columns(2).ColumnName
                .Binder.InternalColumns(0).StyleInfo.CellValueType = Type.GetType("System.Int32")
                .Binder.InternalColumns(0).StyleInfo.ExclusiveChoiceList = True
                .Binder.InternalColumns(0).StyleInfo.CellType = WinDataGrid.CellTypes.DropDownGrid.ToString

                ' Column 1 does the same with the encargantes table, storing column 2 and showing
                ' column 4.
                .Binder.InternalColumns(1).StyleInfo.DataSource = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes")
                .Binder.InternalColumns(1).StyleInfo.DisplayMember = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Columns(4).ColumnName
                .Binder.InternalColumns(1).StyleInfo.ValueMember = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Columns(2).ColumnName
                .Binder.InternalColumns(1).StyleInfo.CellValueType = Type.GetType("System.Int32")
                .Binder.InternalColumns(1).StyleInfo.ExclusiveChoiceList = True
                .Binder.InternalColumns(1).StyleInfo.CellType = WinDataGrid.CellTypes.DropDownGrid.ToString

                ' Column 3 uses the same IRPF lookup as the colegiados grid.
                .Binder.InternalColumns(3).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_IRPF)
                .Binder.InternalColumns(3).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_IRPF).Columns(IRPF).ColumnName
                .Binder.InternalColumns(3).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_IRPF).Columns(ID_IRPF).ColumnName
                .Binder.InternalColumns(3).StyleInfo.ExclusiveChoiceList = True

                .SetColWidth(1, 1, 200)
                .SetColWidth(2, 2, 195)
                .SetColWidth(3, 3, 80)
                .SetColWidth(5, 5, 17)
                .SetColWidth(4, 4, 40)
                ' Column 5 is hidden by default and shown again only after concepts are generated.
                ' Columns 6 to 12 are always hidden.
                .SetColHidden(5, 5, True)
                .SetColHidden(6, 12, True)
                If m_bConceptosEconomicosGenerados Then
                    .SetColHidden(5, 5, False)
                End If

                .ChangeLanguage(ResourcesPool.Manager)
                .Refresh()
                .EndUpdate()
                .ResumeLayout(True)
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Binds the editable concepts table read-only at grid level. Column 6 shows the concept type
    ''' name for its stored Int16 id and cannot be changed. Column 7 gets the monetary format with a
    ''' minimum of 0.
    ''' </summary>
    Private Sub RellenarGridConceptosEditables()
        Try
            With m_oForm.GridConceptosEditables
                .SuspendLayout()
                .EnableAddNew = False
                .EnableEdit = False
                .EnableRemove = False
                .Bind(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Documento_Editables"))
                .SetColumnCellType(5, WinDataGrid.CellTypes.TextBox)
                .SetColumnCellType(6, WinDataGrid.CellTypes.DropDownGrid)
                .SetColumnCellType(7, WinDataGrid.CellTypes.TextBox)
                .Binder.InternalColumns(6).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS)
                .Binder.InternalColumns(6).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns(NOMBRE).ColumnName
                .Binder.InternalColumns(6).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_CONCEPTOS_ECONOMICOS).Columns("Tipos_Conceptos_Economicos.Id_Tipo_Concepto").ColumnName
                .Binder.InternalColumns(6).StyleInfo.CellValueType = Type.GetType("System.Int16")
                .Binder.InternalColumns(6).StyleInfo.ReadOnly = True
                .Binder.InternalColumns(6).StyleInfo.Clickable = False
                .Binder.InternalColumns(6).StyleInfo.Enabled = False
                .Binder.InternalColumns(7).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA_EDICION
                .Binder.InternalColumns(7).StyleInfo.ValidateValue.Minimum = 0
                .Binder.InternalColumns(7).StyleInfo.ValidateValue.ErrorMessage = ResourcesPool.GetString("TextMessageImportePositivo")
                ' Hides every column from 1 up to the column count, then shows 6 and 8 again.
                ' Widths set in between take effect once a column is visible.
                .SetColHidden(1, .Binder.InternalColumns.Count, True)
                .SetColWidth(6, 6, 37)
                .SetColWidth(7, 7, 63)
                .SetColWidth(8, 8, 65)
                .SetColHidden(6, 6, False)
                .SetColHidden(8, 8, False)
                .ChangeLanguage(ResourcesPool.Manager)
                .ResumeLayout()
            End With

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Dim nuevaException As Exception = ex
            LogClient.SaveErrorInRemoteLogFile(nuevaException)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

End Class
