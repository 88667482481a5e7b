' Reads economic summaries (resúmenes) and their economic concepts from the DBCentral database,
' and runs the batch jobs that generate new summaries per destination entity. Each query method
' gets a prepared command from Consultas, fills a new DataSet under a fixed table name from the
' constants, and returns it. On failure the error is logged once and surfaced as
' LogSavedException. The generation methods walk a list of destination entities and fetch each
' entity's pending concepts. They pass those concepts to GeneraResumen and then return the result
' of a follow-up query. Option Strict Off is needed here for late-bound row comparisons, Object
' loop counters and functions declared without a return type.
Option Strict Off

Imports Generic
Imports Generic.Databases
Imports Generic.Log

Partial Public Class ResumenesEconomicos
    Inherits MarshalByRefObject

#Region " Constantes"
    'Tablas
    Public Const RESUMENES_GENERADOS As String = "Resumenes_Generados"
    ''' <summary>
    ''' Name of the DataTable inside the concept DataSets that the pending-concept lookups return;
    ''' the generation methods check its row count before building a summary.
    ''' </summary>
    Public Const CONCEPTOS_ECONOMICOS_ENTIDAD As String = "Conceptos_Economicos_Entidad"
    ''' <summary>
    ''' Private table name that both concept queries fill, so callers read concepts and visado
    ''' concepts from the same table name.
    ''' </summary>
    Private Const CONCEPTOS_ECONOMICOS_RESUMEN As String = "Conceptos_Economicos_Resumen"
    ''' <summary>
    ''' Table name the entity lookups fill; all three generation methods walk this table row by row
    ''' and read the destination entity column from each row.
    ''' </summary>
    Public Const ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR As String = "Entidades_Destino_Minutas_pendientes_liquidar"

    'Columnas 
    Public Const ID_ENTIDAD_DESTINO As String = "Id_Entidad_Destino"

