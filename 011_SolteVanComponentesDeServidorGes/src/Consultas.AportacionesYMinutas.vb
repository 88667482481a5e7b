' Builds database commands, without running them, whose SQL reads economic concepts, their visado
' links to an expediente and documento, the summaries and invoices that group them, and related
' colegiado and entity data. Most functions put the SQL together in a StringBuilder, mixing
' literal text with WHERE fragments from the entities' WhereClause helpers and the QueryLiteral of
' Database.Item(0), then ask that database for a command that the caller runs and disposes. On any
' exception they dispose a half-made command, log through LogServer.SaveErrorInLogFile and throw
' LogSavedException. Some queries come in variants: a SQL Server and an OleDB form picked by
' dbCmdSelectResumenesDocumento, and Navision forms that read the dynamicsnav concept table.
Option Strict Off
Option Explicit On 

Imports System.Text
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data
Imports SolteVan.ComponentesDeServicio

Partial Public Module Consultas

#Region "Queries de negocio"
#Region "Query Para Sacar alguna Propiedad"
    ''' <summary>
    ''' Returns a command that reads the concept type's identificador for one concepto económico,
    ''' joining conceptos_Economicos to tipos_Conceptos_economicos on id_tipo_concepto; one row for
    ''' an existing concept, none otherwise.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicoIdentificador(ByVal iIdConcepto As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(222)
            sbSql.Append("SELECT identificador ")
            sbSql.Append(" FROM conceptos_Economicos c, tipos_Conceptos_economicos t")
            ' The helper opens the clause with JuncionSql.Where and the concept id filter, so the
            ' join condition appended next can start with AND; swapping these two appends would
            ' produce invalid SQL.
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.Where, ConceptoEconomico.WhereClause(Lenguaje.L_ID_CONCEPTON, iIdConcepto), TipoComparadorSQL.N))
            sbSql.Append(" AND c.id_tipo_concepto=t.id_tipo_concepto ")
            ' The command is only created here, never executed; ownership passes to the caller,
            ' who must run and dispose it.
            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            ' dbCmd is set only by the last step of the Try, so in most failures it is still
            ' Nothing and there is nothing to dispose.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            ' The exception is logged first and then replaced by a LogSavedException that carries
            ' no inner exception, so callers learn that the details are already in the log file.
            Throw New LogSavedException
        Finally
            ' Destruccionde Objetos

            sbSql = Nothing
        End Try

        ' Reached only when the Try finished without an exception.
        Return dbCmd
    End Function
