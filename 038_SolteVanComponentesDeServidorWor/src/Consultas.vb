' Builds the SQL commands for DBCentral that the workflow classes run: a lookup of a document
' type's automatic-step flags, a listing of documents with an open workflow process row filtered
' by processing mark and optional entry dates, and an update of that mark. Numbers and dates enter
' the text through the database's QueryLiteral helpers, and each function returns a new command
' without executing it. On failure, each one logs the error and throws LogSavedException.
Imports System.Text
Imports Generic.Databases.Database
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Module Consultas

    ''' <summary>
    ''' Joins the document to its title type by id_tipo_documento_titulo and returns that type's
    ''' flag columns for one workflow object; the result has no row when no document has that id.
    ''' </summary>
    Public Function dbCmdSelectTransicionesAutomaticasTipoDocumento(ByVal iIdObjetoUnicoWorkFlow As Integer) As IDbCommand

        Dim sbSQL As StringBuilder
        Try
            ' Initial capacity only; the builder grows if the text is longer.
            sbSQL = New StringBuilder(303)
            sbSQL.Append("SELECT tdt.barema , tdt.visa , tdt.devenga , tdt.sella, tdt.genera_copias, tdt.genera_certificado,tdt.avisos_economicos ")
            sbSQL.Append("FROM tipos_documentos_titulos AS tdt , documentos AS doc ")
            sbSQL.Append("WHERE doc.id_tipo_documento_titulo = tdt.id_tipo_documento_titulo AND ")
            sbSQL.Append("DOC.ID_OBJETO_UNICO_WORKFLOW = ")
            sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoWorkFlow))
            sbSQL.Append(" ")
            Return Database.Item("DBCentral").NewCommand(sbSQL.ToString())
        Catch ex As Exception
            If Not dbCmdSelectTransicionesAutomaticasTipoDocumento Is Nothing Then dbCmdSelectTransicionesAutomaticasTipoDocumento.Dispose() : dbCmdSelectTransicionesAutomaticasTipoDocumento = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' An empty string for either date means no bound on that side; the one-argument overload
    ''' passes both as empty.
    ''' </summary>
    Public Function dbCmdSelectDocumentosEnProceso(ByVal iProcesar As Integer, ByVal sdtFechaEntradaInicial As String, ByVal sdtFechaEntradaFinal As String) As IDbCommand

        Dim sbSQL As StringBuilder
        Try
            sbSQL = New StringBuilder(1680)
            ' Documento_Codigo joins the file code, a comma and space, and the document id, so
            ' code ABC and id 7 give 'ABC, 7'. The ORDER BY sorts on this text, so 'ABC, 10' comes
            ' before 'ABC, 7'.
            sbSQL.Append("SELECT documentos.id_objeto_unico_workflow , expedientes.expediente_codigo ")
            sbSQL.Append("+  ")
            sbSQL.Append("', '")
            sbSQL.Append("+ CONVERT ( varchar , documentos.id_documento ) AS Documento_Codigo , ")
            sbSQL.Append("documentos.Titulo , estados_documentos.Fecha_Inicial,estados_documentos.Id_Estado_Documento ")
            sbSQL.Append(", workflow_procesos_objetos.Id_Proceso , workflow_procesos.Nombre_Proceso ")
            sbSQL.Append(", documentos.id_expediente , documentos.id_documento ")
            sbSQL.Append("FROM expedientes ")
            sbSQL.Append("INNER JOIN documentos ON expedientes.id_expediente ")
            sbSQL.Append("= documentos.id_expediente ")
            ' The join chain goes from the document to its state rows, the state type, the
            ' configuration row mapping that state to a process, the process, and the
            ' process-object row matching both process and document. A document can therefore
            ' appear on several rows, one per matching combination.
            sbSQL.Append("INNER JOIN estados_documentos ON documentos.id_objeto_unico_workflow ")
            sbSQL.Append("= estados_documentos.id_objeto_unico_workflow ")
            sbSQL.Append("INNER JOIN tipos_estados_documento ON estados_documentos.id_estado_documento ")
            sbSQL.Append("= tipos_estados_documento.id_estado_documento ")
            sbSQL.Append("INNER JOIN configuracion_procesos_estados_de_negocio ")
            sbSQL.Append("ON tipos_estados_documento.id_estado_documento ")
            sbSQL.Append("= configuracion_procesos_estados_de_negocio.id_estado_unico ")
            sbSQL.Append("INNER JOIN workflow_procesos ON configuracion_procesos_estados_de_negocio.id_proceso ")
            sbSQL.Append("= workflow_procesos.id_proceso ")
            sbSQL.Append("INNER JOIN workflow_procesos_objetos ON workflow_procesos.id_proceso ")
            sbSQL.Append("= workflow_procesos_objetos.id_proceso AND documentos.id_objeto_unico_workflow ")
            sbSQL.Append("= workflow_procesos_objetos.id_objeto ")
            ' Keeps only open process-object rows (no fecha_final) with the requested procesar
            ' value, and only top-level state types (no parent state).
            sbSQL.Append("WHERE ( workflow_procesos_objetos.fecha_final IS NULL ) AND ( workflow_procesos_objetos.procesar ")
            sbSQL.Append("= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iProcesar) & " ")
            sbSQL.Append(") AND ( tipos_estados_documento.id_estado_documento_padre ")
            sbSQL.Append("IS NULL ) ")
            If sdtFechaEntradaInicial <> "" Then
                ' Style 103 renders the entry date as dd/mm/yyyy without time, and converting back
                ' gives midnight of that day. Both bounds therefore compare whole days and are
                ' inclusive: an entry at 15:00 on the final day still matches.
                sbSQL.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))> = ")
                ' CDate parses the string with the current culture before it becomes a date
                ' literal.
                sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaInicial)))
                sbSQL.Append(" ) ")
            End If

            If sdtFechaEntradaFinal <> "" Then
                sbSQL.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaFinal)))
                sbSQL.Append(" ) ")

            End If
            sbSQL.Append("ORDER BY Documento_codigo ")
            Return Database.Item("DBCentral").NewCommand(sbSQL.ToString())
        Catch ex As Exception
            If Not dbCmdSelectDocumentosEnProceso Is Nothing Then dbCmdSelectDocumentosEnProceso.Dispose() : dbCmdSelectDocumentosEnProceso = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Lists documents with no date filter; DameDocsFueraDeWorkflow uses it with NoProcesables.
    ''' </summary>
    Public Function dbCmdSelectDocumentosEnProceso(ByVal iprocesar As Integer) As IDbCommand
        Try
            Return dbCmdSelectDocumentosEnProceso(iprocesar, "", "")
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function


    Public Function dbCmdUpdateCambiarEstadoProcesamientoDoc(ByVal iIdObjeto As Integer, ByVal iIdProceso As Integer, ByVal iProcesar As Integer, ByVal oAuditValues() As Object) As IDbCommand

        Dim sbSQL As StringBuilder
        Dim sSQLAudit As String

        Try
            sSQLAudit = ""
            ' Audit columns are added to the SET list only when the table has them, filled from
            ' oAuditValues.
            If Audit.IsAuditColumnsPresent Then sSQLAudit = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            sbSQL = New StringBuilder(400)
            sbSQL.Append("UPDATE workflow_procesos_objetos SET procesar = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iProcesar) & " ")
            sbSQL.Append(" " & sSQLAudit & " ")
            sbSQL.Append("WHERE ( id_objeto = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjeto) & " ")
            sbSQL.Append(") AND ( id_proceso = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdProceso) & " ")
            ' Only the open row for this object and process is changed; rows with fecha_final set
            ' keep their mark.
            sbSQL.Append(") AND ( fecha_final IS NULL ) ")
            Return Database.Item("DBCentral").NewCommand(sbSQL.ToString())
        Catch ex As Exception
            If Not dbCmdUpdateCambiarEstadoProcesamientoDoc Is Nothing Then dbCmdUpdateCambiarEstadoProcesamientoDoc.Dispose() : dbCmdUpdateCambiarEstadoProcesamientoDoc = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSQL = Nothing
        End Try

    End Function

End Module
