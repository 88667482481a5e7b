Imports System.Configuration
Imports System.Data.OleDb
Imports System.Data.SqlClient

Imports Generic.Log
Imports Generic.Log.Client.LogClient
Imports Generic.Log.LogSavedException
Imports Generic.ServiceComponents
Imports Generic.ServiceComponents.Utilities
Imports Generic.Databases
Imports Generic.DataManager

Imports SolteVan.EvlaRex
Imports Seguridad = SolteVan.EvlaRex.Seguridad
Imports Entidades = SolteVan.EvlaRex.Entidades
Imports InformesEImpresion = SolteVan.EvlaRex.InformesEImpresion
Imports SolteVan.EvlaRex.Avisos
Imports Arquitectos = SolteVan.EvlaRex.Arquitectos
Imports GestionEconomica = SolteVan.EvlaRex.GestionEconomica

Imports CE = SolteVan.ComponentesDeServidor.Entidades
Imports CArquitectos = SolteVan.ComponentesDeServidor.Arquitectos
Imports CGestionEconomica = SolteVan.ComponentesDeServidor.GestionEconomica
Imports CSeguridad = SolteVan.ComponentesDeServidor.Seguridad
Imports CAvisos = SolteVan.ComponentesDeServidor.Avisos
Imports CRegistroDocumental = SolteVan.ComponentesDeServidor.RegistroDocumental

Imports System.windows.Forms

Imports Gui.WinControls.ListView.CListView
Imports Gui.FormsC.MessageBoxC.MessageBoxC
Imports Syncfusion.Windows.Forms.Grid

Partial Public Class FormDatosTecnicosEdificacionCode

    'Para la baremacion
    'Para almacenar los datos si hay documentos anteriores y hay que recalcular con la nueva superficie

    'Para el calculo al modificar el doc

    ' Nombre de banco de datos y tablas

#Region "Rutinas de baremacion y calculo que se me ocurren"

#Region "Baremacion iniciales"