#End Region
#Region "Query Para Sacar alguna Propiedad"
    ''' <summary>
    ''' Same concept filter, but joins minutas on id_concepto and returns every column of both
    ''' tables: no row when the concept has no minuta, one row per minuta when it has several.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicoMinuta(ByVal iIdConcepto As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(222)

            ' With SELECT * over two tables, id_concepto appears twice in the result, once from
            ' each table, so readers should not expect unique column names.
            sbSql.Append("SELECT * ")

            sbSql.Append(" FROM conceptos_Economicos c, minutas m")
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.Where, ConceptoEconomico.WhereClause(Lenguaje.L_ID_CONCEPTON, iIdConcepto), TipoComparadorSQL.N))
            sbSql.Append(" AND c.id_concepto=m.id_concepto ")

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            ' Destruccionde Objetos

            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region
#Region "Query Para Sacar alguna Propiedad"
    ''' <summary>
    ''' Reads only the status of one concept; the table has no alias here, unlike the queries above.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicoEstatus(ByVal iIdConcepto As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(222)

            sbSql.Append("SELECT estatus_concepto ")

            sbSql.Append(" FROM conceptos_Economicos")
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.Where, ConceptoEconomico.WhereClause(Lenguaje.L_ID_CONCEPTON, iIdConcepto), TipoComparadorSQL.N))

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            ' Destruccionde Objetos

            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region


#Region "Query Para Sacar alguna Propiedad"
    ''' <summary>
    ''' Picks the SQL dialect by provider: SQL Server gets the version with *= outer joins and
    ''' COALESCE, and every other provider gets the OleDB form with nested LEFT JOINs and
    ''' iif/isnull. Both return the same column names in a different order, and only the SQL Server
    ''' form uses DISTINCT, so results should be read by column name.
    ''' </summary>
    Friend Function dbCmdSelectResumenesDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            If Database.Item(0).CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectResumenesDocumentoSqlServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdSelectResumenesDocumentoOleDB(iIdExpediente, iIdDocumento)
            End If
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        End Try

    End Function
    ''' <summary>
    ''' OleDB form of the summaries query for one document: each concept linked to the expediente
    ''' and documento is joined to the summaries that contain it, and optionally to a tortafen
    ''' liquidation row or an external summary row carrying the same summary id.
    ''' </summary>
    Public Function dbCmdSelectResumenesDocumentoOleDB(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(1399)
            sbSql.Append("SELECT conceptos_economicos.id_entidad_emisora , conceptos_economicos.id_entidad_destino ")

            sbSql.Append(", conceptos_economicos_visado.id_expediente , conceptos_economicos_visado.id_documento ")

            sbSql.Append(", resumenes_economicos.id_resumen , resumenes_economicos.estatus_resumen ")
            ' Works like COALESCE: a liquidation number of 7 gives resumen = 7; a null liquidation
            ' number with an external resumen_num of 15 gives 15; null in both gives null.
            sbSql.Append(", iif ( isnull ( [resumenes_tortafen_liquidaciones].[liquidacion_num] ) ")
            sbSql.Append(", [resumenes_externos].[resumen_num] , [resumenes_tortafen_liquidaciones].[liquidacion_num] ")
            sbSql.Append(") AS resumen, resumenes_tortafen_liquidaciones.id_resumen_tortafen,resumenes_externos.id_resumen_externo ")

            ' This SQL dialect needs each join wrapped in parentheses; the four opening brackets
            ' are closed one by one after the first four joins, and the last join needs none.
            sbSql.Append("FROM ( ( ( ( conceptos_economicos ")
            sbSql.Append("INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sbSql.Append("= conceptos_economicos_visado.id_concepto ) ")
            sbSql.Append("INNER JOIN resumenes_conceptos_economicos ON conceptos_economicos_visado.id_concepto ")
            sbSql.Append("= resumenes_conceptos_economicos.id_concepto ) ")

            sbSql.Append("INNER JOIN resumenes_economicos ON resumenes_conceptos_economicos.id_resumen ")
            sbSql.Append("= resumenes_economicos.id_resumen ) ")

            ' LEFT JOINs keep summaries that are neither a tortafen liquidation nor an external
            ' summary; their resumen and both id columns come back null.
            sbSql.Append("LEFT JOIN resumenes_tortafen_liquidaciones ON resumenes_economicos.id_resumen ")
            sbSql.Append("= resumenes_tortafen_liquidaciones.id_resumen_tortafen ) ")

            sbSql.Append("LEFT JOIN resumenes_externos ON resumenes_economicos.id_resumen = resumenes_externos.id_resumen_externo ")

            ' The two ids are written into the text as plain integer literals, not through
            ' QueryLiteral or parameters.
            sbSql.Append("WHERE ( ( ( conceptos_economicos_visado.id_expediente ) = ")
            sbSql.Append(iIdExpediente.ToString())
            sbSql.Append(" ")
            sbSql.Append(") AND ( ( conceptos_economicos_visado.id_documento ) = ")
            sbSql.Append(iIdDocumento.ToString())
            sbSql.Append(" ")
            sbSql.Append(") ) ")

            ' Rows are grouped by expediente and document and come out in ascending summary id
            ' order.
            sbSql.Append("ORDER BY conceptos_economicos_visado.id_expediente , conceptos_economicos_visado.id_documento ")
            sbSql.Append(", resumenes_economicos.id_resumen ")

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            ' Destruccionde Objetos

            sbSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' SQL Server form of the same query. *= is the old-style left outer join, so each summary r is
    ''' kept even without a matching liquidation l or external summary re, and COALESCE prefers the
    ''' liquidation number. DISTINCT merges the identical rows produced when several concepts of the
    ''' same document, with the same issuer and destination, sit in one summary.
    ''' </summary>
    Public Function dbCmdSelectResumenesDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(422)
            sbSql.Append("SELECT distinct id_Expediente, id_documento,Id_Entidad_Emisora,Id_Entidad_Destino,r.id_resumen,coalesce(l.liquidacion_num,re.resumen_num) as Resumen,estatus_resumen, l.id_resumen_tortafen,re.id_resumen_externo  ")

            sbSql.Append(" FROM conceptos_Economicos c, conceptos_Economicos_visado v, resumenes_conceptos_economicos rc,resumenes_Economicos r, resumenes_tortafen_liquidaciones l,  resumenes_Externos re ")
            sbSql.Append(" WHERE ")
            sbSql.Append(" c.id_concepto=v.id_concepto ")
            sbSql.Append(" AND rc.id_concepto=v.id_concepto ")
            sbSql.Append(" and rc.id_resumen=r.id_resumen ")
            sbSql.Append(" and r.id_Resumen*=l.id_Resumen_tortafen ")
            sbSql.Append(" and r.id_Resumen*=re.id_resumen_externo ")
            ' These fragments begin with JuncionSql.AndSql, so they add to the join conditions
            ' above; 0 is passed as the comparer here, while other calls pass TipoComparadorSQL
            ' values.
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_EXPEDIENTE, iIdExpediente), 0))
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_DOCUMENTO, iIdDocumento), 0))

            sbSql.Append(" order by id_Expediente,id_documento,r.id_Resumen ")
            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            ' Destruccionde Objetos

            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region
