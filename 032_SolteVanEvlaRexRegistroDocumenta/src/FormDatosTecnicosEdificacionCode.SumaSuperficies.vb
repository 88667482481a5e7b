' Computes, shows and checks the technical building data on the form. It sums surfaces and
' positive and negative weighted totals from either the flat surfaces grid or the per-floor grid,
' compares PEM with PMB, detects edits against the loaded technical-data row, and checks the use
' coefficients of the surfaces table. The summing routines reset and refill the shared fields
' m_dSumaSuperficies, m_dSumaMcPos and m_dSumaMcNeg, and SumaMuestraSuperficiesTotales and
' RellenarDatosTecnicosDocumento copy those fields into text boxes, so a sum must run before they
' are read. Unexpected exceptions are logged remotely and rethrown as LogSavedException, while an
' existing LogSavedException passes through without being logged again.
Imports System.Configuration.ConfigurationSettings
Imports Generic.Resources
Imports Generic.Log
Imports Generic.Log.Client

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.EvlaRex.Seguridad

Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports Gui.Forms
Partial Public Class FormDatosTecnicosEdificacionCode


    ''' <summary>
    ''' Returns whether saving may go on, and it is False only when the user declines the "PEM below
    ''' PMB" question. The other outcomes are warnings, or an offer to copy PMB into PEM.
    ''' </summary>
    Private Function CompruebaPorcentajePEM_PMB() As Boolean
        Try
            Dim dPorcentaje As Double
            Dim bIrGuardando As Boolean = True

            ' The comparison needs both amounts positive. A zero PEM is handled separately further
            ' down.
            If m_oFrm.TextBoxPem.DecimalNumber > 0 And m_oFrm.textboxPmbActual.DecimalNumber > 0 Then

                ' Despite its name, dPorcentaje holds the plain difference PEM minus PMB, and the
                ' thresholds below are percentages of PMB.
                dPorcentaje = m_oFrm.TextBoxPem.DecimalNumber - m_oFrm.textboxPmbActual.DecimalNumber

                ' With PMB 1000 and PEM 1150, the difference 150 reaches 10% of PMB (100), so the
                ' warning shows and the result stays True.
                If dPorcentaje > 0 And dPorcentaje >= (m_oFrm.textboxPmbActual.DecimalNumber * 10) / 100 Then

                    WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageAvisarRelacionPMBPEM_Supera"))

                ElseIf dPorcentaje < m_oFrm.textboxPmbActual.DecimalNumber * 10 / 100 And dPorcentaje >= m_oFrm.textboxPmbActual.DecimalNumber * 2 / 100 Then


                ElseIf dPorcentaje < 0 And Math.Abs(dPorcentaje) > m_oFrm.textboxPmbActual.DecimalNumber * 10 / 100 Then

                    ' With PMB 1000 and PEM 850, the difference is -150, and its magnitude exceeds
                    ' 100, so the user is asked; answering No stops the save and returns focus to
                    ' PEM.
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageAvisarRelacionPMBPEM_inferior"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                        bIrGuardando = False
                        m_oFrm.TextBoxPem.Focus()
                    End If
                End If
            End If

            ' This cannot overlap the block above, which needs PEM greater than 0. Accepting the
            ' copy fills PEM but leaves the return value unchanged.
            If m_oFrm.TextBoxPem.DecimalNumber = 0 And m_oFrm.textboxPmbActual.DecimalNumber > 0 Then

                If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageAsimilarPEMdePMB"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
                    m_oFrm.TextBoxPem.DecimalNumber = m_oFrm.textboxPmbActual.DecimalNumber
                End If
            End If
            Return bIrGuardando
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Records the Baremado state for the current document and expediente through the server-side
    ''' Documento component, passing the connected user as the extra argument.
    ''' </summary>
    Private Sub InsertarEstadoBaremacionConfirmada()
        Dim oDocumento As ComponentesDeServidor.RegistroDocumental.Documento
        Try
            oDocumento = New ComponentesDeServidor.RegistroDocumental.Documento()
            oDocumento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, New Object() {EstadoDeUsuario.UsuarioConectado})
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Releases the component reference whether or not the insert succeeded.
            oDocumento = Nothing
        End Try
    End Sub


    Private Sub SumaMuestraSuperficiesTotales()
        Try
            ' The per-floor view has its own grid layout, so it needs its own summing routine;
            ' both routines leave their results in the same three fields.
            If Not m_bVistaPlantasActiva Then
                SumaSuperficiesActuales()
            Else
                SumaSuperficiesActualesVistaPlantas()
            End If

            ' These assignments must follow the sum, because they read the fields the sum just
            ' refilled.
            m_oFrm.textBoxSuperficie.DecimalNumber = m_dSumaSuperficies
            m_oFrm.textboxMcPos.DecimalNumber = m_dSumaMcPos
            m_oFrm.textBoxMcNeg.DecimalNumber = m_dSumaMcNeg
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True as soon as PEM, number of dwellings, affected dwellings or surface differs from
    ''' the stored technical-data row, or, when no stored document exists, as soon as any of them is
    ''' non-blank.
    ''' </summary>
    Private Function bCompruebaSiHayCambiosExpedienteDatosTecnicos() As Boolean
        Dim dataTableDatosTecnicos As DataTable
        Try
            dataTableDatosTecnicos = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS)
            ' Only the first row of the table is read, so the flag implies that the table has at
            ' least one row.
            If m_bHayDocumentoDatosTecnicos Then
                ' A stored null skips the comparison for that field, so any text typed there does
                ' not count as a change.
                If Not IsDBNull(dataTableDatosTecnicos.Rows(0).Item(PEM)) Then
                    If m_oFrm.TextBoxPem.Text.Trim <> dataTableDatosTecnicos.Rows(0).Item(PEM) Then
                        Return True
                    End If
                End If
                If Not IsDBNull(dataTableDatosTecnicos.Rows(0).Item(NUMERO_VIVIENDAS)) Then
                    If m_oFrm.textboxNumeroViviendas.Text.Trim <> dataTableDatosTecnicos.Rows(0).Item(NUMERO_VIVIENDAS) Then
                        Return True
                    End If
                End If
                If Not IsDBNull(dataTableDatosTecnicos.Rows(0).Item(NUMERO_VIVIENDAS_AFECTADAS)) Then
                    If m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim <> dataTableDatosTecnicos.Rows(0).Item(NUMERO_VIVIENDAS_AFECTADAS) Then
                        Return True
                    End If
                End If
                If Not IsDBNull(dataTableDatosTecnicos.Rows(0).Item("Superficie")) Then
                    If m_oFrm.textBoxSuperficie.Text.Trim <> dataTableDatosTecnicos.Rows(0).Item("Superficie") Then
                        Return True
                    End If
                End If
            Else
                ' Without a stored document, any non-blank field counts as a change.
                If m_oFrm.TextBoxPem.Text.Trim <> "" Then
                    Return True
                End If

                If m_oFrm.textboxNumeroViviendas.Text.Trim <> "" Then
                    Return True
                End If

                If m_oFrm.textboxNumeroViviendasAfectadas.Text.Trim <> "" Then
                    Return True
                End If

                If m_oFrm.textBoxSuperficie.Text.Trim <> "" Then
                    Return True
                End If
            End If
            ' Reaching here means nothing differed, and the function ends without an explicit
            ' Return, so VB returns the default False.
            dataTableDatosTecnicos = Nothing
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    'Suma las superficies que hay en el grid de superficies antes de ser salvadas en la modalidad
    'grid plano
    Private Sub SumaSuperficiesActualesold()
        Dim iContador As Integer
        Dim dtDocumentosSuperficies As DataTable
        Dim iRowsCount As Integer
        Try
            ' Works on the surfaces DataTable instead of the grid, using columns 11 and 10 for the
            ' surface and columns 7 and 9 for the extra factors of the weighted totals.
            m_dSumaSuperficies = 0
            m_dSumaMcPos = 0
            m_dSumaMcNeg = 0

            dtDocumentosSuperficies = m_dSetSuperficies.Tables(TABLA_SUPERFICIES)
            iRowsCount = dtDocumentosSuperficies.Rows.Count - 1

            For iContador = 0 To iRowsCount
                ' Deleted rows are skipped because ADO.NET throws when reading current values of a
                ' row in the Deleted state.
                If dtDocumentosSuperficies.Rows(iContador).RowState <> DataRowState.Deleted Then
                    If IsNumeric(dtDocumentosSuperficies.Rows(iContador).Item(10)) AndAlso IsNumeric(dtDocumentosSuperficies.Rows(iContador).Item(11)) Then
                        ' Each row adds column 11 times column 10; for example, 50 and 2 add 100
                        ' to the surface total.
                        m_dSumaSuperficies = m_dSumaSuperficies + (dtDocumentosSuperficies.Rows(iContador).Item(11) * dtDocumentosSuperficies.Rows(iContador).Item(10))
                    End If
                End If
                If dtDocumentosSuperficies.Rows(iContador).RowState <> DataRowState.Deleted Then
                    If IsNumeric(dtDocumentosSuperficies.Rows(iContador).Item(10)) AndAlso IsNumeric(dtDocumentosSuperficies.Rows(iContador).Item(11)) AndAlso IsNumeric(dtDocumentosSuperficies.Rows(iContador).Item(7)) AndAlso IsNumeric(dtDocumentosSuperficies.Rows(iContador).Item(9)) Then
                        ' The sign of column 11 picks the total, and negative products are
                        ' negated, so the negative total holds a magnitude: column 11 of -30 with
                        ' factors 1, 1.2 and 0.8 adds 28.8 to m_dSumaMcNeg.
                        If dtDocumentosSuperficies.Rows(iContador).Item(11) >= 0 Then
                            m_dSumaMcPos = m_dSumaMcPos + (dtDocumentosSuperficies.Rows(iContador).Item(11) * dtDocumentosSuperficies.Rows(iContador).Item(10) * dtDocumentosSuperficies.Rows(iContador).Item(7) * dtDocumentosSuperficies.Rows(iContador).Item(9))
                        Else
                            m_dSumaMcNeg = m_dSumaMcNeg + (-1 * dtDocumentosSuperficies.Rows(iContador).Item(11) * dtDocumentosSuperficies.Rows(iContador).Item(10) * dtDocumentosSuperficies.Rows(iContador).Item(7) * dtDocumentosSuperficies.Rows(iContador).Item(9))
                        End If
                    End If
                End If
            Next
            dtDocumentosSuperficies = Nothing
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    'Suma las superficies que hay en el grid de superficies antes de ser salvadas en la modalidad
    'grid plano
    Private Sub SumaSuperficiesActuales()
        Dim iContador As Integer

        Try
            ' Totals are reset first, so each call recomputes from scratch rather than
            ' accumulating across calls.
            m_dSumaSuperficies = 0
            m_dSumaMcPos = 0
            m_dSumaMcNeg = 0

            With m_oFrm.GridSuperficies
                ' Grid rows are addressed from 1, so record i is read at row i+1; cells that are
                ' not numeric are skipped instead of raising a conversion error.
                For iContador = 0 To .Binder.RecordCount - 1
                    If IsNumeric(.Item(iContador + 1, 11).CellValue) AndAlso IsNumeric(.Item(iContador + 1, CT12).CellValue) Then
                        m_dSumaSuperficies = m_dSumaSuperficies + (.Item(iContador + 1, CT12).CellValue * .Item(iContador + 1, 11).CellValue)
                    End If
                    If IsNumeric(.Item(iContador + 1, 11).CellValue) AndAlso IsNumeric(.Item(iContador + 1, CT12).CellValue) AndAlso IsNumeric(.Item(iContador + 1, 8).CellValue) _
                    AndAlso IsNumeric(.Item(iContador + 1, 10).CellValue) Then
                        ' The same sign rule as the DataTable version applies, so m_dSumaMcNeg
                        ' grows by the magnitude of each negative product.
                        If .Item(iContador + 1, CT12).CellValue >= 0 Then
                            m_dSumaMcPos = m_dSumaMcPos + (.Item(iContador + 1, CT12).CellValue * .Item(iContador + 1, 11).CellValue * .Item(iContador + 1, 8).CellValue * .Item(iContador + 1, 10).CellValue)
                        Else
                            m_dSumaMcNeg = m_dSumaMcNeg + (-1 * .Item(iContador + 1, CT12).CellValue * .Item(iContador + 1, 11).CellValue * .Item(iContador + 1, 8).CellValue * .Item(iContador + 1, 10).CellValue)
                        End If
                    End If
                Next
            End With
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    Private Sub SumaSuperficiesActualesVistaPlantas()
        Dim iContador As Integer
        Dim iColumnasPlanta As Integer

        Try
            m_dSumaSuperficies = 0
            m_dSumaMcPos = 0
            m_dSumaMcNeg = 0
            ' In the per-floor grid, cell 7 is a row multiplier, and each cell from 8 to the
            ' column count is a quantity for one use; m_dVectorCu holds one coefficient per use
            ' column, starting at index 0 for cell 8.
            With m_oFrm.GridSuperficiesPlanta
                For iContador = 0 To .Binder.RecordCount - 1
                    'Primero calculamos las cantidades totales de cada uso
                    For iColumnasPlanta = 7 To .Binder.InternalColumns.Count - 1
                        If IsNumeric(.Item(iContador + 1, 7).CellValue) AndAlso IsNumeric(.Item(iContador + 1, iColumnasPlanta + 1).CellValue) Then
                            m_dSumaSuperficies = m_dSumaSuperficies + (.Item(iContador + 1, iColumnasPlanta + 1).CellValue * .Item(iContador + 1, 7).CellValue)
                        End If
                        If IsNumeric(.Item(iContador + 1, 7).CellValue) AndAlso IsNumeric(.Item(iContador + 1, iColumnasPlanta + 1).CellValue) Then
                            If .Item(iContador + 1, iColumnasPlanta + 1).CellValue >= 0 Then
                                ' The weighted total for a use is its quantity times the row
                                ' multiplier in cell 7, cell 6 and that use's coefficient.
                                m_dSumaMcPos = m_dSumaMcPos + (.Item(iContador + 1, iColumnasPlanta + 1).CellValue * .Item(iContador + 1, 7).CellValue * .Item(iContador + 1, 6).CellValue _
                                    * m_dVectorCu(iColumnasPlanta - 7))
                            Else
                                m_dSumaMcNeg = m_dSumaMcNeg + (-1 * .Item(iContador + 1, iColumnasPlanta + 1).CellValue * .Item(iContador + 1, 7).CellValue * .Item(iContador + 1, 6).CellValue _
                                     * m_dVectorCu(iColumnasPlanta - 7))
                            End If
                        End If
                        ' Summing also writes back to the grid, turning non-numeric use cells into
                        ' 0; this comes after the sums, so it changes nothing in the current pass.
                        If Not IsNumeric(.Item(iContador + 1, iColumnasPlanta + 1).CellValue) Then
                            .Item(iContador + 1, iColumnasPlanta + 1).CellValue = 0
                        End If
                    Next
                Next
            End With
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Removes thousands separators from column 11 of each non-deleted row before saving, writing
    ''' the value back as text, so "1,250.5" becomes "1250.5".
    ''' </summary>
    Private Sub FormatSuperficieToBd()
        Dim iContador As Integer
        Dim dtDocumentosSuperficies As DataTable
        Dim iRowsCount As Integer

        Try
            dtDocumentosSuperficies = m_dSetSuperficies.Tables(TABLA_SUPERFICIES)
            iRowsCount = dtDocumentosSuperficies.Rows.Count - 1

            For iContador = 0 To iRowsCount
                If dtDocumentosSuperficies.Rows(iContador).RowState <> DataRowState.Deleted Then
                    dtDocumentosSuperficies.Rows(iContador).Item(11) = CType(dtDocumentosSuperficies.Rows(iContador).Item(11), String).Replace(",", "")
                End If
            Next
            dtDocumentosSuperficies = Nothing
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Fills the technical-data boxes from the stored row when one exists, or clears them when none
    ''' does; in both cases the weighted totals come from the flat grid.
    ''' </summary>
    Private Sub RellenarDatosTecnicosDocumento()
        Dim dtDatosTecnicos As DataTable
        Try
            ' The flat-grid sum runs even when the per-floor view is active, since only
            ' SumaSuperficiesActuales is called here.
            SumaSuperficiesActuales()

            If m_bHayDocumentoDatosTecnicos Then
                dtDatosTecnicos = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS)
                ' A null PEM leaves the box blank instead of showing 0, which matches the blank
                ' test used by the change check.
                If dtDatosTecnicos.Rows(0).Item(CType(PEM, String)) Is DBNull.Value Then
                    m_oFrm.TextBoxPem.Text = ""
                Else
                    m_oFrm.TextBoxPem.DecimalNumber = CType(IsNull(dtDatosTecnicos.Rows(0).Item(CType(PEM, String)), ""), Double)
                End If
                m_oFrm.textboxNumeroViviendas.Text = CStr(IsNull(dtDatosTecnicos.Rows(0).Item(CType(NUMERO_VIVIENDAS, String)), ""))
                m_oFrm.textboxNumeroViviendasAfectadas.Text = CStr(IsNull(dtDatosTecnicos.Rows(0).Item(CType(NUMERO_VIVIENDAS_AFECTADAS, String)), ""))
                ' With a stored document, the stored surface is shown in place of the computed
                ' sum, and a null stored surface shows 0.
                m_oFrm.textBoxSuperficie.DecimalNumber = CDbl(IsNull(dtDatosTecnicos.Rows(0).Item("Superficie"), "0"))
                m_oFrm.textboxMcPos.DecimalNumber = m_dSumaMcPos
                m_oFrm.textBoxMcNeg.DecimalNumber = m_dSumaMcNeg
                dtDatosTecnicos = Nothing
            Else
                m_oFrm.TextBoxPem.Text = ""
                m_oFrm.textboxNumeroViviendas.Text = ""
                m_oFrm.textboxNumeroViviendasAfectadas.Text = ""
                ' Without a stored document, the surface box takes the computed sum, so it
                ' reflects the grid.
                m_oFrm.textBoxSuperficie.DecimalNumber = m_dSumaSuperficies
                m_oFrm.textboxMcPos.DecimalNumber = m_dSumaMcPos
                m_oFrm.textBoxMcNeg.DecimalNumber = m_dSumaMcNeg
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Shows an informational notice, with no effect on any result, when a surface uses the VPO use
    ''' coefficient but the expediente is not marked VPO.
    ''' </summary>
    Private Sub ComprobarUsosVpo()
        Try
            Dim iIdCoefUsoVpo As Integer = CInt(AppSettings(ID_TIPO_COEFICIENTE_USO_VPO))

            ' DataTable.Select by default returns only current rows, so rows marked Deleted do not
            ' trigger the notice.
            If (m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Select("Id_coeficiente_Uso_cu=" & iIdCoefUsoVpo).GetLength(0) > 0) And (Not m_bExpedienteVPO) Then
                Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageHayUsosVPO"))
            End If

        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Returns False and shows an error when any surface still in force has no use chosen, with a
    ''' zero id in either coefficient column; otherwise returns True.
    ''' </summary>
    Private Function ComprobarUsos() As Boolean
        Try
            ' Rows with Fecha_Eliminacion set are excluded by the filter, and rows in the Deleted
            ' state are excluded by Select's default row filter.
            If m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Select("(Id_coeficiente_Uso_ct=0 or Id_coeficiente_Uso_cu=0) And Fecha_Eliminacion is null").GetLength(0) > 0 Then
                ' Assigning to the function name sets the result without leaving, so the error
                ' message still shows before returning.
                ComprobarUsos = False
                Call WinMsgForm.ShowError(ResourcesPool.GetString("TextMessageHayUsosSinEspecificar"))
            Else
                ComprobarUsos = True
                ' The VPO notice never changes the result, and it is skipped entirely when
                ' TORNERA is set.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    Dim iIdCoefUsoVpo As Integer = CInt(AppSettings(ID_TIPO_COEFICIENTE_USO_VPO))

                    If (m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Select("Id_coeficiente_Uso_cu=" & iIdCoefUsoVpo).GetLength(0) > 0) And (Not m_bExpedienteVPO) Then
                        Call WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageHayUsosVPO"))
                    End If
                End If
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch ex As Exception
            LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

End Class