#End Region

    ''' <summary>
    ''' Obtiene los resumenes generados externos, que se pasan a los CC.EE. 
    ''' </summary>
    Public Function dSetGetResumenesExternosGenerados(ByVal iIdResumen As Integer) As DataSet
        Dim dbcmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            dbcmdSelect = Consultas.dbCmdSelectResumenesExternosGenerados(iIdResumen)

            ' Rows land in a table named Resumenes_Generados; every summary query in this class
            ' uses that same name, so callers can read any of their results the same way.
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelect, dSet, RESUMENES_GENERADOS)

            Return dSet

        Catch ex As LogSavedException
            ' A LogSavedException means the error is already in the log file, so it is passed on
            ' without being logged a second time.
            Throw ex
        Catch ex As Exception
            ' Any other failure is written to the log here and replaced by a new
            ' LogSavedException, so the caller gets that type instead of the original error.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Clearing the locals does not affect the caller, because the value to return is taken
            ' before the Finally block runs.
            dbcmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Obtiene todos los Resumenes generados por minutas entre dos fechas (fecha inicial - fecha final) cuyo estatus sea FACTURADO 
    ''' o se hayan cursado desde Telnevan para el canal económico de TORTAFEN
    ''' </summary>
    ''' <returns>Dataset con la información de los resúmenes</returns>
    Public Function dSetGetResumenesTortafenEntreFechas(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sEstatus As String,
                                        ByVal iIdDelegacionTramite As Integer, ByVal iSaldo As Integer, bDomiciliado As Boolean) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            ' Fixed arguments turn the general search into a pure date-range search: -1 for the
            ' colegiado, an empty liquidation number, True to apply the dates and False for the
            ' invoice-number search.
            dbCmdSelect = Consultas.dbCmdSelectResumenesTORTAFENBusquedaGeneral(iIdDelegacionTramite, -1, sEstatus, "", True,
                                                                        dtFechaInicial, dtFechaFinal, iSaldo, bDomiciliado, False)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, RESUMENES_GENERADOS)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dSet = Nothing
            dbCmdSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Obtiene todos los Resumenes generados por minutas cuyo estatus sea REALIZADO, VALIDADO o PRESENTADO 
    ''' o se hayan cursado desde Telnevan para el canal económico de TORTAFEN
    ''' </summary>
    ''' <returns>Dataset con la información de los resúmenes</returns>
    Public Function dSetGetResumenesTortafen(ByVal sEstatus As String, ByVal iIdDelegacionTramite As Integer) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            ' Unlike the search overloads, this query takes only the status and the delegation,
            ' with no dates.
            dbCmdSelect = Consultas.dbCmdSelectResumenesTORTAFENGenerados(sEstatus, iIdDelegacionTramite)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, RESUMENES_GENERADOS)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Fullest form of the general search: every filter goes straight to the same query builder
    ''' that the date-range method uses. The nine-argument overload below forwards here with
    ''' bBuscarNumFactura False.
    ''' </summary>
    Public Function dSetGetResumenesTortafenBusquedaGeneral(ByVal iIdColegiado As Integer, ByVal sEstatus As String, ByVal sNumLiquidacion As String,
                                        ByVal bFiltrarFechas As Boolean, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date,
                                        ByVal iIdDelegacionTramite As Integer, iSaldo As Integer, bDomiciliado As Boolean, bBuscarNumFactura As Boolean) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            dbCmdSelect = Consultas.dbCmdSelectResumenesTORTAFENBusquedaGeneral(iIdDelegacionTramite, iIdColegiado, sEstatus, sNumLiquidacion, bFiltrarFechas,
                                                                        dtFechaInicial, dtFechaFinal, iSaldo, bDomiciliado, bBuscarNumFactura)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, RESUMENES_GENERADOS)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Shares the name of the general search but uses a different query, filtering only by
    ''' colegiado, delegation and date range. Its signature of two Integers and two Dates is what
    ''' makes overload resolution choose it.
    ''' </summary>
    Public Function dSetGetResumenesTortafenBusquedaGeneral(ByVal iIdColegiado As Integer, ByVal iIdDelegacion As Integer,
                                                       ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            dbCmdSelect = Consultas.dbCmdSelectResumenesTORTAFENGeneradosMaxi(iIdColegiado, iIdDelegacion, dtFechaInicial, dtFechaFinal)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, RESUMENES_GENERADOS)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Devuelve las listas de los resumenes sin de pagos
    ''' </summary>
    Public Function dSetGetResumenesTortafenBusquedaGeneral(ByVal iIdColegiado As Integer, ByVal sEstatus As String, ByVal sNumLiquidacion As String,
                                        ByVal bFiltrarFechas As Boolean, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date,
                                        ByVal iIdDelegacionTramite As Integer, iSaldo As Integer, bDomiciliado As Boolean) As DataSet

        Try
            ' Forwards with bBuscarNumFactura False. The callee already logs and converts its own
            ' errors, so those reach this handler as a LogSavedException and are re-thrown as they
            ' are.
            Return dSetGetResumenesTortafenBusquedaGeneral(iIdColegiado, sEstatus, sNumLiquidacion, bFiltrarFechas, dtFechaInicial, dtFechaFinal,
                                                       iIdDelegacionTramite, iSaldo, bDomiciliado, False)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Obtiene todos los Resumenes generados por minutas cuyo estatus sea egistrado electronicamente  pendientes de presentar
    ''' </summary>
    ''' <param name="iIdDelegacionTramite">Clave interna del destinatario de la solicitud</param>
    ''' <returns>Dataset con la información de los resúmenes</returns>
    Public Function dSetGetResumenesExternosBusquedaGeneral(ByVal sNifEncargante As String, ByVal iIdColegiado As Integer,
                                                            ByVal sEstatus As String, ByVal sNumMinuta As String,
                                                            ByVal bFiltrarFechas As Boolean,
                                        ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdDelegacionTramite As Integer,
                                        ByVal bFiltrarPendientesLiquidar As Boolean) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            ' Both dates go through ToShortDateString and back through CDate, which drops the time
            ' of day. For example, 14:30 on a given day reaches the query as midnight of that day.
            dbCmdSelect = Consultas.dbCmdSelectResumenesExternosBusquedaGeneral(iIdDelegacionTramite, sNifEncargante, iIdColegiado, sEstatus, sNumMinuta, bFiltrarFechas,
                                                                                CDate(dtFechaInicial.ToShortDateString), CDate(dtFechaFinal.ToShortDateString), bFiltrarPendientesLiquidar)


            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, RESUMENES_GENERADOS)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Obtiene todos los Resumenes generados por minutas de una entidad
    ''' </summary>
    ''' <returns>Dataset con la información de los resúmenes</returns>
    Public Function dSetGetResumenesTortafenEntidad(ByVal iIdEntidad As Integer, ByVal sStatus As String,
                                                ByVal iIdDelegacionTramite As Integer, ByVal iSaldo As Integer)
        Try
            ' No return type is declared, so under Option Strict Off this overload returns Object.
            ' It forwards with -1 as the economic channel type.
            Return dSetGetResumenesTortafenEntidad(iIdEntidad, sStatus, iIdDelegacionTramite, iSaldo, -1)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Obtiene todos los Resumenes generados por minutas de una entidad  que liquidan con un canal en concreto
    ''' </summary>
    ''' <returns>Dataset con la información de los resúmenes</returns>
    Public Function dSetGetResumenesTortafenEntidad(ByVal iIdEntidad As Integer, ByVal sStatus As String,
                                                ByVal iIdDelegacionTramite As Integer,
                                                ByVal iSaldo As Integer, ByVal iTipoCanalEconomico As Integer)

        Try
            Dim dbCmdSelect As IDbCommand
            Dim dSet As DataSet

            dSet = New DataSet()
            ' All five filters reach the query builder here; the shorter overloads arrive with
            ' iTipoCanalEconomico -1 and, from the three-argument form, also iSaldo 0.
            dbCmdSelect = Consultas.dbCmdSelectResumenesTORTAFENGeneradosEntidad(iIdEntidad, sStatus,
                                                                                iIdDelegacionTramite, iSaldo, iTipoCanalEconomico)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, RESUMENES_GENERADOS)

            ' The DataSet goes back to the caller typed as Object, since this overload declares no
            ' return type.
            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function
    ''' <summary>
    ''' Obtiene todos los Resumenes generados por minutas de una entidad
    ''' </summary>
    ''' <returns>Dataset con la información de los resúmenes</returns>
    Public Function dSetGetResumenesTortafenEntidad(ByVal iIdEntidad As Integer, ByVal sStatus As String,
                                                ByVal iIdDelegacionTramite As Integer) As DataSet
        Try
            ' Chains through the four-argument overload with iSaldo 0, which then adds -1 for the
            ' channel. The Object it returns is narrowed to DataSet implicitly, which Option
            ' Strict Off allows.
            Return dSetGetResumenesTortafenEntidad(iIdEntidad, sStatus, iIdDelegacionTramite, 0)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Obtiene todos los Resumenes generados por minutas externas de una entidad
    ''' </summary>
    ''' <returns>Dataset con la información de los resúmenes</returns>
    Public Function dSetGetResumenesExternosEntidad(ByVal iIdEntidad As Integer, ByVal sStatus As String,
                                                    ByVal iIdDelegacionTramite As Integer) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            ' Same pattern as the Tortafen entity query, but built from the external-summary
            ' query, which has no saldo or channel filter.
            dbCmdSelect = Consultas.dbCmdSelectResumenesExternosGeneradosEntidad(iIdEntidad, sStatus, iIdDelegacionTramite)

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, RESUMENES_GENERADOS)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Obtiene todos los conceptos económicos para los un resumen económico  
    ''' </summary>
    ''' <returns>Dataset con la información de los conceptos económicos</returns>
    Public Function dSetGetConceptosResumen(ByVal iIdResumen As Integer, ByVal iIdentificador As Integer,
                                            ByRef dbtrans As IDbTransaction) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            dbCmdSelect = Consultas.dbCmdSelectConceptosResumen(iIdResumen, iIdentificador)

            ' When the caller passes a transaction, the command is enlisted in it so the read runs
            ' as part of that unit of work. With Nothing, the command is left as Consultas built
            ' it.
            If Not IsNothing(dbtrans) Then
                dbCmdSelect.Transaction = dbtrans
            End If

            ' Uses the private concept table name rather than the summary table name used by the
            ' methods above.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, CONCEPTOS_ECONOMICOS_RESUMEN)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function

    'iIdentificador =0 Colegio
    'iIdentificador =1 Consejo
    Public Function dSetGetConceptosResumen(ByVal iIdResumen As Integer, ByVal iIdentificador As Integer) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            ' Passes Nothing as the transaction. The parameter is ByRef, so a temporary is passed,
            ' and the callee skips attaching any transaction.
            Return dSetGetConceptosResumen(iIdResumen, iIdentificador, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try
    End Function

#Region "VISADO"

    ''' <summary>
    ''' Obtiene todos los conceptos económicos Visados para los un resumen económico  
    ''' </summary>
    ''' <returns>Dataset con la información de los conceptos económicos</returns>
    Public Function dSetGetConceptosVisadoEnResumen(ByVal iIdResumen As Integer, ByVal iIdentificador As Integer,
                                            ByRef dbtrans As IDbTransaction) As DataSet
        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet()
            ' Same steps as dSetGetConceptosResumen; only the query differs, and the rows go into
            ' the same table name.
            dbCmdSelect = Consultas.dbCmdSelectConceptosVisadoEnResumen(iIdResumen, iIdentificador)

            If Not IsNothing(dbtrans) Then
                dbCmdSelect.Transaction = dbtrans
            End If

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelect, dSet, CONCEPTOS_ECONOMICOS_RESUMEN)

            Return dSet

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
        End Try

    End Function

#End Region


#Region "MovimientosContables"

    Public Function dsetGetResumenAsientos(ByVal iIdResumen As Integer) As DataSet
        Dim dset As DataSet
        Dim MovimContable As MovimientosContables
        Try
            ' A new MovimientosContables does all the work for each call; this method only adds
            ' the shared logging and exception conversion.
            MovimContable = New MovimientosContables()
            dset = MovimContable.dsetGetResumenAsientos(iIdResumen)
            Return dset
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            MovimContable = Nothing
            dset = Nothing
        End Try
    End Function

    ''' <summary>
    ''' No return type is declared, so the DataSet from MovimientosContables comes back typed as
    ''' Object under Option Strict Off.
    ''' </summary>
    Public Function dSetGetMovimientosContablesPendientesExportar(ByVal iAno As Integer, iIdDelegacion As Integer)
        Dim dset As DataSet
        Dim mc As MovimientosContables
        Try

            mc = New MovimientosContables()
            dset = mc.dSetGetMovimientosContablesPendientesExportar(iAno, iIdDelegacion)
            Return dset
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            mc = Nothing
            dset = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Declared as a Function with no return type and no Return statement, so it returns Nothing.
    ''' Callers get only the update that MovimientosContables.ActualizaEstadoDocumentos performs.
    ''' </summary>
    Public Function ActualizaEstadoDocumentos(ByVal sEstado As String, ByVal sEstadoAnterior As String, ByVal iano As Integer, iIdDelegacion As Integer)
        Dim mc As MovimientosContables

        Try

            mc = New MovimientosContables()
            mc.ActualizaEstadoDocumentos(sEstado, sEstadoAnterior, iano, iIdDelegacion)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            mc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper like the two above, but typed as DataSet, so callers get a typed result.
    ''' </summary>
    Public Function dSetGetMovimientosContablesVerificarImportacion(ByVal iAno As Integer, iIdDelegacion As Integer) As DataSet
        Dim dset As DataSet
        Dim mc As MovimientosContables
        Try

            mc = New MovimientosContables()
            dset = mc.dSetGetMovimientosContablesVerificarImportacion(iAno, iIdDelegacion)
            Return dset
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            mc = Nothing
            dset = Nothing
        End Try
    End Function


