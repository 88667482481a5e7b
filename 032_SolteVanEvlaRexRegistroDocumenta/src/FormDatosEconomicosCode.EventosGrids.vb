' Handles the events of the economic-data form's grids, working on the form held in m_oForm. The
' double-click handlers on the concepts and fees grids read the current row's hidden columns and
' pick an action from the status letter stored there. That action is to raise FormShow with a
' detail form or to show a resource message. The style handlers make grouping and total rows stand
' out, and in the concepts grid they also mark rows flagged for retention. The edit handlers
' commit cell values when focus leaves a cell, check percentages against VALOR_PORCENTAJE_MAXIMO
' and set flags that the colegiados style handler reads to paint errors. Every handler passes
' LogSavedException through unchanged, and it logs any other exception remotely before raising a
' new LogSavedException.
Imports Syncfusion.Windows.Forms.Grid
Imports Gui.Forms
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Seguridad
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Resources.ResourcesPool
Imports System.Drawing

Partial Public Class FormDatosEconomicosCode
#Region "Atributos"
#End Region

#Region "Eventos"
#End Region

#Region "Atributos publicos"
#End Region

#Region "Atributos privados"
    ''' <summary>
    ''' These are resource keys, not message text: ResourcesPool.GetString looks each one up when
    ''' the message is shown, so the wording lives in the resources.
    ''' </summary>
    Private Const m_MESSAGE_CONSULTAR_DERECHOS_VISADO As String = "TextMessageConsultarDV"
    Private Const m_MESSAGE_COLEGIADOS_PORCENTAJE_INCORRECTO As String = "TextMessageColegiadosPorcentajeIncorrecto"
    Private Const m_MESSAGE_ENCARGANTES_PORCENTAJE_INCORRECTO As String = "TextMessageEncargantesPorcentajeIncorrecto"
#End Region

