' Handles the surfaces grids, several configuration-driven checks and the fee calculation
' (baremación) of the building technical-data form. The surfaces in m_dSetSuperficies are shown
' either flat or by plants: m_bVistaPlantasActiva records the view in use, and
' m_oSuperficiesTransformacion converts the rows from one view to the other. The calculation is
' done in two steps. A DameDatosPreCalculo overload first fills the module row, the coefficients
' and the Mc values into fields. BaremacionCalculoNormal or BaremacionCalculoDireccion then reads
' those fields to get the budget and fees. Every method rethrows LogSavedException unchanged and
' logs any other exception remotely before throwing a new LogSavedException.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration

Imports Syncfusion.Windows.Forms.Grid.Grouping
Imports Syncfusion.Windows.Forms.Grid
Imports Syncfusion.Windows.Forms

Imports Gui
Imports Gui.Forms.WinForms

Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Client

Imports SolteVan.EvlaRex.Entidades.Anotaciones
Imports SolteVan.EvlaRex.Entidades.Referencias
Imports SolteVan.EvlaRex.Entidades.DatosTecnicos

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.Entidades.GestionEconomica
Imports SolteVan.ComponentesDeServidor.Arquitectos.Calculos
Imports SolteVan.EvlaRex.Entidades
Imports SolteVan.EvlaRex.Arquitectos.Calculos
Imports Generic.ServiceComponents

Imports SolteVan.ComponentesDeServidor.Entidades.Constantes

Imports SolteVan.EvlaRex.LogicaNegocios.Datos

Imports SolteVan.EvlaRex.Seguridad
Imports System.Collections

Partial Public Class FormDatosTecnicosEdificacionCode


#Region "Atributos"

#End Region

#Region "Constantes"
    'constantes de fija

    'constantes de configuracion

#End Region