#End Region


#Region "GENERACIÓN RESÚMENES DE FORMA AUTOMÁTICA"

    ''' <summary>
    ''' Batch run for the Tortafen channel. It finds destination entities with collected minutas
    ''' pending liquidation in the range and generates one summary for each entity that has pending
    ''' concepts. It returns the pending summaries dated dtFechaResumen.
    ''' </summary>
    Public Function GeneracionAutomaticaResumenesConMinutaTortafen(ByVal dtfechaInicial As Date, ByVal dtfechafinal As Date, ByVal iIdDelegacionTramite As Integer,
                                                      ByVal dtFechaResumen As Date, ByVal sUsuario As String) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet
        Dim drRow As DataRow
        Dim i As Object
        Dim iIdEntidadDestino As Integer
        Dim dsConceptosEcoEntidad As DataSet

        Try
            ' -1 is the starting value for the entity last handled, so the first row always counts
            ' as a new entity unless its id is itself -1.
            iIdEntidadDestino = -1

            ' The range is cut to whole days before the lookup, so both bounds reach it at
            ' midnight.
            dSet = dSetGetEntidadesDestinoMinutasCobradasPendientesLiquidacionAutomatica(CDate(dtfechaInicial.ToShortDateString),
                                                                                         CDate(dtfechafinal.ToShortDateString),
                                                                                         iIdDelegacionTramite)
            If dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows.Count > 0 Then
                For i = 0 To dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows.Count - 1
                    drRow = dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows(i)
                    ' Work happens only when the entity id differs from the previous row's, so
                    ' this relies on rows arriving grouped by entity. For example, ids 7, 7, 9
                    ' fetch concepts for 7 and 9 once each, while 7, 9, 7 would fetch for 7 twice.
                    ' The comparison is late-bound because the row value is an Object.
                    If drRow(ID_ENTIDAD_DESTINO) <> iIdEntidadDestino Then
                        iIdEntidadDestino = drRow(ID_ENTIDAD_DESTINO)
                        ' Fetches the pending concepts for this one entity over the same whole-day
                        ' range, passing the user along.
                        dsConceptosEcoEntidad = dSetGetConceptosEconomicosEntidadPendientesLiquidacionAutomatica(iIdEntidadDestino,
                                                                                          iIdDelegacionTramite,
                                                                                          sUsuario,
                                                                                          CDate(dtfechaInicial.ToShortDateString),
                                                                                          CDate(dtfechafinal.ToShortDateString))

                        ' Entities without pending concepts are skipped, so no empty summary is
                        ' attempted for them.
                        If dsConceptosEcoEntidad.Tables(CONCEPTOS_ECONOMICOS_ENTIDAD).Rows.Count > 0 Then
                            ' Builds the summary from the entity's concept table, with 1 as the
                            ' channel-like argument and the summary date cut to a whole day. The
                            ' value GeneraResumen returns is not used here.
                            GeneraResumen(dsConceptosEcoEntidad.Tables(CONCEPTOS_ECONOMICOS_ENTIDAD), False, iIdDelegacionTramite, CDate(dtFechaResumen.ToShortDateString), 1, sUsuario)
                        End If
                    End If
                Next
            End If

            ' The result is not a list kept while generating but a separate query: summaries with
            ' status P dated on the single day dtFechaResumen, for this delegation, saldo 0 and
            ' not domiciliado.
            Return dSetGetResumenesTortafenEntreFechas(CDate(dtFechaResumen.ToShortDateString), CDate(dtFechaResumen.ToShortDateString), "P", iIdDelegacionTramite, 0, False)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
            dsConceptosEcoEntidad = Nothing
        End Try
    End Function

    'Genera los resumenes de las minutas agrupadas y pendientes de las entidades que permiten 
    'Domiciliar su cargo para sus colegiados
    Public Function GeneracionAutomaticaResumenesDomiciliacion(ByVal dtfechaInicial As Date, ByVal dtfechafinal As Date, ByVal iIdDelegacionTramite As Integer,
                                                               ByVal dtFechaResumen As Date, ByVal sUsuario As String) As DataSet

        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet
        Dim drRow As DataRow
        Dim i As Object
        Dim iIdEntidadDestino As Integer
        Dim dsConceptosEcoEntidad As DataSet

        Try
            ' Same starting value as the Tortafen run, so the first row is always handled.
            iIdEntidadDestino = -1

            ' The end date is moved one day forward before the lookup, so a range ending on
            ' day 15 is passed as ending on day 16. Unlike the Tortafen run, these dates keep
            ' their time of day and are not cut to midnight.
            dSet = dSetGetEntidadesDestinoConceptosPendientesDomiciliacion(dtfechaInicial, dtfechafinal.AddDays(1), iIdDelegacionTramite)
            If dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows.Count > 0 Then
                For i = 0 To dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows.Count - 1
                    drRow = dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows(i)
                    ' Same grouping rule as the Tortafen run: repeated entity ids count only when
                    ' they sit next to each other.
                    If drRow(ID_ENTIDAD_DESTINO) <> iIdEntidadDestino Then
                        iIdEntidadDestino = drRow(ID_ENTIDAD_DESTINO)
                        ' Here the dates are passed as short-date strings rather than Dates, and
                        ' the end is again moved one day forward. They are converted implicitly
                        ' under Option Strict Off, and True is passed as the fifth argument.
                        dsConceptosEcoEntidad = dSetGetConceptosEconomicosPendientesColegiadoEntidad(iIdEntidadDestino, dtfechaInicial.ToShortDateString,
                                                                                                     dtfechafinal.AddDays(1).ToShortDateString,
                                                                                                     iIdDelegacionTramite, True, sUsuario)

                        If dsConceptosEcoEntidad.Tables(CONCEPTOS_ECONOMICOS_ENTIDAD).Rows.Count > 0 Then
                            ' Same call as in the Tortafen run except that 4 replaces 1, which
                            ' ties these summaries to the domiciliation run.
                            GeneraResumen(dsConceptosEcoEntidad.Tables(CONCEPTOS_ECONOMICOS_ENTIDAD), False, iIdDelegacionTramite, CDate(dtFechaResumen.ToShortDateString), 4, sUsuario)
                        End If
                    End If
                Next
            End If

            ' This is the same read-back as the Tortafen run, but bDomiciliado is True.
            Return dSetGetResumenesTortafenEntreFechas(CDate(dtFechaResumen.ToShortDateString), CDate(dtFechaResumen.ToShortDateString), "P", iIdDelegacionTramite, 0, True)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
            dsConceptosEcoEntidad = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Generates domiciliation summaries for a single document instead of a date range. It returns
    ''' the id of the summary generated, or 0 when none was.
    ''' </summary>
    Public Function GeneracionResumenesDocumentoDomiciliado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer,
                                                       ByVal iIdDelegacionTramite As Integer,
                                                      ByVal dtFechaResumen As Date, ByVal sUsuario As String) As Integer

        Dim dbCmdSelect As IDbCommand
        Dim dSet As DataSet
        Dim drRow As DataRow
        Dim i As Object
        Dim iIdEntidadDestino As Integer
        Dim dsConceptosEcoEntidad As DataSet
        Dim iIdResumen As Integer
        Dim CanalPagoEntidadDocumento As Integer

        Try
            iIdEntidadDestino = -1

            ' Entities come from one document of one expediente rather than from a date range.
            dSet = dSetGetEntidadesDestinoConceptosPendientesDocumentoDomiciliacion(iIdExpediente, iIdDocumento, iIdDelegacionTramite)
            If dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows.Count > 0 Then
                For i = 0 To dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows.Count - 1
                    drRow = dSet.Tables(ENTIDADES_DESTINO_MINUTAS_PENDIENTES_LIQUIDAR).Rows(i)
                    ' Same grouping rule: only a change of entity id from the previous row is
                    ' processed.
                    If drRow(ID_ENTIDAD_DESTINO) <> iIdEntidadDestino Then
                        iIdEntidadDestino = drRow(ID_ENTIDAD_DESTINO)
                        ' The payment channel is looked up per entity within this document, so two
                        ' entities in the same document can take different branches.
                        CanalPagoEntidadDocumento = GetTipoGestionCobroColegiadoEnDocumento(iIdExpediente, iIdDocumento, iIdEntidadDestino)
                        'CanalPagoEntidadDocumento = 1 --> Domiciliación al colegio en este caso
                        If CanalPagoEntidadDocumento = 1 Then 'la entiodad actúa como colegio
                            ' Fetches only this document's pending concepts for the entity, with 4
                            ' as the channel-like argument.
                            dsConceptosEcoEntidad = Me.dSetGetConceptosEconomicosEntidadDocumentoPendientes(iIdEntidadDestino, iIdExpediente, iIdDocumento,
                                                                                                            iIdDelegacionTramite, 4, sUsuario)

                            If dsConceptosEcoEntidad.Tables(CONCEPTOS_ECONOMICOS_ENTIDAD).Rows.Count > 0 Then
                                ' iIdResumen is overwritten for each entity that yields a summary,
                                ' so with several such entities only the last id is returned.
                                iIdResumen = GeneraResumen(dsConceptosEcoEntidad.Tables(CONCEPTOS_ECONOMICOS_ENTIDAD), False, iIdDelegacionTramite, CDate(dtFechaResumen.ToShortDateString), 4, sUsuario)
                            End If
                        Else
                            ' Entities on any other channel get no summary; instead, channel value
                            ' 1 is written for that entity in the document, without a transaction.
                            ActualizaCanalPagoColegiadoEnDocumento(iIdExpediente, iIdDocumento, iIdEntidadDestino, 1, Nothing, sUsuario)
                        End If
                    End If
                Next
            End If

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            dbCmdSelect = Nothing
            dSet = Nothing
            dsConceptosEcoEntidad = Nothing
        End Try

        ' Reached only when no exception escapes the Try block. It returns 0, the Integer default,
        ' when no summary was generated, for example when the document has no pending entities or
        ' none of them is on channel 1.
        Return iIdResumen

    End Function
#End Region
End Class
