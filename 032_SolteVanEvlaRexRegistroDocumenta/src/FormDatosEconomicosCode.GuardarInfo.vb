' Checks the pending edits in the economic-concept tables for a file and document, then sends them
' to the ConceptosEconomicos server component and either accepts or rolls them back. GuardarInfo
' runs CompruebaModificacionesAsemas, then Colegiados, Encargantes and Minutas. Each check undoes
' the rows it refuses, adds a line to a message and sets one of the m_b...Modificados flags, which
' GuardarInfo then reads to choose between a full update, an editables-only update or a rollback.
' CompruebaModificacionesColegiados also creates m_ArrayColegiadosEfectosCobrados, which
' CompruebaModificacionesHonorarios reads, so it must run first. Unexpected errors are logged
' remotely and rethrown as LogSavedException.
Imports Syncfusion.Windows.Forms
Imports Generic.Log
Imports Gui.Forms
Imports Generic.DataManager
Imports Generic.Security
Imports Generic.Databases
Imports Generic.UtilityForms
Imports Generic.Resources
Imports Gui.FormsC
Imports Generic.ServiceComponents

Imports Syncfusion.Windows.Forms.Grid
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades

Imports SolteVan.ComponentesDeServidor.RegistroDocumental

Partial Public Class FormDatosEconomicosCode

