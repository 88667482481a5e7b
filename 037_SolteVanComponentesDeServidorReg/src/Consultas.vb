' Builds database commands for document structures, their files and folders, workflow ownership
' records in Workflow_Titularidad_Objetos, and document-title type lookups. Each function
' assembles SQL text in a StringBuilder, passes it to Database.DBCentral.NewCommand and returns
' the command without executing it, so the caller runs and disposes it. Values reach the SQL
' either as plain Integer text or through the QueryLiteral helpers, and audit columns are spliced
' in only when Database.Audit reports them present. Every builder follows the same error path: it
' logs the original exception and then throws Generic.Log.LogSavedException, so callers see one
' exception type after logging has happened. The module keeps no mutable state, only constants.
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Databases

Partial Public Module Consultas
    Friend Const SECUENCIA_ESTRUCTURA_DOCUMENTAL As String = "Estructura_Documental"
    Private Const ID_ENTIDAD_TORTAFEN As Integer = 0

#Region "Métodos para estructuras documentales"

    ''' <summary>
    ''' Returns the ruta of each file linked to one structure, but only when that structure belongs
    ''' to the given expediente and documento. The nested RIGHT/LEFT joins would keep unmatched
    ''' rows, but the WHERE clause tests columns from both estructura_documental and the link table,
    ''' so unmatched rows are dropped and the result behaves like an inner join. For example,
    ''' structure 7, expediente 3 and documento 2 give "= 7 ) AND ... = 3 ) AND ... = 2 ) )", and
    ''' the query returns no rows if structure 7 belongs to another document.
    ''' </summary>
    Friend Function dbCmdSelectRutaArchivo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdEstructura As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            ' The capacity is only the initial buffer size; the builder grows if the text is
            ' longer.
            oSQL = New System.Text.StringBuilder(624)
            oSQL.Append("SELECT archivos.ruta ")
            oSQL.Append("FROM estructura_documental right JOIN ( archivos ")
            oSQL.Append("LEFT JOIN estructura_documental_archivos ON archivos.id_archivo = estructura_documental_archivos.id_archivo ")
            oSQL.Append(") ON estructura_documental.id_estructura = estructura_documental_archivos.id_estructura ")
            oSQL.Append("WHERE ( ( ( estructura_documental_archivos.id_estructura ) = " & iIdEstructura & " ")
            oSQL.Append(") AND ( ( estructura_documental.id_expediente ) = " & iIdExpediente & " ) ")
            oSQL.Append("AND ( ( estructura_documental.id_documento ) = " & iIdDocumento & " ) ) ")
            oSQL.Append("; ")
            ' NewCommand only wraps the text for the current provider; nothing runs until the
            ' caller executes the command.
            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            ' The guard disposes a command only if one was already assigned, so a failed call
            ' never hands a half-built command back to the caller.
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            ' The original exception is written to the log file here; the LogSavedException thrown
            ' next is created without it, so its details survive only in the log.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Runs on both the success and failure paths and drops the builder reference; the
            ' returned command does not depend on it.
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function


    ''' <summary>
    ''' This overload filters by a single entity id and returns the structure title as Ruta, the
    ''' expediente code, the document id, and the structure's last modification date as
    ''' Fecha_Critica. It keeps structures of type 5 changed after the given moment, excludes the
    ''' 'ENTREGA' title, and requires that the entity currently holds the document as visador, that
    ''' the document has no visado date yet, and that its sending is complete.
    ''' </summary>
    Friend Function dbCmdSelectRutasCarpetasACachear(ByVal iIdEntidad As Integer, ByVal dateTime As DateTime) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        'Obtenemos rutas desde estructuras documentales
        Try
            oSQL = New System.Text.StringBuilder(695)

            oSQL.Append("SELECT estructura_documental.titulo AS Ruta, ")
            oSQL.Append(" Expedientes.Expediente_Codigo AS Expediente_Codigo, ")
            oSQL.Append(" Documentos.Id_Documento AS Id_Documento, ")
            oSQL.Append(" estructura_documental.Ultima_Modificacion_Fecha AS Fecha_Critica ")
            oSQL.Append("FROM workflow_titularidad_objetos ")
            oSQL.Append("INNER JOIN documentos ON workflow_titularidad_objetos.id_objeto_unico_workflow ")
            oSQL.Append("= documentos.id_objeto_unico_workflow ")

            oSQL.Append("INNER JOIN estructura_documental ON documentos.id_expediente ")
            oSQL.Append("= estructura_documental.id_expediente AND documentos.id_documento ")
            oSQL.Append("= estructura_documental.id_documento ")
            oSQL.Append("INNER JOIN Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente ")

            ' Type 5 is written through FromNumber like the other values, so the literal follows
            ' the active provider's formatting.
            oSQL.Append("WHERE ( estructura_documental.id_tipo_estructura = " & Database.DBCentral.QueryLiteral.FromNumber(5) & " ")
            ' The comparison is strict, so a structure modified exactly at dateTime is excluded; a
            ' caller passing the last date it saw will not get that row again.
            oSQL.Append(") AND ( estructura_documental.ultima_modificacion_fecha > " & Database.DBCentral.QueryLiteral.FromDateTime(dateTime) & " ")
            oSQL.Append(") ")

            ' Only ownership rows where this entity is the visador qualify, so documents held by
            ' other entities never appear even if their structures changed.
            oSQL.Append(" AND (workflow_titularidad_objetos.Id_entidad_visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidad) & " ) ")
            oSQL.Append(" AND (Estructura_Documental.Titulo <> 'ENTREGA') ")
            ' getdate() is evaluated by the database server, so the active-ownership window uses
            ' the server clock, not the caller's dateTime. A row qualifies when it started at or
            ' before now and either has no end or has not yet ended.
            oSQL.Append(" AND (workflow_titularidad_objetos.Fecha_Final is null ")
            oSQL.Append(" or workflow_titularidad_objetos.Fecha_Final>=getdate() ) ")
            oSQL.Append(" AND workflow_titularidad_objetos.Fecha_inicial<=getdate() ")
            oSQL.Append(" AND Documentos.fecha_visado is null ")
            oSQL.Append(" AND Documentos.enviocompleto=1 ")
            ' Rows come back oldest modification first, so the last row carries the latest
            ' Fecha_Critica of the batch.
            oSQL.Append(" order by estructura_documental.Ultima_Modificacion_Fecha ")


            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' This overload takes a comma-separated list of entity ids and returns one row per workflow
    ''' object, expediente code and document. max(titulo) picks a single Ruta when several
    ''' qualifying structures exist. Unlike the single-entity overload, it returns no date column
    ''' and applies no ordering. It also treats ownership as active only when Fecha_Final is null,
    ''' with no check against the current time, and additionally requires format treatment 2 and a
    ''' non-annulled document.
    ''' </summary>
    Friend Function dbCmdSelectRutasCarpetasACachear(ByVal sEntidades As String, ByVal dateTime As DateTime) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        'Obtenemos rutas desde estructuras documentales
        Try
            oSQL = New System.Text.StringBuilder(695)
            oSQL.Append(" SELECT  workflow_titularidad_objetos.ID_OBJETO_UNICO_WORKFLOW, ")
            oSQL.Append(" Expedientes.Expediente_Codigo AS Expediente_Codigo,  ")
            oSQL.Append(" Documentos.Id_Documento AS Id_Documento,  ")
            oSQL.Append(" max(estructura_documental.titulo) AS Ruta   ")
            oSQL.Append("FROM workflow_titularidad_objetos ")
            oSQL.Append("INNER JOIN documentos ON workflow_titularidad_objetos.id_objeto_unico_workflow ")
            oSQL.Append("= documentos.id_objeto_unico_workflow ")

            oSQL.Append("INNER JOIN estructura_documental ON documentos.id_expediente ")
            oSQL.Append("= estructura_documental.id_expediente AND documentos.id_documento ")
            oSQL.Append("= estructura_documental.id_documento ")
            oSQL.Append("INNER JOIN Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente ")

            oSQL.Append("WHERE ( estructura_documental.id_tipo_estructura = " & Database.DBCentral.QueryLiteral.FromNumber(5) & " ")
            oSQL.Append(") AND ( estructura_documental.ultima_modificacion_fecha > " & Database.DBCentral.QueryLiteral.FromDateTime(dateTime) & " ")
            oSQL.Append(") ")
            ' An empty sEntidades skips the entity filter entirely, so rows for every visador are
            ' returned. Because VB compares Nothing as equal to "", a Nothing argument behaves the
            ' same way.
            If sEntidades <> "" Then
                Dim lEntidadesValidas As New List(Of String)
                ' Each entry is trimmed and must parse as an Integer. Entries that do not parse
                ' are dropped, and the kept ones are rewritten from the parsed value, so only
                ' digits and an optional sign reach the IN list. For example, " 12, abc ,7"
                ' becomes "IN ( 12,7)". Duplicates are kept, which has no effect inside IN.
                For Each sEntidad As String In sEntidades.Split(","c)
                    Dim iEntidad As Integer
                    If Integer.TryParse(sEntidad.Trim(), iEntidad) Then
                        lEntidadesValidas.Add(iEntidad.ToString())
                    End If
                Next
                If lEntidadesValidas.Count > 0 Then
                    oSQL.Append(" AND (workflow_titularidad_objetos.Id_entidad_visador IN  ( " & String.Join(",", lEntidadesValidas) & ") )")
                Else
                    ' No entry parsed as an integer, so no entity matches and no rows are returned.
                    oSQL.Append(" AND (1 = 0) ")
                End If
            End If

            ' The remaining conditions are appended after the optional entity filter, so each
            ' begins with its own AND whether or not that filter was added.
            oSQL.Append(" AND (Estructura_Documental.Titulo <> 'ENTREGA') ")
            oSQL.Append(" AND (workflow_titularidad_objetos.Fecha_Final is null) ")
            oSQL.Append(" AND Documentos.fecha_visado is null ")
            oSQL.Append(" AND Documentos.enviocompleto=1 ")
            ' The integer is concatenated as text, giving "=2" with no literal helper.
            oSQL.Append(" AND Documentos.id_tratamiento_formato=" & 2)

            oSQL.Append(" AND Documentos.anulado is null ")

            ' Every non-aggregated column in the SELECT must appear here; adding a selected column
            ' without grouping or aggregating it makes the query invalid.
            oSQL.Append(" group by workflow_titularidad_objetos.ID_OBJETO_UNICO_WORKFLOW, ")
            oSQL.Append(" Expedientes.Expediente_Codigo, ")
            oSQL.Append(" Documentos.Id_Documento ")


            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Builds an INSERT of one ownership row: visador entity, workflow object, holder and start and
    ''' end dates, plus audit columns when the schema has them. Fecha_Final is a DateTime value, so
    ''' this insert always writes a date and cannot leave the column null. That matters because the
    ''' list overload of dbCmdSelectRutasCarpetasACachear only matches rows whose Fecha_Final is
    ''' null.
    ''' </summary>
    Friend Function dbCmdInsertWorkFlowTitularidadObjetos(ByVal iIdEntidadVisador As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal iIdTitular As String, ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal oAuditValues() As Object) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand

        Try

            Dim sCampos As String = ""
            Dim sValues As String = ""
            ' Audit column names and their values are fetched together so the two lists stay
            ' aligned; when audit columns are absent both stay empty and the column and value
            ' lists close normally.
            If Database.Audit.IsAuditColumnsPresent Then
                sCampos = Database.Audit.GetSqlInsertIntoStringForAuditColumns
                sValues = Database.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oSQL = New System.Text.StringBuilder(835)
            oSQL.Append("INSERT INTO Workflow_Titularidad_objetos (id_entidad_visador ")
            oSQL.Append(", Id_Objeto_Unico_Workflow , id_titular , fecha_inicial , fecha_final ")
            ' No comma is added before sCampos, so the statement is valid with audit columns only
            ' if the helper string supplies its own leading separator; the same holds for sValues
            ' below.
            oSQL.Append(" " & sCampos & ")")
            ' Values must follow the column order above: entity, object, holder, start date, end
            ' date, then the audit values in the order the audit helper produced their names.
            oSQL.Append("VALUES ( ")
            oSQL.Append(Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisador))
            oSQL.Append(" , ")
            oSQL.Append(Database.DBCentral.QueryLiteral.FromNumber(iIdObjetoWorkflow))
            oSQL.Append(" , ")
            oSQL.Append(Database.DBCentral.QueryLiteral.FromNumber(iIdTitular))
            oSQL.Append(" , ")
            oSQL.Append(Database.DBCentral.QueryLiteral.FromDateTime(dtFechaInicial) & " ")

            oSQL.Append(", ")
            oSQL.Append(Database.DBCentral.QueryLiteral.FromDateTime(dtFechaFinal) & "  ")
            oSQL.Append(" " & sValues)

            oSQL.Append(") ")
            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function


    ''' <summary>
    ''' Deletes every ownership row matching both the visador entity and the workflow object. Rows
    ''' for the same object held by other entities stay untouched, and zero matches simply delete
    ''' nothing.
    ''' </summary>
    Friend Function dbCmdDeleteWorkflowTitularidadObjetos(ByVal iIdEntidadVisador As Integer, ByVal iIdObjetoWorkflow As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(142)
            oSQL.Append("Delete Workflow_Titularidad_Objetos ")
            oSQL.Append("WHERE id_entidad_visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisador) & "")
            oSQL.Append(" AND id_objeto_unico_workflow= " & Database.DBCentral.QueryLiteral.FromNumber(iIdObjetoWorkflow) & "")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function


    ''' <summary>
    ''' Updates the ownership row found by its original (object, visador) pair and can rewrite those
    ''' key columns as well as the holder and both dates. For example, original (10, 4) with new
    ''' visador 6 yields "SET ... Id_Entidad_Visador = 6 ... WHERE id_objeto_unico_workflow = 10 AND
    ''' id_entidad_visador = 4".
    ''' </summary>
    Friend Function dbCmdUpdateWorkflowTitularidadObjetos(ByVal iIdEntidadVisadorOriginal As Integer, ByVal iIdObjetoWorkflowOriginal As Integer, ByVal iIdEntidadVisador As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal iIdTitular As Integer, ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal oAuditUpdate() As Object) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(295)


            Dim oSqlUpdate As String = ""
            ' The audit SET fragment is requested only when audit columns exist; otherwise the
            ' statement ends after Fecha_Final.
            If Database.Audit.IsAuditColumnsPresent Then
                oSqlUpdate = Database.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If


            oSQL.Append("UPDATE Workflow_Titularidad_Objetos SET ")
            oSQL.Append(" id_objeto_unico_workflow = " & Database.DBCentral.QueryLiteral.FromNumber(iIdObjetoWorkflow) & "")
            oSQL.Append(" ,Id_Entidad_Visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisador) & "")
            oSQL.Append(" ,Id_Titular = " & Database.DBCentral.QueryLiteral.FromNumber(iIdTitular) & "")
            oSQL.Append(" ,Fecha_Inicial = " & Database.DBCentral.QueryLiteral.FromDateTime(dtFechaInicial) & "")
            oSQL.Append(" ,Fecha_Final = " & Database.DBCentral.QueryLiteral.FromDateTime(dtFechaFinal) & "")

            ' The audit fragment is appended directly after Fecha_Final with no separator, so it
            ' must start with its own comma. It must also come before the WHERE clause to stay
            ' part of the SET list.
            oSQL.Append(oSqlUpdate)

            ' The original object id is written as its plain Integer text, while the original
            ' entity goes through FromNumber.
            oSQL.Append(" WHERE id_objeto_unico_workflow = " & iIdObjetoWorkflowOriginal & "")
            oSQL.Append(" AND id_entidad_visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisadorOriginal) & "")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Reassigns the visador and dates of one ownership row while keeping its workflow object and
    ''' holder. The same iIdObjetoWorkflow serves only to locate the row, and the original entity id
    ''' completes the key.
    ''' </summary>
    Friend Function dbCmdUpdateWorkflowEntidadVisadorObjetos(ByVal iIdEntidadVisadorOriginal As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal iIdEntidadVisador As Integer, ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal oAuditUpdate() As Object) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(295)


            Dim oSqlUpdate As String = ""
            If Database.Audit.IsAuditColumnsPresent Then
                oSqlUpdate = Database.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If


            oSQL.Append("UPDATE Workflow_Titularidad_Objetos SET ")
            oSQL.Append(" Id_Entidad_Visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisador) & "")
            oSQL.Append(" ,Fecha_Inicial = " & Database.DBCentral.QueryLiteral.FromDateTime(dtFechaInicial) & "")
            oSQL.Append(" ,Fecha_Final = " & Database.DBCentral.QueryLiteral.FromDateTime(dtFechaFinal) & "")

            ' Same placement rule as the other updates: the audit fragment must begin with a comma
            ' and sit before WHERE.
            oSQL.Append(oSqlUpdate)

            oSQL.Append(" WHERE id_objeto_unico_workflow = " & iIdObjetoWorkflow & "")
            oSQL.Append(" AND id_entidad_visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisadorOriginal) & "")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Despite its name, this builds an UPDATE, not an INSERT. It matches
    ''' dbCmdUpdateWorkflowTitularidadObjetos except that Id_Titular is not changed, so the holder
    ''' of the located row is kept while the object, visador and dates can all be rewritten.
    ''' </summary>
    Friend Function dbCmdInsertaWorkflowTitularidadObjeto(ByVal iIdEntidadVisadorOriginal As Integer, ByVal iIdObjetoWorkflowOriginal As Integer, ByVal iIdEntidadVisador As Integer, ByVal iIdObjetoWorkflow As Integer, ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal oAuditUpdate() As Object) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(295)


            Dim oSqlUpdate As String = ""
            If Database.Audit.IsAuditColumnsPresent Then
                oSqlUpdate = Database.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If


            oSQL.Append("UPDATE Workflow_Titularidad_Objetos SET ")
            oSQL.Append(" id_objeto_unico_workflow = " & Database.DBCentral.QueryLiteral.FromNumber(iIdObjetoWorkflow) & "")
            oSQL.Append(" ,Id_Entidad_Visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisador) & "")
            oSQL.Append(" ,Fecha_Inicial = " & Database.DBCentral.QueryLiteral.FromDateTime(dtFechaInicial) & "")
            oSQL.Append(" ,Fecha_Final = " & Database.DBCentral.QueryLiteral.FromDateTime(dtFechaFinal) & "")

            ' The audit SET fragment follows the same comma-and-position rule as in the other
            ' updates.
            oSQL.Append(oSqlUpdate)

            oSQL.Append(" WHERE id_objeto_unico_workflow = " & iIdObjetoWorkflowOriginal & "")
            oSQL.Append(" AND id_entidad_visador = " & Database.DBCentral.QueryLiteral.FromNumber(iIdEntidadVisadorOriginal) & "")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Counts ownership rows for one workflow object; the caller reads a single scalar, and 0 means
    ''' the object has no ownership record at all.
    ''' </summary>
    Friend Function dbCmdSelectCountWorkflowTitularidadObjetos(ByVal iIdObjetoWorkflow As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(295)
            oSQL.Append("SELECT count(id_objeto_unico_workflow) " & " ")
            oSQL.Append(" FROM Workflow_Titularidad_Objetos")
            oSQL.Append(" WHERE id_objeto_unico_workflow = " & iIdObjetoWorkflow)

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function
    ''' <summary>
    ''' Returns the visador entity of each ownership row for the object. This can be several rows,
    ''' one per entity, or none, so a caller expecting one value must handle both cases.
    ''' </summary>
    Friend Function dbCmdSelectWorkflowTitularidadObjetoVisador(ByVal iIdObjetoWorkflow As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(295)
            oSQL.Append("SELECT id_entidad_visador ")
            oSQL.Append(" FROM Workflow_Titularidad_Objetos")
            oSQL.Append(" WHERE id_objeto_unico_workflow = " & iIdObjetoWorkflow)

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function
    ''' <summary>
    ''' Lists ownership rows for the documents of one expediente, together with each document's
    ''' visado date. Passing 0 as iIdDocumento drops the document filter and returns every document
    ''' in the expediente. The comma-separated FROM with join conditions in WHERE acts as inner
    ''' joins, so documents without an ownership row do not appear.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEnExpedienteWorkflowTitularidadObjetos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand


        Try
            oSQL = New System.Text.StringBuilder(295)
            oSQL.Append("SELECT d.Fecha_Visado,o.id_objeto_unico_workflow,o.id_entidad_visador,o.id_titular,o.fecha_inicial,o.fecha_final ")
            oSQL.Append(" FROM Workflow_Titularidad_Objetos o, documentos d, expedientes e")

            oSQL.Append(" WHERE e.id_Expediente = " & iIdExpediente)

            ' 0 is the only value treated as "all documents"; any other id, even one that does not
            ' exist, is applied as a filter and can yield no rows.
            If (iIdDocumento <> 0) Then
                oSQL.Append(" AND d.id_documento= " & iIdDocumento)
            End If

            oSQL.Append(" AND e.id_Expediente = d.id_Expediente  ")
            oSQL.Append(" AND d.id_objeto_unico_workflow = o.id_objeto_unico_workflow  ")

            ' Ordering by document id groups each document's ownership rows together for a caller
            ' that walks them in sequence.
            oSQL.Append(" order by d.id_Documento  ")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Deletes the folder identified by both expediente and folder id; a folder id from another
    ''' expediente matches nothing.
    ''' </summary>
    Friend Function dbCmdDeleteCarpeta(ByVal iIdExpediente As Integer, ByVal iIdCarpeta As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(300)
            oSQL.Append("DELETE ")
            oSQL.Append("FROM Carpetas ")
            oSQL.Append("WHERE id_expediente = " & Database.DBCentral.QueryLiteral.FromNumber(iIdExpediente) & " ")
            oSQL.Append(" AND id_carpeta = " & Database.DBCentral.QueryLiteral.FromNumber(iIdCarpeta) & " ")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Chooses the query variant from the current provider: SQL Server gets the variant that also
    ''' returns fecha_final, and every other provider gets the OleDB variant that returns only Ruta.
    ''' Callers must therefore read columns by name and not expect fecha_final outside SQL Server.
    ''' </summary>
    Friend Function dbCmdSelectArchivos(ByVal sRutaLike As String) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            Dim iTipo As Integer = Database.DBCentral.CurrentDBProvider
            If (iTipo = Database.SupportedDBProviders.SqlServer) Then
                ' Sql
                dbCmdReturn = dbCmdSelectArchivosSqlServer(sRutaLike)
            Else
                dbCmdReturn = dbCmdSelectArchivosOleDB(sRutaLike)
            End If
        Catch exc As Exception
            ' A failure inside either variant is already logged there and arrives here as
            ' LogSavedException, which this catch logs again before throwing a new one.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Returns the ruta of files whose structure is still open, meaning its fecha_final is null. An
    ''' optional substring filter wraps sRutaLike with wildcards on both sides, so "planos" matches
    ''' any path containing that text; an empty string returns every open file.
    ''' </summary>
    Friend Function dbCmdSelectArchivosOleDB(ByVal sRutaLike As String) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(376)
            oSQL.Append("SELECT Ruta ")
            oSQL.Append("FROM estructura_documental ")
            oSQL.Append("INNER JOIN ( archivos ")
            oSQL.Append("INNER JOIN estructura_documental_archivos ON archivos.id_archivo = estructura_documental_archivos.id_archivo ")
            oSQL.Append(") ON estructura_documental.id_estructura = estructura_documental_archivos.id_estructura ")

            oSQL.Append("WHERE  estructura_documental.fecha_final  IS NULL  ")
            ' The LIKE condition is appended only for a non-empty filter, keeping the WHERE clause
            ' valid with just the open-structure test.
            If (sRutaLike <> "") Then
                oSQL.Append(" AND  ruta   LIKE " & Database.DBCentral.QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Any, sRutaLike, QueryLiteral.WildCard.Any) & " ")
            End If
            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Same query as the OleDB variant but also selects fecha_final. The WHERE clause keeps only
    ''' rows where that column is null, so it is null in every returned row.
    ''' </summary>
    Friend Function dbCmdSelectArchivosSqlServer(ByVal sRutaLike As String) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand
        Try
            oSQL = New System.Text.StringBuilder(376)
            oSQL.Append("SELECT archivos.ruta , estructura_documental.fecha_final ")
            oSQL.Append("FROM estructura_documental ")
            oSQL.Append("INNER JOIN ( archivos ")
            oSQL.Append("INNER JOIN estructura_documental_archivos ON archivos.id_archivo = estructura_documental_archivos.id_archivo ")
            oSQL.Append(") ON estructura_documental.id_estructura = estructura_documental_archivos.id_estructura ")

            oSQL.Append("WHERE  estructura_documental.fecha_final  IS NULL  ")
            If (sRutaLike <> "") Then
                oSQL.Append(" AND  ruta   LIKE " & Database.DBCentral.QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Any, sRutaLike, QueryLiteral.WildCard.Any) & " ")
            End If
            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function

    ''' <summary>
    ''' Looks up the work type for one document-title type; an unknown id returns no rows rather
    ''' than an error.
    ''' </summary>
    Friend Function dbCmdSelectTiposDocumentosTitulosIdTrabajo(ByVal iIdTipoDocumentoTitulo As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand

        Try
            oSQL = New System.Text.StringBuilder(177)
            oSQL.Append("SELECT id_tipo_trabajo ")
            oSQL.Append("FROM tipos_documentos_titulos ")
            oSQL.Append("WHERE id_tipo_documento_titulo = " & iIdTipoDocumentoTitulo & " ")
            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function
    ''' <summary>
    ''' Returns the price for a document-title type under one calculation version. The Byte version
    ''' is written as its number, 0 to 255, and a missing pair returns no rows.
    ''' </summary>
    Friend Function dbCmdSelectTiposDocumentosTitulosPrecioValor(ByVal iIdTipoDocumentoTitulo As Integer, ByVal iIdVersionCalculo As Byte) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand

        Try
            oSQL = New System.Text.StringBuilder(177)
            oSQL.Append("SELECT precio ")
            oSQL.Append("FROM tipos_documentos_titulos_Complejidad_Valores ")
            oSQL.Append("WHERE id_tipo_documento_titulo = " & iIdTipoDocumentoTitulo & " ")
            oSQL.Append(" AND id_version = " & iIdVersionCalculo & " ")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function
    ''' <summary>
    ''' Reads the difficulty value for one document-title type from the same table used by the
    ''' work-type lookup.
    ''' </summary>
    Friend Function dbCmdSelectTiposDocumentosTitulosDificultadValor(ByVal iIdTipoDocumentoTitulo As Integer) As System.Data.IDbCommand
        Dim oSQL As System.Text.StringBuilder = Nothing
        Dim dbCmdReturn As System.Data.IDbCommand

        Try
            oSQL = New System.Text.StringBuilder(177)
            oSQL.Append("SELECT dificultad ")
            oSQL.Append("FROM tipos_documentos_titulos ")
            oSQL.Append("WHERE id_tipo_documento_titulo = " & iIdTipoDocumentoTitulo & " ")

            dbCmdReturn = Database.DBCentral.NewCommand(oSQL.ToString())
        Catch exc As Exception
            If Not dbCmdReturn Is Nothing Then
                dbCmdReturn.Dispose()
                dbCmdReturn = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(exc)
            Throw New Generic.Log.LogSavedException
        Finally
            oSQL = Nothing
        End Try
        Return dbCmdReturn
    End Function


#End Region

End Module