#Region "Baremacion Calculo Basico Modificado"
    ''' <summary>
    ''' El presupuesto de aplicacion de las tablas se calcula con la superficie del documento anterior.
    ''' Los honorarios se calculan obteniendo los honorarios con la superficie actual y 
    ''' despues se descuentan los honorarios de la superficie del documento anterior.
    ''' En los documento modificados, los modulos baremacion se calculan con la ca anual de la entrada del documento referencia que se modifica,
    ''' en el resto con la ultima ca anual de los modulos, y el modulo de aplicacion con la ca anual en la entrada del documento que se requiere 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BaremacionCalculoBasicoModificado()
        Dim oBaremacionEdificacion As BaremacionEdificacion
        Try
            Dim iIdDocumentoAnterior As Integer
            Dim dPresupuestoEntradaTabla, dPresupuestoAplicacionTabla As Double
            Dim dPresupuestoEntrada, dPresupuestoAplicacion, dMcAnterior, dMcActual As Double
            Dim dFases As DataTable
            Dim dr As DataRow
            Dim dDataSet As DataSet
            Dim dHonorariosIniciales, dHonorariosUltimos As Double
            Dim dSuperficieActual, dSuperficieAnterior As Double

            oBaremacionEdificacion = New BaremacionEdificacion
            ' The module is looked up for today, regardless of the entry date.
            Dim drModulo As DataRow = oBaremacionEdificacion.dGetModuloAplicacion(Now(), -1)
            dDataSet = m_dSetDatosTecnicos


            If m_bDatosCalculoIniciales Then
                ' Nothing is recalculated without initial calculation data and at least one
                ' earlier document. In that case the m_ fields keep their earlier values.
                If Not m_iArraylistDocumentos Is Nothing AndAlso m_iArraylistDocumentos.Count > 0 Then
                    'Para el presupuesto de aplicacion de las tablas usamos la superficie del doc. ant
                    iIdDocumentoAnterior = CType(m_iArraylistDocumentos(0), Integer)

                    dMcActual = dDameMcEnDocumento(m_iIdDocumento)
                    dMcAnterior = dDameMcEnDocumentosAnteriores(iIdDocumentoAnterior)

                    dSuperficieActual = dDameSuperficieEnDocumento()
                    dSuperficieAnterior = dDameSuperficieEnDocumentoAnterior(iIdDocumentoAnterior)

                    'Miramos si es mayor o menor que la fecha de aplicacion del FactorNuevoBaremo
                    If m_dFechaEntradaDocAnterior >= m_dtFechaInicialNuevoBaremo Then
                        ' The factor comes from the FactorNuevoBaremo app setting and is
                        ' converted with VB's culture-aware conversion, so its decimal
                        ' separator must match the running culture. Entry dates before
                        ' m_dtFechaInicialNuevoBaremo use factor 1.
                        m_dFactorNuevoBaremo = CType(ConfigurationSettings.AppSettings("FactorNuevoBaremo"), Double)
                    Else
                        m_dFactorNuevoBaremo = 1
                    End If
                    'Si la superficie es distinta guardamos los datos del anterior para en la baremacion actual 
                    'sobreescribir el presupuesto, las condiciones, etc.
                    If dSuperficieActual <> dSuperficieAnterior Then
                        ' These are snapshotted only when the rounded surfaces differ. When
                        ' they are equal, the DocAnterior fields keep whatever they already
                        ' held. The module stored is the one looked up for today, not for the
                        ' previous entry date.
                        m_dCaDocAnterior = m_dCa
                        m_dCaAnualDocAnterior = m_dCaAnual
                        m_dCaAnualEntradaDocAnterior = m_dCaAnual
                        m_dRowModuloDocAnterior = drModulo
                    End If
                    ' The table budgets use the previous document's Mc with the stored
                    ' DocAnterior Ca values and module. Example: Mc 100, Modulo 500, annual
                    ' entry Ca 1.25 gives 100 * 500 / 1.25 = 40000. With annual Ca 1.2 and Ca
                    ' 1.6, the application budget is 100 * 500 * 1.2 / 1.6 = 37500. These are
                    ' Double divisions, so a zero Ca yields Infinity or NaN rather than an
                    ' exception.
                    dPresupuestoEntradaTabla = Round(dMcAnterior * m_dRowModuloDocAnterior(MODULO) / m_dCaAnualEntradaDocAnterior, 2)
                    dPresupuestoAplicacionTabla = Round(dMcAnterior * m_dRowModuloDocAnterior(MODULO) * m_dCaAnualDocAnterior / m_dCaDocAnterior, 2)

                    'Guardamos las fases de baremacion del anterior para pasarlas por parametro. Sin estas todas las fases que se
                    'introduzcan se aplican a la superficie, siendo incorrecto el resultado
                    dFases = dDataSet.Tables("Baremacion_Fases_Anteriores").Clone
                    ' Only phases of the previous document that are also selected for the
                    ' current document are kept. Without this filter, every phase would be
                    ' charged against the previous surface. Clone copies the schema only, so
                    ' dFases starts empty.
                    For Each dr In dDataSet.Tables("Baremacion_Fases_Anteriores").Rows
                        If dr("id_documento") = iIdDocumentoAnterior Then
                            If dDataSet.Tables("Baremacion_Fases").Select("fase_edificacion=" & dr("fase_edificacion")).GetLength(0) > 0 Then
                                ' Adding ItemArray creates a new row. A DataRow that already
                                ' belongs to another table cannot be added directly.
                                dFases.Rows.Add(dr.ItemArray)
                            End If
                        End If
                    Next

                    ' The current document's entry date and period are used even for the
                    ' previous document's calculation.
                    oBaremacionEdificacion.dtFechaEntrada = m_dFechaEntrada
                    oBaremacionEdificacion.iPeriodo = m_iPeriodo
                    oBaremacionEdificacion.dTableFases = dFases
                    oBaremacionEdificacion.dPresupuestoEntradaTabla = dPresupuestoEntradaTabla
                    oBaremacionEdificacion.dPresupuestoAplicacion = dPresupuestoAplicacionTabla
                    oBaremacionEdificacion.Barema(iIdDocumentoAnterior, m_dFactorNuevoBaremo)
                    dHonorariosIniciales = oBaremacionEdificacion.dHonorariosReferencia
                    dFases = oBaremacionEdificacion.dTableResultadoBaremacionFases

                    'Ahora hacemos la baremacion entre la fecha de entrada y hoy
                    If Not m_dSetDatosTecnicos Is Nothing AndAlso IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)!Fecha_Entrada, Now()) >= m_dtFechaInicialNuevoBaremo Then
                        m_dFactorNuevoBaremo = CType(ConfigurationSettings.AppSettings("FactorNuevoBaremo"), Double)
                    Else
                        m_dFactorNuevoBaremo = 1
                    End If

                    dPresupuestoEntrada = Round(dMcActual * drModulo(MODULO) / m_dCaAnualEntrada, 2)
                    dPresupuestoAplicacion = Round(dMcActual * drModulo(MODULO) * m_dCaAnual / m_dCa, 2)

                    ' The same instance is reused, so it is reset before the current
                    ' document's inputs are set. The previous document's budgets and phases
                    ' must not carry over.
                    oBaremacionEdificacion.Reset()
                    oBaremacionEdificacion.dtFechaEntrada = m_dFechaEntrada
                    oBaremacionEdificacion.iPeriodo = m_iPeriodo
                    oBaremacionEdificacion.dTableFases = dDataSet.Tables("Baremacion_Fases")
                    oBaremacionEdificacion.dPresupuestoAplicacion = dPresupuestoAplicacion
                    oBaremacionEdificacion.dPresupuestoEntradaTabla = dPresupuestoEntrada
                    oBaremacionEdificacion.Barema(m_iIdDocumento, m_dFactorNuevoBaremo)
                    dHonorariosUltimos = oBaremacionEdificacion.dHonorariosReferencia
                    m_dTableResultadoFases = oBaremacionEdificacion.dTableResultadoBaremacionFases

                    ' The budget fields shown are those of the previous document's surface,
                    ' not the current one. The current-surface budgets only feed the second
                    ' Barema call.
                    m_dPMbActual = dPresupuestoAplicacionTabla
                    m_dPMbAplicacion = dPresupuestoAplicacionTabla
                    m_dPMbEntrada = dPresupuestoEntradaTabla

                    'Los honorarios vienen de calcular con la superficie actual y quitar los honorarios con la superficie anterior
                    m_dHonorariosReferencia = dHonorariosUltimos - dHonorariosIniciales
                    m_iIdTipoMotivo = -1
                    ' The fee floor is 600 times the annual Ca. With m_dCaAnual = 1.2 the
                    ' floor is 720, so a difference of 500 becomes 720. A negative difference,
                    ' from a smaller new surface, is raised to the floor as well. Motive 10
                    ' marks that the floor was applied. Motive -1 means it was not, and the
                    ' form then clears comboMotivo.
                    If m_dHonorariosReferencia < 600 * m_dCaAnual Then
                        m_dHonorariosReferencia = 600 * m_dCaAnual
                        m_iIdTipoMotivo = 10
                    End If
                End If

            End If


            dDataSet = Nothing

        Catch exSaved As LogSavedException
            ' Only this path clears the flag, so ActualizarDataSet then skips
            ' CalculoToDataSet. Other exceptions are logged once and rethrown as
            ' LogSavedException without touching the flag.
            m_bDatosCalculoIniciales = False
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBaremacionEdificacion = Nothing
        End Try
    End Sub