#Region "Modularizacion del Submit"

    ''' <summary>
    ''' Switches between the per-floor grid and the aggregated grid. In TORNERA mode
    ''' the split command is left as it is, and in the per-floor view export is disabled.
    ''' </summary>
    Private Sub ControlesSuperficiesSegunVista()
        Try
            If m_bVistaPlantasActiva Then
                ' Outside TORNERA the split command is disabled in the plants view and enabled in
                ' the flat view. In TORNERA it is never changed here, and only in TORNERA is
                ' export disabled in the plants view.
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    m_oFrm.m_oWCMDesagregar.Enabled = False
                    m_oFrm.m_oWCMExportar.Enabled = True
                    m_oFrm.m_oWCMImportar.Enabled = True
                Else
                    m_oFrm.m_oWCMExportar.Enabled = False
                    m_oFrm.m_oWCMImportar.Enabled = True
                End If
                m_oFrm.m_oWCMAnadirColumnaCu.Enabled = True
                m_oFrm.m_oWCMEliminarSuperficies.Enabled = True

                m_oFrm.GridSuperficies.Visible = False
                m_oFrm.GridSuperficiesPlanta.Visible = True

            Else
                If Not ComponentesDeServidor.Constantes.TORNERA Then
                    m_oFrm.m_oWCMDesagregar.Enabled = True
                End If
                m_oFrm.m_oWCMAnadirColumnaCu.Enabled = False
                m_oFrm.m_oWCMEliminarSuperficies.Enabled = True


                m_oFrm.GridSuperficies.Visible = True
                m_oFrm.GridSuperficiesPlanta.Visible = False

                m_oFrm.m_oWCMExportar.Enabled = True
                m_oFrm.m_oWCMImportar.Enabled = True
            End If
            m_oFrm.ButtonGuardarDatosTecnicos.Enabled = True

        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Switches the surfaces between the flat grid and the view by plants. SuperficiesTransformacion
    ''' builds the plants tables from m_dSetSuperficies when entering that view and writes them back
    ''' when leaving it.
    ''' </summary>
    Private Sub Transformar()
        Try
            ' The transformation object is built once over m_dSetSuperficies and reused on later
            ' toggles. RefrescarSuperficies clears it so that a new one is built over reloaded
            ' rows.
            If m_oSuperficiesTransformacion Is Nothing Then
                m_oSuperficiesTransformacion = New ComponentesDeServidor.RegistroDocumental.SuperficiesTransformacion(m_dSetSuperficies, CByte(ResourcesPool.ActualLanguage), "DBCache")
            End If
            ' The rows are transformed before the flag flips. The grid chosen below therefore
            ' matches the data the transformation has just produced.
            m_oSuperficiesTransformacion.TransformaVistaSuperficies(CByte(ResourcesPool.ActualLanguage))
            m_bVistaPlantasActiva = Not m_bVistaPlantasActiva
            If m_bVistaPlantasActiva Then
                ConfiguracionGridSuperficiesPlanta()
            Else
                ConfiguracionGridSuperficies()
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads the surfaces of the document again and shows them in the view in use, with their totals.
    ''' </summary>
    Friend Sub RefrescarSuperficies()
        Try
            DameDocumentoSuperficies()
            ' Dropped because the old transformer still refers to the rows as they were before
            ' DameDocumentoSuperficies reloaded them.
            m_oSuperficiesTransformacion = Nothing
            If m_bVistaPlantasActiva Then
                ' The plants view is rebuilt from the fresh rows.
                m_bVistaPlantasActiva = False
                ' With the flag forced to False, the toggle inside Transformar turns it back to
                ' True, so the user stays in the plants view.
                Transformar()
            Else
                ConfiguracionGridSuperficies()
            End If
            ' Totals are recomputed after either view is configured, so they reflect the reloaded
            ' rows.
            SumaMuestraSuperficiesTotales()
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Fills m_dSetTipos with the plants, CT and CU catalogues in the current language. Each
    ''' catalogue goes into its own named table through the client cache.
    ''' </summary>
    Private Sub CargarTiposSuperficies()
        Dim oCache As CacheBDCliente
        Dim iIdIdioma As LanguagesClass.Languages
        Try
            oCache = New CacheBDCliente
            iIdIdioma = ResourcesPool.ActualLanguage
            oCache.DameTablaSelect(m_dSetTipos, TIPOS_PLANTAS, sQuerySelectPlantas(iIdIdioma))
            oCache.DameTablaSelect(m_dSetTipos, TIPOS_CT, sQuerySelectCt(iIdIdioma))
            oCache.DameTablaSelect(m_dSetTipos, TIPOS_CU, sQuerySelectCu(iIdIdioma))
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Sub

    Private Function bCompruebaEsObligatorioNumViviendasSegunTipologia(ByVal id_tipologia As Integer) As Boolean
        Dim dSet As DataSet
        Dim oCache As CacheBDCliente
        Dim sIdsPlanteamientos As String
        Dim sIdsPlanteamientosDeComparación As String
        Try
            dSet = New DataSet
            oCache = New CacheBDCliente()
            ' Only the first returned row is used, and its first three columns are read.
            oCache.DameTablaSelect(dSet, TIPOS_EXPEDIENTES_TIPOLOGIAS, sQueryTiposDeTipologia(id_tipologia))
            If (Not dSet Is Nothing AndAlso dSet.Tables(0).Rows.Count() > 0) Then
                ' The three values are joined with nulls taken as empty. For example, "1", "2" and
                ' null give "12".
                sIdsPlanteamientos = IsNull(dSet.Tables(0).Rows(0)(0), "").ToString() & IsNull(dSet.Tables(0).Rows(0)(1), "").ToString() & IsNull(dSet.Tables(0).Rows(0)(2), "").ToString()
                sIdsPlanteamientosDeComparación = ConfigurationSettings.AppSettings(KEY_TIPOLOGIAS_OBLIGATORIO_VIVIENDAS)
                ' True only when the joined value starts with the configured string. With "12", a
                ' setting of "12" or "1" gives True, while "123" gives False because it is longer.
                ' A missing setting gives False.
                If (Not sIdsPlanteamientosDeComparación Is Nothing AndAlso sIdsPlanteamientos.Length() >= sIdsPlanteamientosDeComparación.Length() AndAlso sIdsPlanteamientos.Substring(0, sIdsPlanteamientosDeComparación.Length()) = sIdsPlanteamientosDeComparación) Then
                    Return True
                End If
            End If
            Return False
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Function

    Private Function bCompruebaEsObligatorioPEMSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim dSet As DataSet
        Dim oCache As CacheBDCliente
        Try
            Dim bFin As Boolean
            Dim sIdTipos As String

            ' PEM is mandatory by default. It stops being mandatory only when the title is found
            ' among the configured exempt types.
            bFin = True
            dSet = New DataSet
            oCache = New CacheBDCliente()
            sIdTipos = ""

            sIdTipos = ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_PEM_NO_OBLIGATORIO)

            ' A missing setting is Nothing, and in Visual Basic Nothing = "" is True. So a missing
            ' key is treated like an empty list, the query is skipped and True is returned.
            If (Not sIdTipos = "") Then
                oCache.DameTablaSelect(dSet, "TIPOS_Documentos_Titulos_Pem_Obligatorio", sQueryEstaIdTipoDocumentoTituloEnIdTipos(CStr(idTipoDocumentoTitulo), sIdTipos))
                If (Not dSet Is Nothing AndAlso dSet.Tables(0).Rows.Count() > 0) Then
                    bFin = False
                End If
            End If

            Return bFin
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Function

    Private Function bCompruebaEsDocumentoModificadoSegunTitulo(ByVal idTipoDocumentoTitulo As Integer) As Boolean
        Dim dSet As DataSet
        Dim oCache As CacheBDCliente
        Try
            Dim sIdTipos As String

            dSet = New DataSet
            oCache = New CacheBDCliente()
            sIdTipos = ""

            sIdTipos = ConfigurationSettings.AppSettings(KEY_TIPOS_DOCUMENTOS_MODIFICADOS)

            ' Same pattern as the PEM check with the result reversed: True only when the title
            ' appears in the configured list of modified-document types. An empty or missing
            ' setting gives False.
            If (Not sIdTipos = "") Then
                oCache.DameTablaSelect(dSet, "TIPOS_Documentos_Titulos", sQueryEstaIdTipoDocumentoTituloEnIdTipos(CStr(idTipoDocumentoTitulo), sIdTipos))
                If (Not dSet Is Nothing AndAlso dSet.Tables(0).Rows.Count() > 0) Then
                    Return True
                End If
            End If

            Return False
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oCache = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Warns, without blocking, when the living-use surface per dwelling falls outside the
    ''' configured margins for the dwelling-count interval. It also warns when only one of surface
    ''' or dwelling count is zero.
    ''' </summary>
    Private Sub ControlHeuristicoViviendas()
        Dim sViviendasIntervalos, sMargenesInferiores, sMargenesSuperiores, sUsoVivienda As String
        Dim dSup As Double
        Dim iViviendas, i, j, iIntervalo As Integer
        Dim dRatioSuperficie As Double
        Try
            If m_oFrm.textboxNumeroViviendas.Text.Trim() <> "" Then
                ' CInt throws on non-numeric text. That exception is logged and rethrown like any
                ' other.
                iViviendas = CInt(m_oFrm.textboxNumeroViviendas.Text.Trim())

                sViviendasIntervalos = ConfigurationSettings.AppSettings(KEY_VIVIENDAS_INTERVALOS)
                sMargenesInferiores = ConfigurationSettings.AppSettings(KEY_MARGENES_INFERIORES)
                sMargenesSuperiores = ConfigurationSettings.AppSettings(KEY_MARGENES_SUPERIORES)
                sUsoVivienda = ConfigurationSettings.AppSettings(KEY_USO_VIVIENDA)

                ' All four settings must be present; otherwise no check is made at all.
                If sViviendasIntervalos <> "" And sMargenesInferiores <> "" And sMargenesSuperiores <> "" And sUsoVivienda <> "" Then
                    For j = 0 To m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows.Count() - 1
                        ' Counts rows that have the configured living-use CU, have no deletion
                        ' date and have a positive surface. Each one contributes surface × number
                        ' of plants, so 120 m² on 3 plants adds 360.
                        If (m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(j).Item(CAMPO_ID_COEFICIENTE_CU) = sUsoVivienda _
                           And m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(j).Item(CAMPO_FECHA_ELIMINACION) Is DBNull.Value _
                           And m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(j).Item("Superficie") > 0) Then
                            dSup += m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(j).Item("Superficie") * m_dSetSuperficies.Tables(TABLA_SUPERFICIES).Rows(j).Item(CAMPO_NUMERO_PLANTAS)
                        End If
                    Next
                    ' With zero dwellings the ratio stays 0, and the warning then depends only on
                    ' the dwellings = 0 and surface > 0 case.
                    If iViviendas <> 0 Then
                        dRatioSuperficie = dSup / iViviendas
                    End If
                    Dim aViviendasIntervalos() As String = sViviendasIntervalos.Split(";"c)
                    ' Picks the interval containing the count, each interval being lower-exclusive
                    ' and upper-inclusive. For example, with intervals 0;10;50 and 20 dwellings,
                    ' 20 > 10 and 20 <= 50 gives index 1, and 60 would give the last index 2. A
                    ' count matching no interval leaves index 0.
                    For i = 0 To aViviendasIntervalos.Length - 1
                        If i < aViviendasIntervalos.Length - 1 Then
                            If iViviendas > CDbl(aViviendasIntervalos(i)) And iViviendas <= CDbl(aViviendasIntervalos(i + 1)) Then
                                iIntervalo = i
                            End If
                        Else
                            If iViviendas > CDbl(aViviendasIntervalos(i)) Then
                                iIntervalo = i
                            End If
                        End If
                    Next
                    Dim aMargenesSuperiores() As String = sMargenesSuperiores.Split(";"c)
                    Dim aMargenesInferiores() As String = sMargenesInferiores.Split(";"c)
                    ' Each margin list needs an entry at iIntervalo. Continuing the example with
                    ' 1800 m² and 20 dwellings, the ratio is 90, which is compared with the second
                    ' lower and upper margins.
                    If (dRatioSuperficie > 0 AndAlso (dRatioSuperficie < CDbl(aMargenesInferiores(iIntervalo)) Or dRatioSuperficie > CDbl(aMargenesSuperiores(iIntervalo)))) Or (iViviendas = 0 And dSup > 0) Or (iViviendas > 0 And dSup = 0) Then
                        Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageControlEstadisticoM2Viviendas"))
                    End If
                End If
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Only for title 39 outside TORNERA mode. It warns when the box is unchecked but
    ''' no prior basic project exists, and when it is checked but one does exist.
    ''' </summary>
    Private Sub AvisarNoHayBasicoPrevioEnProyectoEjecucion()
        Dim expedientes As New ComponentesDeServidor.RegistroDocumental.Documento
        Try
            If Not ComponentesDeServidor.Constantes.TORNERA Then
                If (m_iIdTituloDocumento = 39) Then 'Título de Proyecto de ejecución;ANTIGUO
                    ' The part of ExpedienteCodigo before the first comma is passed to the
                    ' prior-basic lookup. If there is no comma, IndexOf returns -1 and Substring
                    ' throws, and that exception is logged and rethrown.
                    Dim regExpMatches As String = m_oFrm.ExpedienteCodigo.Substring(0, m_oFrm.ExpedienteCodigo.IndexOf(","))
                    If Not m_oFrm.CheckBoxBasico.Checked Then
                        If Not expedientes.bDocumentoBasicoPrevio(regExpMatches, m_iIdExpediente) Then
                            Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageNoBasicoPrevioVisado"))
                        End If
                    Else
                        If expedientes.bDocumentoBasicoPrevio(regExpMatches, m_iIdExpediente) Then
                            Forms.WinMsgForm.ShowMsg(ResourcesPool.GetString("TextMessageBasicoPrevioVisado"))
                        End If
                    End If
                End If
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            expedientes = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The basic-project checkbox is shown only for title 39. DameDatosPreCalculo reads the same
    ''' checkbox to choose the period.
    ''' </summary>
    Private Sub ComprobarMostrarCheckBoxVisadoBasicoPrevio()
        Try
            'Mostramos la opción de seleccionar el básico previo solo en el caso de que se trate de un Título de Proyecto de ejecución
            If (m_iIdTituloDocumento = 39) Then
                m_oFrm.CheckBoxBasico.Visible = True
            Else
                m_oFrm.CheckBoxBasico.Visible = False
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides both the confirmation label and its picture together.
    ''' </summary>
    Private Sub MostrarConfirmacionBaremacion(ByVal bMostrar As Boolean)
        Try
            m_oFrm.labelConfirmacion.Visible = bMostrar
            m_oFrm.pictureConfirmacion.Visible = bMostrar
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "Baremacion"
    ''' <summary>
    ''' Delegates to CargarTiposBaremacionSinIdioma so that failures go through this file's logging
    ''' pattern.
    ''' </summary>
    Private Sub CargarTiposSinIdioma()
        Try
            CargarTiposBaremacionSinIdioma()
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' A value of -1 for the module, dCa or dCaAnual means keep the current field value. The Mc
    ''' values and the period are always overwritten. Returns True only when a real module and
    ''' positive coefficients are in place.
    ''' </summary>
    Private Function DameDatosPreCalculo(ByVal iIdModulo As Integer, ByVal dCa As Double, ByVal dCaAnual As Double, ByVal dMcPositivo As Double, ByVal dMcNegativo As Double, ByVal dMcAnterior As Double) As Boolean
        Dim oBaremo As BaremacionEdificacion
        Dim aRows() As DataRow

        Try
            oBaremo = New BaremacionEdificacion()
            If iIdModulo <> -1 Then
                aRows = m_dSetTipos.Tables("Tipos_Baremacion_Modulos").Select(String.Concat("Id_Modulo=", iIdModulo))
                ' When the module id is not found in the catalogue, a module row is fetched for
                ' today with municipality -1 if none is held yet. That row's id is then set to -1
                ' and its module value to 0, so this call returns False.
                If aRows.GetLength(0) > 0 Then
                    m_dRowModulo = aRows(0)
                Else : If m_dRowModulo Is Nothing Then
                        m_dRowModulo = oBaremo.dGetModuloAplicacion(Now, -1)
                    End If
                    m_dRowModulo(ID_MODULO) = -1
                    m_dRowModulo(MODULO) = 0
                End If
            End If

            If dCa <> -1 Then
                m_dCa = dCa
            End If
            If dCaAnual <> -1 Then
                m_dCaAnual = dCaAnual
            End If

            ' The annual coefficient for entry is taken once from today's coefficient in force,
            ' and only while the field is still zero. The calculations later divide by it.
            If m_dCaAnualEntrada = 0 Then
                m_dCaAnualEntrada = oBaremo.dCalcula_CoefActualizacionVigente(Now)
            End If

            m_dMcPositivo = Utilities.Round(dMcPositivo, 2)
            m_dMcNegativo = Utilities.Round(dMcNegativo, 2)
            m_dMcAnterior = Utilities.Round(dMcAnterior, 2)
            ' The checked box selects period 2; otherwise period 1.
            m_iPeriodo = IIf(m_oFrm.CheckBoxBasico.Checked, 2, 1)

            If m_dRowModulo(ID_MODULO) <> -1 And m_dCaAnual > 0 And m_dCa > 0 Then
                Return True
            End If
            Return False
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oBaremo = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fixes the municipality and entry date, gets the module for them and derives both
    ''' coefficients. It then calls the other overload with -1 sentinels, so only the Mc values and
    ''' the period change there.
    ''' </summary>
    Private Function DameDatosPreCalculo(ByVal dMcPositivo As Double, ByVal dMcNegativo As Double, ByVal dMcAnterior As Double, ByVal iIdMunicipio As Integer, ByVal dtFechaEntrada As Date) As Boolean
        Dim oBaremo As BaremacionEdificacion

        Try
            m_iIdMunicipio = iIdMunicipio
            m_dFechaEntrada = dtFechaEntrada
            oBaremo = New BaremacionEdificacion()
            m_dRowModulo = oBaremo.dGetModuloAplicacion(dtFechaEntrada, iIdMunicipio)
            ObtenerCoeficientesCaAplicacion(dtFechaEntrada)
            DameDatosPreCalculo(-1, -1, -1, dMcPositivo, dMcNegativo, dMcAnterior)
            If m_dRowModulo(ID_MODULO) <> -1 And m_dCaAnual > 0 And m_dCa > 0 Then
                Return True
            End If
            Return False
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oBaremo = Nothing
        End Try
    End Function

    Private Sub ObtenerCoeficientesCaAplicacion(ByVal dFechaEntradaDoc As Date)
        Dim oBaremo As BaremacionEdificacion

        Try
            oBaremo = New BaremacionEdificacion()
            ' m_dCa depends on the document entry date. m_dCaAnual is always today's coefficient
            ' in force, whatever year the entry date has.
            m_dCa = oBaremo.dCalcula_CoefActualizacionDireccion(dFechaEntradaDoc)
            If dFechaEntradaDoc.Year > Now.Year Then
                m_dCaAnual = oBaremo.dCalcula_CoefActualizacionVigente(Now)
            Else
                m_dCaAnual = oBaremo.dCalcula_CoefActualizacionVigente(Now)
            End If
        Catch oEx As LogSavedException
            Throw oEx
        Catch oEx As Exception
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oBaremo = Nothing
        End Try
    End Sub

    Private Sub BaremacionCalculoNormal()
        Dim dSet As DataSet
        Dim oBaremo As BaremacionEdificacion
        Try
            ' Does nothing unless the initial calculation data is flagged as ready. Any failure
            ' below clears that flag, so later calls return early until it is set again.
            If Not m_bDatosCalculoIniciales Then
                Return
            End If

            dSet = m_dSetDatosTecnicos
            oBaremo = New BaremacionEdificacion()

            ' Budget = Mc+ × module × CaAnual / Ca, rounded to 2 decimals. For example, 1000 × 500
            ' × 1.10 / 1.00 gives 550000. m_dCa is positive whenever DameDatosPreCalculo returned
            ' True.
            m_dPMbActual = Utilities.Round(m_dMcPositivo * m_dRowModulo.Item(MODULO) * m_dCaAnual / m_dCa, 2)
            m_dPMbAplicacion = m_dPMbActual

            ' Converts the budget back by the entry-time annual coefficient. In the example,
            ' 550000 / 1.10 gives 500000, which is used to look up the fee table.
            m_dPMbEntrada = Utilities.Round(m_dPMbAplicacion / m_dCaAnualEntrada, 2)

            oBaremo.dtFechaEntrada = m_dFechaEntrada
            oBaremo.iPeriodo = m_iPeriodo
            oBaremo.dPresupuestoAplicacion = m_dPMbAplicacion
            oBaremo.dPresupuestoEntradaTabla = m_dPMbEntrada
            oBaremo.dTableFases = dSet.Tables("Baremacion_Fases")

            ' Barema computes the reference fees and per-phase results from the properties set
            ' above. Both are copied into fields for the form to use.
            oBaremo.Barema(m_iIdDocumento, m_dFactorNuevoBaremo)

            m_dHonorariosReferencia = oBaremo.dHonorariosReferencia
            m_dTableResultadoFases = oBaremo.dTableResultadoBaremacionFases
            ' The reason type is reset to -1 after every fresh calculation.
            m_iIdTipoMotivo = -1
            dSet = Nothing

        Catch oEx As LogSavedException
            m_bDatosCalculoIniciales = False
            Throw oEx
        Catch oEx As Exception
            m_bDatosCalculoIniciales = False
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oBaremo = Nothing
        End Try
    End Sub

    Private Sub BaremacionCalculoDireccion()
        Dim dSet As DataSet
        Dim oBaremo As BaremacionEdificacion

        Try
            If Not m_bDatosCalculoIniciales Then
                Return
            End If

            dSet = m_dSetDatosTecnicos
            oBaremo = New BaremacionEdificacion()

            ' With at most one document, the coefficients are refreshed from the entry date and
            ' the budget is recomputed. With more, the budget from the previous calculation held
            ' in m_dPMbActual is reused unchanged.
            If m_iArraylistDocumentos.Count <= 1 Then
                ObtenerCoeficientesCaAplicacion(m_dFechaEntrada)
                m_dPMbActual = Utilities.Round(m_dMcPositivo * m_dRowModulo.Item(MODULO) * m_dCaAnual / m_dCa, 2)
                m_dPMbAplicacion = m_dPMbActual
            Else
                m_dPMbAplicacion = m_dPMbActual
            End If
            ' The entry-table budget is always recomputed from the application budget, even when
            ' that budget was reused.
            m_dPMbEntrada = Utilities.Round(m_dPMbAplicacion / m_dCaAnualEntrada, 2)

            oBaremo.dtFechaEntrada = m_dFechaEntrada
            oBaremo.iPeriodo = m_iPeriodo
            oBaremo.dPresupuestoAplicacion = m_dPMbAplicacion
            oBaremo.dPresupuestoEntradaTabla = m_dPMbEntrada
            oBaremo.dTableFases = dSet.Tables("Baremacion_Fases")

            oBaremo.Barema(m_iIdDocumento, m_dFactorNuevoBaremo)

            m_dHonorariosReferencia = oBaremo.dHonorariosReferencia
            m_dTableResultadoFases = oBaremo.dTableResultadoBaremacionFases
            m_iIdTipoMotivo = -1
            dSet = Nothing

        Catch oEx As LogSavedException
            m_bDatosCalculoIniciales = False
            Throw oEx
        Catch oEx As Exception
            m_bDatosCalculoIniciales = False
            LogClient.SaveErrorInRemoteLogFile(oEx)
            Throw New LogSavedException
        Finally
            oBaremo = Nothing
        End Try
    End Sub

#End Region

End Class
