' Builds SQL commands for the "DBCentral" database but never runs them; the commands read document
' templates and document structure rows, and create, link, version and retire file records. Every
' function follows one pattern: it concatenates SQL text in a StringBuilder, turns each argument
' into a literal through that database's QueryLiteral helpers, and returns a new IDbCommand from
' NewCommand, leaving execution and disposal to the caller. Any exception is written with
' LogServer.SaveErrorInLogFile and replaced by a LogSavedException. An open link in
' estructura_documental_archivos has a null fecha_final; dbCmdUpdateEstructuraDocumentalArchivos
' closes links by stamping the current time there, and dbCmdSelectIdArchivo and
' dbCmdSelectArchivosDeExpediente return only open ones. When Audit reports audit columns, the
' insert and update builders splice its column and value fragments into the statement.
Imports System.Text
Imports Generic
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.ServiceComponents

Partial Friend Module ConsultasEstructuras

#Region " METODOS DE SELECCION "

    '-----------------------------------------------------------------------
    'dbCmdSelectPlantillas
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectPlantillas(ByVal iIdTipoDocumento As Integer, iIdIdioma As Integer) As IDbCommand
        ' Returns one row per template of each documentation item linked, through its documental
        ' groups, to the given document type, with the template name in the given language. The
        ' join chain runs document type to group, group to group documentation, documentation to
        ' template, and template to per-language name. Only the group-documentation and template
        ' rows are filtered on fecha_final IS NULL; no date filter is applied to
        ' tipos_documentos_grupos_documentales or tipos_grupos_documentales.
        Dim sQuery As StringBuilder
        ' Setting the result to Nothing first gives the Catch block a defined value to test.
        dbCmdSelectPlantillas = Nothing
        Try
            ' The capacity is only an initial buffer size; the StringBuilder grows when the text
            ' runs longer, so these numbers need no upkeep when a query changes.
            sQuery = New StringBuilder(1440)
            sQuery.Append("Select tipos_grupos_documentales_documentacion.id_documentacion , tipos_plantillas_documentales_idiomas.nombre ")
            sQuery.Append(", tipos_plantillas_documentales.id_plantilla , tipos_plantillas_documentales.descripcion , tipos_plantillas_documentales.es_obligatoria ")
            ' The four opening parentheses are closed one by one after the first four joins, and
            ' the fifth join stays unwrapped; adding a join means keeping that nesting, one more
            ' opening parenthesis here and one more closing parenthesis after an ON clause, or the
            ' FROM clause no longer balances.
            sQuery.Append("FROM ((((tipos_documentos_grupos_documentales ")
            sQuery.Append("INNER JOIN tipos_grupos_documentales On tipos_documentos_grupos_documentales.id_grupo_documental ")
            sQuery.Append("= tipos_grupos_documentales.id_grupo_documental) ")
            sQuery.Append("INNER JOIN tipos_grupos_documentales_documentacion On tipos_grupos_documentales.id_grupo_documental ")
            sQuery.Append("= tipos_grupos_documentales_documentacion.id_grupo_documental) ")
            sQuery.Append("INNER JOIN tipos_documentacion_plantillas On tipos_grupos_documentales_documentacion.id_documentacion ")
            sQuery.Append("= tipos_documentacion_plantillas.id_documentacion) ")
            sQuery.Append("INNER JOIN tipos_plantillas_documentales On tipos_documentacion_plantillas.id_plantilla ")
            sQuery.Append("= tipos_plantillas_documentales.id_plantilla) ")
            sQuery.Append("INNER JOIN tipos_plantillas_documentales_idiomas On tipos_plantillas_documentales.id_plantilla ")
            sQuery.Append("= tipos_plantillas_documentales_idiomas.id_plantilla ")
            sQuery.Append("WHERE ( tipos_grupos_documentales_documentacion.fecha_final Is NULL ) ")
            sQuery.Append("And ( tipos_plantillas_documentales.fecha_final Is NULL ) And ( tipos_plantillas_documentales_idiomas.id_idioma ")
            ' The language filter is on the per-language table and every join is INNER, so a
            ' template with no name in that language produces no row at all, not a row with an
            ' empty name.
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ) And ( tipos_documentos_grupos_documentales.id_tipo_documento ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDocumento) & " ) ")
            ' Sorting by id_documentacion keeps all templates of one documentation item next to
            ' each other, so rows can be grouped by watching that column change; within one item
            ' the row order is not defined.
            sQuery.Append("ORDER BY tipos_grupos_documentales_documentacion.id_documentacion ")

            dbCmdSelectPlantillas = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectPlantillas Is Nothing Then
                dbCmdSelectPlantillas.Dispose()
                dbCmdSelectPlantillas = Nothing
            End If
            ' Callers only ever receive a LogSavedException; the original exception and its type
            ' survive only in the log file.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectEntrega
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        ' Finds the structures of the given expedient and document whose type is Entrega and whose
        ' title matches 'ENTREGA'. The pattern literal holds no wildcard characters, so LIKE
        ' matches only titles equal to that text under the database's comparison rules; an Entrega
        ' structure with another title is not returned, unlike in dbCmdSelectUltimaEntrega, which
        ' ignores the title.
        Dim sQuery As StringBuilder
        dbCmdSelectEntrega = Nothing
        Try
            sQuery = New StringBuilder(326)
            sQuery.Append("Select id_estructura ")
            sQuery.Append("FROM estructura_documental ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " And ")
            ' CStr on the enum yields its underlying number as text, so the structure type is
            ' written straight into the SQL without going through QueryLiteral.
            sQuery.Append("id_tipo_estructura = " & CStr(eTipoEstructura.Entrega) & " And titulo Like ")
            sQuery.Append(" " & Database.Item("DBCentral").QueryLiteral.FromString("ENTREGA") & " ")

            dbCmdSelectEntrega = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectEntrega Is Nothing Then
                dbCmdSelectEntrega.Dispose()
                dbCmdSelectEntrega = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectUltimaEntrega
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectUltimaEntrega(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sQuery As StringBuilder
        ' MAX is an aggregate, so the command returns exactly one row. When the expedient and
        ' document have no Entrega structure, that value is NULL (DBNull through an ADO.NET
        ' reader) and must be tested before conversion. The highest id_estructura is taken as the
        ' latest, and no date column is consulted.
        dbCmdSelectUltimaEntrega = Nothing
        Try
            sQuery = New StringBuilder(326)
            sQuery.Append("Select max(id_estructura) ")
            sQuery.Append("FROM estructura_documental ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append("And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " And ")
            ' The trailing empty string adds nothing; the text ends right after the type number,
            ' so any clause appended later needs its own leading space.
            sQuery.Append("id_tipo_estructura = " & CStr(eTipoEstructura.Entrega) & "")
            dbCmdSelectUltimaEntrega = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectUltimaEntrega Is Nothing Then
                dbCmdSelectUltimaEntrega.Dispose()
                dbCmdSelectUltimaEntrega = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre(ByVal iIdEstructuraPadre As Integer, ByVal iIdDocumentacion As Integer) As IDbCommand
        ' Looks for child structures of the given parent that carry the given documentation id; an
        ' empty result means the parent has no node for that documentation. There is no
        ' fecha_final filter, so rows with an end date are returned as well, and several matches
        ' can come back.
        Dim sQuery As StringBuilder
        dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre = Nothing
        Try
            sQuery = New StringBuilder(326)
            sQuery.Append("Select id_estructura ")
            sQuery.Append("FROM estructura_documental ")
            sQuery.Append("WHERE id_Estructura_Padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraPadre) & " ")
            sQuery.Append("And Id_Documentacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion) & " ")

            dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre Is Nothing Then
                dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre.Dispose()
                dbCmdSelectIdDeTipoDocumentacionEnEstructuraPadre = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentacion As Integer) As IDbCommand
        ' Does the same documentation lookup as the parent-based version but across the whole
        ' expedient and document. Ordering by fecha_inicial descending puts the most recently
        ' started structure first, so reading only the first row gives the newest match.
        Dim sQuery As StringBuilder
        dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo = Nothing
        Try
            sQuery = New StringBuilder(326)
            sQuery.Append("Select id_estructura ")
            sQuery.Append("FROM estructura_documental ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append("And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sQuery.Append("And Id_Documentacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion) & " ")
            sQuery.Append(" order by fecha_inicial desc ")

            dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo Is Nothing Then
                dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo.Dispose()
                dbCmdSelectIdDeTipoDocumentacionEnEstructuraDeTrabajo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectIdGrupoDocumentalDeDocumento
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectIdGrupoDocumentalDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        ' DISTINCT collapses structures that share a group, so each documental group in use
        ' appears once. Only rows with no fecha_final and a non-null group are considered, so an
        ' expedient whose structures carry no group returns no rows rather than a NULL row.
        Dim sQuery As StringBuilder
        dbCmdSelectIdGrupoDocumentalDeDocumento = Nothing
        Try
            sQuery = New StringBuilder(326)
            sQuery.Append("Select  distinct id_grupo_documental ")
            sQuery.Append(" FROM estructura_documental ")
            sQuery.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append("And Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sQuery.Append("And fecha_final is null ")
            sQuery.Append("And id_grupo_documental is not null ")

            dbCmdSelectIdGrupoDocumentalDeDocumento = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdGrupoDocumentalDeDocumento Is Nothing Then
                dbCmdSelectIdGrupoDocumentalDeDocumento.Dispose()
                dbCmdSelectIdGrupoDocumentalDeDocumento = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectIdGrupoDocumentalDeEstructura
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectIdGrupoDocumentalDeEstructura(ByVal iIdEstructura As Integer, ByVal bFiltrarPorIdEstructuraPadre As Boolean) As IDbCommand
        ' The flag picks the column the id is matched against. False returns the group of the
        ' structure whose own id is iIdEstructura; True returns the groups of every direct child
        ' of it, for example WHERE id_Estructura_padre = 15 for id 15, which may be many rows.
        ' Unlike dbCmdSelectIdGrupoDocumentalDeDocumento, neither branch filters on fecha_final or
        ' drops null groups.
        Dim sQuery As StringBuilder
        dbCmdSelectIdGrupoDocumentalDeEstructura = Nothing
        Try
            sQuery = New StringBuilder(326)
            sQuery.Append("Select id_grupo_documental ")
            sQuery.Append("FROM estructura_documental ")

            If Not bFiltrarPorIdEstructuraPadre Then
                sQuery.Append("WHERE id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
            Else
                sQuery.Append("WHERE id_Estructura_padre = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
            End If

            dbCmdSelectIdGrupoDocumentalDeEstructura = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdGrupoDocumentalDeEstructura Is Nothing Then
                dbCmdSelectIdGrupoDocumentalDeEstructura.Dispose()
                dbCmdSelectIdGrupoDocumentalDeEstructura = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectIdGrupoDocumentalDeEstructura
    '
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectIdGrupoDocumentalDeEstructura(ByVal iIdEstructura As Integer) As IDbCommand
        ' Delegates with False, so the structure's own id is matched. An exception from that call,
        ' including its LogSavedException, also passes through this handler, which logs it and
        ' throws a new LogSavedException.
        Try
            Return dbCmdSelectIdGrupoDocumentalDeEstructura(iIdEstructura, False)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#Region " METODOS DE INSERCCION "

    '-----------------------------------------------------------------------
    'dbCmdUpdateArchivosHistorico
    '-----------------------------------------------------------------------

    Friend Function dbCmdUpdateArchivosHistorico(ByVal iIdArchivoAntiguo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        ' Sets fecha_baja to the current time on every history row of the old file, not only its
        ' latest send. When audit columns exist, their SET assignments go right after fecha_baja
        ' and before WHERE. No separator is written here, so the fragment itself must supply the
        ' comma.
        Dim sQuery As StringBuilder
        dbCmdUpdateArchivosHistorico = Nothing

        Try

            sQuery = New StringBuilder(196)
            Dim sAuditUpdateSql As String

            If Audit.IsAuditColumnsPresent Then
                sAuditUpdateSql = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditUpdateSql = ""
            End If

            ' Now is read when the command is built, not when it runs, so a command executed later
            ' still records the build time. This date and fecha_envio use FromDate, while
            ' fecha_inicial and fecha_validacion use FromDateTime.
            sQuery.Append("UPDATE archivos_historico_envios SET fecha_baja = " & Database.Item("DBCentral").QueryLiteral.FromDate(Now) & " ")
            sQuery.Append(sAuditUpdateSql)
            sQuery.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoAntiguo) & " ")

            dbCmdUpdateArchivosHistorico = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateArchivosHistorico Is Nothing Then
                dbCmdUpdateArchivosHistorico.Dispose()
                dbCmdUpdateArchivosHistorico = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------
    'dbCmdUpdateEstructuraDocumentalArchivos
    '-----------------------------------------------------------------------

    Friend Function dbCmdUpdateEstructuraDocumentalArchivos(ByVal iIdArchivoAntiguo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        ' Closes every structure link of the old file by stamping fecha_final with the current
        ' time. After that, dbCmdSelectIdArchivo and dbCmdSelectArchivosDeExpediente no longer
        ' return the link, because both require fecha_final IS NULL.
        Dim sQuery As StringBuilder
        dbCmdUpdateEstructuraDocumentalArchivos = Nothing

        Try

            ' Despite its name, this variable holds the SET fragment from
            ' GetSqlUpdateValuesStringForAuditColumns and follows the same separator rule as in
            ' dbCmdUpdateArchivosHistorico.
            Dim sAuditInsertSql As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditInsertSql = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sQuery = New StringBuilder(173)

            sQuery.Append("UPDATE estructura_documental_archivos SET fecha_final = " & Database.Item("DBCentral").QueryLiteral.FromDate(Now) & " ")
            sQuery.Append(sAuditInsertSql)
            sQuery.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoAntiguo) & " ")
            dbCmdUpdateEstructuraDocumentalArchivos = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateEstructuraDocumentalArchivos Is Nothing Then
                dbCmdUpdateEstructuraDocumentalArchivos.Dispose()
                dbCmdUpdateEstructuraDocumentalArchivos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectIdArchivo
    '-----------------------------------------------------------------------

    Friend Function dbCmdSelectIdArchivo(ByVal iIdEstructura As Integer) As IDbCommand
        ' Returns the files currently linked to the structure. Only links with no fecha_final
        ' count, so once dbCmdUpdateEstructuraDocumentalArchivos has closed a file's link, that
        ' file no longer appears. If several open links exist, several rows come back.
        Dim sQuery As StringBuilder
        dbCmdSelectIdArchivo = Nothing
        Try

            sQuery = New StringBuilder(188)

            sQuery.Append("SELECT id_archivo ")
            sQuery.Append("FROM estructura_documental_archivos ")
            sQuery.Append("WHERE id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
            sQuery.Append("AND fecha_final IS NULL ")

            dbCmdSelectIdArchivo = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectIdArchivo Is Nothing Then
                dbCmdSelectIdArchivo.Dispose()
                dbCmdSelectIdArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdUpdateArchivoOriginalHistoricoEnvios
    '-----------------------------------------------------------------------

    Friend Function dbCmdUpdateArchivoOriginalHistoricoEnvios(ByVal iIdArchivo As Integer, ByVal iIdArchivoAntiguo As Integer) As IDbCommand
        ' Writes the old file's id into id_archivo_original of the new file's history rows,
        ' linking the two versions. For (12, 9) the text is UPDATE archivos_historico_envios SET
        ' id_archivo_original = 9 WHERE id_archivo = 12. Swapping the arguments would mark the old
        ' file's history instead. No row changes unless a history row for the new id exists, as
        ' dbCmdInsertHistoricoEnvios creates.
        Dim sQuery As StringBuilder
        dbCmdUpdateArchivoOriginalHistoricoEnvios = Nothing

        Try

            sQuery = New StringBuilder(228)

            sQuery.Append("UPDATE archivos_historico_envios SET id_archivo_original = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivoAntiguo) & " ")
            sQuery.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            dbCmdUpdateArchivoOriginalHistoricoEnvios = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateArchivoOriginalHistoricoEnvios Is Nothing Then
                dbCmdUpdateArchivoOriginalHistoricoEnvios.Dispose()
                dbCmdUpdateArchivoOriginalHistoricoEnvios = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdInsertArchivos
    '-----------------------------------------------------------------------

    Friend Function dbCmdInsertArchivo(ByVal iIdArchivo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        ' Inserts a placeholder file row from the id alone. ruta, id_tipo_archivo,
        ' id_entrada_archivo, id_formato, the validation user and date, and id_elemento_firmado
        ' are NULL; id_estado_informatico is 4 and id_estatus_verificado is 0.
        ' dbCmdSelectArchivosDeExpediente lists only files in state 0, so this row stays out of
        ' that listing until dbCmdUpdateArchivo, for example, sets a path and state 0.
        Dim sQuery As StringBuilder
        dbCmdInsertArchivo = Nothing

        Try

            sQuery = New StringBuilder(353)
            Dim sAuditColumnasSql As String
            Dim sAuditValoresSql As String

            If Audit.IsAuditColumnsPresent Then
                sAuditColumnasSql = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValoresSql = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditColumnasSql = ""
                sAuditValoresSql = ""
            End If

            ' The ten column names and the ten values below are matched by position, so a column
            ' added, removed or reordered must change both lists at the same place. The audit
            ' column list and the audit value list are each appended at the end in the same way.
            sQuery.Append("INSERT INTO archivos ( id_archivo , ruta , id_estado_informatico , id_tipo_archivo ")
            sQuery.Append(", id_estatus_verificado , id_entrada_archivo ")
            sQuery.Append(", id_formato , usuario_validacion , fecha_validacion , id_elemento_firmado ")
            sQuery.Append(sAuditColumnasSql)
            sQuery.Append(") VALUES ( ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " , ")
            sQuery.Append("NULL , ")
            ' The 4 fills id_estado_informatico and the 0 fills id_estatus_verificado; the NULLs
            ' between and after them line up with id_tipo_archivo and the last five columns.
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(4) & ", ")
            sQuery.Append("NULL , ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(0) & " , ")
            sQuery.Append("NULL , ")
            sQuery.Append("NULL , ")
            sQuery.Append("NULL , ")
            sQuery.Append("NULL , ")
            sQuery.Append("NULL ")
            sQuery.Append(sAuditValoresSql)
            sQuery.Append(") ")

            dbCmdInsertArchivo = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertArchivo Is Nothing Then
                dbCmdInsertArchivo.Dispose()
                dbCmdInsertArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdInsertArchivos
    '-----------------------------------------------------------------------

    Friend Function dbCmdInsertArchivo(ByVal iIdArchivo As Integer,
                                        ByVal sRuta As String,
                                       ByVal iIdEstadoInformatico As Integer,
                                       ByVal iIdTipoArchivo As Number,
                                       ByVal iIdEstatusVerificado As Number,
                                       ByVal iIdEntradaArchivo As Number,
                                       ByVal iIdFormato As Number,
                                       ByVal sUsuarioValidacion As String,
                                       ByVal oFechaValidacion As Object,
                                       ByVal iIdElementoFirmado As Number,
                                         ByVal oAuditValues() As Object) As IDbCommand
        ' Writes a full file row from the arguments, in the same column order as the short
        ' overload. Only ruta, usuario_validacion and fecha_validacion have explicit NULL handling
        ' below. The Number-typed ids always go through FromNumber, so how an absent value of
        ' theirs is rendered is up to that helper.
        Dim sQuery As StringBuilder
        dbCmdInsertArchivo = Nothing

        Try

            sQuery = New StringBuilder(353)
            Dim sAuditColumnasSql As String
            Dim sAuditValoresSql As String

            If Audit.IsAuditColumnsPresent Then
                sAuditColumnasSql = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValoresSql = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditColumnasSql = ""
                sAuditValoresSql = ""
            End If

            sQuery.Append("INSERT INTO archivos ( id_archivo , ruta , id_estado_informatico , id_tipo_archivo ")
            sQuery.Append(", id_estatus_verificado , id_entrada_archivo ")
            sQuery.Append(", id_formato , usuario_validacion , fecha_validacion , id_elemento_firmado " & sAuditColumnasSql)
            sQuery.Append(") VALUES ( ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " , ")
            ' Only the exact text "null" becomes an SQL NULL. Any other value, including an empty
            ' string, is quoted by FromString and stored as text.
            If (sRuta = "null") Then
                sQuery.Append("null , ")
            Else
                sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sRuta) & " , ")
            End If

            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstadoInformatico) & ", ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoArchivo) & " , ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatusVerificado) & " , ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntradaArchivo) & " , ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFormato) & " , ")
            ' Both Nothing and an empty string become NULL here, so an empty user name is never
            ' stored, unlike an empty ruta above.
            If sUsuarioValidacion IsNot Nothing AndAlso sUsuarioValidacion <> "" Then
                sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioValidacion) & " , ")
            Else
                sQuery.Append("null , ")
            End If
            ' Only Nothing gives NULL. Any other value goes through CDate, so text that is not a
            ' date, or DBNull.Value, raises InvalidCastException, which the Catch turns into a
            ' LogSavedException.
            If oFechaValidacion IsNot Nothing Then
                sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oFechaValidacion)) & " , ")
            Else
                sQuery.Append("null , ")
            End If
            ' The last value has no trailing comma, so the audit value fragment appended next must
            ' bring its own separator, just like the column fragment appended after
            ' id_elemento_firmado.
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoFirmado) & " ")
            sQuery.Append(sAuditValoresSql)
            sQuery.Append(") ")

            dbCmdInsertArchivo = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertArchivo Is Nothing Then
                dbCmdInsertArchivo.Dispose()
                dbCmdInsertArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdinsertEstructuraDocArchivos
    '-----------------------------------------------------------------------

    Friend Function dbCmdInsertEstructuraDocArchivos(ByVal iIdEstructura As Integer, ByVal iIdArchivo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        ' Opens a link between a structure and a file, with fecha_inicial set to the build time.
        ' fecha_final is not in the column list, so it takes the column's default.
        Dim sQuery As StringBuilder
        dbCmdInsertEstructuraDocArchivos = Nothing

        Try

            sQuery = New StringBuilder(253)

            Dim dtFechaInicial As Date = Now
            Dim sAuditColumnasSql As String
            ' This variable is declared Object but only ever holds the Audit string or an empty
            ' string; StringBuilder.Append(Object) writes its ToString text, so the output matches
            ' a String variable.
            Dim oAuditValuesSql As Object
            If Audit.IsAuditColumnsPresent Then
                sAuditColumnasSql = Audit.GetSqlInsertIntoStringForAuditColumns()
                oAuditValuesSql = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditColumnasSql = ""
                oAuditValuesSql = ""
            End If

            sQuery.Append("INSERT INTO estructura_documental_archivos ( id_estructura , id_archivo ")
            sQuery.Append(", fecha_inicial " & sAuditColumnasSql & ") VALUES ( ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
            sQuery.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " , ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            sQuery.Append(oAuditValuesSql)
            sQuery.Append(" )")

            dbCmdInsertEstructuraDocArchivos = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertEstructuraDocArchivos Is Nothing Then
                dbCmdInsertEstructuraDocArchivos.Dispose()
                dbCmdInsertEstructuraDocArchivos = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdinsertHistoricoEnvios
    '-----------------------------------------------------------------------

    Friend Function dbCmdInsertHistoricoEnvios(ByVal iIdArchivo As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim sQuery As StringBuilder
        dbCmdInsertHistoricoEnvios = Nothing

        Try

            ' Records one send of the file with fecha_envio set to the build time. fecha_baja and
            ' id_archivo_original are not written here; they are set later by
            ' dbCmdUpdateArchivosHistorico and dbCmdUpdateArchivoOriginalHistoricoEnvios.
            sQuery = New StringBuilder(161)

            Dim dtFechaEnvio As Date = Now
            Dim sAuditColumnasSql As String
            Dim oAuditValuesSql As String
            If Audit.IsAuditColumnsPresent Then
                sAuditColumnasSql = Audit.GetSqlInsertIntoStringForAuditColumns()
                oAuditValuesSql = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            Else
                sAuditColumnasSql = ""
                oAuditValuesSql = ""
            End If

            sQuery.Append("INSERT INTO archivos_historico_envios ( id_archivo , fecha_envio ")
            sQuery.Append(sAuditColumnasSql & ") VALUES ")
            sQuery.Append("( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " , ")
            sQuery.Append(Database.Item("DBCentral").QueryLiteral.FromDate(dtFechaEnvio) & " ")
            sQuery.Append(oAuditValuesSql)
            sQuery.Append(" )")

            dbCmdInsertHistoricoEnvios = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdInsertHistoricoEnvios Is Nothing Then
                dbCmdInsertHistoricoEnvios.Dispose()
                dbCmdInsertHistoricoEnvios = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdupdateArchivo
    '-----------------------------------------------------------------------

    Friend Function dbCmdUpdateArchivo(ByVal iIdArchivo As Integer, ByVal sRuta As String, ByVal iIdEstadoInformatico As Integer, ByVal iIdTipoArchivo As Integer) As IDbCommand
        ' Sets the path and state of an existing file row, and its type only when one is given.
        ' sRuta always goes through FromString, so unlike the long insert there is no "null" text
        ' shortcut here.
        Dim sQuery As StringBuilder
        dbCmdUpdateArchivo = Nothing
        Try

            sQuery = New StringBuilder(281)

            sQuery.Append("UPDATE archivos SET ruta = " & Database.Item("DBCentral").QueryLiteral.FromString(sRuta) & " , id_estado_informatico ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstadoInformatico) & " ")
            ' -1 leaves id_tipo_archivo unchanged. For (7, path, 0, -1) the text is UPDATE
            ' archivos SET ruta = <path> , id_estado_informatico = 0 WHERE id_archivo = 7; any
            ' other type value adds ", id_tipo_archivo = n" before WHERE.
            If iIdTipoArchivo <> -1 Then sQuery.Append(", id_tipo_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoArchivo) & " ")
            sQuery.Append("WHERE id_archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdArchivo) & " ")

            dbCmdUpdateArchivo = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdUpdateArchivo Is Nothing Then
                dbCmdUpdateArchivo.Dispose()
                dbCmdUpdateArchivo = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

    '-----------------------------------------------------------------------
    'dbCmdSelectArchivosDeExpediente
    '-----------------------------------------------------------------------
    Friend Function dbCmdSelectArchivosDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        ' Lists the path, state, link end date and id of each file linked to any structure of the
        ' expedient. Only open links and files with id_estado_informatico 0 are kept, so the
        ' returned fecha_final is always NULL. A file linked to several structures of the same
        ' expedient appears once per link.
        Dim sQuery As StringBuilder
        dbCmdSelectArchivosDeExpediente = Nothing

        Try

            sQuery = New StringBuilder(532)

            sQuery.Append("SELECT archivos.ruta , archivos.id_estado_informatico , estructura_documental_archivos.fecha_final,archivos.id_archivo ")
            sQuery.Append("FROM (estructura_documental ")
            sQuery.Append("INNER JOIN estructura_documental_archivos ON estructura_documental.id_estructura ")
            sQuery.Append("= estructura_documental_archivos.id_estructura) ")
            sQuery.Append("INNER JOIN archivos ON estructura_documental_archivos.id_archivo = archivos.id_archivo ")
            sQuery.Append("WHERE ( estructura_documental_archivos.fecha_final IS NULL ) AND ( ")
            sQuery.Append("ARCHIVOS.ID_ESTADO_INFORMATICO = 0 ) AND ( estructura_documental.id_expediente ")
            sQuery.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sQuery.Append(") ")

            dbCmdSelectArchivosDeExpediente = Database.Item("DBCentral").NewCommand(sQuery.ToString)

        Catch ex As Exception
            If Not dbCmdSelectArchivosDeExpediente Is Nothing Then
                dbCmdSelectArchivosDeExpediente.Dispose()
                dbCmdSelectArchivosDeExpediente = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sQuery = Nothing
        End Try

    End Function

#End Region

End Module