#End Region

#Region "Baremacion Calculo Ejecucion Modificado"
    ''' <summary>
    ''' El presupuesto de aplicacion de las tablas se calcula con la superficie del documento anterior.
    ''' Los honorarios se calculan obteniendo los honorarios con la superficie actual y 
    ''' despues se descuentan los honorarios de la superficie anterior.
    ''' En los documento modificados, los modulos baremacion se calculan con la ca anual de la entrada del documento referencia que se modifica,
    ''' en el resto con la ultima ca anual de los modulos, y el modulo de aplicacion con la ca anual en la entrada del documento que se requiere 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BaremacionCalculoEjecucionModificado()
        Dim oBaremacionEdificacion As BaremacionEdificacion
        Try
            Dim iIdDocumentoAnterior As Integer
            Dim dPresupuestoEntradaTabla, dPresupuestoAplicacionTabla As Double
            Dim dPresupuestoEntrada, dPresupuestoAplicacion As Double
            Dim dFases As DataTable
            Dim dr As DataRow
            Dim dDataSet As DataSet
            Dim dHonorariosIniciales, dHonorariosUltimos As Double
            Dim dMcAnterior, dMcActual As Double


            oBaremacionEdificacion = New BaremacionEdificacion
            Dim drModulo As DataRow = oBaremacionEdificacion.dGetModuloAplicacion(Now(), -1)
            dDataSet = m_dSetDatosTecnicos


            If m_bDatosCalculoIniciales Then
                If Not m_iArraylistDocumentos Is Nothing AndAlso m_iArraylistDocumentos.Count > 0 Then
                    'Para el presupuesto de aplicacion de las tablas usamos la superficie del doc. ant
                    iIdDocumentoAnterior = CType(m_iArraylistDocumentos(0), Integer)
                    dMcActual = dDameMcEnDocumento(m_iIdDocumento)
                    dMcAnterior = dDameMcEnDocumentosAnteriores(iIdDocumentoAnterior)

                    'Miramos si es mayor o menor que la fecha de aplicacion del FactorNuevoBaremo
                    If m_dFechaEntradaDocAnterior >= m_dtFechaInicialNuevoBaremo Then
                        m_dFactorNuevoBaremo = CType(ConfigurationSettings.AppSettings("FactorNuevoBaremo"), Double)
                    Else
                        m_dFactorNuevoBaremo = 1
                    End If

                    'Para el presupuesto de aplicacion de las tablas usamos la superficie del doc. ant
                    dPresupuestoEntradaTabla = Round(dMcAnterior * m_dRowModuloDocAnterior(MODULO) / m_dCaAnualEntradaDocAnterior, 2)
                    dPresupuestoAplicacionTabla = Round(dMcAnterior * m_dRowModuloDocAnterior(MODULO) * m_dCaAnualDocAnterior / m_dCaDocAnterior, 2)

                    'Guardamos las fases de baremacion del anterior para pasarlas por parametro. Sin estas todas las fases que se
                    'introduzcan se aplican a la superficie, siendo incorrecto el resultado
                    dFases = dDataSet.Tables("Baremacion_Fases_Anteriores").Clone
                    For Each dr In dDataSet.Tables("Baremacion_Fases_Anteriores").Rows
                        If dr("id_documento") = iIdDocumentoAnterior Then
                            If dDataSet.Tables("Baremacion_Fases").Select("fase_edificacion=" & dr("fase_edificacion")).GetLength(0) > 0 Then
                                dFases.Rows.Add(dr.ItemArray)
                            End If
                        End If
                    Next


                    oBaremacionEdificacion.dtFechaEntrada = m_dFechaEntrada
                    oBaremacionEdificacion.iPeriodo = m_iPeriodo
                    oBaremacionEdificacion.dTableFases = dFases
                    oBaremacionEdificacion.dPresupuestoEntradaTabla = dPresupuestoEntradaTabla
                    oBaremacionEdificacion.dPresupuestoAplicacion = dPresupuestoAplicacionTabla
                    oBaremacionEdificacion.Barema(iIdDocumentoAnterior, m_dFactorNuevoBaremo)
                    dHonorariosIniciales = oBaremacionEdificacion.dHonorariosReferencia
                    dFases = oBaremacionEdificacion.dTableResultadoBaremacionFases


                    'Ahora hacemos la baremacion entre la fecha de entrada y hoy
                    If Not m_dSetDatosTecnicos Is Nothing AndAlso IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)!Fecha_Entrada, Now()) >= m_dtFechaInicialNuevoBaremo Then
                        m_dFactorNuevoBaremo = CType(ConfigurationSettings.AppSettings("FactorNuevoBaremo"), Double)
                    Else
                        m_dFactorNuevoBaremo = 1
                    End If

                    ' The instance is reset before reuse, so none of the previous document's
                    ' inputs reach the second Barema call.
                    oBaremacionEdificacion.Reset()
                    dPresupuestoEntrada = Round(dMcActual * drModulo(MODULO) / m_dCaAnualEntrada, 2)
                    dPresupuestoAplicacion = Round(dMcActual * drModulo(MODULO) * m_dCaAnual / m_dCa, 2)

                    oBaremacionEdificacion.dtFechaEntrada = m_dFechaEntrada
                    oBaremacionEdificacion.iPeriodo = m_iPeriodo
                    oBaremacionEdificacion.dTableFases = dDataSet.Tables("Baremacion_Fases")
                    oBaremacionEdificacion.dPresupuestoAplicacion = dPresupuestoAplicacion
                    oBaremacionEdificacion.dPresupuestoEntradaTabla = dPresupuestoEntrada
                    oBaremacionEdificacion.Barema(m_iIdDocumento, m_dFactorNuevoBaremo)
                    dHonorariosUltimos = oBaremacionEdificacion.dHonorariosReferencia
                    m_dTableResultadoFases = oBaremacionEdificacion.dTableResultadoBaremacionFases

                    m_dPMbActual = dPresupuestoAplicacionTabla
                    m_dPMbAplicacion = dPresupuestoAplicacionTabla
                    m_dPMbEntrada = dPresupuestoEntradaTabla

                    'Los honorarios vienen de calcular con la superficie actual y quitaro los honorarios con la superficie anterior
                    m_dHonorariosReferencia = dHonorariosUltimos - dHonorariosIniciales
                    m_iIdTipoMotivo = -1
                    If m_dHonorariosReferencia < 600 * m_dCaAnual Then
                        m_dHonorariosReferencia = 600 * m_dCaAnual
                        m_iIdTipoMotivo = 10
                    End If
                End If
            End If


            dDataSet = Nothing


        Catch exSaved As LogSavedException
            m_bDatosCalculoIniciales = False
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        Finally
            oBaremacionEdificacion = Nothing
        End Try
    End Sub
