' Builds, without executing, the SELECT commands on the DBCentral database that read expedientes,
' their documents, folders and attributes, and the queues of documents still awaiting visado. Each
' public function assembles SQL text in a StringBuilder and embeds its arguments through the
' database's QueryLiteral helpers or as integer text. It then hands the text to NewCommand and
' returns the IDbCommand, which the caller runs and disposes. Several queries come as a SqlServer
' and an OleDb pair, and dbCmdSelectDocumentoDeExpediente picks one of its pair from
' CurrentDBProvider. On any error each public function logs through LogServer and rethrows as
' LogSavedException.
Imports Generic.Databases
Imports System.Text
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.ServiceComponents

Partial Public Module Consultas

    ''' <summary>
    ''' Lists every expediente whose code starts with the two-character delegación code, with a
    ''' display title of code, a space, then Titulo; for example sCodDelegacion "AB" matches codes
    ''' "AB0001" and "AB7" but not "XAB1". Either date may be Date.MinValue to leave that side of
    ''' the Fecha_entrada range open, and both bounds are inclusive.
    ''' </summary>
    Public Function dbCmdSelectNumeroYTituloDeExpedientes(ByVal sCodDelegacion As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            sSQL.Append("SELECT d.id_expediente, expediente_codigo + ' '+ Titulo as Titulo ")
            sSQL.Append(" FROM  expedientes d  ")
            sSQL.Append("   ")

            ' substring(...,1,2) takes the first two characters of the code, so a code argument
            ' longer than two characters can never match.
            sSQL.Append(" WHERE substring(d.expediente_codigo,1,2) = " & Database("DBCentral").QueryLiteral.FromString(sCodDelegacion))
            ' Date.MinValue marks "no lower bound": with dtFechaInicial = Date.MinValue no
            ' Fecha_entrada condition is added and entries of any age pass.
            If Not dtFechaInicial.Equals(Date.MinValue) Then
                sSQL.Append(" AND Fecha_entrada>= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            End If
            If Not dtFechaFinal.Equals(Date.MinValue) Then
                sSQL.Append(" AND Fecha_entrada<= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            End If
            sSQL.Append(" order by d.id_expediente  ")

            ' The command is created as the very last step of the Try, so dbCmd is still Nothing
            ' if any earlier step throws.
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            ' Dispose is reached only if dbCmd holds a command. The caller then gets
            ' LogSavedException rather than the original exception, which has already been written
            ' to the log file.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' OleDb form of the document list for one expediente. It returns each non-annulled document
    ''' with its folder description and the rows of Documentos_Tipos_Modificaciones, ordered by
    ''' document number. Titulo is returned raw, without the complementary title.
    ''' </summary>
    Public Function dbCmdSelectDocumentosDeExpedienteOleDb(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            sSQL.Append("SELECT d.id_documento , ")
            sSQL.Append("  d.titulo, ")
            sSQL.Append(" c.descripcion as carpeta , d.fecha_entrada ")
            sSQL.Append(", d.fecha_visado, c.id_carpeta, d.id_tratamiento_formato, d.enviocompleto, d.id_objeto_unico_workflow,d.Id_Expediente,d.id_tipo_trabajo,d.Id_Tipo_documento_titulo, d.Id_Delegacion_Tramite ")
            sSQL.Append(", nuevo_documento,modificaciones,afectan_edificacion,no_afectan_edificacion,documentacion_adicional,sustancial,d.id_objeto_unico_workflow,d.titulo_complementario, d.id_tipo_autorizacion_municipal, d.id_tipo_grupo_obra, d.id_doc_encomenda, d.id_visado_tramite,d.anulado  ")
            ' The joins are nested in parentheses, and each ON clause wraps its conditions in
            ' parentheses too; the SqlServer variant writes the same joins without this nesting.
            sSQL.Append(" FROM (Carpetas  c INNER JOIN documentos d ON (c.Id_Carpeta = d.Id_Carpeta) " &
                                       "AND (c.Id_Expediente = d.Id_Expediente)) ")
            ' The outer join keeps documents that have no Documentos_Tipos_Modificaciones row; the
            ' modification columns (nuevo_documento, sustancial, etc.) then come back NULL for
            ' them.
            sSQL.Append(" LEFT OUTER JOIN Documentos_Tipos_Modificaciones ON (d.Id_Documento = Documentos_Tipos_Modificaciones.Id_Documento) ")
            sSQL.Append(" AND (d.Id_Expediente = Documentos_Tipos_Modificaciones.Id_Expediente) ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "  ")
            ' Only documents with anulado NULL are returned; this filter is absent from the
            ' SqlServer variant below.
            sSQL.Append(" And d.anulado is null ")
            sSQL.Append(" order by d.id_documento ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' SqlServer form of the document list for one expediente. It has the same joins and ordering
    ''' as the OleDb form, but it builds a combined title and applies no anulado filter.
    ''' </summary>
    Public Function dbCmdSelectDocumentosDeExpedienteSqlServer(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder
        Try
            sSQL = New StringBuilder(234)
            sSQL.Append("SELECT d.id_documento , ")
            ' The title gets " - " plus the complementary title only when that title is non-NULL
            ' and not blank after trimming. For example "Proyecto" with "Anexo" gives "Proyecto -
            ' Anexo", while "Proyecto" with NULL or "  " gives "Proyecto".
            sSQL.Append("  d.titulo  + Case when (ltrim(rtrim(d.Titulo_Complementario))<>'' and d.Titulo_Complementario is not null) then ' - ' + d.Titulo_Complementario else '' end as titulo, c.descripcion as carpeta , d.fecha_entrada ")
            sSQL.Append(", d.fecha_visado,c.id_carpeta, d.id_tratamiento_formato, d.enviocompleto,d.Id_Expediente,d.id_tipo_trabajo,d.Id_Tipo_documento_titulo,d.Id_delegacion_tramite  ")
            sSQL.Append(", nuevo_documento,modificaciones,afectan_edificacion,no_afectan_edificacion,documentacion_adicional,sustancial,d.id_objeto_unico_workflow, d.titulo_complementario, d.id_tipo_autorizacion_municipal, d.id_tipo_grupo_obra, d.id_doc_encomenda,d.id_visado_tramite,d.anulado ")
            sSQL.Append(" FROM Carpetas c INNER JOIN ")
            sSQL.Append(" Documentos d ON c.Id_Expediente = d.Id_Expediente AND c.Id_Carpeta = d.Id_Carpeta LEFT OUTER JOIN ")
            sSQL.Append(" Documentos_Tipos_Modificaciones ON d.Id_Expediente = Documentos_Tipos_Modificaciones.Id_Expediente AND ")
            sSQL.Append(" d.Id_Documento = Documentos_Tipos_Modificaciones.Id_Documento ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND d.id_expediente ")
            sSQL.Append("= c.id_expediente AND d.id_carpeta = c.id_carpeta ")
            sSQL.Append(" order by d.id_documento ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the single-document command suited to the DBCentral provider: SqlServer gets the
    ''' T-SQL builder, and every other provider gets the OleDb builder.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDeExpediente(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            If Database("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectDocumentoDeExpedienteSQLServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdSelectDocumentoDeExpedienteOleDb(iIdExpediente, iIdDocumento)
            End If

        Catch ex As Exception
            ' An error inside either builder is logged there and arrives here already as
            ' LogSavedException, and that exception is passed to SaveErrorInLogFile here as well
            ' before a new LogSavedException is thrown.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads one document of an expediente with its folder description and the combined title used
    ''' by the other SqlServer queries. A pair that does not exist yields an empty result rather
    ''' than an error.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDeExpedienteSQLServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder
        Try
            sSQL = New StringBuilder(234)

            sSQL.Append("SELECT d.id_documento , d.titulo  + Case when (ltrim(rtrim(d.Titulo_Complementario))<>'' and d.Titulo_Complementario is not null) then " &
                        "' - ' + d.Titulo_Complementario else '' end as Titulo, c.descripcion as carpeta , d.Fecha_Entrada ")
            sSQL.Append(", d.fecha_visado,c.id_carpeta, d.id_tratamiento_formato, d.enviocompleto,d.Id_Expediente,d.id_tipo_trabajo,d.Id_Tipo_documento_titulo  ")
            sSQL.Append(" FROM  Documentos d INNER JOIN ")
            sSQL.Append(" Carpetas c ON d.Id_Expediente = c.Id_Expediente AND d.Id_Carpeta = c.Id_Carpeta  ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND d.id_expediente ")
            sSQL.Append("= c.id_expediente AND d.id_carpeta = c.id_carpeta ")
            ' iIdDocumento is embedded as plain integer text rather than through QueryLiteral.
            sSQL.Append(" AND d.id_documento=" & iIdDocumento.ToString() & "")
            sSQL.Append(" order by d.id_documento ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' OleDb counterpart of the single-document query. It returns the same columns, except that
    ''' titulo is not combined with the complementary title.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDeExpedienteOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            sSQL.Append("SELECT d.id_documento , d.titulo  , c.descripcion as carpeta , d.fecha_entrada ")
            sSQL.Append(", d.fecha_visado,c.id_carpeta, d.id_tratamiento_formato, d.enviocompleto,d.Id_Expediente,d.id_tipo_trabajo,d.Id_Tipo_documento_titulo  ")
            sSQL.Append(" FROM  Documentos d INNER JOIN ")
            sSQL.Append(" Carpetas c ON d.Id_Expediente = c.Id_Expediente AND d.Id_Carpeta = c.Id_Carpeta  ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND d.id_expediente ")
            sSQL.Append("= c.id_expediente AND d.id_carpeta = c.id_carpeta ")
            sSQL.Append(" AND d.id_documento=" & iIdDocumento.ToString() & "")
            sSQL.Append(" order by d.id_documento ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Documents of an expediente whose estructura_documental rows record a last modification on or
    ''' after dtFechaModificacion, with annulled documents excluded; the result has no ORDER BY.
    ''' </summary>
    Public Function dbCmdSelectDocumentosDeExpedienteRecientesOleDb(ByVal iIdExpediente As Integer, ByVal dtFechaModificacion As Date) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            ' DISTINCT collapses the duplicates that arise when a document has several matching
            ' estructura_documental rows.
            sSQL.Append("SELECT DISTINCT d.id_documento , d.titulo ,  d.fecha_entrada ")
            sSQL.Append(", d.fecha_visado, d.id_tratamiento_formato, d.enviocompleto, d.id_objeto_unico_workflow, d.id_delegacion_tramite, d.anulado  ")
            ' Old-style comma join; the pairing of the two tables comes only from the
            ' id_expediente and id_documento equalities in the WHERE clause.
            sSQL.Append("FROM documentos AS d , estructura_documental e ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append("AND d.id_expediente = e.id_expediente  ")
            sSQL.Append("AND d.id_documento = e.id_documento ")
            ' The comparison is inclusive, so a modification stamped exactly at
            ' dtFechaModificacion is returned.
            sSQL.Append("AND  e.ultima_modificacion_fecha>=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaModificacion))
            sSQL.Append(" And d.anulado is  null ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' SqlServer counterpart of the recent-documents query. It combines the complementary title
    ''' into titulo, does not filter on anulado, leaves out id_objeto_unico_workflow and orders by
    ''' document number.
    ''' </summary>
    Public Function dbCmdSelectDocumentosDeExpedienteRecientesSqlServer(ByVal iIdExpediente As Integer, ByVal dtFechaModificacion As Date) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            sSQL.Append("SELECT DISTINCT d.id_documento , d.titulo  + Case when (ltrim(rtrim(d.Titulo_Complementario))<>'' and d.Titulo_Complementario is not null) then ' - ' + d.Titulo_Complementario else '' end as titulo, d.fecha_entrada ")
            sSQL.Append(", d.fecha_visado, d.id_tratamiento_formato, d.enviocompleto, d.id_delegacion_tramite , d.anulado ")
            sSQL.Append("FROM documentos AS d , estructura_documental e ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append("AND d.id_expediente = e.id_expediente  ")
            sSQL.Append("AND d.id_documento = e.id_documento ")
            sSQL.Append("AND  e.ultima_modificacion_fecha>=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaModificacion))
            sSQL.Append(" order by d.id_documento ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Documents of an expediente still without Fecha_Visado that qualify for visado, with the
    ''' visado-procedure name and fee data. When iIdDocumento is not -1, only documents numbered
    ''' iIdDocumento or higher are returned.
    ''' </summary>
    Public Function dbCmdSelectExpedienteDocumentosPendientesVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            ' ISNULL keeps a missing complementary title from nulling the whole expression, but a
            ' trailing space remains; for example "Proyecto" with NULL gives "Proyecto ".
            sSQL.Append("SELECT d.id_expediente, d.id_documento, TIPOS_Documentos_Titulos.visaADM , d.titulo + ' ' + ISNULL(d.titulo_complementario, '') as titulo, d.fecha_entrada ")
            sSQL.Append(", d.fecha_visado, d.Id_Tipo_Documento_Titulo, TIPOS_Documentos_VisadoTramite_idiomas.Nombre as Tramite, d.id_visado_tramite, d.id_doc_encomenda, Precio_final, interterritorial ")

            sSQL.Append(" FROM Documentos d LEFT OUTER JOIN ")
            sSQL.Append("  TIPOS_Documentos_Titulos ON d.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo ")

            sSQL.Append("  Left OUTER JOIN ")
            sSQL.Append("  TIPOS_Documentos_VisadoTramite_idiomas ON d.Id_Visado_Tramite = TIPOS_Documentos_VisadoTramite_idiomas.Id_Visado_Tramite AND TIPOS_Documentos_VisadoTramite_idiomas.id_idioma= 2 ")
            sSQL.Append("  Left OUTER JOIN ")
            sSQL.Append("  Honorarios  ON d.Id_expediente = Honorarios.id_expediente  and d.Id_documento = Honorarios.id_documento ")
            sSQL.Append(" WHERE   d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" And (d.Fecha_Visado Is NULL) ")

            ' A document qualifies either when it was sent complete (enviocompleto = 1) with the
            ' electronically-sent format code, or when its format is electronic and its title type
            ' has Visa = 1.
            sSQL.Append(" AND ((d.enviocompleto =1 AND D.id_tratamiento_Formato=" & TpEnvio.EnviadoElectronicamente & " ) OR (d.id_tratamiento_Formato= " & TipoFormatoDocumento.Electronico & " " &
                                  "AND TIPOS_Documentos_Titulos.Visa =1  )) ")
            ' -1 means "from the first document". For example iIdDocumento = 4 adds
            ' "d.id_documento >= 4", so documents 1 to 3 are skipped.
            If iIdDocumento <> -1 Then sSQL.Append(" AND d.id_documento>=" & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" AND d.anulado is null ")
            ' The constant is appended after AND, so it must hold a complete boolean condition.
            sSQL.Append(" AND " & SolteVan.ComponentesDeServidor.Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE)

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Builds the queue of unvisaed documents across all tramitación delegaciones whose
    ''' Fecha_Entrada falls within the given dates (inclusive). Each document must be attached to an
    ''' open workflow object of one of two processes, and its title type must have Visa = 1. A
    ''' non-blank comma list restricts it further to those title types.
    ''' </summary>
    Public Function dbCmdSelectExpedienteDocumentosVisablesEnCola(ByVal iIdDelegacionTramite As Number, ByVal dtEntradaInicio As Date, ByVal dtEntradaFinal As Date, ByVal sDocumentosVisablesEnCola As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)
            ' DISTINCT runs over the whole row including id_proceso, so a document with open
            ' objects in both processes appears once per process.
            sSQL.Append(" SELECT     distinct id_proceso,d.Id_Expediente, d.Id_Documento, e.Expediente_Codigo + ',' + " &
                "CONVERT(varchar, d.Id_Documento) AS Documento_Codigo, ")
            ' This scalar subquery may return at most one documentos_colegiados row per document;
            ' it prefixes the colegiado id and the expediente title with the document title.
            sSQL.Append(" d.Titulo + '   '+ (SELECT convert(varchar,id_colegiado) + ' - ' " &
                        "+e.Titulo     FROM documentos_colegiados  WHERE d.id_expediente = documentos_colegiados.id_expediente and  d.id_documento = documentos_colegiados.id_documento) AS Titulo, ")
            sSQL.Append(" d.Fecha_Entrada, TIPOS_Documentos_Titulos.VisaAdm, ")
            ' The inner WHERE already requires the Revision_Administrativa state, so the CASE only
            ' ever sees a non-null id and yields 1. A document with no open row of that state gets
            ' NULL here, not 0.
            sSQL.Append("(SELECT distinct case when id_estado_documento Is null then 0 else 1 end  FROM estados_documentos  WHERE d.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow " &
                        "And estados_documentos.id_estado_documento = " & EstadosTramites.Revision_Administrativa & " And estados_documentos.fecha_final Is NULL) AS Rev_Adm ")
            sSQL.Append(" FROM         Documentos d INNER JOIN ")
            sSQL.Append("  Expedientes e ON d.Id_Expediente = e.Id_Expediente INNER JOIN ")
            sSQL.Append(" WORKFLOW_Procesos_Objetos ON d.Id_Objeto_Unico_WorkFlow = WORKFLOW_Procesos_Objetos.Id_Objeto LEFT OUTER JOIN ")
            sSQL.Append(" TIPOS_Documentos_Titulos ON d.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo ")
            sSQL.Append(" WHERE  d.id_delegacion_tramite>0 ")
            sSQL.Append(" AND (d.Fecha_Visado IS NULL) ")
            ' This test on the outer-joined table drops documents with no matching title type,
            ' because their Visa is NULL.
            sSQL.Append(" AND TIPOS_Documentos_Titulos.Visa =1 ")
            sSQL.Append(" AND d.Fecha_Entrada >= " & Database("DBCentral").QueryLiteral.FromDate(dtEntradaInicio) & "")
            sSQL.Append(" AND d.Fecha_Entrada <= " & Database("DBCentral").QueryLiteral.FromDate(dtEntradaFinal) & "")
            sSQL.Append(" AND (WORKFLOW_Procesos_Objetos.Id_Proceso in ( " & ProcesosWorkflow.RestitucionDocumental & "," & ProcesosWorkflow.TramitacionDeExpedientes &
                              ")) AND (WORKFLOW_Procesos_Objetos.Fecha_Final IS NULL) ")
            ' The IN clause is added only for a non-blank list; a blank list leaves every title
            ' type with Visa = 1 in the queue.
            If sDocumentosVisablesEnCola.Trim <> "" Then
                sSQL.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo in (" & ListaDeIdentificadoresNumericos(sDocumentosVisablesEnCola.Trim) & ")")
            End If

            ' The ordering groups rows by process first and then lists them from the oldest entry.
            sSQL.Append(" order by id_proceso,d.fecha_entrada")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function
    ''' <summary>
    ''' Builds the CFO queue for one tramitación delegación: unvisaed documents in the date range,
    ''' in an open workflow object of the fixed process, and of the listed title types. Documents
    ''' that already have a CFO_Diligencias row are left out.
    ''' </summary>
    Public Function dbCmdSelectExpedienteDocumentosTipoParaCola(ByVal iIdDelegacionTramite As Number, ByVal dtEntradaInicio As Date, ByVal dtEntradaFinal As Date, ByVal sIdtipoDocumentosCFO As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)
            sSQL.Append(" SELECT     distinct id_proceso,d.Id_Expediente, d.Id_Documento, e.Expediente_Codigo + ',' + " &
                "CONVERT(varchar, d.Id_Documento) AS Documento_Codigo, ")
            sSQL.Append("   e.Titulo + ' / ' + d.Titulo + ' ' + ISNULL(d.Titulo_Complementario, '') AS Titulo, d.Fecha_Entrada, TIPOS_Documentos_Titulos.VisaAdm, ")
            sSQL.Append("  (SELECT distinct case when id_estado_documento is null then 0 else 1 end  FROM estados_documentos " &
             " WHERE d.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento = " & EstadosTramites.Revision_Administrativa & " AND estados_documentos.fecha_final IS NULL) AS Rev_Adm, ")
            sSQL.Append(" id_delegacion_entrega ")
            sSQL.Append(" FROM         Documentos d INNER JOIN ")
            sSQL.Append("  Expedientes e ON d.Id_Expediente = e.Id_Expediente INNER JOIN ")
            sSQL.Append(" WORKFLOW_Procesos_Objetos ON d.Id_Objeto_Unico_WorkFlow = WORKFLOW_Procesos_Objetos.Id_Objeto LEFT OUTER JOIN ")
            sSQL.Append(" TIPOS_Documentos_Titulos ON d.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo ")
            ' Unlike the visable queue above, this query matches one delegación exactly and does
            ' not accept any positive one.
            sSQL.Append(" WHERE   d.id_delegacion_tramite = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacionTramite))
            sSQL.Append(" AND (d.Fecha_Visado IS NULL) ")
            sSQL.Append(" AND TIPOS_Documentos_Titulos.Visa =1 ")
            sSQL.Append(" AND d.Fecha_Entrada >= " & Database("DBCentral").QueryLiteral.FromDate(dtEntradaInicio) & "")
            sSQL.Append(" AND d.Fecha_Entrada <= " & Database("DBCentral").QueryLiteral.FromDate(dtEntradaFinal) & "")
            sSQL.Append(" AND (WORKFLOW_Procesos_Objetos.Id_Proceso  in ( " & 7 &
                                ")) AND (WORKFLOW_Procesos_Objetos.Fecha_Final IS NULL) ")
            ' The list always goes through ListaDeIdentificadoresNumericos, so only its numeric
            ' items reach the SQL text.
            sSQL.Append(" AND TIPOS_Documentos_Titulos.id_tipo_documento_titulo in (" & ListaDeIdentificadoresNumericos(sIdtipoDocumentosCFO.Trim) & ")")
            ' Expediente and document are compared as one "expediente,documento" text key; for
            ' example expediente 15, document 3 becomes '15,3'. The comma keeps 1 with 23 ('1,23')
            ' distinct from 12 with 3 ('12,3').
            sSQL.Append(" AND convert(varchar,d.Id_Expediente) + ',' + convert(varchar,d.id_documento) NOT IN ")
            sSQL.Append(" ( Select  convert(varchar,Id_Expediente) + ',' + convert(varchar,id_documento) From CFO_Diligencias ) ")
            ' Unlike the visable queue, there is no id_proceso ordering here; rows come out oldest
            ' entry first.
            sSQL.Append(" order by d.fecha_entrada")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception

            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Turns a comma-separated text into a clean comma-separated list of integers by keeping only
    ''' items that parse as Long after trimming. For example " 3, 12,x,,007" becomes "3,12,7".
    ''' </summary>
    Private Function ListaDeIdentificadoresNumericos(ByVal sLista As String) As String
        Dim lValores As New List(Of String)
        Dim lValor As Long
        For Each sValor As String In sLista.Split(","c)
            ' Re-emitting lValor.ToString() rather than the input normalizes each item, so leading
            ' zeros and spaces disappear. Items that are not integers, or too large for Long, are
            ' dropped silently.
            If Long.TryParse(sValor.Trim, lValor) Then lValores.Add(lValor.ToString())
        Next
        ' When no item parses, the result is the empty string.
        Return String.Join(",", lValores)
    End Function

    ''' <summary>
    ''' Lists every document of an expediente, annulled or not, as a numbered display title with its
    ''' workflow object id. For example document 5 titled "Proyecto" with complement "Anexo" gives
    ''' "Doc. 5 Proyecto - Anexo".
    ''' </summary>
    Public Function dbCmdSelectNumeroYTituloDeDocumentosEnExpedienteSqlServer(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)
            sSQL.Append("SELECT d.id_documento , 'Doc. '+convert(varchar,d.id_documento)+ ' '+d.titulo" &
                        "  + Case when (ltrim(rtrim(d.Titulo_Complementario))<>'' and d.Titulo_Complementario is " &
                        "not null) then ' - ' + d.Titulo_Complementario else '' end as titulo,d.id_objeto_unico_workflow  ")
            sSQL.Append(" FROM  Documentos d  ")
            sSQL.Append("   ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" order by d.id_documento ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' OleDb counterpart of the numbered-title list. It uses cstr for the number, omits the
    ''' complementary title and does not return the workflow object id.
    ''' </summary>
    Public Function dbCmdSelectNumeroYTituloDeDocumentosEnExpedienteOleDb(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            sSQL.Append("SELECT d.id_documento , 'Doc. '+cstr(d.id_documento)+ ' '+d.titulo   as titulo  ")
            sSQL.Append(" FROM  Documentos d  ")
            sSQL.Append("   ")
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" order by d.id_documento ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Convenience overload passing -1, so every pending document of the expediente is returned
    ''' regardless of its number.
    ''' </summary>
    Public Function dbCmdSelectExpedienteDocumentosPendientesVisado(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Try
            dbCmd = dbCmdSelectExpedienteDocumentosPendientesVisado(iIdExpediente, -1)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns each document of an expediente with its tramitación delegación, and repeats the
    ''' expediente code on every row.
    ''' </summary>
    Public Function dbCmdSelectDocumentosTramiteDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(234)

            sSQL.Append(" SELECT DISTINCT d.Id_Documento, d.Id_Delegacion_Tramite, e.Expediente_Codigo ")
            sSQL.Append("FROM Documentos d RIGHT OUTER JOIN Expedientes e ON d.Id_Expediente = e.Id_Expediente ")
            ' The WHERE test on d.id_expediente rejects the NULL document rows that the right
            ' outer join would add, so an expediente with no documents returns no rows.
            sSQL.Append("WHERE d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Reads every attribute value stored for an expediente together with the attribute description
    ''' from tipos_Expedientes_atributos.
    ''' </summary>
    Public Function dbCmdSelectAtributosDeExpediente(ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(251)

            sSQL.Append("SELECT ea.id_atributo , Descripcion as Atributo, ea.valor ")
            sSQL.Append("FROM expedientes_atributos AS ea, tipos_Expedientes_atributos t ")
            sSQL.Append("WHERE ea.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            ' Join condition for the comma join: without it, every attribute value would pair with
            ' every attribute type.
            sSQL.Append(" AND t.id_atributo = ea.id_atributo ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

End Module