#Region "Query Para Sacar listado de aportaciones"
    ''' <summary>
    ''' Returns each distinct destination entity of the document's concepts whose status is neither
    ''' pending nor anulado. The join with arq_Colegiados drops destinations that are not
    ''' colegiados. With bExcluirAsemas set, concepts whose type identificador equals
    ''' ConceptosEconomicosClase.ASE are left out through a DIF comparison; otherwise every type
    ''' counts.
    ''' </summary>
    Public Function dbCmdSelectColegiadosAportacionesConfirmadasEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bExcluirAsemas As Boolean) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(322)
            sbSql.Append("SELECT distinct c.id_entidad_destino ")
            sbSql.Append(" FROM conceptos_Economicos c, conceptos_Economicos_visado v, tipos_conceptos_Economicos t, arq_Colegiados a ")
            sbSql.Append(" WHERE ")
            sbSql.Append(" c.id_concepto=v.id_concepto ")
            sbSql.Append(" AND t.id_tipo_concepto=c.id_tipo_concepto ")
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_EXPEDIENTE, iIdExpediente), 0))
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_DOCUMENTO, iIdDocumento), 0))
            sbSql.Append(" AND a.id_entidad=c.id_entidad_Destino ")
            If bExcluirAsemas = True Then
                sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, TipoConceptoEconomico.WhereClause(Lenguaje.L_IDENTIFICADOR, ConceptosEconomicosClase.ASE), TipoComparadorSQL.DIF))
            End If
            ' The two excluded statuses go in as quoted literals from QueryLiteral.FromString, and
            ' the list is closed by the ' ) ' that follows.
            sbSql.Append(" AND c.estatus_concepto not in ")
            sbSql.Append(" ( ")
            sbSql.Append(Database.Item(0).QueryLiteral.FromString(ConceptoEconomico.ESTATUS_PENDIENTE))
            sbSql.Append(MiUtilidades.CadenaUnir(2, Database.Item(0).QueryLiteral.FromString(ConceptoEconomico.ESTATUS_ANULADO)))
            sbSql.Append(" ) ")

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            ' Destruccionde Objetos

            sbSql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Navision form of the query above. Expediente, document, type identificador and status are
    ''' all columns of the single dynamicsnav table, reached by its database-qualified name, so
    ''' there are no joins and no arq_Colegiados check. Literals are formatted by the
    ''' DBCentralNavision QueryLiteral, while the command itself is created on Database.Item(0).
    ''' </summary>
    Public Function dbCmdSelectColegiadosAportacionesConfirmadasEnDocumentoNavision(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bExcluirAsemas As Boolean) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(322)
            sbSql.Append("SELECT distinct c.[Id Entidad Destino] ")
            sbSql.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept] c ")
            sbSql.Append(" WHERE ")
            sbSql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            If bExcluirAsemas = True Then
                ' The ASE identifier is turned into text with CStr and then written as a number
                ' literal.
                sbSql.Append(" AND [Identificador Concepto] <> " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(CStr(ConceptosEconomicosClase.ASE)))
            End If
            ' The opening parenthesis here is closed after Facturado=1, so a concept counts when
            ' it is neither pending nor anulado, or when it is invoiced whatever its status.
            ' Without that grouping the OR would match invoiced rows of every expediente.
            sbSql.Append(" AND ( c.[Estatus Concepto] not in ")
            sbSql.Append(" ( ")
            sbSql.Append(Database.Item("DBCentralNavision").QueryLiteral.FromString(ConceptoEconomico.ESTATUS_PENDIENTE))
            sbSql.Append(MiUtilidades.CadenaUnir(2, Database.Item("DBCentralNavision").QueryLiteral.FromString(ConceptoEconomico.ESTATUS_ANULADO)))
            sbSql.Append(" ) ")
            sbSql.Append(" or c.Facturado=1 ) ")
            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region
#Region "Query Para Sacar listado de aportaciones"
    ''' <summary>
    ''' Returns one value, the sum of importe over the document's facturable concepts
    ''' (FACTURABLE_tortafen = 1) sent to colegiados that are neither pending nor anulado. SUM
    ''' yields NULL, not 0, when no row matches, so the caller receives DBNull in that case.
    ''' bExcluirAsemas works as in the colegiados query above.
    ''' </summary>
    Public Function dbCmdSelectImporteEfectosFacturablesEntidadConfirmadasEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bExcluirAsemas As Boolean, ByVal iIdEntidadDestino As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(322)
            sbSql.Append("SELECT sum(importe) ")
            sbSql.Append(" FROM conceptos_Economicos c, conceptos_Economicos_visado v, tipos_conceptos_Economicos t, arq_Colegiados a ")
            sbSql.Append(" WHERE ")
            sbSql.Append(" c.id_concepto=v.id_concepto ")
            sbSql.Append(" AND t.id_tipo_concepto=c.id_tipo_concepto ")
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_EXPEDIENTE, iIdExpediente), 0))
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_DOCUMENTO, iIdDocumento), 0))
            sbSql.Append(" AND a.id_entidad=c.id_entidad_Destino ")
            ' -1 means no destination filter: the total covers every colegiado destination in the
            ' document.
            If iIdEntidadDestino <> -1 Then
                sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomico.WhereClause(Lenguaje.L_ID_ENTIDAD_DESTINO, iIdEntidadDestino), 0))
            End If
            sbSql.Append(" AND T.FACTURABLE_tortafen= 1 ")
            If bExcluirAsemas = True Then
                sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, TipoConceptoEconomico.WhereClause(Lenguaje.L_IDENTIFICADOR, ConceptosEconomicosClase.ASE), TipoComparadorSQL.DIF))
            End If
            sbSql.Append(" AND c.estatus_concepto not in ")
            sbSql.Append(" ( ")
            sbSql.Append(Database.Item(0).QueryLiteral.FromString(ConceptoEconomico.ESTATUS_PENDIENTE))
            sbSql.Append(MiUtilidades.CadenaUnir(2, Database.Item(0).QueryLiteral.FromString(ConceptoEconomico.ESTATUS_ANULADO)))
            sbSql.Append(" ) ")

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            ' Destruccionde Objetos

            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region
#Region "Query Para Sacar listado de Minutas"
    ''' <summary>
    ''' Returns each distinct issuing entity of the document's MINUTA-type concepts that are neither
    ''' pending nor anulado. Unlike the aportaciones query it does not join arq_Colegiados, so any
    ''' issuer counts.
    ''' </summary>
    Public Function dbCmdSelectColegiadosMinutasConfirmadasEnDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(322)
            sbSql.Append("SELECT distinct c.id_entidad_emisora ")
            sbSql.Append(" FROM conceptos_Economicos c, conceptos_Economicos_visado v, tipos_conceptos_Economicos t ")
            sbSql.Append(" WHERE ")
            sbSql.Append(" c.id_concepto=v.id_concepto ")
            sbSql.Append(" AND t.id_tipo_concepto=c.id_tipo_concepto ")
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_EXPEDIENTE, iIdExpediente), 0))
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_DOCUMENTO, iIdDocumento), 0))
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, TipoConceptoEconomico.WhereClause(Lenguaje.L_IDENTIFICADOR, ConceptosEconomicosClase.MINUTA), 0))
            sbSql.Append(" AND c.estatus_concepto not in ")
            sbSql.Append(" ( ")
            sbSql.Append(Database.Item(0).QueryLiteral.FromString(ConceptoEconomico.ESTATUS_PENDIENTE))
            sbSql.Append(MiUtilidades.CadenaUnir(2, Database.Item(0).QueryLiteral.FromString(ConceptoEconomico.ESTATUS_ANULADO)))
            sbSql.Append(" ) ")

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Navision counterpart that reads the single dynamicsnav concept table. Unlike the Navision
    ''' aportaciones query, it has no Facturado exception, and the command is created on
    ''' DBCentralNavision.
    ''' </summary>
    Public Function dbCmdSelectColegiadosMinutasConfirmadasEnDocumentoNavision(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(322)
            sbSql.Append("SELECT distinct [Id Entidad Emisora] ")
            sbSql.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept]  ")
            sbSql.Append(" WHERE ")
            sbSql.Append("  [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))
            sbSql.Append(" AND [Identificador Concepto] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(CStr(ConceptosEconomicosClase.MINUTA)))
            sbSql.Append(" AND [Estatus Concepto] not in ")
            sbSql.Append(" ( ")
            sbSql.Append(Database.Item("DBCentralNavision").QueryLiteral.FromString(ConceptoEconomico.ESTATUS_PENDIENTE))
            sbSql.Append(MiUtilidades.CadenaUnir(2, Database.Item("DBCentralNavision").QueryLiteral.FromString(ConceptoEconomico.ESTATUS_ANULADO)))
            sbSql.Append(" ) ")

            dbCmd = Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function
#End Region
#Region "Query Para Sacar listado de conceptos economicos de un documento"
    ''' <summary>
    ''' Returns every concept of an expediente with its visado ids and its type's identificador and
    ''' automatico flags. It also adds three computed columns, [Importe a Registrar] and Estado both
    ''' 0 and Numero as a copy of id_concepto, so the result table already has them.
    ''' </summary>
    Public Function dbCmdSelectConceptoEconomicosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sFiltro As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(222)
            sbSql.Append("SELECT conceptos_Economicos.*,conceptos_Economicos_visado.id_Expediente,conceptos_Economicos_visado.id_documento,tipos_conceptos_Economicos.identificador,tipos_conceptos_Economicos.automatico, 0 as [Importe a Registrar],conceptos_Economicos.Id_concepto as Numero, 0 as Estado ")
            sbSql.Append(" FROM conceptos_Economicos , conceptos_Economicos_visado , tipos_conceptos_Economicos  ")
            sbSql.Append(" WHERE ")
            sbSql.Append(" conceptos_Economicos.id_concepto=conceptos_Economicos_visado.id_concepto ")
            sbSql.Append(" AND conceptos_Economicos.id_tipo_concepto=tipos_conceptos_Economicos.id_tipo_concepto ")
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_EXPEDIENTE, iIdExpediente), 0))
            'Cuando iIdDocumento es -1 no se filtra por documento
            If Not iIdDocumento = -1 Then
                ' -1 widens the query to every document of the expediente.
                sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ConceptoEconomicoVisado.WhereClause(Lenguaje.L_ID_DOCUMENTO, iIdDocumento), 0))
            End If
            ' sFiltro is appended verbatim after AND, so it must be a complete condition that
            ' names columns by full table name, since this query has no aliases. In VB, Nothing
            ' compares equal to "", so Nothing adds no filter either.
            If sFiltro <> "" Then
                sbSql.Append(" AND ")
                sbSql.Append(sFiltro)
            End If

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region
#Region "Query Para Sacar listado de conceptos economicos / Histórico Entidades"
    ''' <summary>
    ''' History of one entity: concepts it issued or received, with type description, amount, VAT,
    ''' date and status. The *= join keeps concepts without a visado row, and for those
    ''' Id_Expediente and Id_Documento come back NULL.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosEntidad(ByVal iIdEntidad As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(455)
            sbSql.Append(" SELECT ")
            sbSql.Append(" V.Id_Expediente, V.Id_Documento,T.Descripcion, Id_Entidad_Emisora as Emite, ")
            sbSql.Append(" Importe, Iva, Fecha , Concepto_Estatus as Estatus ")
            sbSql.Append(" FROM ")
            sbSql.Append(" CONCEPTOS_ECONOMICOS C, CONCEPTOS_ECONOMICOS_VISADO V, TIPOS_CONCEPTOS_ECONOMICOS T ")
            sbSql.Append(" WHERE ")
            sbSql.Append(" C.ID_CONCEPTO *= V.ID_CONCEPTO ")
            sbSql.Append(" AND C.ID_TIPO_CONCEPTO= T.ID_TIPO_CONCEPTO ")
            sbSql.Append(" AND ")
            ' Two conditions on the same id, one on the destination and one on the issuer, are
            ' joined with CadenaUnir and wrapped by AddBracketsAndParent, so they form a single
            ' group after the preceding AND.
            sbSql.Append(Database.Item(0).QueryLiteral.AddBracketsAndParent(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.Where, ConceptoEconomico.WhereClause(Lenguaje.L_ID_ENTIDAD_DESTINO, iIdEntidad), TipoComparadorSQL.N) & MiUtilidades.CadenaUnir(2, Database.Item(0).QueryLiteral.WhereClause(JuncionSql.Where, ConceptoEconomico.WhereClause(Lenguaje.L_ID_ENTIDAD_EMISORA, iIdEntidad), TipoComparadorSQL.N))))
            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region