#End Region


#End Region

    ''' <summary>
    ''' Devuelve la superficie del documento anterior pasado por parametro
    ''' </summary>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function dDameSuperficieEnDocumentoAnterior(ByVal iIdDocumento As Integer) As Double
        Dim strFiltro As String
        Dim drAux() As DataRow
        Dim iCont As Integer
        Dim dtotalSuperficieAnterior As Double

        Try

            ' All rows of the previous document are summed, since it may hold several surface
            ' rows.
            strFiltro = "Id_Documento=" & iIdDocumento.ToString

            If Not m_dSetDatosTecnicos Is Nothing Then
                drAux = m_dSetDatosTecnicos.Tables("Documentos_Datos_Tecnicos_Anteriores").Select(strFiltro)

                For iCont = 0 To drAux.GetLength(0) - 1
                    dtotalSuperficieAnterior += drAux(iCont)("Superficie")
                Next

            End If

            ' Rounded to 2 decimals so that it compares with the current surface on the same
            ' scale. Example: 120.004 + 30.5 gives 150.504, which rounds to 150.5. Math.Round
            ' rounds midpoints to even. Returns 0 when there is no dataset or no row.
            Return Math.Round(dtotalSuperficieAnterior, 2)

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve la superficie del documento pasado por parametro
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function dDameSuperficieEnDocumento() As Double
        Try
            Dim drDatos As DataRow

            ' Only the first row counts, with no filter by document.
            If Not m_dSetDatosTecnicos Is Nothing AndAlso m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).Rows.Count > 0 Then
                drDatos = m_dSetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).Rows(0)
                Return Math.Round(drDatos("Superficie"), 2)
            End If
            ' In a Double function this returns 0.
            Return Nothing
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve el mcEnDocumento pasado por parametro segun el tipo de superficie que se indique. El iIdtiposuperficie a -1 significa que el filtro
    ''' no debe ser sobre el tipo de superficie, sino sobre la denominacion, que ha de ser distinto de computo de incremento
    ''' </summary>
    ''' <param name="iIdTipoSuperficie"></param>
    ''' <param name="iSigno"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function dDameMcSegunTipoSuperficieEnDocumento(ByVal iIdDocumento As Integer, ByVal iIdTipoSuperficie As Integer, ByVal iSigno As Integer) As Double
        Dim strFiltro As String
        Dim drAux() As DataRow
        Dim iCont As Integer
        Dim dtotalSuperficie As Double

        Try
            If iIdTipoSuperficie <> -1 Then
                ' With a type of -1 the filter ignores iSigno. In that case the Signo.Positivo
                ' passed by callers has no effect.
                strFiltro = "Id_Documento=" & iIdDocumento.ToString & " And Id_Tipo_Superficie=" & iIdTipoSuperficie.ToString & " And Signo=" & iSigno.ToString
            Else
                ' This counts every row of the document except those of the increment surface
                ' type.
                strFiltro = "Id_Documento=" & iIdDocumento.ToString & " And Id_Tipo_Superficie<>" & CType(TipoDeSuperficie.ComputoDeIncremento, String)
            End If

            If Not m_dSetDatosTecnicos Is Nothing Then
                ' Returns 0 when the dataset is Nothing or no row matches.
                drAux = m_dSetDatosTecnicos.Tables("Baremacion_Documento_Mcs").Select(strFiltro)

                For iCont = 0 To drAux.GetLength(0) - 1
                    dtotalSuperficie += drAux(iCont)("Mc")
                Next

            End If

            Return dtotalSuperficie

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' This follows the same filter rules as dDameMcSegunTipoSuperficieEnDocumento but reads
    ''' Baremacion_Documentos_Anteriores_Mcs. Keep both in step.
    ''' </summary>
    Private Function dDameMcSegunTipoSuperficieEnDocumentosAnteriores(ByVal iIdDocumento As Integer, ByVal iIdTipoSuperficie As Integer, ByVal iSigno As Integer) As Double
        Dim strFiltro As String
        Dim drAux() As DataRow
        Dim iCont As Integer
        Dim dtotalSuperficie As Double

        Try
            If iIdTipoSuperficie <> -1 Then
                strFiltro = "Id_Documento=" & iIdDocumento.ToString & " And Id_Tipo_Superficie=" & iIdTipoSuperficie.ToString & " And Signo=" & iSigno.ToString
            Else
                strFiltro = "Id_Documento=" & iIdDocumento.ToString & " And Id_Tipo_Superficie<>" & CType(TipoDeSuperficie.ComputoDeIncremento, String)
            End If

            If Not m_dSetDatosTecnicos Is Nothing Then
                drAux = m_dSetDatosTecnicos.Tables("Baremacion_Documentos_Anteriores_Mcs").Select(strFiltro)

                For iCont = 0 To drAux.GetLength(0) - 1
                    dtotalSuperficie += drAux(iCont)("Mc")
                Next

            End If

            Return dtotalSuperficie

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los mcs de los documentos anteriores pasados por parametro
    ''' </summary>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function dDameMcEnDocumentosAnteriores(ByVal iIdDocumento As Integer) As Double
        Try
            'Si se pasa -1 significa que el id tipo superficie coge solo los que son distintos del computo de incremento
            Return dDameMcSegunTipoSuperficieEnDocumentosAnteriores(iIdDocumento, -1, CType(Signo.Positivo, Integer))
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Devuelve los mcs del documento pasado por parametro
    ''' </summary>
    ''' <param name="iIdDocumento"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function dDameMcEnDocumento(ByVal iIdDocumento As Integer) As Double
        Try
            'Si se pasa -1 significa que el id tipo superficie coge solo los que son distintos del computo de incremento
            Return dDameMcSegunTipoSuperficieEnDocumento(iIdDocumento, -1, CType(Signo.Positivo, Integer))
        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Para una iIdFase pasada por parametro, se obtiene el honorario de las fases de baremacion.
    ''' </summary>
    ''' <param name="iIdFase"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function bDameHonorariosFase(ByVal iIdFase As Integer) As Double
        Dim drAux() As DataRow
        Dim iCont As Integer
        Dim dtotalHonorarios As Double

        Try
            drAux = m_dTableResultadoFases.Select("Fase_Edificacion=" & iIdFase.ToString & "")

            For iCont = 0 To drAux.GetLength(0) - 1
                ' Column 7 is read by position, so the column order of the result-phases table
                ' must not change. Returns 0 when the phase has no rows.
                dtotalHonorarios += drAux(iCont)(7)
            Next
            Return dtotalHonorarios

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Copies every row of the given phase into m_dTableResultadoFases and returns the sum of
    ''' their column 7. Calling it twice for the same phase adds the rows twice.
    ''' </summary>
    Private Function dInsertaFaseAfectadaEnTableResultadosFases(ByVal iIdFase As Integer, ByVal dTableResultadoFases As DataTable) As Double
        Dim drAux() As DataRow
        Dim iCont, iColumnas, iContCol As Integer
        Dim dtotalHonorarios As Double
        Dim drRow As DataRow

        Try
            drAux = dTableResultadoFases.Select("Fase_Edificacion=" & iIdFase.ToString & "")

            For iCont = 0 To drAux.GetLength(0) - 1
                dtotalHonorarios += drAux(iCont)(7)
                drRow = m_dTableResultadoFases.NewRow

                ' Columns are copied by index. The source table must not have more columns
                ' than m_dTableResultadoFases, and both must share the same column order.
                iColumnas = dTableResultadoFases.Columns.Count - 1

                For iContCol = 0 To iColumnas
                    drRow(iContCol) = drAux(iCont)(iContCol)
                Next


                m_dTableResultadoFases.Rows.Add(drRow)
            Next
            Return dtotalHonorarios

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Rellena los datos de baremacion en los textos dentro del panel.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RellenarBaremacionControlesCalculados()
        Try
            ' The flag is False while the controls are filled, so handlers that check it can
            ' ignore these programmatic changes. It is set back to True only after every
            ' control was filled. An exception leaves it False.
            m_blanzarEventos = False

            m_oFrm.comboTipoBaremacion.SelectedValue = m_iTipoBaremacion
            If m_iIdTipoMotivo <> -1 Then
                m_oFrm.comboMotivo.SelectedValue = m_iIdTipoMotivo
            Else
                m_oFrm.comboMotivo.SelectedValue = Nothing
            End If

            ' An unassigned Date is 1 January of year 1, so Year 1 means no entry date was
            ' calculated.
            If m_dFechaEntrada.Year <> 1 Then
                m_oFrm.dtPickerFechaEntrada.Value = m_dFechaEntrada
            Else
                If m_bHayDocumentos Then
                    m_oFrm.dtPickerFechaEntrada.Value = IsNull(m_dSetDatosTecnicos.Tables("Baremacion_Documentos").Rows(0)!Fecha_Entrada, Now())
                Else
                    m_oFrm.dtPickerFechaEntrada.Value = Now()
                End If
            End If


            m_oFrm.textboxCa.DecimalNumber = m_dCa
            m_oFrm.textboxCaAnual.DecimalNumber = m_dCaAnual
            m_oFrm.textboxMcPositivo.DecimalNumber = m_dMcPositivo
            m_oFrm.textboxMcNegativo.DecimalNumber = m_dMcNegativo
            m_oFrm.textboxMcAnterior.DecimalNumber = m_dMcAnterior

            ' A module id of -1 means no module, and the combo is cleared. m_dRowModulo must
            ' be set before this runs.
            If m_dRowModulo(ID_MODULO) <> -1 Then
                m_oFrm.comboModulos.SelectedValue = m_dRowModulo(ID_MODULO)
            Else
                m_oFrm.comboModulos.SelectedIndex = -1
            End If

            m_oFrm.textboxPmbActual.DecimalNumber = m_dPMbActual
            m_oFrm.textBoxPmbAplicacion.DecimalNumber = m_dPMbAplicacion
            m_oFrm.textBoxPmbEntrada.DecimalNumber = m_dPMbEntrada
            m_oFrm.textboxHonorariosRec.DecimalNumber = m_dHonorariosReferencia

            ' The final fee starts out equal to the reference fee.
            m_oFrm.textboxHonorariosFinales.DecimalNumber = m_dHonorariosReferencia

            If Not IsNothing(m_dTableResultadoFases) Then RellenarGridFases(m_dTableResultadoFases)

            m_blanzarEventos = True

        Catch exSaved As LogSavedException
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Actualiza el dataset con los valores calculados en baremacion y con los valores de los controles editables respectivamente.
    ''' Si hay una exception se codea la rutina con los valores anteriores.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ActualizarDataSet()
        Try

            ' ACTUALIZAR DATASET DEL FORMULARIO
            If m_bDatosCalculoIniciales Then
                CalculoToDataSet()
            End If
            ControlesEditablesToDataSet()

        Catch exSaved As LogSavedException
            ' RejectChanges undoes every pending change in the whole dataset since its last
            ' AcceptChanges, not only those made here. Other exceptions are logged and
            ' rethrown without this rollback.
            m_dSetDatosTecnicos.RejectChanges()
            Throw exSaved
        Catch ex As Exception
            SaveErrorInRemoteLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

End Class