#Region " Guardar Informacion Economica"

    ''' <summary>
    ''' A message from the editables (Asemas) check blocks both the calculations and the save.
    ''' Messages from the colegiados, encargantes or minutas checks block only the calculations. A
    ''' blocked save can still go ahead when the editables themselves were validly modified, in
    ''' which case only the editables are sent.
    ''' </summary>
    Private Sub GuardarInfo()
        Try
            Dim oConceptosEconomicos As ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos
            oConceptosEconomicos = New ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos
            Dim sError As String
            Dim bRealizarCalculos As Boolean = True
            Dim bContinuarGuardado As Boolean = True
            Dim bRegenerar As Boolean
            ' Compruebas Modificaciones Asemas
            sError = CompruebaModificacionesAsemas()
            If (sError <> "") Then
                WinMsgForm.ShowMsg(sError)
                bRealizarCalculos = False
                bContinuarGuardado = False
            End If
            ' Compruebas Modificaciones Colegiados
            sError = CompruebaModificacionesColegiados()
            If (sError <> "") Then
                WinMsgForm.ShowMsg(sError)
                bRealizarCalculos = False
            End If
            ' Compruebas Modificaciones Encargantes
            sError = CompruebaModificacionesEncargantes()
            If (sError <> "") Then
                WinMsgForm.ShowMsg(sError)
                bRealizarCalculos = False
            End If
            ' Compruebas modificaciones Minutas
            sError = CompruebaModificacionesMinutas()
            If (sError <> "") Then
                WinMsgForm.ShowMsg(sError)
                bRealizarCalculos = False
            End If
            ' Comprueba repetidos colegiado-encargante en minutas
            If bRealizarCalculos Then
                ' Only asked when no check has failed so far; answering No drops the calculations
                ' but not bContinuarGuardado.
                If CompruebaExistenColegiadosEncargantesRepetidosEnMinutas() Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString("TextMessageHayMinutasRepetidasColegiadoEncargante"), MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                        bRealizarCalculos = False
                    End If
                End If
            End If
            If bRealizarCalculos Then
                ' The summed minuta amounts are shown on the form before any confirmation, even if
                ' the user later declines.
                Dim iImporteHonorarios As Double
                iImporteHonorarios = CompruebaSumaImportesMinutas()
                m_oForm.textBoxHonorariosReales.DecimalNumber = iImporteHonorarios
            End If
            ' Si hay cambios realizamos los calculos
            If bRealizarCalculos And bContinuarGuardado And m_bConceptosEconomicosGenerados Then
                ' The narrower message is used only when editables are the sole change;
                ' m_bEncargantesModificados does not affect which message is chosen.
                If m_bAsemasModificados And Not (m_bColegiadosModificados) And Not (m_bMinutasModificadas) Then
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_MODIFICACION_INFO_CONCEPTOS_GENERADOS_ASEMAS), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bRealizarCalculos = False
                    End If
                Else
                    If WinMsgForm.ShowQuestion(ResourcesPool.GetString(m_MESSAGE_MODIFICACION_INFO_CONCEPTOS_GENERADOS), MessageBoxButtons.YesNo) <> Windows.Forms.DialogResult.Yes Then
                        bRealizarCalculos = False
                    End If
                End If
            End If
            ' Falls back to an editables-only save. Example: concepts generated, the colegiados
            ' check returns a message and an editables row was validly changed, so calculations
            ' were off; here they turn back on with bRegenerar = True, so the editables-only
            ' server call is made.
            If Not (bRealizarCalculos) And bContinuarGuardado And m_bAsemasModificados Then
                bRealizarCalculos = True
                bRegenerar = True
            End If
            ' Si Continuamos con el guardado o si no existen difernetes
            If bRealizarCalculos Then
                m_oForm.Cursor = System.Windows.Forms.Cursors.WaitCursor
                m_oForm.Refresh()

                ' These run before the server call below, so whatever they change in the local
                ' tables is part of what gets sent.
                ActualizardTableHonorarios()

                ' ****************Gestion de cobro ***************************************************************
                ActualizadTableGestionCobroColegiados()
                ' ************************************************************************************************

                ' ****************Ajustamos los temas del irpf por defecto
                ActualizaIrpfColegiadosEncargantes()

                ' This is equivalent to "Not generated Or Not bRegenerar": the full update with
                ' colegiados, encargantes, editables, honorarios and minutas is used unless the
                ' editables-only fallback was chosen.
                If Not (m_bConceptosEconomicosGenerados) Or (m_bConceptosEconomicosGenerados And Not (bRegenerar)) Then
                    m_dSetConceptosCalculados = oConceptosEconomicos.ActualizarConceptosEconomicosInfo( _
                                        m_iIdExpediente, m_iIdDocumento, _
                                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados"), _
                                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes"), _
                                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Documento_Editables"), _
                                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios"), _
                                        m_dTableMinutasInfo, EstadoDeUsuario.UsuarioConectado)
                Else
                    m_dSetConceptosCalculados = oConceptosEconomicos.ActualizarConceptosEconomicosInfoEditables(m_iIdExpediente, m_iIdDocumento, _
                                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Documento_Editables"), EstadoDeUsuario.UsuarioConectado)
                End If

                ' Accepting only after the server call succeeds clears the row states, so the next
                ' save starts from Unchanged rows; if the call throws, the Catch blocks reject the
                ' changes instead.
                m_dSetConceptosInfo.AcceptChanges()
                m_dTableMinutasInfo.AcceptChanges()

                ' A full update of already generated concepts is followed by ReGenerar; first-time
                ' generation and the editables-only path show the effects returned by the server
                ' and switch the form to consultation mode.
                If m_bConceptosEconomicosGenerados And Not (bRegenerar) Then
                    ReGenerar()
                Else
                    PresentarEfectos(m_dSetConceptosCalculados)
                    ModoConsulta()
                End If
                m_oForm.Cursor = System.Windows.Forms.Cursors.Default
            Else
                ' Nothing was sent, so every pending edit is discarded and the honorarios are
                ' refilled from the restored data.
                m_dSetConceptosInfo.RejectChanges()
                m_dTableMinutasInfo.RejectChanges()
                RellenarHonorarios()
            End If
        Catch ex1 As BusinessException
            ' Each handler restores the cursor and discards pending edits, so the form never keeps
            ' unsaved edits after a failed save.
            m_oForm.Cursor = System.Windows.Forms.Cursors.Default
            m_dSetConceptosInfo.RejectChanges()
            m_dTableMinutasInfo.RejectChanges()
            Throw ex1
        Catch ex2 As LogSavedException
            m_oForm.Cursor = System.Windows.Forms.Cursors.Default
            m_dSetConceptosInfo.RejectChanges()
            m_dTableMinutasInfo.RejectChanges()
            Throw ex2
        Catch ex As Exception
            m_oForm.Cursor = System.Windows.Forms.Cursors.Default
            m_dSetConceptosInfo.RejectChanges()
            m_dTableMinutasInfo.RejectChanges()
            ' Any other exception is logged here and replaced by LogSavedException, so callers
            ' receive only BusinessException or LogSavedException.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Refuses colegiado edits that touch values the related records already depend on. For each
    ''' colegiado it looks for concepts and minutas whose status is neither 'P' nor 'A'. If column 6
    ''' (against concepts) or column 8 (against minutas) differs from its original value, the whole
    ''' row is rolled back and the id is recorded. Returns the accumulated messages, or an empty
    ''' string.
    ''' </summary>
    Private Function CompruebaModificacionesColegiados() As String
        Dim iIndex As Integer
        Dim iRowsCount As Integer
        Dim sIdColegiado As String
        Dim drCeDeInfo As DataRow
        Dim sMensajeError As String = ""

        Try
            ' Array que mantendra los colegiados que tienen alguna minuta cobrada o con efectos cobrados
            m_ArrayColegiadosEfectosCobrados = New Collections.ArrayList()
            ' Inicailizamos el control de modificacion de colegiados a false
            m_bColegiadosModificados = False
            Dim bPuedeCambiarseIrpf As Boolean
            Dim sCondicion As String
            Dim drConceptosEfectosColegiado() As DataRow
            Dim drMinutasColegiado() As DataRow

            ' Finalizamos trasferimiento de datos
            m_oForm.GridColegiadosInfo.CurrentCell.ConfirmChanges()

            ' The checks run only once concepts have been generated; otherwise the array stays
            ' empty and the flag stays False. The grid's current cell is confirmed first so that
            ' an edit still in progress is already in the row when RowState and the original
            ' values are compared.
            If m_bConceptosEconomicosGenerados Then
                ' Si no esta cobrado realizamos los cambios pertinentes
                With m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados")
                    ' Recorremos las modificaciones en la tabla de colegiados
                    iRowsCount = .Rows.Count - 1
                    For iIndex = 0 To iRowsCount
                        drCeDeInfo = .Rows(iIndex)
                        ' Suponemos que no tiene efectos
                        bPuedeCambiarseIrpf = True
                        ' Column 2 is read as a string and quoted in the filter, so the match
                        ' against id_entidad_destino is a string comparison.
                        sIdColegiado = drCeDeInfo.Item(2)
                        ' *****************************************************************
                        sCondicion = "id_entidad_destino='" & sIdColegiado & "' And Estatus<>'P' And Estatus<>'A' And identificador<>" & 6
                        drConceptosEfectosColegiado = m_dTableConceptos.Select(sCondicion)
                        ' Only rows with current and original values that differ count, so
                        ' unchanged rows pass even when they have such concepts. Example: column 6
                        ' going from 2 to 3 while one concept with status 'X' exists blocks the
                        ' row.
                        If drConceptosEfectosColegiado.GetLength(0) > 0 Then
                            ' Tiene el mismo efecto que cuando se realizo el cierre
                            If drCeDeInfo.Item(6) <> drCeDeInfo.Item(6, DataRowVersion.Original) Then
                                ' Ponemos que el colegido tiene efectos comprobados y no le cambiamos el irpf
                                bPuedeCambiarseIrpf = False
                                Me.m_ArrayColegiadosEfectosCobrados.Add(sIdColegiado)
                                sMensajeError = sMensajeError & "Col. " & .Rows(iIndex).Item(4) & ": " & ResourcesPool.GetString(m_MESSAGE_CONCEPTOS_COLEGIADO_INCLUIDOS_LIQUIDACION) & vbCr & vbLf
                            End If
                        End If
                        ' Comprobar en caso de que Tenga minutas cobradas asociadas a ese colegiado
                        sCondicion = "id_entidad_emisora='" & sIdColegiado & "' And Estatus<>'P' And Estatus<>'A'"
                        ' Minutas are matched through id_entidad_emisora, where the concept check
                        ' above matches on id_entidad_destino.
                        drMinutasColegiado = m_dTableMinutas.Select(sCondicion)
                        If drMinutasColegiado.GetLength(0) > 0 Then
                            ' Tiene el mismo efecto que cuando se realizo el cierre
                            If Not (drCeDeInfo.Item(8) = drCeDeInfo.Item(8, DataRowVersion.Original)) Then
                                ' An id can be added twice when both checks fail; the array is
                                ' only queried with Contains, so duplicates are harmless.
                                Me.m_ArrayColegiadosEfectosCobrados.Add(sIdColegiado)
                                ' Ponemos que el colegido tiene efectos comprobados y no le cambiamos el irpf
                                bPuedeCambiarseIrpf = False
                                sMensajeError = sMensajeError & "Col. " & .Rows(iIndex).Item(4) & ": " & ResourcesPool.GetString(m_MESSAGE_MINUTAS_COLEGIADO_COBRADAS) & vbCr & vbLf
                            End If
                        End If
                        ' RejectChanges restores the whole row, so all other edits on a blocked
                        ' colegiado are lost too. Any allowed modification marks the colegiados as
                        ' modified.
                        If drCeDeInfo.RowState = DataRowState.Modified Then
                            If Not (bPuedeCambiarseIrpf) Then
                                drCeDeInfo.RejectChanges()
                            Else
                                Me.m_bColegiadosModificados = True
                            End If
                        End If
                    Next
                End With
            End If
            Return sMensajeError
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the colegiados check, but only Modified rows are examined and only minutas
    ''' with status other than 'P' or 'A' that name the encargante as id_entidad_destino matter. A
    ''' change to column 6 on such an encargante rolls the row back and adds a message labelled with
    ''' column 3. Nothing is recorded in m_ArrayColegiadosEfectosCobrados.
    ''' </summary>
    Private Function CompruebaModificacionesEncargantes() As String
        Dim iIndex As Integer
        Dim iRowsCount As Integer
        Dim sIdEncargante As String
        Dim drCeDeInfo As DataRow
        Dim sMensajeError As String = ""

        Try
            ' Inicailizamos el control de modificacion de encargantes a false
            m_bEncargantesModificados = False
            Dim bPuedeCambiarseIrpf As Boolean
            Dim sCondicion As String
            Dim drMinutasEncargante() As DataRow

            If m_bConceptosEconomicosGenerados Then
                ' Si no esta cobrado realizamos los cambios pertinentes
                With m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes")
                    ' Recorremos las modificaciones en la tabla de encargantes
                    iRowsCount = .Rows.Count - 1
                    For iIndex = 0 To iRowsCount
                        drCeDeInfo = .Rows(iIndex)
                        If drCeDeInfo.RowState = DataRowState.Modified Then
                            ' Suponemos que no tiene efectos
                            bPuedeCambiarseIrpf = True
                            sIdEncargante = drCeDeInfo.Item(2)
                            ' Comprobar en caso de que Tenga minutas cobradas asociadas a ese encargante
                            sCondicion = "id_entidad_destino='" & sIdEncargante & "' And Estatus<>'P' And Estatus<> 'A'"
                            drMinutasEncargante = m_dTableMinutas.Select(sCondicion)
                            ' With no such minutas the edit is always allowed, whatever was
                            ' changed.
                            If drMinutasEncargante.GetLength(0) > 0 Then
                                ' Tiene el mismo efecto que cuando se realizo el cierre
                                If Not (drCeDeInfo.Item(6) = drCeDeInfo.Item(6, DataRowVersion.Original)) Then
                                    ' Ponemos que el encargante tiene efectos comprobados y no le cambiamos el irpf
                                    bPuedeCambiarseIrpf = False
                                End If
                            End If
                            ' m_bEncargantesModificados becomes True as soon as one modified row
                            ' is kept.
                            If Not (bPuedeCambiarseIrpf) Then
                                drCeDeInfo.RejectChanges()
                                sMensajeError = sMensajeError & "Enc. " & .Rows(iIndex).Item(3) & ": " & ResourcesPool.GetString(m_MESSAGE_MINUTAS_ENCARGANTE_DEFINITIVAS) & vbCr & vbLf
                            Else
                                Me.m_bEncargantesModificados = True
                            End If
                        End If
                    Next
                End With
            End If
            Return sMensajeError
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Decides whether edits to the honorarios row may stay. Any minuta with status other than 'P'
    ''' or 'A' forbids them. So does a 'P' or 'A' minuta whose id_entidad_emisora is in
    ''' m_ArrayColegiadosEfectosCobrados. That array must already have been created by
    ''' CompruebaModificacionesColegiados.
    ''' </summary>
    Private Function CompruebaModificacionesHonorarios() As String
        Try
            ' si se ha cobrado alguna minuta
            Dim bAplicarCambios As Boolean = True
            Dim iIndex As Integer
            Dim drRow() As DataRow
            Dim sMensajeError As String = ""

            If m_bConceptosEconomicosGenerados Then
                ' Vemos si no estan todas las minutas cobradas
                drRow = m_dTableMinutas.Select("Estatus<>'P' And Estatus<> 'A'")
                If drRow.GetLength(0) > 0 Then
                    bAplicarCambios = False
                End If
                ' Even when every minuta is 'P' or 'A', one issued by a colegiado whose edit was
                ' refused is enough to block the honorarios change.
                drRow = m_dTableMinutas.Select("Estatus='P' or Estatus='A'")
                For iIndex = 0 To drRow.GetLength(0) - 1
                    If m_ArrayColegiadosEfectosCobrados.Contains(drRow(iIndex).Item("id_entidad_emisora")) Then
                        bAplicarCambios = False
                    End If
                Next
                ' Only the first honorarios row's state is inspected; a Modified or Added first
                ' row that may not change causes the whole table to be rejected and redisplayed.
                If (m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows.Count > 0) Then
                    If Not (bAplicarCambios) And _
                    (m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).RowState = DataRowState.Modified _
                    Or m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").Rows(0).RowState = DataRowState.Added) Then
                        m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Honorarios").RejectChanges()
                        RellenarHonorarios()
                        sMensajeError = ResourcesPool.GetString(m_MESSAGE_MINUTAS_DOCUMENTO_DEFINITIVAS)
                    End If
                End If
            End If
            Return sMensajeError
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Walks m_dTableMinutasInfo, allowing edits and deletions only on minutas whose status is 'P'
    ''' or 'A'. Refused rows are rolled back with a message labelled from column 15 of the matching
    ''' m_dTableMinutas row. Added rows are always accepted. Any accepted change sets
    ''' m_bMinutasModificadas.
    ''' </summary>
    Private Function CompruebaModificacionesMinutas() As String
        Dim iIndex As Integer
        Dim iRowsCount As Integer
        Dim drCeDeInfo As DataRow
        Dim drRow() As DataRow
        Dim sMensajeError As String = ""

        Try
            m_bMinutasModificadas = False
            If m_bConceptosEconomicosGenerados Then
                With m_dTableMinutasInfo
                    ' Recorremos las modificaciones en la tabla de minutas
                    iRowsCount = .Rows.Count - 1
                    For iIndex = 0 To iRowsCount
                        drCeDeInfo = .Rows(iIndex)
                        If drCeDeInfo.RowState = DataRowState.Modified Then
                            If ((drCeDeInfo.Item("Estatus") <> "P") And (drCeDeInfo.Item("Estatus") <> "A")) Then
                                ' Assumes every minuta in the info table has a row with the same
                                ' id_concepto in m_dTableMinutas; drRow(0) is read without a count
                                ' check.
                                drRow = m_dTableMinutas.Select("id_concepto=" & drCeDeInfo.Item("id_concepto"))
                                sMensajeError = sMensajeError & "Min. " & drRow(0).Item(15) & ":" & ResourcesPool.GetString("TextMessageMinutaCobradaModificada") & vbCr & vbLf
                                drCeDeInfo.RejectChanges()
                            Else
                                m_bMinutasModificadas = True
                            End If
                        End If
                        ' After RejectChanges above the row is Unchanged, so one row never
                        ' triggers more than one of these branches.
                        If drCeDeInfo.RowState = DataRowState.Deleted Then
                            ' A deleted row's current values cannot be read, so status and id come
                            ' from the Original version; RejectChanges then restores the row.
                            If ((drCeDeInfo.Item("Estatus", DataRowVersion.Original) <> "P") And (drCeDeInfo.Item("Estatus", DataRowVersion.Original) <> "A")) Then
                                drRow = m_dTableMinutas.Select("id_concepto=" & drCeDeInfo.Item("id_concepto", DataRowVersion.Original))
                                sMensajeError = sMensajeError & "Min. " & drRow(0).Item(15) & ":" & ResourcesPool.GetString("TextMessageMinutaCobradaEliminada") & vbCr & vbLf
                                drCeDeInfo.RejectChanges()
                            Else
                                m_bMinutasModificadas = True
                            End If
                        End If
                        If drCeDeInfo.RowState = DataRowState.Added Then
                            m_bMinutasModificadas = True
                        End If
                    Next
                End With
            End If
            Return sMensajeError
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Editable rows whose current Estatus is 'Z', 'C' or 'T' cannot be modified. Such rows are
    ''' rolled back and reported by id_colegiado; any other modified row sets m_bAsemasModificados.
    ''' A null Estatus counts as modifiable.
    ''' </summary>
    Private Function CompruebaModificacionesAsemas() As String
        Dim iIndex As Integer
        Dim sMensajeError As String = ""

        Try
            m_bAsemasModificados = False
            If m_bConceptosEconomicosGenerados Then
                With m_dSetConceptosInfo.Tables("Conceptos_Economicos_Documento_Editables")
                    For iIndex = 0 To .Rows.Count - 1
                        If (.Rows(iIndex).RowState = DataRowState.Modified) Then
                            ' AndAlso keeps a DBNull Estatus from reaching the string comparisons.
                            If ((Not (IsDBNull(.Rows(iIndex).Item("Estatus")))) _
                                AndAlso ((.Rows(iIndex).Item("Estatus") = "Z") _
                                Or (.Rows(iIndex).Item("Estatus") = "C") _
                                Or (.Rows(iIndex).Item("Estatus") = "T"))) Then
                                .Rows(iIndex).RejectChanges()
                                ' The message is built after RejectChanges, so it shows the
                                ' restored id_colegiado.
                                sMensajeError = sMensajeError & "Col " & .Rows(iIndex).Item("id_colegiado") & ": " & ResourcesPool.GetString(m_MESSAGE_ASEMAS_COLEGIADO_INCLUIDO_LIQUIDACION) & vbCr & vbLf
                            Else
                                m_bAsemasModificados = True
                            End If
                        End If
                    Next
                End With
            End If
            Return sMensajeError
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Detects issuing entities whose minutas carry different non-zero id_irpf values and returns
    ''' the matching warning text, or an empty string. Each entity is checked once, tracked in
    ''' arrayColegiados. Only rows with values in columns 0 and 3 are considered, and column 0 is
    ''' used as the id_entidad_emisora filter.
    ''' </summary>
    Private Function CompruebaModificacionesIrpfMinutas() As String
        Dim iRowIndex As Integer
        Dim iRowsCount As Integer
        Dim iIdEntidadActual As Integer
        Dim iSubIndex As Integer
        Dim iIrpfActual As Integer
        Dim sOpcion As String = ""
        Dim drFila() As DataRow
        Dim dt As DataTable
        Dim arrayColegiados As Collections.ArrayList
        Try
            ' Both flags are reset on every call; only the colegiado flag is set by the loop
            ' below.
            m_bErrorEnMinutasEncarganteIrpf = False
            m_bErrorEnMinutasColegiadoIrpf = False
            m_oForm.gridMinutasInfo.CurrentCell.MoveTo(m_oForm.gridMinutasInfo.CurrentCell.RowIndex + 1, 6)
            ' Recorremos en cada una de las entidades ( Colegiados y Encargante de la minuta ) si no hay distinto irpf
            dt = m_dTableMinutasInfo
            With dt
                arrayColegiados = New Collections.ArrayList()
                iRowsCount = .Rows.Count - 1
                For iRowIndex = 0 To iRowsCount
                    If .Rows(iRowIndex).RowState <> DataRowState.Deleted Then
                        If (.Rows(iRowIndex).Item(0) IsNot DBNull.Value) Then
                            If .Rows(iRowIndex).Item(3) IsNot DBNull.Value Then
                                iIdEntidadActual = .Rows(iRowIndex).Item(0)
                                If Not (arrayColegiados.Contains(iIdEntidadActual)) Then
                                    arrayColegiados.Add(iIdEntidadActual)
                                    ' DataTable.Select returns current rows only, so deleted
                                    ' minutas are ignored; rows with id_irpf 0 are excluded from
                                    ' the comparison.
                                    drFila = m_dTableMinutasInfo.Select("id_entidad_emisora=" & iIdEntidadActual & " And id_irpf<>" & 0 & "")
                                    If drFila.GetLength(0) > 0 Then
                                        iIrpfActual = drFila(0).Item("id_irpf")
                                        ' Recorremos las existentes para ese colegiado
                                        For iSubIndex = 0 To drFila.GetLength(0) - 1
                                            ' Each value is compared with the one before it, so
                                            ' any difference is found. Example: id_irpf 2, 2, 3
                                            ' for emisora 7 sets the flag on the third row.
                                            If Not (drFila(iSubIndex).Item("id_irpf") = iIrpfActual) Then
                                                ' Hay minuta emitidas con diferente irpf
                                                m_bErrorEnMinutasColegiadoIrpf = True
                                            End If
                                            iIrpfActual = drFila(iSubIndex).Item("id_irpf")
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End With
            ' Both warnings can be combined, each on its own line.
            If m_bErrorEnMinutasColegiadoIrpf Then
                sOpcion = sOpcion & ResourcesPool.GetString(m_MESSAGE_HAY_MINUTAS_COLEGIADO_IRPF_DISTINTOS) & vbCrLf
            End If
            If Me.m_bErrorEnMinutasEncarganteIrpf Then
                sOpcion = sOpcion & ResourcesPool.GetString(m_MESSAGE_HAY_MINUTAS_ENCARGANTE_IRPF_MAYOR_IGUAL_CERO) & vbCrLf
            End If
            Return sOpcion
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the id_irpf of the first colegiado row whose id_entidad matches, passed through
    ''' IsNull with 0, or 0 when no row matches.
    ''' </summary>
    Private Function DameIrpfPorDefectoColegiado(ByVal iIdEntidadColegiado As Integer) As Integer
        Dim drIrpfPorDefecto() As DataRow

        Try
            drIrpfPorDefecto = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Select("id_entidad=" & iIdEntidadColegiado.ToString)
            If drIrpfPorDefecto.GetLength(0) > 0 Then
                DameIrpfPorDefectoColegiado = IsNull(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Select("id_entidad=" & iIdEntidadColegiado.ToString)(0).Item("id_irpf"), 0)
            Else
                DameIrpfPorDefectoColegiado = 0
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same lookup for encargantes, filtering on id_encargante and reading the irpf column, with 0
    ''' when no row matches.
    ''' </summary>
    Private Function DameIrpfPorDefectoEncargante(ByVal iIdEntidadEncargante As Integer) As Integer
        Dim drIrpfPorDefecto() As DataRow

        Try
            drIrpfPorDefecto = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Select("id_encargante=" & iIdEntidadEncargante.ToString)
            If drIrpfPorDefecto.GetLength(0) > 0 Then
                DameIrpfPorDefectoEncargante = IsNull(m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Select("id_encargante=" & iIdEntidadEncargante.ToString)(0).Item("irpf"), 0)
            Else
                DameIrpfPorDefectoEncargante = 0
            End If
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Writes the id and percentage into columns 8 and 9 of every colegiado row whose column 2
    ''' matches. Column 8 is the one CompruebaModificacionesColegiados compares with its original
    ''' value, so a change made here is subject to that check.
    ''' </summary>
    Private Sub ActualizaIrpfColegiadoEnGrid(ByVal iIdEntidadColegiado As Integer, ByVal iIdIrpf As Integer, ByVal dPorcentajeIrpf As Double)
        Dim iIndex As Integer

        Try
            For iIndex = 0 To m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows.Count - 1
                If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(iIndex).Item(2) = iIdEntidadColegiado Then
                    m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(iIndex).Item(8) = iIdIrpf
                    m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Rows(iIndex).Item(9) = dPorcentajeIrpf
                End If
            Next
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Writes into column 6 of matching encargante rows, the column
    ''' CompruebaModificacionesEncargantes checks. A non-zero value stops at the first match; a zero
    ''' value is written to every match.
    ''' </summary>
    Private Sub ActualizaIrpfEncarganteEnGrid(ByVal iIdEntidadEncargante As Integer, ByVal iIdIrpf As Integer)
        Dim iIndex As Integer

        Try
            ' A futuro podra repetirse el mismo encargante, lo buscamos hasta que encontremos el primer irpf
            For iIndex = 0 To m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Rows.Count - 1
                If m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Rows(iIndex).Item(2) = iIdEntidadEncargante Then
                    m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Rows(iIndex).Item(6) = iIdIrpf
                    If iIdIrpf <> 0 Then
                        Exit For
                    End If
                End If
            Next
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces m_dSetConceptosInfo with the data set returned by the server for the current file
    ''' and document; the named tables read by the other methods come from it.
    ''' </summary>
    Private Sub DameInformacionEconomica()
        Dim oConceptosEconomicos As ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos
        Try
            oConceptosEconomicos = New ComponentesDeServidor.RegistroDocumental.ConceptosEconomicos
            m_dSetConceptosInfo = oConceptosEconomicos.dSetGetConceptosEconomicosInformacion(m_iIdExpediente, m_iIdDocumento)
        Catch ex1 As LogSavedException
            Throw ex1
        Catch ex As Exception
            'Se produjo un error inesperado al obtener la información del expediente.
            Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Sub

#End Region

End Class
