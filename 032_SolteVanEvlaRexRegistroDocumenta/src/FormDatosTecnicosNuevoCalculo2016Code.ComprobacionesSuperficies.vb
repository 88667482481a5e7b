' Checks and normalizes rows of the surfaces grid, and flattens the technical-data table into one
' row per use with a positive surface. Data-source column N of the grid appears in grid column N +
' 1, and use (surface) columns start at data-source index 18. Columns 12 to 17 are scope flag
' cells holding "1" or "0". The three Boolean checks compare a row's surfaces with these flags;
' when a check matches, it focuses the grid, puts the cursor on column 19 of that row and returns
' True. Every member logs unexpected exceptions remotely and rethrows LogSavedException, which
' passes through untouched so it is logged only once.
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.EvlaRex.ComponentesDeServidor
Imports SolteVan.EvlaRex.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.ComponentesDeServidor.Entidades
Imports System.Drawing
Partial Public Class FormDatosTecnicosNuevoCalculo2016Code

#Region "Gestion incorrecta segun cambio 1 agosto"
    ''' <summary>
    ''' Returns True when the row's column 14 flag is "1", some non-envelope use column holds a
    ''' value above zero, and none of the flags in columns 12, 13, 15 or 16 is "1". The envelope
    ''' column is found by comparing header text in grid row 0, case-insensitively, with
    ''' m_sNombreColumnaSuperficieEnvolvente. Only data-source columns that allow DBNull are treated
    ''' as surface columns.
    ''' </summary>
    Private Function ComprobarEnFilaGridSuperficiesSiHaySoloAlcanceEnvolventeConSuperficiesEnOtrosUsos(ByVal iIdFila As Integer) As Boolean
        Try
            ' Last binder column index bounds the loop; each cell is read at iColumn + 1 because
            ' of the grid offset.
            Dim iSuperficiesLength As Integer = m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
            For iColumn As Integer = 18 To iSuperficiesLength
                'Con condiciones
                If m_oFrm.GridSuperficies.Binder.DataSource.Columns(iColumn).AllowDBNull AndAlso _
                m_oFrm.GridSuperficies(iIdFila, 14).Text.Trim = "1" Then 'Con opcion Envolvente Parcialmente
                    If ((m_oFrm.GridSuperficies(0, iColumn + 1).Text.Trim.ToLower <> m_sNombreColumnaSuperficieEnvolvente.ToLower AndAlso m_oFrm.GridSuperficies(iIdFila, iColumn + 1).Text.Trim <> "") AndAlso _
        m_oFrm.GridSuperficies(iIdFila, iColumn + 1).CellValue > 0) Then
                        If m_oFrm.GridSuperficies(iIdFila, 12).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 13).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 15).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 16).Text.Trim <> "1" Then
                            m_oFrm.GridSuperficies.Focus()
                            ' The cursor always goes to column 19, whichever use column matched.
                            m_oFrm.GridSuperficies.CurrentCell.MoveTo(iIdFila, 19)
                            Return True
                        End If
                    End If
                End If
            Next
            ' Reached when column 14 is not "1" or no use column matched, so the row is accepted.
            Return False
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Generic.Log.LogSavedException)
        End Try
    End Function
    Private Function ComprobarEnFilaGridSuperficiesSiHayOtrosAlcancesConSuperficiesSoloEnvolvente(ByVal iIdFila As Integer) As Boolean
        Try
            ' Stays True unless some nullable non-envelope column is non-blank and non-zero. A row
            ' with no surfaces at all therefore also counts as envelope-only.
            Dim bSuperficiesSoloEnvolvente As Boolean = True
            Dim iSuperficiesLength As Integer = m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
            For iColumn As Integer = 18 To iSuperficiesLength
                If m_oFrm.GridSuperficies.Binder.DataSource.Columns(iColumn).AllowDBNull AndAlso _
                (Not m_oFrm.GridSuperficies(0, iColumn + 1).Text.Trim.ToLower = m_sNombreColumnaSuperficieEnvolvente.ToLower AndAlso _
            m_oFrm.GridSuperficies(iIdFila, iColumn + 1).Text <> "" AndAlso
            m_oFrm.GridSuperficies(iIdFila, iColumn + 1).CellValue <> 0) Then
                    bSuperficiesSoloEnvolvente = False

                End If
            Next iColumn
            'Si hay solo superficie envolvente
            If bSuperficiesSoloEnvolvente = True Then
                iSuperficiesLength = m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
                For iColumn As Integer = 18 To iSuperficiesLength
                    ' The flag test does not depend on iColumn, so this loop only decides whether
                    ' any surface column allows DBNull. In the condition, And binds tighter than
                    ' Or: it reads 12 or 13 or (17 and 14 = "0") or 15 or 16. Example: 17 = "1",
                    ' 14 = "1" and the others "0" gives False.
                    If m_oFrm.GridSuperficies.Binder.DataSource.Columns(iColumn).AllowDBNull Then
                        'El alcance esta marcado?
                        If m_oFrm.GridSuperficies(iIdFila, 12).Text.Trim = "1" Or m_oFrm.GridSuperficies(iIdFila, 13).Text.Trim = "1" Or m_oFrm.GridSuperficies(iIdFila, 17).Text.Trim = "1" And m_oFrm.GridSuperficies(iIdFila, 14).Text = "0" Or m_oFrm.GridSuperficies(iIdFila, 15).Text.Trim = "1" Or m_oFrm.GridSuperficies(iIdFila, 16).Text.Trim = "1" Then
                            m_oFrm.GridSuperficies.Focus()
                            m_oFrm.GridSuperficies.CurrentCell.MoveTo(iIdFila, 19)
                            Return True
                        End If
                    End If
                Next iColumn
            End If
            Return False
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Generic.Log.LogSavedException)
        End Try
    End Function
    ''' <summary>
    ''' Returns True when a nullable use column holds a value above zero but none of the flags in
    ''' columns 12 to 17 is "1". The outer And evaluates both sides; the inner AndAlso only reads
    ''' CellValue after the text is non-blank.
    ''' </summary>
    Private Function ComprobarEnFilaGridSuperficiesSiNohayAlcance(ByVal iIdFila As Integer) As Boolean
        Try

            Dim iSuperficiesLength As Integer = m_oFrm.GridSuperficies.Binder.InternalColumns.Count - 1
            For iColumn As Integer = 18 To iSuperficiesLength
                If m_oFrm.GridSuperficies.Binder.DataSource.Columns(iColumn).AllowDBNull And _
                    (m_oFrm.GridSuperficies(iIdFila, iColumn + 1).Text.Trim <> "" AndAlso _
                     m_oFrm.GridSuperficies(iIdFila, iColumn + 1).CellValue > 0) Then
                    If m_oFrm.GridSuperficies(iIdFila, 12).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 17).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 13).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 15).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 16).Text.Trim <> "1" And m_oFrm.GridSuperficies(iIdFila, 14).Text.Trim <> "1" Then
                        m_oFrm.GridSuperficies.Focus()
                        m_oFrm.GridSuperficies.CurrentCell.MoveTo(iIdFila, 19)
                        Return True
                    End If

                End If
            Next

            Return False
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Generic.Log.LogSavedException)
        End Try
    End Function
    ''' <summary>
    ''' Normalizes row iIdFila's flags around the edited column iIdColumn. Column 12 excludes all of
    ''' 13 to 17, and any of 13 to 17 excludes 12.
    ''' </summary>
    Private Sub ComprobarFilaGridSuperficiesEdificacion(ByVal iIdFila As Integer, ByVal iIdColumn As Integer)
        Try
            ' Checking 12 clears every other flag.
            If iIdColumn = 12 Then
                If m_oFrm.GridSuperficies(iIdFila, 12).Text.Trim = "1" Then
                    m_oFrm.GridSuperficies(iIdFila, 17).Text = "0"
                    m_oFrm.GridSuperficies(iIdFila, 13).Text = "0"
                    m_oFrm.GridSuperficies(iIdFila, 15).Text = "0"
                    m_oFrm.GridSuperficies(iIdFila, 16).Text = "0"
                    m_oFrm.GridSuperficies(iIdFila, 14).Text = "0"
                End If
            End If
            ' Checking any of 13 to 17 clears 12. When 13 is also checked, 17 is cleared here, but
            ' the steps below may set it again.
            If iIdColumn > 12 And iIdColumn <= 17 Then
                If m_oFrm.GridSuperficies(iIdFila, iIdColumn).Text.Trim = "1" Then
                    m_oFrm.GridSuperficies(iIdFila, 12).Text = "0"
                    If m_oFrm.GridSuperficies(iIdFila, 13).Text = "1" Then
                        m_oFrm.GridSuperficies(iIdFila, 17).Text = "0"
                    End If
                End If
            End If
            ' These two rules run for every column, including 12, in this order. First, 14, 15 or
            ' 16 forces 17 to "1". Only when all three are "0" does a checked 13 clear 17.
            ' Example: 13 = "1" and 15 is checked, so 12 becomes "0", 17 becomes "0", then 17
            ' becomes "1". These tests are untrimmed, unlike the ones above.
            If m_oFrm.GridSuperficies(iIdFila, 14).Text = "1" Or m_oFrm.GridSuperficies(iIdFila, 15).Text = "1" Or m_oFrm.GridSuperficies(iIdFila, 16).Text = "1" Then
                m_oFrm.GridSuperficies(iIdFila, 17).Text = "1"
            End If
            If m_oFrm.GridSuperficies(iIdFila, 14).Text = "0" And m_oFrm.GridSuperficies(iIdFila, 15).Text = "0" And m_oFrm.GridSuperficies(iIdFila, 16).Text = "0" And m_oFrm.GridSuperficies(iIdFila, 13).Text = "1" Then
                m_oFrm.GridSuperficies(iIdFila, 17).Text = "0"
            End If
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Generic.Log.LogSavedException)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Builds a table with the schema of TABLA_SUPERFICIES. Each non-deleted row of
    ''' m_dtDatosTecnicosAdaptado yields one output row per use column holding a value above zero.
    ''' Example: a row with 50 in one use, 30 in another and 0 elsewhere gives two rows.
    ''' </summary>
    Private Function GetDataTableSuperficiesParaCalculo()
        Try
            ' Decremented before each use, so output keys run -1, -2, ... and are unique across
            ' the whole result.
            Dim iCont As Integer = 0
            Dim oDtOut As System.Data.DataTable = m_dSetDatosTecnicos.Tables(TABLA_SUPERFICIES).Clone
            Dim oDrOut As System.Data.DataRow
            Dim sUso As String
            Dim iColumn As Integer
            For Each oDr As System.Data.DataRow In m_dtDatosTecnicosAdaptado.Rows
                If oDr.RowState = System.Data.DataRowState.Deleted Then Continue For
                For iColumn = 18 To m_dtDatosTecnicosAdaptado.Columns.Count - 1
                    sUso = m_dtDatosTecnicosAdaptado.Columns(iColumn).ColumnName
                    ' Nulls are overwritten with 0 in the source row itself, so this call changes
                    ' m_dtDatosTecnicosAdaptado. The Double conversion below then never sees
                    ' DBNull.
                    If oDr.Item(iColumn) Is DBNull.Value Then oDr.Item(iColumn) = 0
                    If CType(oDr.Item(sUso), Double) > 0 Then
                        oDrOut = oDtOut.NewRow
                        iCont -= 1
                        oDrOut.Item(0) = iCont
                        ' Column 6 takes m_lUsos looked up by the use column's name, column 8
                        ' takes the name itself, and column 17 takes the surface value.
                        oDrOut.Item(6) = m_lUsos.Item(sUso)
                        oDrOut.Item(8) = sUso
                        oDrOut.Item(17) = CType(oDr.Item(sUso), Double)
                        ' The remaining columns 1 to 17 are copied by position, so source and
                        ' target must share that column order.
                        For index As Integer = 1 To 17
                            If index <> 6 AndAlso index <> 8 AndAlso index <> 17 Then oDrOut.Item(index) = oDr.Item(index)
                        Next
                        oDtOut.Rows.Add(oDrOut)
                    End If
                Next
            Next
            Return oDtOut
        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Generic.Log.LogSavedException)
        End Try
    End Function
    Private Sub GridSuperficiesChecksToDatatable()
        Try
            Dim iRow As Integer
            Dim iColumn As Integer
            If Not Me.m_oFrm.GridSuperficies.DataSource Is Nothing Then
                For iRow = 0 To Me.m_oFrm.GridSuperficies.Binder.RecordCount - 1
                    For iColumn = 11 To 16 'Evito la edificacion que no hace falta
                    Next
                Next
            End If
            ' Runs whether or not the grid has a data source. It keeps the current row and puts
            ' the cursor on grid column 18.
            Me.m_oFrm.GridSuperficies.Focus()
            Me.m_oFrm.GridSuperficies.CurrentCell.MoveTo(Me.m_oFrm.GridSuperficies.CurrentCell.RowIndex, 18)

        Catch exLog As Generic.Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw (New Generic.Log.LogSavedException)
        End Try
    End Sub

End Class
