' Part of a form's code-behind that runs the building fee-scale calculation ("baremación") for a
' document and keeps the screen and the technical-data DataSet in step with it. Scale modules are
' loaded into m_dSetTipos through the client cache. SetDatosPreCalculo or
' ObtenerCoeficientesCaAplicacion set the update coefficients. BaremacionCalculoNormal then feeds
' the rescaled budget to BaremacionEdificacion and keeps its reference fees and per-phase result
' table. RellenarBaremacionControlesCalculados shows those results, and ActualizarDataSet writes
' them back into m_dSetDatosTecnicos before saving. Every method uses the same error pattern: a
' LogSavedException passes through unchanged, and any other exception is logged remotely once and
' replaced by a new LogSavedException.
Imports Generic
Imports Generic.Log
Imports Generic.ServiceComponents
Imports Generic.DataManager
Imports SolteVan.EvlaRex
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Arquitectos
Imports SolteVan.EvlaRex.GestionEconomica
Imports SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Avisos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Data
Imports System.Reflection

Partial Public Class FormObraOficialAportacionesCode

#Region "Miembros"

    'SharedMembersNombre BBDD--------------------------------------------------------------------------------------

#End Region

#Region "Constantes"

#End Region

#Region "Mensajes"

#End Region

#Region "Instanciar Tipos"

    ''' <summary>
    ''' Carga los tipos de la interface
    ''' </summary>
    Private Sub CargarTiposBaremacionSinIdioma()
        Try
            Dim oCache As New CacheBDCliente()
            ' Keeps only modules with a positive id and no end date, newest year first and then by
            ' module, so closed modules never reach the type lists.
            oCache.DameTabla(m_dSetTipos, "Tipos_Baremacion_Modulos", "Id_Modulo>0 And Fecha_Final is null order by ano desc, modulo")
        Catch elaEx As LogSavedException
            ' The error has already been logged further down, so it is rethrown as is to avoid a
            ' second log entry.
            Throw elaEx
        Catch ex As Exception
            ' Unexpected errors are written to the remote log here and turned into
            ' LogSavedException, so callers only ever see one exception type.
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Mostrar Confirmación"
    ''' <summary>
    ''' Muestra / oculta el mensaje / imagenes de confirmación de que el documento se guardo con éxito
    ''' </summary>
    Private Sub MostrarConfirmacionBaremacion(ByVal bMostrar As Boolean)
        Try
            ' The label and the picture are switched together, so the confirmation is either fully
            ' shown or fully hidden.
            m_oFrm.labelConfirmacion.Visible = bMostrar
            m_oFrm.pictureConfirmacion.Visible = bMostrar
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Carga Tipos Sin Idioma"
    ''' <summary>
    ''' Carga los varios tipos que no se quieren traducir
    ''' </summary>
    Private Sub CargarTiposSinIdioma()
        Try
            ' Only the scale module types are loaded without translation; other type lists come
            ' from elsewhere in the class.
            CargarTiposBaremacionSinIdioma()

        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Métodos de negocio"

    ''' <summary>
    ''' Comprueba si hay datos de calculo para ejecutar el cálculo del Baremo
    ''' </summary>
    Private Function SetDatosPreCalculo(ByVal dCa As Double, ByVal dCaAnual As Double, ByVal dPmb As Double, ByVal dHr As Double) As Boolean
        Dim oBaremacionEdificacion As BaremacionEdificacion
        Dim aDrTablaCalculo() As DataRow
        Try

            oBaremacionEdificacion = New BaremacionEdificacion
            ' A value of -1 means "keep the current field". For example, SetDatosPreCalculo(-1,
            ' 1.2, -1, -1) changes only m_dCaAnual and leaves Ca, PMb and Hr as they were.
            If dCa <> -1 Then
                m_dCa = dCa
            End If
            If dCaAnual <> -1 Then
                m_dCaAnual = dCaAnual
            End If
            If dPmb <> -1 Then
                m_dPMb = dPmb
            End If
            If dHr <> -1 Then
                m_dHr = dHr
            End If

            If m_iTipo = 3 Then
                m_dPMb = m_dPMb
            End If

            ' The entry coefficient is filled once from the coefficient in force today, and only
            ' while it is still zero. It is later the divisor for PMb_Entrada in
            ' BaremacionCalculoNormal.
            If m_dCaAnualEntrada = 0 Then
                m_dCaAnualEntrada = oBaremacionEdificacion.dCalcula_CoefActualizacionVigente(Now)
            End If
            ' The calculation may run only when both coefficients are positive, because
            ' m_dPMbActual is PMb·CaAnual/Ca. With Ca = 0 the division would give no usable
            ' budget.
            If m_dCaAnual > 0 And m_dCa > 0 Then
                Return True
            Else
                Return False
            End If
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBaremacionEdificacion = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Calculo en pantalla segun el modo en que nos encontremos
    ''' </summary>
    Private Function RecalcularEnPantalla()
        Try
            ' Type 1 is the fees mode and recalculates and edits fees. Every other type
            ' recalculates the technical data and goes into scale editing.
            Select Case m_iTipo
                Case 1
                    MenuReCalcularHonorariosEdificacion()
                    ModoEdicionHonorarios()
                Case Else
                    MenuReCalcularDatosTecnicosEdificacion()
                    ModoEdicionBaremacion()
            End Select

        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Obtiene los coeficientes necesarios para el cálculo de baremo
    ''' </summary>
    Private Sub ObtenerCoeficientesCaAplicacion(ByVal dFechaEntradaDoc As DateTime)
        Dim oBaremacionEdificacion As BaremacionEdificacion
        Try
            oBaremacionEdificacion = New BaremacionEdificacion

            ' Ca depends on the document's entry date, while CaAnual is the coefficient in force
            ' on today's date.
            m_dCa = oBaremacionEdificacion.dCalcula_CoefActualizacionDireccion(dFechaEntradaDoc)
            If dFechaEntradaDoc.Year > Now.Year Then
                m_dCaAnual = oBaremacionEdificacion.dCalcula_CoefActualizacionVigente(Now)
            Else
                m_dCaAnual = oBaremacionEdificacion.dCalcula_CoefActualizacionVigente(Now)
            End If
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBaremacionEdificacion = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Cálculo del Barema, debido a ello se realizan todos los cálculos que dependen de estos bean
    ''' </summary>
    Private Sub BaremacionCalculoNormal()
        Dim oBaremacionEdificacion As BaremacionEdificacion
        Dim oSet As DataSet

        Try
            ' Nothing is recalculated unless the initial calculation data are present. Previous
            ' results in m_dPMb*, m_dHonorariosReferencia and m_dTableResultadoFases then stay as
            ' they were.
            If m_bDatosCalculoIniciales Then
                oSet = m_dSetDatosTecnicos
                oBaremacionEdificacion = New BaremacionEdificacion
                ' Budget brought to today's value, then turned back into entry-table terms. For
                ' example, PMb 100000 with CaAnual 1.2 and Ca 1.0 gives PMbActual 120000.00. With
                ' CaAnualEntrada 1.5 that gives PMbEntrada 80000.00. The second step divides the
                ' already rounded value.
                m_dPMbActual = Utilities.Round(m_dPMb * m_dCaAnual / m_dCa, 2)
                m_dPMbEntrada = Utilities.Round(m_dPMbActual / m_dCaAnualEntrada, 2)

                ' The application budget is the current budget without further change. Both it and
                ' the entry budget must be set on the calculator before Barema runs.
                m_dPMbAplicacion = m_dPMbActual
                oBaremacionEdificacion.dPresupuestoAplicacion = m_dPMbAplicacion
                oBaremacionEdificacion.dPresupuestoEntradaTabla = m_dPMbEntrada

                ' The calculator works on the document's own phase rows taken from the
                ' technical-data DataSet.
                oBaremacionEdificacion.dTableFases = oSet.Tables("Baremacion_Fases")

                ' Barema fills dHonorariosReferencia and dTableResultadoBaremacionFases, which are
                ' read only after this call.
                oBaremacionEdificacion.Barema(m_iIdDocumento, m_dFactorNuevoBaremo)

                m_dHonorariosReferencia = oBaremacionEdificacion.dHonorariosReferencia

                m_dTableResultadoFases = oBaremacionEdificacion.dTableResultadoBaremacionFases
                oSet = Nothing
            End If

        Catch elaEx As LogSavedException
            ' Clearing the flag on failure makes ComprobarSiPodemosGuardarBaremacionInicial
            ' disable saving until the calculation succeeds again.
            m_bDatosCalculoIniciales = False
            Throw elaEx
        Catch ex As Exception
            m_bDatosCalculoIniciales = False
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBaremacionEdificacion = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Adds up column 7 (the fee amount, shown with monetary format in the grid) over the result
    ''' rows of one phase. The function's own name is the accumulator, so it starts at 0, and a
    ''' phase with no rows returns 0.
    ''' </summary>
    Private Function bDameHonorariosFase(ByVal iIdFase As Integer) As Double
        Dim aDrDatosFase() As DataRow
        Dim iIntDatosFase As Integer
        Try
            ' The filter is built by concatenating the integer id, so it gives an exact numeric
            ' match on Fase_Edificacion.
            aDrDatosFase = m_dTableResultadoFases.Select("Fase_Edificacion=" & iIdFase.ToString)
            For iIntDatosFase = 0 To aDrDatosFase.GetLength(0) - 1
                bDameHonorariosFase += aDrDatosFase(iIntDatosFase).Item(7)
            Next
            Return bDameHonorariosFase
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Función que calcula e inserta una fase afectada
    ''' </summary>
    ''' <param name="iIdFase">Fase a calcular</param>
    ''' <param name="dTableResultadoFases">Datos de la fita</param>
    ''' <returns>Valor de la fase calculada</returns>
    Private Function dInsertaFaseAfectadaEnTableResultadosFases(ByVal iIdFase As Integer, ByVal dTableResultadoFases As DataTable) As Double
        Dim aDrDatosFase() As DataRow
        Dim iIntDatosFase As Integer
        Dim iIntCol As Integer
        Dim dHonorarios As Double
        Dim drFila As DataRow

        Try
            ' Rows are matched in the table that is passed in, but the copies go into
            ' m_dTableResultadoFases. A DataRow cannot be added to a table other than its own, so
            ' a new row is created in the destination.
            aDrDatosFase = dTableResultadoFases.Select("Fase_Edificacion=" & iIdFase.ToString)
            For iIntDatosFase = 0 To aDrDatosFase.GetLength(0) - 1
                ' The returned value is the total of column 7 over the copied rows of this phase,
                ' or 0 when none match.
                dHonorarios += aDrDatosFase(iIntDatosFase).Item(7)
                'Cambio colección referenciada a colección clonada para evitar Exceeding Acceptable Completion Time
                drFila = m_dTableResultadoFases.NewRow()
                ' Values are copied by position, so the destination table needs at least as many
                ' columns, in the same order, as the source table.
                For iIntCol = 0 To dTableResultadoFases.Columns.Count - 1
                    drFila(iIntCol) = aDrDatosFase(iIntDatosFase)(iIntCol)
                Next
                m_dTableResultadoFases.Rows.Add(drFila)
            Next
            Return dHonorarios
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region "Rellenar Baremancion Controles Calculados"

    ''' <summary>
    ''' Rellena los controles calculados por el cálculo del baremo
    ''' </summary>
    Private Sub RellenarBaremacionControlesCalculados()
        Try
            ' Event handlers are told to ignore changes while the boxes are filled in code, so
            ' setting them does not trigger another recalculation.
            m_bLanzarEventos = False

            m_oFrm.textboxCa.DecimalNumber = m_dCa
            m_oFrm.textboxCaAnual.DecimalNumber = m_dCaAnual
            m_oFrm.textboxPmbActual.DecimalNumber = m_dPMbActual
            m_oFrm.textBoxPmbAplicacion.DecimalNumber = m_dPMbAplicacion
            m_oFrm.textBoxPmbEntrada.DecimalNumber = m_dPMbEntrada

            m_oFrm.textboxHonorariosRec.DecimalNumber = m_dHonorariosReferencia

            ' Final fees start out equal to the reference fees. The user may then change them, and
            ' HonorariosEditablesToDataSet reads them back.
            m_oFrm.textboxHonorariosFinales.DecimalNumber = m_dHonorariosReferencia

            ' The grid is rebound only when a calculation has produced a phase result table.
            If Not IsNothing(m_dTableResultadoFases) Then
                RellenarGridFases(m_dTableResultadoFases)
            End If

            m_bLanzarEventos = True
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "DataSet"

    ''' <summary>
    ''' Actualiza el DataSet en cada campo de la pantalla de edificación
    ''' </summary>
    Private Sub ActualizarDataSet()
        Try
            ' Order matters. BaremacionToDataSet adds the Baremacion_Honorarios row when none
            ' exists, and HonorariosEditablesToDataSet writes the user-edited fees only when that
            ' row is present.
            BaremacionToDataSet()
            HonorariosEditablesToDataSet()
        Catch elaEx As LogSavedException
            ' Rolls back every pending change in the DataSet, so no half-written scale stays in
            ' it.
            m_dSetDatosTecnicos.RejectChanges()
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Cargamos el baremo en el DataSet
    ''' </summary>
    Private Sub BaremacionToDataSet()

        Dim drFase As DataRow

        Dim iIntFila As Integer
        Dim oSet As DataSet
        Try
            oSet = m_dSetDatosTecnicos
            ' Row 0 of Baremacion_Documents must already exist, because the document is marked as
            ' a normal scale calculation there.
            oSet.Tables("Baremacion_Documentos").Rows(0).Item(ID_TIPO_BAREMACION) = Utilidades.TipoBaremacion.Normal

            ' With an existing budget row, row 0 is updated in place. Otherwise a new row is
            ' added, keyed by expediente and document. In both cases the module id is cleared to
            ' DBNull.
            If m_bHayPresupuestos Then
                oSet.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("PMb") = m_dPMbActual
                oSet.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("PMb_Entrada") = m_dPMbEntrada
                oSet.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("PMb_Aplicacion") = m_dPMbAplicacion

                oSet.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("Ca") = m_dCa
                oSet.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item("Ca_Anual") = m_dCaAnual
                oSet.Tables("BAREMACION_PRESUPUESTOS").Rows(0).Item(ID_MODULO) = DBNull.Value
            Else

                drFase = oSet.Tables("BAREMACION_PRESUPUESTOS").NewRow()
                drFase.Item("Id_Expediente") = m_iIdExpediente
                drFase.Item("Id_Documento") = m_iIdDocumento
                drFase.Item("PMb") = m_dPMbActual
                drFase.Item("PMb_Entrada") = m_dPMbEntrada
                drFase.Item("PMb_Aplicacion") = m_dPMbAplicacion

                drFase.Item("Ca") = m_dCa
                drFase.Item("Ca_Anual") = m_dCaAnual
                drFase.Item(ID_MODULO) = DBNull.Value
                oSet.Tables("BAREMACION_PRESUPUESTOS").Rows.Add(drFase)
            End If

            If m_bHayHonorarios Then
                ' While fees are being edited, the stored reference fee is kept instead of being
                ' overwritten by the recalculated one.
                If Not m_bEditandoHonorarios Then
                    oSet.Tables("Baremacion_Honorarios").Rows(0).Item("Honorarios_Referencia") = m_dHonorariosReferencia
                End If
            Else
                drFase = oSet.Tables("Baremacion_Honorarios").NewRow()
                drFase.Item("Id_Expediente") = m_iIdExpediente
                drFase.Item("Id_Documento") = m_iIdDocumento
                drFase.Item("Honorarios_Referencia") = m_dHonorariosReferencia
                oSet.Tables("Baremacion_Honorarios").Rows.Add(drFase)
            End If

            ' Phase results are copied only when phases exist and the mode is not fees (type 1).
            ' Otherwise every phase row is removed from the DataSet.
            If m_bHayFases And (m_iTipo <> 1) Then

                Dim nFasesBaremacion As Integer
                ' The loop upper bound is the row count minus one, so an empty phase table skips
                ' the loop.
                nFasesBaremacion = oSet.Tables("Baremacion_Fases").Rows.Count - 1

                ' TIPO ACUMULADO SIN EDITAR
                For iIntFila = 0 To nFasesBaremacion
                    If Not m_dTableResultadoFases Is Nothing Then

                        ' Columns 4 to 7 are copied by position from the result row with the same
                        ' index. The result table must therefore hold at least as many rows, in
                        ' the same order, as Baremacion_Fases.
                        oSet.Tables("Baremacion_Fases").Rows(iIntFila).Item(4) = m_dTableResultadoFases.Rows(iIntFila).Item(4)
                        oSet.Tables("Baremacion_Fases").Rows(iIntFila).Item(5) = m_dTableResultadoFases.Rows(iIntFila).Item(5)
                        oSet.Tables("Baremacion_Fases").Rows(iIntFila).Item(6) = m_dTableResultadoFases.Rows(iIntFila).Item(6)
                        oSet.Tables("Baremacion_Fases").Rows(iIntFila).Item(7) = m_dTableResultadoFases.Rows(iIntFila).Item(7)

                    Else
                        ' MODO ACUMULADO Y EDICIÓN

                    End If
                Next
            Else
                oSet.Tables("Baremacion_Fases").Rows.Clear()
            End If

            oSet = Nothing
        Catch elaEx As LogSavedException
            m_dSetDatosTecnicos.RejectChanges()
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try

    End Sub

#End Region

#Region "Rellenar Grid Fases"

    ''' <summary>
    ''' Rellena el grid de fases con los resultados
    ''' </summary>
    Private Sub RellenarGridFases(ByVal dTable As DataTable)
        Dim oGrid As Gui.Forms.WinDataGrid

        Try
            oGrid = m_oFrm.GridFases
            ' Layout is suspended while binding and styling, and resumed only after the language
            ' change, so the grid redraws once.
            oGrid.SuspendLayout()
            ' The grid only displays results: adding, editing and removing rows are all turned
            ' off, and every column is made non-clickable further down.
            oGrid.EnableAddNew = False
            oGrid.EnableEdit = False
            oGrid.EnableRemove = False

            oGrid.Bind(dTable)
            oGrid.SetColumnCellType(0, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(1, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            ' Columns 2 and 3 are combo cells, so the phase id can be shown as the name and as the
            ' short name looked up in the phase types table.
            oGrid.SetColumnCellType(2, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(3, Gui.Forms.WinDataGrid.CellTypes.ComboBox)
            oGrid.SetColumnCellType(4, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(5, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(6, Gui.Forms.WinDataGrid.CellTypes.TextBox)
            oGrid.SetColumnCellType(7, Gui.Forms.WinDataGrid.CellTypes.TextBox)

            ' Columns 5 and 7 use the monetary format and column 6 uses the coefficient format.
            ' The fee sums elsewhere read column 7.
            oGrid.Binder.InternalColumns(7).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            oGrid.Binder.InternalColumns(5).StyleInfo.Format = FORMATO_GRID_CELDA_MONETARIA
            oGrid.Binder.InternalColumns(6).StyleInfo.Format = FORMATO_GRID_CELDA_CoeficienteC

            oGrid.Binder.InternalColumns(0).StyleInfo.Clickable = False
            oGrid.Binder.InternalColumns(1).StyleInfo.Clickable = False
            oGrid.Binder.InternalColumns(2).StyleInfo.Clickable = False
            oGrid.Binder.InternalColumns(3).StyleInfo.Clickable = False
            oGrid.Binder.InternalColumns(4).StyleInfo.Clickable = False
            oGrid.Binder.InternalColumns(5).StyleInfo.Clickable = False
            oGrid.Binder.InternalColumns(6).StyleInfo.Clickable = False
            oGrid.Binder.InternalColumns(7).StyleInfo.Clickable = False

            oGrid.Binder.InternalColumns(2).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_FASES)
            oGrid.Binder.InternalColumns(2).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_FASES).Columns(NOMBRE).ColumnName
            ' Both lookup columns are keyed on the qualified Id_Fase column of TIPOS_FASES, so the
            ' bound phase id must exist in that table to show a name.
            oGrid.Binder.InternalColumns(2).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_FASES).Columns(TIPOS_FASES & ".Id_Fase").ColumnName

            oGrid.Binder.InternalColumns(3).StyleInfo.DataSource = m_dSetTipos.Tables(TIPOS_FASES)
            oGrid.Binder.InternalColumns(3).StyleInfo.DisplayMember = m_dSetTipos.Tables(TIPOS_FASES).Columns(NOMBRE_CORTO).ColumnName
            oGrid.Binder.InternalColumns(3).StyleInfo.ValueMember = m_dSetTipos.Tables(TIPOS_FASES).Columns(TIPOS_FASES & ".Id_Fase").ColumnName

            ' Hides the column range from 1 to 2.
            oGrid.SetColHidden(1, 2, True)
            oGrid.AllowResizeToFit = False
            oGrid.SetColWidth(3, 3, 180)
            oGrid.SetColWidth(6, 6, 50)
            oGrid.SetColWidth(5, 5, 30)
            oGrid.SetColWidth(4, 4, 50)
            oGrid.SetColWidth(8, 8, 85)


            ' Column headers are translated after binding through the shared resource manager.
            oGrid.ChangeLanguage(Generic.Resources.ResourcesPool.Manager)
            oGrid.ResumeLayout()

            oGrid = Nothing
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

#End Region

#Region "Comprobar si podemos guardar la baremacion inicial"

    ''' <summary>
    ''' Método que nos dice si podemos guardar la baremacion inicial
    ''' </summary>
    Private Sub ComprobarSiPodemosGuardarBaremacionInicial()
        Try
            ' Without initial calculation data, saving is disabled. The warning about the missing
            ' module or municipality appears only when documents exist.
            If Not m_bDatosCalculoIniciales Then
                If m_bHayDocumentos Then
                    Gui.Forms.WinMsgForm.ShowMsg(Generic.Resources.ResourcesPool.GetString(m_MESSAGE_MODULO_MUNICIPIO_EMPTY))
                    ' Brings the form back to the front after the message box closes.
                    m_oFrm.Focus()
                    m_oFrm.Show()
                End If
                m_oFrm.buttonGuardar.Enabled = False
            Else
                m_oFrm.buttonGuardar.Enabled = True
            End If
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub

#End Region

#Region "HonorariosEditables"

    ''' <summary>
    ''' Transfiere a los honorarios editables a sus datatables
    ''' </summary>
    Private Sub HonorariosEditablesToDataSet()
        Dim oSet As DataSet

        Try
            oSet = m_dSetDatosTecnicos
            ' Editable fees are written only when a fees row exists. ActualizarDataSet makes sure
            ' of this by running BaremacionToDataSet first.
            If oSet.Tables("Baremacion_Honorarios").Rows.Count > 0 Then
                ' A blank box leaves the stored value untouched. A non-blank box is written only
                ' when the stored value is DBNull or differs, so an equal value causes no
                ' assignment.
                If m_oFrm.textboxHonorariosFinales.Text.Trim() <> "" Then
                    If oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") Is DBNull.Value OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") <> m_oFrm.textboxHonorariosFinales.DecimalNumber OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") Is DBNull.Value Then oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Finales") = m_oFrm.textboxHonorariosFinales.DecimalNumber
                End If


                If m_oFrm.textboxHonorariosReales.Text.Trim() <> "" Then
                    If oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") Is DBNull.Value OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") <> m_oFrm.textboxHonorariosReales.DecimalNumber OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") Is DBNull.Value Then oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Reales") = m_oFrm.textboxHonorariosReales.DecimalNumber
                End If


                If m_oFrm.textboxHonorariosRec.Text.Trim() <> "" Then
                    If oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Referencia") Is DBNull.Value OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Referencia") <> m_oFrm.textboxHonorariosRec.DecimalNumber OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Referencia") Is DBNull.Value Then oSet.Tables("Baremacion_Honorarios").Rows(0)("Honorarios_Referencia") = m_oFrm.textboxHonorariosRec.DecimalNumber
                End If

                ' A selected reason is stored when it differs. With no selection, a stored reason
                ' is cleared to DBNull, and an empty cell is left alone.
                If Not m_oFrm.comboMotivo.SelectedValue Is Nothing Then
                    If oSet.Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") Is DBNull.Value OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") <> m_oFrm.comboMotivo.SelectedValue OrElse oSet.Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") Is DBNull.Value Then oSet.Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") = m_oFrm.comboMotivo.SelectedValue
                Else
                    If oSet.Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") IsNot DBNull.Value Then oSet.Tables("Baremacion_Honorarios").Rows(0)("Id_Motivo") = DBNull.Value
                End If

            End If
            oSet = Nothing
        Catch elaEx As LogSavedException
            ' As in ActualizarDataSet, a logged failure discards all pending DataSet changes.
            m_dSetDatosTecnicos.RejectChanges()
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try


    End Sub


    ''' <summary>
    '''  Inserta un estado de Baremación Confirmada
    ''' </summary>
    Private Sub InsertarEstadoBaremacionConfirmada()
        Dim oBDDocumento As SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
        Try
            oBDDocumento = New SolteVan.ComponentesDeServidor.RegistroDocumental.Documento
            ' Records the Baremado state for this document and expediente, passing the connected
            ' user as the only element of the user array.
            oBDDocumento.InsertarEstadoDocumento(m_iIdDocumento, m_iIdExpediente, SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosDocumento.Baremado, New String() {EstadoDeUsuario.UsuarioConectado})
        Catch elaEx As LogSavedException
            Throw elaEx
        Catch ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBDDocumento = Nothing
        End Try


    End Sub
#End Region

End Class