#Region "Gestor de eventos"
    ''' <summary>
    ''' Opens a detail form or shows a message for the double-clicked row of the concepts grid. When
    ''' column 19 holds "0" the row is a summary row and its status letter in column 15 chooses the
    ''' form. Any other row is a concept row, which is checked and then answered with a message
    ''' only. The handler reads cells by fixed index, so it depends on the column layout that fills
    ''' the grid.
    ''' </summary>
    Friend Sub GridConceptos_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim nIdTipoEntidad As Integer
            Dim oConceptosResumenes As SolteVan.EvlaRex.GestionEconomica.FormConceptosResumenes
            Dim oGestionResumenes As SolteVan.EvlaRex.GestionEconomica.FormGestionResumenes
            Dim iNifEntidad As Integer
            Dim aEstado As String
            Dim aReferenciaNavision As String
            Dim oVisorNav As SolteVan.EvlaRex.GestionEconomica.FormVisorNav
            Dim nIdConcepto, nIdEntidad As Integer

            'Posicionamos el foco en la columna de Clientes
            Dim nColCabeceraConceptos As Integer = 20
            'Columnas ocultas para abrir los forms (según el relleno en el DataSet de la BBDD)
            Dim nColCabeceraInfoColegiados As Integer = 5

            'Montamos el array para obtener la fila del grid por la que tenemos que filtrar en el dataset 
            Dim dRows() As DataRow

            ' A double-click before the economic concepts are generated does nothing, and the
            ' RecordCount check below also returns quietly when the grid is empty.
            If m_bConceptosEconomicosGenerados Then
                If m_oForm.GridConceptos.Binder.RecordCount > 0 Then 'Si el grid contiene filas 
                    'tendremos visibles todas la ocultas menos EsEncargante0Colegiado1, idConceptoEntidad, IdEntidad y NifEntidad(Col.5)
                    'Columna de destino
                    If m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 1).Text = "0" Then '"Todos los conceptos" 
                        'Posicionamos el foco en la Cabecera general sobre la que pinchamos
                        If m_oForm.GridConceptos.CurrentCell.RowIndex = -1 Or m_oForm.GridConceptos.CurrentCell.RowIndex = 0 Then
                            ' When no row (-1) or the header row (0) is current, this moves the
                            ' current cell to row 1, column 0 without activating an editor, so the
                            ' reads below use the first data row.
                            m_oForm.GridConceptos.CurrentCell.SetCurrentCellNoActivate(1, 0)
                        End If
                        'Mostramos la cabecera sobre la que hemos pinchado
                        If m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, (nColCabeceraConceptos - 5)).Text = "A" Then 'Colegiados
                            'Sumaremos conceptos y añadiremos a la lista
                            nIdEntidad = m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraInfoColegiados).Text
                            'Mostramos el form en modo detalle
                            oConceptosResumenes = New FormConceptosResumenes(nIdEntidad, m_iIdExpediente, m_iIdDocumento)
                            ' Passing True with the form lets the FormShow listener show it in the
                            ' detail mode named above. The form gets the row's entity id from
                            ' hidden column 5 plus the file and document ids held by the class.
                            RaiseEvent FormShow(oConceptosResumenes, True)
                        End If
                        'Mostramos la cabecera sobre la que hemos pinchado
                        If (m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 5).Text = "Z" Or m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 5).Text = "C" _
                            Or m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 5).Text = "P" Or m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 5).Text = "T") _
                            And m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 4).Text <> "" Then 'Colegiados , Encargantes,cliente,Concepto
                            'Sumaremos conceptos y añadiremos a la lista
                            aReferenciaNavision = m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 4).Text
                            ' The offsets are worked from nColCabeceraConceptos = 20. The state
                            ' letter comes from column 20 - 5 = 15 and the reference from column
                            ' 20 - 4 = 16. A row with state "C" and reference text in column 16
                            ' therefore opens FormGestionResumenes with both values.
                            aEstado = m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 5).Text
                            'Mostramos el form en modo detalle
                            oGestionResumenes = New FormGestionResumenes(nIdTipoEntidad, aReferenciaNavision, aEstado)
                            ' Because this If is separate from the "A" check above, the same
                            ' double-click can run both checks. Only one can match, though, since
                            ' the letter sets do not overlap.
                            RaiseEvent FormShow(oGestionResumenes, True)
                        End If
                        ' Column 20 - 2 = 18 holds the code checked here. This check runs for
                        ' every summary row, whatever its letter, so a row can open a form and
                        ' then show the message as well.
                        If m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 2).Text <> "" Then 'Si pinchamos en la columna de Derechos de Visado me aparece el mensaje para consultar en el RDV
                            ' The comparison needs the cell text converted to a number to compare
                            ' with 11, so text that is not numeric raises an exception, which the
                            ' outer Catch logs.
                            If m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 2).Text = 11 Then '11 "Derechos de Visado"      
                                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_CONSULTAR_DERECHOS_VISADO))
                            End If
                        End If
                    Else
                        'Mostramos la cabecera sobre la que hemos pinchado
                        If Not m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, 1).Text = "" Then
                            'Si el concepto esta en navision es la referencia, si no es el id del concepto
                            If m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, 10).CellValue < 0 Then
                                ' A negative value in column 10 marks a concept held in Navision.
                                ' Only colegiado rows (letter "A") are stopped here; for other
                                ' letters the handler carries on to read the ids.
                                If m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraConceptos - 5).Text = "A" Then 'Colegiados
                                    ' Exit Sub skips the id parsing and the message about the
                                    ' Navision operation.
                                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextDeudasColegiadosNavision"))
                                    Exit Sub
                                End If
                            End If
                            ' CType of non-numeric text throws an InvalidCastException. The
                            ' generic Catch turns it into a logged LogSavedException, so every
                            ' concept row must have numeric text in columns 1, 2 and 5.
                            nIdConcepto = CType(m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, 1).Text, Integer)

                            'Hay que coger NifEntidad para saber si es Colegiado o Encargante 
                            iNifEntidad = CType(m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, 2).Text, Integer)
                            nIdEntidad = CType(m_oForm.GridConceptos.Item(m_oForm.GridConceptos.CurrentCell.RowIndex, nColCabeceraInfoColegiados).Text, Integer)

                            ' The filter string is built by concatenation, so for an entity id of
                            ' 42 it becomes "id_entidad =42". The integer type keeps the filter
                            ' free of quotes or separators.
                            dRows = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Colegiados").Select("id_entidad =" & nIdEntidad.ToString)
                            'Mostramos primero el Visor para ver los conceptos Organos que se han distribuido en distintos Id_conceptos_Navisions
                            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextOperacionNavision"))
                        End If
                    End If
                Else
                    'Si no tiene ninguna fila el Grid.
                    Exit Sub
                End If
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This exception has already been saved to the remote log, so it is rethrown without
            ' logging it again.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' The new LogSavedException tells callers up the chain that the error is already
            ' logged, so they can rethrow it the same way.
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This is the fees-grid counterpart of GridConceptos_DoubleClick, built on
    ''' nColCabeceraConceptosMin = 19. The "0" marker sits in column 19 itself, not one column left
    ''' of it, and the status letter sits in column 19 - 4 = 15.
    ''' </summary>
    Friend Sub GridConceptosMinutas_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim oCobroMinuta As SolteVan.EvlaRex.GestionEconomica.FormCobroMinuta
            Dim oGestionMinutas As SolteVan.EvlaRex.GestionEconomica.FormGestionMinutas
            Dim aReferenciaEntidad As String
            Dim aReferenciaNavision As String
            Dim aEstado As String
            Dim iNifEntidad As Integer
            Dim oVisorNav As SolteVan.EvlaRex.GestionEconomica.FormVisorNav
            Dim nIdConcepto, nIdEntidad, nIdTipoEntidad As Integer

            'Posicionamos el foco en la columna de Clientes
            Dim nColCabeceraConceptosMin As Integer = 19
            'Columnas ocultas para abrir los forms
            Dim nColCabeceraInfoEncargantes As Integer = 2

            'Montamos el array para obtener la fila del grid por la que tenemos que filtrar en el dataset 
            Dim dRows() As DataRow

            ' As in the concepts grid, nothing happens until the economic concepts are generated
            ' and the grid has rows.
            If m_bConceptosEconomicosGenerados Then
                If m_oForm.GridConceptosMinutas.Binder.RecordCount > 0 Then 'Si el grid contiene filas 
                    'tendremos visibles todas la ocultas menos EsEncargante0Colegiado1, idConceptoEntidad, IdEntidad y NifEntidad(Col.5)
                    'Columna de destino
                    If m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, nColCabeceraConceptosMin).Text = "0" Then '"Todos los conceptos" 
                        'Posicionamos el foco en la Cabecera general sobre la que pinchamos
                        If m_oForm.GridConceptosMinutas.CurrentCell.RowIndex = -1 Or m_oForm.GridConceptosMinutas.CurrentCell.RowIndex = 0 Then
                            ' This falls back to the first data row when the header row or no row
                            ' is current, so the hidden columns below are read from a real record.
                            m_oForm.GridConceptosMinutas.CurrentCell.SetCurrentCellNoActivate(1, 0)
                        End If
                        ' The entity id in column 5 is parsed before the letter is checked.
                        ' Non-numeric text there therefore throws for every summary row, even one
                        ' that opens no form.
                        iNifEntidad = CType(m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, 5).Text, Integer)

                        If m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, nColCabeceraConceptosMin - 4).Text = "P" Then 'Encargantes
                            'Mostramos el form en modo detalle
                            oCobroMinuta = New FormCobroMinuta(iNifEntidad)
                            ' Rows with letter "P" open the fee payment form for the entity id
                            ' read above.
                            RaiseEvent FormShow(oCobroMinuta, True)
                        End If

                        If m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, nColCabeceraConceptosMin - 4).Text = "Z" Then 'Encargantes
                            aReferenciaEntidad = m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, nColCabeceraConceptosMin - 3).Text
                            ' Both values are read by offset from 19: the entity reference from
                            ' column 16 and the second argument from column 15. Column 15 is the
                            ' same column tested for "Z" just above.
                            aReferenciaNavision = m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, nColCabeceraConceptosMin - 4).Text
                            'Mostramos el form en modo detalle
                            oGestionMinutas = New FormGestionMinutas(aReferenciaEntidad, aReferenciaNavision)
                            ' Letters "P" and "Z" are checked in separate Ifs; a row with any
                            ' other letter opens nothing.
                            RaiseEvent FormShow(oGestionMinutas, True)
                        End If
                    Else
                        'Mostramos la cabecera sobre la que hemos pinchado
                        If Not m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, 1).Text = "" Then
                            'Si el concepto esta en navision es la referencia, si no es el id del concepto
                            If m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, 10).CellValue < 0 Then
                                ' Unlike the concepts grid, this Navision check does not look at
                                ' the entity letter. Any fee row with a negative value in column
                                ' 10 gets the message and stops here.
                                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextDeudasColegiadosNavision"))
                                Exit Sub
                            End If

                            ' Every conversion here must succeed, or the generic Catch logs the
                            ' exception and raises LogSavedException.
                            nIdConcepto = CType(m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, 1).Text, Integer)
                            'Hay que coger NifEntidad para saber si es Colegiado o Encargante 
                            nIdEntidad = m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, nColCabeceraInfoEncargantes).Text
                            iNifEntidad = CType(m_oForm.GridConceptosMinutas.Item(m_oForm.GridConceptosMinutas.CurrentCell.RowIndex, 5).Text, Integer)

                            ' The encargantes info table is filtered by the entity id from column
                            ' 5, for example "id_encargante =7". If no row matches, dRows(0)
                            ' throws and the outer handler logs it.
                            dRows = m_dSetConceptosInfo.Tables("Conceptos_Economicos_Info_Encargantes").Select("id_encargante =" & iNifEntidad.ToString)
                            aReferenciaEntidad = dRows(0).Item("nif")

                            'Mostramos primero el Visor para ver los conceptos Organos que se han distribuido en distintos Id_conceptos_Navisions
                            Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString("TextOperacionNavision"))
                        End If
                    End If
                Else
                    ' An empty fees grid ends the handler with no message.
                    Exit Sub
                End If
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This error is already logged remotely, so it is rethrown unchanged.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other exceptions are logged once here and replaced by the marker exception.
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The grid calls this for each cell it paints, so it only changes the style object passed in e
    ''' and never the data. Rows are indexed from 1, with row 0 as the header.
    ''' </summary>
    Friend Sub GridConceptosPrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            ' While the grid is empty no styling is applied.
            If m_oForm.GridConceptos.Binder.RecordCount > 0 Then
                'Buscamos la columna izquierda donde  ponemos la línea gris a las agrupaciones
                If e.ColIndex = 13 Then
                    ' Only column 13 gets the group styling. A row with empty text in column 1 has
                    ' no concept id, and it is painted bold and raised as a group header.
                    If m_oForm.GridConceptos.Item(e.RowIndex, 1).Text = "" Then
                        ' le ponemos estilos para destacarlo del resto
                        e.Style.Font.Bold = True
                        e.Style.CellAppearance = Syncfusion.Windows.Forms.Grid.GridCellAppearance.Raised
                    End If

                    ' Data rows run from 1 to RecordCount, so this index is the last row. That row
                    ' is painted bold and sunken as the total row.
                    If e.RowIndex = m_oForm.GridConceptos.Binder.RecordCount Then
                        e.Style.Font.Bold = True
                        e.Style.CellAppearance = Syncfusion.Windows.Forms.Grid.GridCellAppearance.Sunken
                    End If

                End If
                'Columna derechas de visado. Oscurecemos el color de la celda para colorear las incidencias marcadas a retener
                'Retenemos el justificante hasta confirmar derechos de visado.
                If Not TORNERA Then
                    ' When TORNERA is False, column 20 marks retained incidents. The range checks
                    ' leave out the header (row 0) and the last row (RecordCount), so the total
                    ' row never gets the icon.
                    If e.ColIndex = 20 Then
                        If e.RowIndex > 0 Then
                            If e.RowIndex < m_oForm.GridConceptos.Binder.RecordCount Then
                                ' A "1" in hidden column 17, after trimming, marks the row as held
                                ' back until the visa fees are confirmed.
                                If m_oForm.GridConceptos.Item(e.RowIndex, 17).Text.Trim = "1" Then
                                    ' Lowering only the blue channel by one makes the color differ
                                    ' slightly from the default background. The icon drawn over it
                                    ' is what the user sees.
                                    e.Style.BackColor = Color.FromArgb(e.Style.BackColor.R, e.Style.BackColor.G, e.Style.BackColor.B - 1)
                                    e.Style.BackgroundImage = Generic.Resources.ResourcesPool.GetBitmap("ImgIconoIncidenciaMarcadaRetiene")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This exception is already logged and passes through unchanged.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are saved remotely and raised as LogSavedException.
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' This is the same group and total styling as GridConceptosPrepareViewStyleInfo, applied to
    ''' the fees grid. It has no retention column.
    ''' </summary>
    Friend Sub GridConceptosMinutasPrepareViewStyleInfo(ByVal sender As Object, ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            If m_oForm.GridConceptosMinutas.Binder.RecordCount > 0 Then
                'Buscamos la columna izquierda donde  ponemos la línea gris a las agrupaciones
                If e.ColIndex = 13 Then
                    ' Column 13 cells of rows with no id in column 1 are painted as group headers.
                    If m_oForm.GridConceptosMinutas.Item(e.RowIndex, 1).Text = "" Then
                        ' le ponemos estilos para destacarlo del resto
                        e.Style.Font.Bold = True
                        e.Style.CellAppearance = Syncfusion.Windows.Forms.Grid.GridCellAppearance.Raised
                    End If

                    ' The last data row, whose index equals RecordCount, is styled as the total
                    ' row.
                    If e.RowIndex = m_oForm.GridConceptosMinutas.Binder.RecordCount Then
                        e.Style.Font.Bold = True
                        e.Style.CellAppearance = Syncfusion.Windows.Forms.Grid.GridCellAppearance.Sunken
                    End If

                End If
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This exception is already logged and is rethrown as is.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Any other error is logged and wrapped.
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Commits the edited cell when focus leaves the colegiados grid, but only in edit mode and
    ''' while m_bLanzarEvento is True. Column 7, the percentage, is validated first. Every other
    ''' column is committed straight away.
    ''' </summary>
    Friend Sub GridColegiadosInfo_CurrentCellControlLostFocus()
        Try
            If m_oForm.GroupInformacion.DisplayMode = Gui.DisplayModes.Edit And m_bLanzarEvento Then
                Dim oCurrentCell As GridCurrentCell = m_oForm.GridColegiadosInfo.CurrentCell

                ' Column 7 holds the colegiado's percentage. A null or non-numeric value leaves
                ' the cell without a commit, a refresh or an error flag.
                If oCurrentCell.ColIndex = 7 Then ' Porcentaje Colegiado
                    If oCurrentCell.Renderer.ControlValue IsNot DBNull.Value Then
                        If IsNumeric(oCurrentCell.Renderer.ControlValue) Then
                            ' The check uses ControlValue, the text still in the editor, because
                            ' the cell value has not been committed yet. ValidaDatos checks it as
                            ' a Double between 0 and VALOR_PORCENTAJE_MAXIMO.
                            If Not ValidaDatos(CStr(oCurrentCell.Renderer.ControlValue), "Double", 0, VALOR_PORCENTAJE_MAXIMO) Then
                                ' m_bLanzarEvento is cleared while the modal message is open. If
                                ' the handler runs again while the message has focus, the guard at
                                ' its start makes it do nothing.
                                m_bLanzarEvento = False
                                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_COLEGIADOS_PORCENTAJE_INCORRECTO))
                                ' The flag makes GridColegiadosInfo_PrepareViewStyleInfo paint
                                ' column 7 red, and the Refresh below repaints it. An invalid
                                ' value is not committed.
                                m_bErrorEnPorcentajesColegiados = True
                                m_bLanzarEvento = True
                            Else
                                ' The value is committed before CompruebaPorcentajesColegiados
                                ' runs, so that check sees the new percentage in the grid.
                                oCurrentCell.ConfirmChanges()
                                CompruebaPorcentajesColegiados()
                            End If
                            m_oForm.GridColegiadosInfo.Refresh()
                        End If
                    End If
                Else
                    ' For columns other than 7, the value is committed without validation.
                    oCurrentCell.ConfirmChanges()
                    m_oForm.GridColegiadosInfo.Refresh()
                End If
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This exception is already logged and is rethrown as is.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged remotely and wrapped.
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Commits the edited fees-grid cell when it loses focus in edit mode. The commit happens
    ''' before ComprobarFilaGridIntroducida runs, so the row check sees the new value.
    ''' </summary>
    Friend Sub GridMinutasInfo_CurrentCellControlLostFocus()
        Try
            If m_oForm.GroupInformacion.DisplayMode = Gui.DisplayModes.Edit Then
                Dim oCurrentCell As GridCurrentCell = m_oForm.gridMinutasInfo.CurrentCell

                oCurrentCell.ConfirmChanges()
                If ComprobarFilaGridIntroducida(oCurrentCell.RowIndex, m_oForm.gridMinutasInfo) Then
                    ' Only a change to column 3, the fee amount, triggers the amount check. Rows
                    ' that fail the row check are not refreshed.
                    If oCurrentCell.ColIndex = 3 Then ' Importe de la Minuta
                        CompruebaImportesMinutas()
                    End If
                    m_oForm.gridMinutasInfo.Refresh()
                End If
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This exception is already logged and is rethrown.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged remotely and wrapped.
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills the default IRPF in column 4 once a row has both a colegiado (column 1) and an
    ''' encargante (column 2). It only does so while column 4 is empty, so a value the user typed is
    ''' never overwritten.
    ''' </summary>
    Friend Sub GridMinutasInfo_CurrentCellChanged()
        Try
            If m_oForm.GroupInformacion.DisplayMode = Gui.DisplayModes.Edit Then
                Dim oCurrentCell As GridCurrentCell
                With m_oForm.gridMinutasInfo

                    oCurrentCell = .CurrentCell

                    ' Comprobación para establecer el Irpf por defecto del Colegiado
                    If oCurrentCell.ColIndex = 1 Then
                        ' The cell being edited is read through the renderer's ControlText and
                        ' ControlValue because its value is not committed yet. The other party's
                        ' id is read from its stored cell.
                        If .Item(oCurrentCell.RowIndex, 4).Text = "" AndAlso oCurrentCell.Renderer.ControlText <> "" AndAlso .Item(oCurrentCell.RowIndex, 2).Text <> "" Then  'Colegiado
                            Dim sIdEntidad As String = .Item(oCurrentCell.RowIndex, 2).CellValue
                            Dim sIdColegiado As String = CStr(oCurrentCell.Renderer.ControlValue)

                            ' When DameIrpfPorDefectoEncargante returns True for the encargante,
                            ' the colegiado's default IRPF is used; otherwise column 4 is set to
                            ' 0. For example, a non-empty colegiado id paired with an encargante
                            ' for which it returns False leaves 0 in column 4.
                            If DameIrpfPorDefectoEncargante(CInt(sIdEntidad)) Then
                                .Item(oCurrentCell.RowIndex, 4).CellValue = DameIrpfPorDefectoColegiado(CInt(sIdColegiado))
                            Else
                                .Item(oCurrentCell.RowIndex, 4).CellValue = 0
                            End If
                        End If
                    End If

                    ' Comprobación para establecer el Irpf por defecto del Encargante
                    If oCurrentCell.ColIndex = 2 Then
                        ' This mirrors the column 1 case with the roles swapped: the encargante is
                        ' the value being edited, and the colegiado comes from column 1.
                        If .Item(oCurrentCell.RowIndex, 4).Text = "" AndAlso oCurrentCell.Renderer.ControlText <> "" AndAlso .Item(oCurrentCell.RowIndex, 1).Text <> "" Then  'Encargante
                            Dim sIdColegiado As String = .Item(oCurrentCell.RowIndex, 1).CellValue
                            Dim sIdEntidad As String = CStr(oCurrentCell.Renderer.ControlValue)

                            If DameIrpfPorDefectoEncargante(CInt(sIdEntidad)) Then
                                .Item(oCurrentCell.RowIndex, 4).CellValue = DameIrpfPorDefectoColegiado(CInt(sIdColegiado))
                            Else
                                .Item(oCurrentCell.RowIndex, 4).CellValue = 0
                            End If
                        End If
                    End If
                    ' The refresh runs on every current-cell change in edit mode, even when no
                    ' IRPF was set.
                    .Refresh()

                End With
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This exception is already logged and is rethrown.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged and wrapped.
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Paints column 7 red in every data row while m_bErrorEnPorcentajesColegiados is set. Row 0,
    ''' the header, is skipped.
    ''' </summary>
    Friend Sub GridColegiadosInfo_PrepareViewStyleInfo(ByVal e As Syncfusion.Windows.Forms.Grid.GridPrepareViewStyleInfoEventArgs)
        Try
            If m_bErrorEnPorcentajesColegiados Then
                ' e is cast to GridCellCancelEventArgs to read the row and column indexes.
                ' GridPrepareViewStyleInfoEventArgs derives from it in Syncfusion, so the cast
                ' holds.
                If (CType(e, GridCellCancelEventArgs).ColIndex = 7 AndAlso CType(e, GridCellCancelEventArgs).RowIndex <> 0) Then ' Porcentaje Colegiado
                    e.Style.BackColor = Color.Red
                End If
            End If

        Catch oex As Generic.Log.LogSavedException
            ' This exception is already logged and is rethrown.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged remotely and wrapped.
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Works like the colegiados handler, but for column 6, the encargante percentage. It has no
    ''' m_bLanzarEvento guard around the message, and no style handler that reads
    ''' m_bErrorEnPorcentajesEncargantes is part of this class part.
    ''' </summary>
    Friend Sub GridEncargantesInfo_CurrentCellControlLostFocus()
        Try
            If m_oForm.GroupInformacion.DisplayMode = Gui.DisplayModes.Edit Then
                Dim oCurrentCell As GridCurrentCell = m_oForm.gridEncargantesInfo.CurrentCell

                If oCurrentCell.ColIndex = 6 Then ' Porcentaje Encargante
                    If oCurrentCell.Renderer.ControlValue IsNot DBNull.Value Then
                        If IsNumeric(oCurrentCell.Renderer.ControlValue) Then
                            ' The uncommitted editor value is checked as a Double in the range
                            ' from 0 to VALOR_PORCENTAJE_MAXIMO. A failing value is not committed.
                            If Not ValidaDatos(CStr(oCurrentCell.Renderer.ControlValue), "Double", 0, VALOR_PORCENTAJE_MAXIMO) Then
                                Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_ENCARGANTES_PORCENTAJE_INCORRECTO))
                                m_bErrorEnPorcentajesEncargantes = True
                            Else
                                ' The value is committed before CompruebaPorcentajesEncargantes,
                                ' so the totals check reads the edited percentage.
                                oCurrentCell.ConfirmChanges()
                                CompruebaPorcentajesEncargantes()
                            End If
                            m_oForm.gridEncargantesInfo.Refresh()
                        End If
                    End If
                Else
                    ' Columns other than 6 are committed without validation.
                    oCurrentCell.ConfirmChanges()
                    m_oForm.gridEncargantesInfo.Refresh()
                End If
            End If
        Catch oex As Generic.Log.LogSavedException
            ' This exception is already logged and is rethrown unchanged.
            Throw oex
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            ' Other errors are logged remotely and replaced by LogSavedException.
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

#End Region

End Class
