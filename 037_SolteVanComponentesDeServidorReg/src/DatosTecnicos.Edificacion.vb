' Loads and saves a building document's fee-scale data: phases, budgets, fees, Mc values, states
' and technical data, all against the "DBCentral" database. Each loader builds a DataSet by
' running commands from Consultas and filling tables named by constants, so callers find results
' by table name. The loaders for previous surfaces and budgets first read the file's "antecedente"
' code and, if one is set, request the predecessor file's rows before the current document's rows.
' The save method reads its ids from the dataset the main loader returns and runs all its commands
' in one ExecuteTransaction call. Every method logs an unexpected exception and throws a fresh
' LogSavedException, but passes one that is already logged through unchanged.
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log

Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports Generic.Resource
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad


Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject

    ''' <summary>
    ''' Returns a DataSet with the tables DOCUMENTOS_SUPERFICIES_ANTERIORES and
    ''' "Superficies_Nuevo_Baremo". When the file has a non-empty "antecedente", the predecessor
    ''' file's rows are requested first, with the fixed value 250 in the document argument. The
    ''' current document's rows are then requested into the same two table names. With no
    ''' predecessor, only the current document's queries run.
    ''' </summary>
    Public Function dSetGetDocumentosSuperficiesAnteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSetSuperficiesAnteriores As DataSet
        Dim dSetCodigoAnterior As DataSet
        Dim dbCmdCodAnterior As IDbCommand

        Try
            dSetSuperficiesAnteriores = New DataSet()
            dSetCodigoAnterior = New DataSet()

            'primero vamos con el código relacionado para obtener las de ese documento
            dbCmdCodAnterior = Consultas.dbCmdSelectExpedientes(iIdExpediente)
            ' The file row goes into a separate dataset, so the "Expediente" table never shows up
            ' in the result. It is read only to find the predecessor code.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCodAnterior, dSetCodigoAnterior, "Expediente")
            ' No file row means no predecessor, so control skips straight to the current
            ' document's queries.
            If dSetCodigoAnterior.Tables("Expediente").Rows.Count > 0 Then
                ' DBNull is tested on its own before the string comparison. Both a null and an
                ' empty code mean there is no predecessor.
                If dSetCodigoAnterior.Tables("Expediente").Rows(0).Item("antecedente") IsNot System.DBNull.Value Then
                    If dSetCodigoAnterior.Tables("Expediente").Rows(0).Item("antecedente") <> "" Then
                        'obtener las superficies
                        Dim lIdExpedienteAnterior = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpedienteCodigo(dSetCodigoAnterior.Tables("Expediente").Rows(0).Item("antecedente"))), Integer)

                        ' The predecessor's integer id comes from a scalar lookup by its code, not
                        ' from the file row itself. The same Consultas builder as the
                        ' current-document query is used, with 250 in place of a document id.
                        dbCmd = Consultas.dbCmdSelectDocumentosSuperficiesAnteriores(lIdExpedienteAnterior, 250)
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetSuperficiesAnteriores, DOCUMENTOS_SUPERFICIES_ANTERIORES)
                        ' The second table for the predecessor uses the same id and the same fixed
                        ' 250.
                        dbCmd = Consultas.dbCmdSelectDocumentosSuperficiesSupTecAnteriores(lIdExpedienteAnterior, 250)
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetSuperficiesAnteriores, "Superficies_Nuevo_Baremo")
                    End If
                End If
            End If
            'lanzamos la consulta
            dbCmd = Consultas.dbCmdSelectDocumentosSuperficiesAnteriores(iIdExpediente, iIdDocumento)
            ' This runs whether or not a predecessor was found, so the result always holds the
            ' current document's query results.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetSuperficiesAnteriores, DOCUMENTOS_SUPERFICIES_ANTERIORES)
            dbCmd = Consultas.dbCmdSelectDocumentosSuperficiesSupTecAnteriores(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetSuperficiesAnteriores, "Superficies_Nuevo_Baremo")

            ' The returned tables are built only from the two queries per file above.
            Return dSetSuperficiesAnteriores
        Catch ex As LogSavedException
            ' An exception that has already been logged is rethrown as it is, so it is not written
            ' to the log a second time.
            Throw ex
        Catch ex As Exception
            ' Any other error is logged here. The caller then gets a bare LogSavedException, not
            ' the original exception.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Works like the surfaces loader but fills a single table,
    ''' BAREMACION_DOCUMENTOS_PRESUPUESTOS_ANTERIORES. Any predecessor budget rows are requested
    ''' first, with the fixed 250, then the current document's rows. dSetGetDatosTecnicosEdificacion
    ''' calls this method and copies its first table into its own result.
    ''' </summary>
    Public Function dSetGetDocumentosPresupuestosAnteriores(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSetPresupuestosAnteriores As DataSet
        Dim dSetCodigoAnterior As DataSet
        Dim dbCmdCodAnterior As IDbCommand

        Try
            dSetPresupuestosAnteriores = New DataSet()
            dSetCodigoAnterior = New DataSet()

            'primero vamos con el código relacionado para obtener las de ese documento
            dbCmdCodAnterior = Consultas.dbCmdSelectExpedientes(iIdExpediente)
            ' The file row is loaded only to read "antecedente". It stays in this local dataset
            ' and is never returned.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCodAnterior, dSetCodigoAnterior, "Expediente")
            ' An empty result, a null code or an empty code all skip the predecessor lookup.
            If dSetCodigoAnterior.Tables("Expediente").Rows.Count > 0 Then
                If dSetCodigoAnterior.Tables("Expediente").Rows(0).Item("antecedente") IsNot System.DBNull.Value Then
                    If dSetCodigoAnterior.Tables("Expediente").Rows(0).Item("antecedente") <> "" Then
                        'obtener los presupuestos
                        Dim lIdExpedienteAnterior = CType(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectIdExpedienteCodigo(dSetCodigoAnterior.Tables("Expediente").Rows(0).Item("antecedente"))), Integer)

                        ' The predecessor id comes from a scalar lookup by code, and the fixed 250
                        ' takes the document argument.
                        dbCmd = Consultas.dbCmdSelectBaremacionDocumentosPresupuestosAnteriores(lIdExpedienteAnterior, 250)
                        Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetPresupuestosAnteriores, BAREMACION_DOCUMENTOS_PRESUPUESTOS_ANTERIORES)
                    End If
                End If
            End If
            'lanzamos la consulta
            dbCmd = Consultas.dbCmdSelectBaremacionDocumentosPresupuestosAnteriores(iIdExpediente, iIdDocumento)
            ' The current document's budgets always go into the same table name after any
            ' predecessor rows.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetPresupuestosAnteriores, BAREMACION_DOCUMENTOS_PRESUPUESTOS_ANTERIORES)

            ' The caller uses Tables(0). It is the only table ever filled in this dataset.
            Return dSetPresupuestosAnteriores
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' The original exception is logged here and replaced by LogSavedException for the
            ' caller.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Builds the full dataset for fee-scale work on one building document. It holds the document,
    ''' phases, budgets, fees, positive and negative Mc values, previous budgets (copied from
    ''' dSetGetDocumentosPresupuestosAnteriores), previous phases, technical data, file typology,
    ''' four document-state tables, the attribute value with id 1, a one-row charged-concepts flag
    ''' and the delegation table. The previous-budget table is added as a Copy because a DataTable
    ''' can belong to only one DataSet. ActualizaBaremacionEdificacion expects this dataset back,
    ''' including the BAREMACION_DOCUMENTOS row.
    ''' </summary>
    Public Function dSetGetDatosTecnicosEdificacion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dbCmdFases As IDbCommand
        Dim dbCmdPresupuestos As IDbCommand
        Dim dbCmdHonorarios As IDbCommand
        Dim dbCmdMcPositivo As IDbCommand
        Dim dbCmdMcNegativo As IDbCommand
        Dim dbCmdMcs As IDbCommand
        Dim dbCmdDatosTecnicos As IDbCommand
        Dim dbCmdDelegacion As IDbCommand
        Dim dbCmdFasesAnteriores As IDbCommand
        Dim dbCmdTramitacion As IDbCommand
        Dim dbCmdTipologia As IDbCommand
        Dim dbCmdEstados As IDbCommand
        Dim dbCmdVPO As IDbCommand
        Dim dSetDatosTecnicos As DataSet

        Try
            dSetDatosTecnicos = New DataSet()


            ' BAREMACION_DOCUMENTOS is the table whose first row later supplies the file and
            ' document ids for saving.
            dbCmd = Consultas.dbCmdSelectBaremacionDocumentos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosTecnicos, BAREMACION_DOCUMENTOS)

            ' Phases, budgets and fees are the three tables the save method turns into insert,
            ' update and delete commands.
            dbCmdFases = Consultas.dbCmdSelectBaremacionFases(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFases, dSetDatosTecnicos, BAREMACION_FASES)

            dbCmdPresupuestos = Consultas.dbCmdSelectBaremacionPresupuestos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdPresupuestos, dSetDatosTecnicos, BAREMACION_PRESUPUESTOS)

            dbCmdHonorarios = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdHonorarios, dSetDatosTecnicos, BAREMACION_HONORARIOS)

            ' The positive and negative Mc values are loaded as separate tables.
            dbCmdMcPositivo = Consultas.dbCmdSelectBaremacionEdificacionMcPositivo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdMcPositivo, dSetDatosTecnicos, BAREMACION_MCPOSITIVO)

            dbCmdMcNegativo = Consultas.dbCmdSelectBaremacionEdificacionMcNegativo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdMcNegativo, dSetDatosTecnicos, BAREMACION_MCNEGATIVO)


            '[6519 - 28/08/2014]
            dSetDatosTecnicos.Tables.Add(dSetGetDocumentosPresupuestosAnteriores(iIdExpediente, iIdDocumento).Tables(0).Copy)

            ' The previous phases come from a direct query. This differs from the previous
            ' budgets, which go through the predecessor-aware method.
            dbCmdFasesAnteriores = Consultas.dbCmdSelectBaremacionFasesAnteriores(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFasesAnteriores, dSetDatosTecnicos, BAREMACION_FASES_ANTERIORES)

            'dinem
            dbCmdDatosTecnicos = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            ' The command variable is used twice. It is disposed before being reassigned so the
            ' first command is not left open, and the Finally block disposes the second.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosTecnicos, dSetDatosTecnicos, DOCUMENTOS_DATOS_TECNICOS)
            'DTDinem
            dbCmdDatosTecnicos.Dispose()
            dbCmdDatosTecnicos = Consultas.dbCmdSelectDocumentoDatosTecnicosAnteriores(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosTecnicos, dSetDatosTecnicos, DOCUMENTOS_DATOS_TECNICOS_ANTERIORES)

            'Tramitar Documento
            dbCmdTipologia = Consultas.dbCmdSelectTipologiaExpediente(iIdExpediente)
            ' Typology is keyed by the file alone, not by the document.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTipologia, dSetDatosTecnicos, EXPEDIENTE_TIPOLOGIA)

            ' The Mc commands follow the same dispose-before-reuse pattern as the technical-data
            ' commands.
            dbCmdMcs = Consultas.dbCmdSelectBaremacionEdificacionMcs(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdMcs, dSetDatosTecnicos, BAREMACION_DOCUMENTO_MCs)

            dbCmdMcs.Dispose()
            dbCmdMcs = Consultas.dbCmdSelectBaremacionEdificacionMcsAnteriores(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdMcs, dSetDatosTecnicos, BAREMACION_DOCUMENTOS_ANTERIORES_MCs)

            ' Each state query passes a one-element array holding a single state, and each result
            ' goes into its own table. The shared variable is disposed before every reuse, and the
            ' last command is left for the Finally block.
            dbCmdEstados = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEstados, dSetDatosTecnicos, BAREMACION_CONFIRMACION)

            dbCmdEstados.Dispose()
            dbCmdEstados = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.Tramitado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEstados, dSetDatosTecnicos, DOCUMENTO_TRAMITADO)

            dbCmdEstados.Dispose()
            dbCmdEstados = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.AprobadoTecnico})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEstados, dSetDatosTecnicos, DOCUMENTO_VISADO)

            dbCmdEstados.Dispose()
            dbCmdEstados = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.DatosEconomicosIntroducidos})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdEstados, dSetDatosTecnicos, DOCUMENTO_DATOSECONOMICOS_INTRODUCIDOS)

            ' Reads the file attribute whose id is 1 into EXPEDIENTE_VPO.
            dbCmdVPO = Consultas.dbCmdSelectExpedienteAtributoValor(iIdExpediente, 1)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdVPO, dSetDatosTecnicos, EXPEDIENTE_VPO)

            'Conceptos confirmados
            Dim ConcEco As New ConceptosEconomicos
            ' This table is built in memory, not queried. It always ends up with exactly one
            ' Boolean row that says whether charged concepts were found.
            Dim dtDocumentoConceptosCobradosConfirmado As New DataTable()
            dtDocumentoConceptosCobradosConfirmado.TableName = BAREMACION_CONCEPTOS_COBRADOS
            dtDocumentoConceptosCobradosConfirmado.Columns.Add("Conceptos_Confirmados", Type.GetType("System.Boolean"))
            ' The navigation check only runs when TORNERA is False. The document
            ' check only runs when that first part is False. A failure in either check fails
            ' the whole load here.
            If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso ConcEco.bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, TiposConceptoCobrado.NoDefinido, -1, False, False, False)) OrElse ConcEco.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento, TiposConceptoCobrado.NoDefinido, -1) Then
                ' True when either charged-concepts check reports concepts for this document.
                dtDocumentoConceptosCobradosConfirmado.Rows.Add(True)
            Else
                dtDocumentoConceptosCobradosConfirmado.Rows.Add(False)
            End If
            ' The table is added only after its single row exists, so readers can always use
            ' Rows(0).
            dSetDatosTecnicos.Tables.Add(dtDocumentoConceptosCobradosConfirmado)
            'end Conceptos confirmados

            '#12453.
            Dim objResolucion As New Documento
            ' The delegation table is added directly, with no Copy, as returned by
            ' Documento.DameDelegacionTramite.
            dSetDatosTecnicos.Tables.Add(objResolucion.DameDelegacionTramite(iIdExpediente, iIdDocumento))
            '#12453. Fin

            Return dSetDatosTecnicos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' The Nothing checks cover commands that were never created because an earlier step
            ' threw. Each command that was built is disposed whether the load succeeded or failed.
            If dbCmdFases IsNot Nothing Then
                dbCmdFases.Dispose()
                dbCmdFases = Nothing
            End If
            If dbCmdHonorarios IsNot Nothing Then
                dbCmdHonorarios.Dispose()
                dbCmdHonorarios = Nothing
            End If
            If dbCmdPresupuestos IsNot Nothing Then
                dbCmdPresupuestos.Dispose()
                dbCmdPresupuestos = Nothing
            End If
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If dbCmdMcPositivo IsNot Nothing Then
                dbCmdMcPositivo.Dispose()
                dbCmdMcPositivo = Nothing
            End If
            If dbCmdMcNegativo IsNot Nothing Then
                dbCmdMcNegativo.Dispose()
                dbCmdMcNegativo = Nothing
            End If
            If dbCmdDelegacion IsNot Nothing Then
                dbCmdDelegacion.Dispose()
                dbCmdDelegacion = Nothing
            End If
            If dbCmdFasesAnteriores IsNot Nothing Then
                dbCmdFasesAnteriores.Dispose()
                dbCmdFasesAnteriores = Nothing
            End If
            If dbCmdTramitacion IsNot Nothing Then
                dbCmdTramitacion.Dispose()
                dbCmdTramitacion = Nothing
            End If
            If dbCmdDatosTecnicos IsNot Nothing Then
                dbCmdDatosTecnicos.Dispose()
                dbCmdDatosTecnicos = Nothing
            End If
            If dbCmdTipologia IsNot Nothing Then
                dbCmdTipologia.Dispose()
                dbCmdTipologia = Nothing
            End If
            If dbCmdMcs IsNot Nothing Then
                dbCmdMcs.Dispose()
                dbCmdMcs = Nothing
            End If
            If dbCmdEstados IsNot Nothing Then
                dbCmdEstados.Dispose()
                dbCmdEstados = Nothing
            End If
            If dbCmdVPO IsNot Nothing Then
                dbCmdVPO.Dispose()
                dbCmdVPO = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' A reduced loader for official works. It fills the documents, phases, budgets and fees
    ''' tables, the official-works and general technical data, four document states and typology,
    ''' plus the charged-concepts flag and the delegation table. There are no Mc or previous-data
    ''' tables. Unlike the main loader, a failure while checking charged concepts does not fail the
    ''' load here.
    ''' </summary>
    Public Function dSetGetDatosTecnicosEdificacionObraOficial(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dbCmdFases As IDbCommand
        Dim dbCmdPresupuestos As IDbCommand
        Dim dbCmdHonorarios As IDbCommand
        Dim dbCmdDelegacion As IDbCommand
        Dim dSetDatosTecnicos As DataSet
        Dim dbCmdTramitacion As IDbCommand
        Dim dbCmd_DTObraOficial As IDbCommand
        Dim dbCmdDatosTecnicos As IDbCommand
        Dim dbCmdTipologia As IDbCommand

        Try
            dSetDatosTecnicos = New DataSet()

            dbCmd = Consultas.dbCmdSelectBaremacionDocumentos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosTecnicos, BAREMACION_DOCUMENTOS)
            dbCmdFases = Consultas.dbCmdSelectBaremacionFases(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFases, dSetDatosTecnicos, BAREMACION_FASES)
            dbCmdPresupuestos = Consultas.dbCmdSelectBaremacionPresupuestos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdPresupuestos, dSetDatosTecnicos, BAREMACION_PRESUPUESTOS)
            dbCmdHonorarios = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdHonorarios, dSetDatosTecnicos, BAREMACION_HONORARIOS)
            'dinem
            dbCmd_DTObraOficial = Consultas.dbCmdSelectDocumentoDatosTecnicosObraOficial(iIdExpediente, iIdDocumento)
            ' Official-works technical data goes into its own table, alongside the general
            ' technical data loaded next.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd_DTObraOficial, dSetDatosTecnicos, DOCUMENTOS_DATOS_TECNICOS_OBRAOFICIAL)
            dbCmdDatosTecnicos = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDatosTecnicos, dSetDatosTecnicos, DOCUMENTOS_DATOS_TECNICOS)
            'end dinem
            dbCmdTramitacion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTramitacion, dSetDatosTecnicos, BAREMACION_CONFIRMACION)
            dbCmdTramitacion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.Tramitado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTramitacion, dSetDatosTecnicos, DOCUMENTO_TRAMITADO)
            'Tramitar Documento
            dbCmdTipologia = Consultas.dbCmdSelectTipologiaExpediente(iIdExpediente)
            ' Typology is loaded between the state queries and, as in the main loader, is keyed by
            ' the file only.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTipologia, dSetDatosTecnicos, EXPEDIENTE_TIPOLOGIA)
            dbCmdTramitacion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.AprobadoTecnico})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTramitacion, dSetDatosTecnicos, DOCUMENTO_VISADO)

            dbCmdTramitacion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.DatosEconomicosIntroducidos})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTramitacion, dSetDatosTecnicos, DOCUMENTO_DATOSECONOMICOS_INTRODUCIDOS)

            'Conceptos confirmados
            Dim ConcEco As New ConceptosEconomicos
            Dim dtDocumentoConceptosCobradosConfirmado As New DataTable()
            dtDocumentoConceptosCobradosConfirmado.TableName = BAREMACION_CONCEPTOS_COBRADOS
            dtDocumentoConceptosCobradosConfirmado.Columns.Add("Conceptos_Confirmados", Type.GetType("System.Boolean"))
            ' This inner Try isolates both charged-concepts checks. If either one throws, the load
            ' still succeeds and the flag is recorded as False.
            Try
                If (Not SolteVan.ComponentesDeServidor.Constantes.TORNERA AndAlso ConcEco.bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, TiposConceptoCobrado.NoDefinido, -1, False, False, False)) OrElse ConcEco.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento, TiposConceptoCobrado.NoDefinido, -1) Then
                    dtDocumentoConceptosCobradosConfirmado.Rows.Add(True)
                Else
                    dtDocumentoConceptosCobradosConfirmado.Rows.Add(False)
                End If
                'Tarea #8109: Obtener Datos Eco en Baremacion
            Catch ex As Exception
                ' After a failure the table still receives exactly one row, so callers can always
                ' read Rows(0).
                dtDocumentoConceptosCobradosConfirmado.Rows.Add(False)
            End Try
            dSetDatosTecnicos.Tables.Add(dtDocumentoConceptosCobradosConfirmado)
            'end Conceptos confirmados

            '#10808 - Resolución en Baremación. 
            Dim objResolucion As New Documento
            ' The delegation table is appended last, as in the main loader.
            dSetDatosTecnicos.Tables.Add(objResolucion.DameDelegacionTramite(iIdExpediente, iIdDocumento))
            '#10808 - Resolución en Baremación. Fin.

            Return dSetDatosTecnicos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Only the four commands checked here are disposed. The last three variables are only
            ' set to Nothing.
            If dbCmdFases IsNot Nothing Then
                dbCmdFases.Dispose()
                dbCmdFases = Nothing
            End If
            If dbCmdHonorarios IsNot Nothing Then
                dbCmdHonorarios.Dispose()
                dbCmdHonorarios = Nothing
            End If
            If dbCmdPresupuestos IsNot Nothing Then
                dbCmdPresupuestos.Dispose()
                dbCmdPresupuestos = Nothing
            End If
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            dbCmdDatosTecnicos = Nothing
            dbCmd_DTObraOficial = Nothing
            dbCmdTipologia = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A lighter loader for web use. It fills the documents, phases, budgets and fees tables, the
    ''' positive and negative Mc values, document relations and the Baremado state. The technical
    ''' data is stored under the literal table name "DOCUMENTO_PEM", not DOCUMENTOS_DATOS_TECNICOS,
    ''' so callers must look it up by that name.
    ''' </summary>
    Public Function dSetGetDatosTecnicosEdificacionWeb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dbCmdFases As IDbCommand
        Dim dbCmdPresupuestos As IDbCommand
        Dim dbCmdHonorarios As IDbCommand
        Dim dbCmdDelegacion As IDbCommand
        Dim dbCmdMcPositivo As IDbCommand
        Dim dbCmdMcNegativo As IDbCommand
        Dim dSetDatosTecnicos As DataSet
        Dim dbCmdTramitacion As IDbCommand
        Dim dbCmdTramitacion_Dinem As IDbCommand
        Dim dbCmdTramitacion_DinemRelaciones As IDbCommand
        Dim dbCmdRelaciones As IDbCommand
        Dim dbCmd_DocumentoPem As IDbCommand

        Try
            dSetDatosTecnicos = New DataSet()

            dbCmd = Consultas.dbCmdSelectBaremacionDocumentos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetDatosTecnicos, BAREMACION_DOCUMENTOS)
            dbCmdFases = Consultas.dbCmdSelectBaremacionFases(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFases, dSetDatosTecnicos, BAREMACION_FASES)
            dbCmdPresupuestos = Consultas.dbCmdSelectBaremacionPresupuestos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdPresupuestos, dSetDatosTecnicos, BAREMACION_PRESUPUESTOS)
            dbCmdHonorarios = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdHonorarios, dSetDatosTecnicos, BAREMACION_HONORARIOS)
            dbCmdMcPositivo = Consultas.dbCmdSelectBaremacionEdificacionMcPositivo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdMcPositivo, dSetDatosTecnicos, BAREMACION_MCPOSITIVO)
            dbCmdMcNegativo = Consultas.dbCmdSelectBaremacionEdificacionMcNegativo(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdMcNegativo, dSetDatosTecnicos, BAREMACION_MCNEGATIVO)
            ' Document relations are loaded only by this web variant.
            dbCmdRelaciones = Consultas.dbCmdSelectBaremacionDocumentosRelaciones(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdRelaciones, dSetDatosTecnicos, BAREMACION_DOCUMENTOS_RELACIONES)
            ' Only the Baremado state is checked here. The other three states used by the full
            ' loaders are not queried.
            dbCmdTramitacion = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, {EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTramitacion, dSetDatosTecnicos, BAREMACION_CONFIRMACION)

            ' The same query as the main loader's technical data is used, but the result lands
            ' under a different table name.
            dbCmd_DocumentoPem = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd_DocumentoPem, dSetDatosTecnicos, "DOCUMENTO_PEM")

            Return dSetDatosTecnicos
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Only commands that were actually created are disposed. The Nothing checks also cover
            ' the variables that this method never assigns.
            If dbCmdFases IsNot Nothing Then
                dbCmdFases.Dispose()
                dbCmdFases = Nothing
            End If
            If dbCmdHonorarios IsNot Nothing Then
                dbCmdHonorarios.Dispose()
                dbCmdHonorarios = Nothing
            End If
            If dbCmdPresupuestos IsNot Nothing Then
                dbCmdPresupuestos.Dispose()
                dbCmdPresupuestos = Nothing
            End If
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If dbCmdMcPositivo IsNot Nothing Then
                dbCmdMcPositivo.Dispose()
                dbCmdMcPositivo = Nothing
            End If
            If dbCmdMcNegativo IsNot Nothing Then
                dbCmdMcNegativo.Dispose()
                dbCmdMcNegativo = Nothing
            End If
            If dbCmdTramitacion_Dinem IsNot Nothing Then
                dbCmdTramitacion_Dinem.Dispose()
                dbCmdTramitacion_Dinem = Nothing
            End If
            If dbCmdTramitacion_DinemRelaciones IsNot Nothing Then
                dbCmdTramitacion_DinemRelaciones.Dispose()
                dbCmdTramitacion_DinemRelaciones = Nothing
            End If
            If dbCmdRelaciones IsNot Nothing Then
                dbCmdRelaciones.Dispose()
                dbCmdRelaciones = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes fee-scale changes for one document from a dataset shaped like the one
    ''' dSetGetDatosTecnicosEdificacion returns. The BAREMACION_DOCUMENTOS, BAREMACION_PRESUPUESTOS,
    ''' BAREMACION_HONORARIOS and BAREMACION_FASES tables must all be present. Columns are read
    ''' mostly by position, so they must keep the query's column order. The function returns no
    ''' value, and failures reach the caller only as LogSavedException.
    ''' </summary>
    Public Function ActualizaBaremacionEdificacion(ByVal dSetDatosTecnicos As DataSet, ByVal sUsuario As String)

        Try
            Dim cont As Integer
            Dim aDbCmd As IDbCommand()
            Dim alDbCmd As New ArrayList
            Dim dbCmd As IDbCommand
            Dim aDbCmdFases As IDbCommand()
            Dim aDbCmdHonorarios As IDbCommand
            Dim dbCmdHonorarios As IDbCommand
            Dim iIdDocumento As Integer
            Dim iIdExpediente As Integer
            Dim dRowHonorarios As DataRow
            Dim dRowFases As DataRow
            Dim dRow As DataRow

            ' The file and document ids come from the first document row. If that table is empty,
            ' Rows(0) throws, and the error is logged and turned into LogSavedException.
            dRow = dSetDatosTecnicos.Tables(BAREMACION_DOCUMENTOS).Rows(0)
            iIdExpediente = CInt(dRow(ID_EXPEDIENTE))
            iIdDocumento = CInt(dRow(ID_DOCUMENTO))

            'Actualizar tabla BAREMACION
            If dSetDatosTecnicos.Tables(BAREMACION_PRESUPUESTOS).Rows.Count > 0 Then
                ' Only the first budget row counts. Its RowState picks the command: Added inserts,
                ' Modified updates, and Unchanged or Deleted adds nothing. This works only if
                ' AcceptChanges has not been called on the rows since the edits were made.
                dRowFases = dSetDatosTecnicos.Tables(BAREMACION_PRESUPUESTOS).Rows(0)
                If dRowFases.RowState = DataRowState.Added Then
                    ' Mixes values from the document row (columns 2, 3, 4, 7 and 13) with the
                    ' budget row (columns 2 to 7). The document id is passed twice, and the
                    ' numeric columns are wrapped in Number.
                    dbCmd = Consultas.dbCmdInsertBaremacion(iIdExpediente, iIdDocumento, iIdDocumento, New Number(dRow(2)), New Number(dRow(3)), New Number(dRow(4)), dRowFases(6), New Number(dRowFases(5)), dRowFases(2), dRowFases(3), dRowFases(4), dRow(7), dRowFases(7), New Number(dRow(13)), sUsuario)
                    alDbCmd.Add(dbCmd)
                ElseIf dRowFases.RowState = DataRowState.Modified Then
                    dbCmd = Consultas.dbCmdUpdateBaremacion(iIdExpediente, iIdDocumento, iIdDocumento, New Number(dRow(2)), New Number(dRow(3)), New Number(dRow(4)), dRowFases(6), New Number(dRowFases(5)), dRowFases(2), dRowFases(3), dRowFases(4), dRow(7), dRowFases(7), New Number(dRow(13)), sUsuario)
                    alDbCmd.Add(dbCmd)
                End If
            End If

            If dSetDatosTecnicos.Tables(BAREMACION_HONORARIOS).Rows.Count > 0 Then 'HONORARIOS
                ' Fees follow the same rule on their first row. A new row is inserted, an edited
                ' row is updated, and an untouched row is skipped.
                dRowHonorarios = dSetDatosTecnicos.Tables(BAREMACION_HONORARIOS).Rows(0)
                If dRowHonorarios.RowState = DataRowState.Added Then
                    ' Numbers come from positions 2 to 5 and from the named DIFICULTAD, PRECIO,
                    ' DIFICULTAD_FINAL and PRECIO_FINAL columns.
                    aDbCmdHonorarios = Consultas.dbCmdInsertDocumentoHonorarios(iIdExpediente, iIdDocumento, New Number(dRowHonorarios(2)), New Number(dRowHonorarios(3)), New Number(dRowHonorarios(4)), New Number(dRowHonorarios(DIFICULTAD)), New Number(dRowHonorarios(PRECIO)), New Number(dRowHonorarios(DIFICULTAD_FINAL)), New Number(dRowHonorarios(PRECIO_FINAL)), New Number(dRowHonorarios(5)), sUsuario)
                    alDbCmd.Add(aDbCmdHonorarios)
                ElseIf dRowHonorarios.RowState = DataRowState.Modified Then
                    aDbCmdHonorarios = Consultas.dbCmdUpdateDocumentoHonorarios(iIdExpediente, iIdDocumento, New Number(dRowHonorarios(2)), New Number(dRowHonorarios(3)), New Number(dRowHonorarios(4)), New Number(dRowHonorarios(DIFICULTAD)), New Number(dRowHonorarios(PRECIO)), New Number(dRowHonorarios(DIFICULTAD_FINAL)), New Number(dRowHonorarios(PRECIO_FINAL)), New Number(dRowHonorarios(5)), sUsuario)
                    alDbCmd.Add(aDbCmdHonorarios)
                End If
            End If

            'Borrar tabla HONORARIOS
            dbCmdHonorarios = Consultas.dbCmdDeleteBaremacionHonorariosEdificacion(iIdExpediente, iIdDocumento)
            alDbCmd.Add(dbCmdHonorarios)

            'Tabla HONORARIOS
            If dSetDatosTecnicos.Tables(BAREMACION_FASES).Rows.Count > 0 Then
                ' Each phase row is re-inserted regardless of its RowState. An audit update for
                ' the same phase follows each insert. For example, 3 phase rows add 1 delete, 3
                ' inserts and 3 audit updates.
                ReDim aDbCmdFases(dSetDatosTecnicos.Tables(BAREMACION_FASES).Rows.Count - 1)
                For cont = 0 To dSetDatosTecnicos.Tables(BAREMACION_FASES).Rows.Count - 1
                    dRowFases = dSetDatosTecnicos.Tables(BAREMACION_FASES).Rows(cont)
                    ' Phase columns 2 and 3 identify the phase for both the insert and the audit
                    ' update, and columns 6 and 7 supply the inserted values.
                    aDbCmdFases(cont) = Consultas.dbCmdInsertBaremacionHonorariosEdificacion(iIdExpediente, iIdDocumento, dRowFases(2), dRowFases(3), dRowFases(6), dRowFases(7), sUsuario)
                    alDbCmd.Add(aDbCmdFases(cont))

                    'ACTUALIZACIÓN DE VALORES DE AUDITORÍA
                    alDbCmd.Add(Consultas.dbCmdUpdateDocumentosFasesEdificacionAuditoria(iIdExpediente, iIdDocumento, dRowFases(2), dRowFases(3), sUsuario))
                Next
            End If

            ' The list always holds at least the delete command, so the array size Count - 1 is
            ' never negative. For example, a Modified budget, an Unchanged fee row and 2 phases
            ' give 1 + 0 + 1 + 2×2 = 6 commands.
            ReDim aDbCmd(alDbCmd.Count - 1)
            alDbCmd.CopyTo(aDbCmd)
            ' All queued commands go to ExecuteTransaction in a single call, in the order they
            ' were added.
            Database.Item("DBCentral").ExecuteTransaction(aDbCmd)

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' Any other failure, including a missing table or a bad column cast, is logged here
            ' and replaced by LogSavedException.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        End Try

    End Function

End Class