#End Region

#Region "Query que genera códigos de SQL y no se ejecuta"
    ''' <summary>
    ''' Returns the distinct reseñas of one colegiado's documents that have concepts in summaries of
    ''' the given invoice; isnull turns a missing reseña into ''. One row per distinct reseña, so an
    ''' invoice that spans documents with different reseñas gives several rows.
    ''' </summary>
    Public Function dbCmdSelectResenaColegiadoEnFactura(ByVal iIdColegiado As Integer, ByVal iIdFactura As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(322)
            sbSql.Append("SELECT DISTINCT isnull(Documentos_Colegiados.Resena,'') ")
            sbSql.Append(" FROM         Resumenes_Conceptos_Economicos INNER JOIN ")
            sbSql.Append(" Conceptos_Economicos_Visado ON Resumenes_Conceptos_Economicos.Id_Concepto = Conceptos_Economicos_Visado.Id_Concepto INNER JOIN ")
            sbSql.Append(" Documentos_Colegiados ON Conceptos_Economicos_Visado.Id_Expediente = Documentos_Colegiados.Id_Expediente AND  ")
            sbSql.Append(" Conceptos_Economicos_Visado.Id_Documento = Documentos_Colegiados.Id_Documento ")
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.Where, Colegiado.WhereClause(Lenguaje.L_ID_COLEGIADO, iIdColegiado), 0))
            sbSql.Append(Database.Item(0).QueryLiteral.WhereClause(JuncionSql.AndSql, ResumenConceptoEconomico.WhereClause(Lenguaje.L_ID_FACTURA, iIdFactura), 0))

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Finds the colegiado whose entity is the invoice's entity; no row when the invoice does not
    ''' exist or its entity is not in arq_colegiados.
    ''' </summary>
    Public Function dbCmdSelectColegiadoDeFactura(ByVal iIdFactura As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(330)
            sbSql.Append("SELECT arq_colegiados.id_colegiado ")

            sbSql.Append("FROM arq_colegiados ")

            sbSql.Append("INNER JOIN facturas ON arq_colegiados.id_entidad ")
            sbSql.Append("= facturas.id_entidad ")

            sbSql.Append("WHERE (facturas.id_factura = ")
            ' Appending an Integer writes its digits directly into the SQL text.
            sbSql.Append(iIdFactura)
            sbSql.Append(" ) ")

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' For one invoice, lists each document reached through its summary concepts, with expediente
    ''' code and title, document title and encargante. A document with several encargantes appears
    ''' once per encargante, and DISTINCT merges the repeats that come from having several concepts
    ''' per document.
    ''' </summary>
    Public Function dbCmdSelectDocumentosEncargantesEnFactura(ByVal iIdFactura As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(1919)

            sbSql.Append("SELECT DISTINCT  ")
            sbSql.Append(" documentos.id_expediente,documentos.id_documento,expedientes.expediente_codigo, expedientes.Titulo as Expediente_Titulo  ")
            sbSql.Append(", documentos.titulo ")
            ' With a person row, the name is apellido1, a space, then apellido2. Without one the
            ' concatenation is NULL and COALESCE falls back to the organism's nombre; under SQL
            ' Server's default null concatenation, a NULL apellido2 also makes the concatenation
            ' NULL.
            sbSql.Append(", coalesce ( datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            sbSql.Append(", datos_entidades_organismos.nombre ) as Encargante ")

            sbSql.Append("FROM resumenes_economicos ")

            sbSql.Append("INNER JOIN resumenes_conceptos_economicos ON resumenes_economicos.id_resumen ")
            sbSql.Append("= resumenes_conceptos_economicos.id_resumen ")

            sbSql.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            sbSql.Append("= conceptos_economicos.id_concepto ")

            sbSql.Append("INNER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sbSql.Append("= conceptos_economicos_visado.id_concepto ")

            sbSql.Append("INNER JOIN documentos ON conceptos_economicos_visado.id_expediente ")
            sbSql.Append("= documentos.id_expediente AND conceptos_economicos_visado.id_documento ")
            sbSql.Append("= documentos.id_documento ")

            sbSql.Append("INNER JOIN expedientes ON documentos.id_expediente ")
            sbSql.Append("= expedientes.id_expediente ")

            sbSql.Append("INNER JOIN documentos_encargantes ON documentos.id_expediente ")
            sbSql.Append("= documentos_encargantes.id_expediente AND documentos.id_documento ")
            sbSql.Append("= documentos_encargantes.id_documento ")

            sbSql.Append("INNER JOIN datos_entidades_entidades ON documentos_encargantes.id_encargante ")
            sbSql.Append("= datos_entidades_entidades.id_entidad ")

            sbSql.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            sbSql.Append("= datos_entidades_organismos.id_entidad ")

            sbSql.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            sbSql.Append("= datos_entidades_personas.id_entidad ")

            ' Invoice filter on the summary-concept link, with the id written as an integer
            ' literal; rows come out ordered by expediente and then document.
            sbSql.Append("WHERE ( resumenes_conceptos_economicos.id_factura = " & iIdFactura.ToString() & " ) ")
            sbSql.Append(" order by documentos.id_expediente,documentos.id_documento")

            dbCmd = Database.Item(0).NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
        Return dbCmd
    End Function
#End Region

End Module
