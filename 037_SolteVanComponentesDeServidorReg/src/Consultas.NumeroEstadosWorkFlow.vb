' Builds, without running, SQL commands on the "DBCentral" database that list, count or close
' document workflow and document-state records. Most functions append fixed joins to a
' StringBuilder, then add each optional filter only when its argument carries a value (a Number
' that is not IsNothing, a non-empty date string, an id other than -1 or 0, an array that is not
' Nothing), and pass the text to NewCommand; the caller executes and owns the returned IDbCommand.
' An open record is always one whose fecha_final IS NULL. The builders and provider wrappers log
' any exception through LogServer and throw LogSavedException in its place. The short count
' overloads forward to the seven-argument dbCmdSelectNumeroEstadosWorkFlowDocumentos, and
' dbCmdSelectEstadosDocumentos picks a builder by database provider.
Imports System
Imports System.Text
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log

Partial Public Module Consultas


    ''' <summary>
    ''' Selects id_concepto for documents whose workflow process row for iEstadoWorkflow is still
    ''' open. Concepts are joined by Id_Expediente, not by document, and there is no DISTINCT, so a
    ''' concept is returned once for each matching document in its expediente. For example, two open
    ''' documents in one expediente with three concepts give six rows.
    ''' </summary>
    Friend Function dbCmdSelectEfectosVisadoDeDocumentosEnEstadosWorkFlow( _
                                        ByVal iEstadoWorkflow As Constantes.EstadosWorkflow _
                                        , ByVal iIdDelegacion As Generic.ServiceComponents.Number _
                                        , ByVal sdtFechaEntradaInicial As String _
                                        , ByVal sdtFechaEntradaFinal As String _
                                        ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder
        ' Starting from Nothing lets the Catch block tell whether a command had already been
        ' assigned before the failure.
        dbCmdSelectEfectosVisadoDeDocumentosEnEstadosWorkFlow = Nothing
        Try
            ' 571 is only the initial capacity; the text grows past it when optional filters are
            ' added.
            sbSql = New StringBuilder(571)
            sbSql.Append("Select id_concepto ")
            sbSql.Append(" FROM         WORKFLOW_Procesos_Objetos INNER JOIN ")
            sbSql.Append(" Documentos On WORKFLOW_Procesos_Objetos.Id_Objeto = Documentos.Id_Objeto_Unico_WorkFlow INNER JOIN ")
            sbSql.Append(" Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            sbSql.Append(" Conceptos_Economicos_Visado On Documentos.Id_Expediente = Conceptos_Economicos_Visado.Id_Expediente ")
            sbSql.Append("WHERE ( workflow_procesos_objetos.fecha_final Is NULL ) ")
            sbSql.Append("And ( workflow_procesos_objetos.id_proceso = ")
            ' The enum is written into the SQL text as its integer value.
            sbSql.Append(CInt(iEstadoWorkflow))
            sbSql.Append(" ) ")
            ' The delegation filter is added only when the Number holds a value; otherwise
            ' documents from every delegation are counted.
            If Not iIdDelegacion.IsNothing Then
                sbSql.Append("And ( documentos.id_delegacion_tramite = ")
                sbSql.Append(iIdDelegacion.Value)
                sbSql.Append(" ) ")
            End If
            ' An empty string means no lower bound. CDate parses with the current culture, and a
            ' string it cannot read throws, which reaches the Catch and ends as LogSavedException.
            If sdtFechaEntradaInicial <> "" Then
                sbSql.Append("And (documentos.Fecha_entrada> = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaInicial)))
                sbSql.Append(" ) ")
            End If
            If sdtFechaEntradaFinal <> "" Then
                ' The upper bound converts Fecha_entrada to varchar style 103 (day/month/year) and
                ' back, dropping the time of day. A document entered in the afternoon of the final
                ' day then compares equal to that day's midnight literal and is still included.
                sbSql.Append("And ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaFinal)))
                sbSql.Append(" ) ")
            End If
            ' Rows come oldest entry first, with expediente and document id breaking ties.
            sbSql.Append(" Order by documentos.Fecha_Entrada,documentos.id_expediente ,documentos.id_documento")
            dbCmdSelectEfectosVisadoDeDocumentosEnEstadosWorkFlow = Database.Item("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            If Not dbCmdSelectEfectosVisadoDeDocumentosEnEstadosWorkFlow Is Nothing Then
                dbCmdSelectEfectosVisadoDeDocumentosEnEstadosWorkFlow.Dispose()
                dbCmdSelectEfectosVisadoDeDocumentosEnEstadosWorkFlow = Nothing
            End If
            ' Only the log keeps the original exception; callers receive a plain
            ' LogSavedException.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards to the full overload with no In/NotIn workflow lists and user entity 0, which that
    ''' overload treats as no holder filter.
    ''' </summary>
    Friend Function dbCmdSelectNumeroEstadosWorkFlowDocumentos( _
                                        ByVal iEstadoWorkflow As Constantes.EstadosWorkflow _
                                        , ByVal iIdDelegacion As Generic.ServiceComponents.Number _
                                        , ByVal sDtFechaEntradaInicial As String _
                                        , ByVal sDtFechaEntradaFinal As String _
                                        ) As System.Data.IDbCommand
        Return dbCmdSelectNumeroEstadosWorkFlowDocumentos(iEstadoWorkflow, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, 0)
    End Function

    ''' <summary>
    ''' Same as the overload above, but passes iIdEntidadUsuario through so the count can be
    ''' narrowed to one visador.
    ''' </summary>
    Friend Function dbCmdSelectNumeroEstadosWorkFlowDocumentos( _
                                        ByVal iEstadoWorkflow As Constantes.EstadosWorkflow _
                                        , ByVal iIdDelegacion As Generic.ServiceComponents.Number _
                                        , ByVal sDtFechaEntradaInicial As String _
                                        , ByVal sDtFechaEntradaFinal As String _
                                        , ByVal iIdEntidadUsuario As Integer _
                                        ) As System.Data.IDbCommand
        Return dbCmdSelectNumeroEstadosWorkFlowDocumentos(iEstadoWorkflow, Nothing, Nothing, iIdDelegacion, sDtFechaEntradaInicial, sDtFechaEntradaFinal, iIdEntidadUsuario)

    End Function


    ''' <summary>
    ''' Lists documents whose open state row is iEstado. Id -1 turns off the expediente or
    ''' delegation filter, and the optional arrays keep or drop documents by their other open
    ''' states. Documento_Codigo joins the expediente code and the document id with a comma.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosCuyoUltimoEstado( _
                                         ByVal iIdDelegacion As Integer _
                                        , ByVal iIdExpediente As Integer _
                                        , ByVal iEstado As Constantes.EstadosDocumento _
                                        , ByVal iEstadosIn() As Integer _
                                        , ByVal iEstadosNotIn() As Integer _
                                        , ByVal sDtFechaEstadoinicial As String _
                                        , ByVal sDtFechaEstadoFinal As String _
                                        ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder
        dbCmdSelectDocumentosCuyoUltimoEstado = Nothing
        Try
            sbSql = New StringBuilder(404)
            ' When TORNERA is False the column list uses convert(varchar) and also returns
            ' ultima_modificacion_usuario. When it is True the list uses CStr and omits that
            ' column, so readers of the result must not rely on it.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA _
            Then
                sbSql.Append("Select documentos.Id_Expediente, documentos.Id_Documento, Expediente_Codigo + ', '+convert(varchar,id_documento) as Documento_Codigo ,Documentos.Titulo, Descripcion, Estados_Documentos.Fecha_Inicial,Estados_Documentos.ultima_modificacion_usuario ")
            Else
                sbSql.Append("SELECT documentos.Id_Expediente, documentos.Id_Documento, Expedientes.Expediente_Codigo+','+CStr(Documentos.Id_Documento) AS Documento_Codigo ,Documentos.Titulo, Descripcion, Estados_Documentos.Fecha_Inicial ")
            End If
            sbSql.Append(" FROM (Expedientes INNER JOIN (Estados_Documentos INNER JOIN Documentos ON Estados_Documentos.Id_Objeto_Unico_WorkFlow = Documentos.Id_Objeto_Unico_WorkFlow) ")
            sbSql.Append(" ON Expedientes.Id_Expediente = Documentos.Id_Expediente) INNER JOIN TIPOS_Estados_Documento ON Estados_Documentos.Id_Estado_Documento = TIPOS_Estados_Documento.Id_Estado_Documento ")
            ' Only the current state row counts here; closed history rows of the same document are
            ' ignored.
            sbSql.Append("WHERE ( Estados_Documentos.fecha_final IS NULL ) AND ( Estados_Documentos.Id_Estado_Documento ")
            sbSql.Append("= ")
            sbSql.Append(CInt(iEstado))
            sbSql.Append(" ) ")
            ' -1 is the "no filter" value for both the expediente and the delegation ids.
            If iIdExpediente <> -1 Then
                sbSql.Append(" AND Expedientes.id_expediente= " & iIdExpediente.ToString)
            End If
            If iIdDelegacion <> -1 Then
                sbSql.Append(" AND documentos.id_delegacion_tramite= " & iIdDelegacion.ToString)
            End If
            ' The date filters apply to the date the current state began, using the same bounds as
            ' the entry-date filters above, including the time-stripping upper bound.
            If sDtFechaEstadoinicial <> "" Then
                sbSql.Append("AND (Estados_Documentos.Fecha_inicial> = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sDtFechaEstadoinicial)))
                sbSql.Append(" ) ")
            End If
            If sDtFechaEstadoFinal <> "" Then
                sbSql.Append("AND ( convert(datetime,convert(varchar,Estados_Documentos.Fecha_inicial,103))< = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sDtFechaEstadoFinal)))
                sbSql.Append(" ) ")
            End If
            ' One loop counter is shared by the In and the NotIn lists.
            Dim s As Integer
            ' Keeps only documents that also have an open state in iEstadosIn. The listed ids are
            ' joined with OR, so {3,5} gives "( ...Id_Estado_Documento = 3 OR
            ' ...Id_Estado_Documento = 5 )". A zero-length array appends an empty "( )", so pass
            ' Nothing to leave the filter out.
            If Not iEstadosIn Is Nothing Then
                sbSql.Append(" AND documentos.id_objeto_unico_workflow in ")
                sbSql.Append(" ( ")
                sbSql.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sbSql.Append("FROM Estados_Documentos ")
                sbSql.Append("INNER JOIN documentos ON Estados_Documentos.Id_Objeto_Unico_WorkFlow ")
                sbSql.Append("= documentos.id_objeto_unico_workflow ")
                sbSql.Append("WHERE ( Estados_Documentos.fecha_final IS NULL ) ")
                ' The subquery repeats only the expediente filter, which narrows its scan.
                ' Delegation and dates are enforced by the outer query.
                If iIdExpediente <> -1 Then
                    sbSql.Append(" AND documentos.id_expediente= " & iIdExpediente.ToString)
                End If
                sbSql.Append(" AND (")
                For s = 0 To iEstadosIn.Length - 1
                    If s <> 0 Then
                        sbSql.Append(" OR ")
                    End If
                    sbSql.Append(" Estados_Documentos.Id_Estado_Documento = " & iEstadosIn(s) & "  ")
                Next

                sbSql.Append(" )")
                sbSql.Append(" ) ")
            End If
            ' Removes documents that have any open state listed in iEstadosNotIn. The OR list is
            ' built the same way as for iEstadosIn above.
            If Not iEstadosNotIn Is Nothing Then
                sbSql.Append(" AND documentos.id_objeto_unico_workflow not in ")
                sbSql.Append(" ( ")
                sbSql.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sbSql.Append("FROM Estados_Documentos ")
                sbSql.Append("INNER JOIN documentos ON Estados_Documentos.id_objeto_unico_workflow ")
                sbSql.Append("= documentos.id_objeto_unico_workflow ")
                sbSql.Append("WHERE ( Estados_Documentos.fecha_final IS NULL ) ")
                If iIdExpediente <> -1 Then
                    sbSql.Append(" AND documentos.id_expediente= " & iIdExpediente.ToString)
                End If
                sbSql.Append(" AND (")

                For s = 0 To iEstadosNotIn.Length - 1
                    If s <> 0 Then
                        sbSql.Append(" OR ")
                    End If
                    sbSql.Append(" Estados_Documentos.Id_Estado_Documento = " & iEstadosNotIn(s) & "  ")
                Next

                sbSql.Append(" )")
                sbSql.Append(" ) ")
            End If
            ' Orders by expediente and then document so that rows of one expediente stay together.
            sbSql.Append(" order by documentos.Id_Expediente, documentos.Id_Documento ")
            dbCmdSelectDocumentosCuyoUltimoEstado = Database.Item("DBCentral").NewCommand(sbSql.ToString())

        Catch ex As Exception
            If Not dbCmdSelectDocumentosCuyoUltimoEstado Is Nothing Then
                dbCmdSelectDocumentosCuyoUltimoEstado.Dispose()
                dbCmdSelectDocumentosCuyoUltimoEstado = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Counts documents whose open workflow process row is iEstadoWorkflow. The holder and user
    ''' tables are LEFT OUTER joined so documents without a holder are still counted, but the count
    ''' is of joined rows: an object with two Titularidad rows counts twice.
    ''' </summary>
    Friend Function dbCmdSelectNumeroEstadosWorkFlowDocumentos( _
                                        ByVal iEstadoWorkflow As Constantes.EstadosWorkflow _
                                        , ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow _
                                        , ByVal iEstadosWorkflowNotIn() As Constantes.EstadosWorkflow _
                                        , ByVal iIdDelegacion As Generic.ServiceComponents.Number _
                                        , ByVal sDtFechaEntradaInicial As String _
                                        , ByVal sDtFechaEntradaFinal As String _
                                        , ByVal iIdEntidadUsuario As Integer _
                                        ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder
        dbCmdSelectNumeroEstadosWorkFlowDocumentos = Nothing
        Try
            sbSql = New StringBuilder(404)
            sbSql.Append("SELECT count ( documentos.id_documento ) AS numero ")
            sbSql.Append("FROM workflow_procesos_objetos ")
            sbSql.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
            sbSql.Append("= documentos.id_objeto_unico_workflow ")
            sbSql.Append("INNER JOIN expedientes ON documentos.id_expediente ")
            sbSql.Append("= expedientes.id_expediente ")

            sbSql.Append(" LEFT OUTER JOIN WORKFLOW_Titularidad_Objetos ON ")
            sbSql.Append(" WORKFLOW_Procesos_Objetos.Id_Objeto = WORKFLOW_Titularidad_Objetos.Id_Objeto_Unico_Workflow ")

            sbSql.Append(" LEFT OUTER Join SEG_Usuarios ON ")
            sbSql.Append(" WORKFLOW_Titularidad_Objetos.Id_entidad_visador = SEG_Usuarios.Id_Entidad ")

            ' Unlike dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos, only the still-open
            ' process row is matched.
            sbSql.Append("WHERE ( workflow_procesos_objetos.fecha_final IS NULL ) AND ( workflow_procesos_objetos.id_proceso ")
            sbSql.Append("= ")
            sbSql.Append(CInt(iEstadoWorkflow))
            sbSql.Append(" ) ")
            If Not iIdDelegacion.IsNothing Then
                sbSql.Append("AND ( documentos.id_delegacion_tramite = ")
                sbSql.Append(iIdDelegacion.Value)
                sbSql.Append(" ) ")
            End If
            If sDtFechaEntradaInicial <> "" Then
                sbSql.Append("AND (documentos.Fecha_entrada> = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sDtFechaEntradaInicial)))
                sbSql.Append(" ) ")
            End If
            If sDtFechaEntradaFinal <> "" Then
                sbSql.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sDtFechaEntradaFinal)))
                sbSql.Append(" ) ")
            End If
            Dim s As Integer
            ' The subquery requires fecha_final IS NOT NULL, so it keeps documents that have
            ' already finished at least one listed process, not documents that are in one now.
            If Not iEstadosWorkflowIn Is Nothing Then
                sbSql.Append(" AND documentos.id_objeto_unico_workflow in ")
                sbSql.Append(" ( ")
                sbSql.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sbSql.Append("FROM workflow_procesos_objetos ")
                sbSql.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
                sbSql.Append("= documentos.id_objeto_unico_workflow ")
                sbSql.Append("WHERE ( workflow_procesos_objetos.fecha_final IS not NULL ) ")
                sbSql.Append(" AND (")
                For s = 0 To iEstadosWorkflowIn.Length - 1
                    If s <> 0 Then
                        sbSql.Append(" OR ")
                    End If
                    ' Each workflow enum is written as its integer id, and the ids are joined with
                    ' OR.
                    sbSql.Append(" workflow_procesos_objetos.ID_Proceso = " & CInt(iEstadosWorkflowIn(s)) & "  ")
                Next

                sbSql.Append(" )")
                sbSql.Append(" ) ")
            End If
            ' Removes documents that ever completed any listed process. An empty array yields an
            ' empty "( )" in the same way as the In list.
            If Not iEstadosWorkflowNotIn Is Nothing Then
                sbSql.Append(" AND documentos.id_objeto_unico_workflow not in ")
                sbSql.Append(" ( ")
                sbSql.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sbSql.Append("FROM workflow_procesos_objetos ")
                sbSql.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
                sbSql.Append("= documentos.id_objeto_unico_workflow ")
                sbSql.Append("WHERE ( workflow_procesos_objetos.fecha_final IS not NULL ) ")
                sbSql.Append(" AND (")

                For s = 0 To iEstadosWorkflowNotIn.Length - 1
                    If s <> 0 Then
                        sbSql.Append(" OR ")
                    End If
                    sbSql.Append(" workflow_procesos_objetos.ID_Proceso = " & CInt(iEstadosWorkflowNotIn(s)) & "  ")
                Next

                sbSql.Append(" )")
                sbSql.Append(" ) ")
            End If
            ' 0 means no holder filter. A non-zero id also removes the rows the LEFT JOIN left
            ' with NULL holder columns, so only documents held by that visador remain.
            If iIdEntidadUsuario <> 0 Then
                sbSql.Append(" AND WORKFLOW_Titularidad_Objetos.Id_entidad_visador= " & iIdEntidadUsuario.ToString)
            End If
            dbCmdSelectNumeroEstadosWorkFlowDocumentos = Database.Item("DBCentral").NewCommand(sbSql.ToString())

        Catch ex As Exception
            If Not dbCmdSelectNumeroEstadosWorkFlowDocumentos Is Nothing Then
                dbCmdSelectNumeroEstadosWorkFlowDocumentos.Dispose()
                dbCmdSelectNumeroEstadosWorkFlowDocumentos = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts process rows for iEstadoWorkflow without requiring fecha_final IS NULL, so open and
    ''' finished rows are both counted. A document that passed through the process twice adds two.
    ''' There are no In/NotIn lists here.
    ''' </summary>
    Friend Function dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos( _
                                       ByVal iEstadoWorkflow As Constantes.EstadosWorkflow _
                                       , ByVal iIdDelegacion As Generic.ServiceComponents.Number _
                                        , ByVal sDtFechaEntradaInicial As String _
                                        , ByVal sDtFechaEntradaFinal As String _
                                        , ByVal iidEntidadUsuario As Integer _
                                       ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder
        dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos = Nothing
        Try
            sbSql = New StringBuilder(404)
            sbSql.Append("SELECT count ( documentos.id_documento ) AS numero ")
            sbSql.Append("FROM workflow_procesos_objetos ")
            sbSql.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
            sbSql.Append("= documentos.id_objeto_unico_workflow ")
            sbSql.Append("INNER JOIN expedientes ON documentos.id_expediente ")
            sbSql.Append("= expedientes.id_expediente ")

            sbSql.Append(" LEFT OUTER JOIN WORKFLOW_Titularidad_Objetos ON ")
            sbSql.Append(" WORKFLOW_Procesos_Objetos.Id_Objeto = WORKFLOW_Titularidad_Objetos.Id_Objeto_Unico_Workflow ")

            sbSql.Append(" LEFT OUTER Join SEG_Usuarios ON ")
            sbSql.Append(" WORKFLOW_Titularidad_Objetos.Id_entidad_visador = SEG_Usuarios.Id_Entidad ")

            sbSql.Append("WHERE ( workflow_procesos_objetos.id_proceso = ")
            ' Here the process id goes through QueryLiteral.FromNumber instead of being appended
            ' as a raw integer.
            sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(CInt(iEstadoWorkflow)))
            sbSql.Append(" ) ")
            If Not iIdDelegacion.IsNothing Then
                sbSql.Append("AND ( documentos.id_delegacion_tramite = ")
                sbSql.Append(iIdDelegacion.Value)
                sbSql.Append(" ) ")
            End If
            If sDtFechaEntradaInicial <> "" Then
                sbSql.Append("AND ( documentos.Fecha_entrada> = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sDtFechaEntradaInicial)))
                sbSql.Append(" ) ")
            End If
            If sDtFechaEntradaFinal <> "" Then
                sbSql.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(sDtFechaEntradaFinal)))
                sbSql.Append(" ) ")
            End If
            ' A non-zero entity id limits the count to that visador, as in the open-state count.
            If iidEntidadUsuario <> 0 Then
                sbSql.Append(" AND WORKFLOW_Titularidad_Objetos.Id_entidad_visador= " & iidEntidadUsuario.ToString)
            End If
            dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos = Database.Item("DBCentral").NewCommand(sbSql.ToString())

        Catch ex As Exception
            If Not dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos Is Nothing Then
                dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos.Dispose()
                dbCmdSelectNumeroEstadosFinalesWorkFlowDocumentos = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists the title, ids and expediente code of every document whose open state row is
    ''' iEstadoDocumento. There is no ORDER BY, so the database decides the row order.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosConEstado( _
                                       ByVal iEstadoDocumento As Constantes.EstadosDocumento _
                                        ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder
        dbCmdSelectDocumentosConEstado = Nothing
        Try
            sbSql = New StringBuilder(538)
            sbSql.Append("SELECT DOCUMENTOS.TITULO AS TITULO ")
            sbSql.Append(", DOCUMENTOS.ID_DOCUMENTO as id_Documento")
            sbSql.Append(", DOCUMENTOS.ID_EXPEDIENTE as id_expediente")
            sbSql.Append(", EXPEDIENTES.EXPEDIENTE_CODIGO as EXpediente_Codigo ")
            sbSql.Append("FROM ")
            sbSql.Append("ESTADOS_DOCUMENTOS INNER JOIN DOCUMENTOS ON ")
            sbSql.Append("ESTADOS_DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW = DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW ")
            sbSql.Append("INNER JOIN EXPEDIENTES ON DOCUMENTOS.ID_EXPEDIENTE = EXPEDIENTES.ID_EXPEDIENTE ")
            sbSql.Append("WHERE ")
            sbSql.Append("( ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            sbSql.Append(CInt(iEstadoDocumento))
            sbSql.Append(") AND (ESTADOS_DOCUMENTOS.FECHA_FINAL IS NULL) ")
            dbCmdSelectDocumentosConEstado = Database.Item("DBCentral").NewCommand(sbSql.ToString())

        Catch ex As Exception
            If Not dbCmdSelectDocumentosConEstado Is Nothing Then
                dbCmdSelectDocumentosConEstado.Dispose()
                dbCmdSelectDocumentosConEstado = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Uses the same joins and WHERE as dbCmdSelectDocumentosConEstado, so its numero matches the
    ''' number of rows that query returns.
    ''' </summary>
    Friend Function dbCmdSelectNumeroDocumentosConEstado( _
                                       ByVal iEstadoDocumento As Constantes.EstadosDocumento _
                                        ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder
        dbCmdSelectNumeroDocumentosConEstado = Nothing
        Try
            sbSql = New StringBuilder(538)
            sbSql.Append("SELECT count(DOCUMENTOS.ID_DOCUMENTO) as numero")
            sbSql.Append(" FROM ")
            sbSql.Append("ESTADOS_DOCUMENTOS INNER JOIN DOCUMENTOS ON ")
            sbSql.Append("ESTADOS_DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW = DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW ")
            sbSql.Append("INNER JOIN EXPEDIENTES ON DOCUMENTOS.ID_EXPEDIENTE = EXPEDIENTES.ID_EXPEDIENTE ")
            sbSql.Append("WHERE ")
            sbSql.Append("( ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            sbSql.Append(CInt(iEstadoDocumento))
            sbSql.Append(") AND (ESTADOS_DOCUMENTOS.FECHA_FINAL IS NULL)")
            dbCmdSelectNumeroDocumentosConEstado = Database.Item("DBCentral").NewCommand(sbSql.ToString())

        Catch ex As Exception
            If Not dbCmdSelectNumeroDocumentosConEstado Is Nothing Then
                dbCmdSelectNumeroDocumentosConEstado.Dispose()
                dbCmdSelectNumeroDocumentosConEstado = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Closes the open row of one state for one workflow object by stamping FECHA_FINAL. Because of
    ''' "FECHA_FINAL IS NULL", running it again changes no rows, and earlier closed rows of the same
    ''' state keep their dates.
    ''' </summary>
    Public Function dbCmdUpdateFechaEstadosDocumentos( _
                    ByVal iEstadoDocumento As Constantes.EstadosDocumento _
                    , ByVal iIdObjetoWorkflow As Integer _
                    , ByVal oAuditValues() As Object _
                    ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder
        dbCmdUpdateFechaEstadosDocumentos = Nothing
        Try
            Dim sAuditColumnsUpdate As String
            sAuditColumnsUpdate = ""
            ' Audit columns are set only when the Audit module reports them present. The text it
            ' returns is spliced directly after the FECHA_FINAL value, so it must bring its own
            ' separators.
            If Audit.IsAuditColumnsPresent Then
                sAuditColumnsUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sbSql = New StringBuilder
            sbSql.Append("UPDATE ESTADOS_DOCUMENTOS ")
            ' Now is read from the local clock when the command is built, not when the database
            ' runs it.
            sbSql.Append("SET FECHA_FINAL = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSql.Append(sAuditColumnsUpdate)
            sbSql.Append("WHERE ")
            sbSql.Append(" ID_ESTADO_DOCUMENTO = " & CInt(iEstadoDocumento))
            sbSql.Append(" AND Id_Objeto_Unico_WorkFlow = " & iIdObjetoWorkflow)
            sbSql.Append(" AND FECHA_FINAL IS NULL ")
            dbCmdUpdateFechaEstadosDocumentos = Database.Item("DBCentral").NewCommand(sbSql.ToString())
        Catch ex As Exception
            If Not dbCmdUpdateFechaEstadosDocumentos Is Nothing Then
                dbCmdUpdateFechaEstadosDocumentos.Dispose()
                dbCmdUpdateFechaEstadosDocumentos = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the open states of one document. With bDevolverDatos False it returns the count of
    ''' distinct matching state ids as NUMERO; with True it returns the distinct Estados_Documentos
    ''' rows. bChequearEstadosHijos also matches state types whose parent is a listed state.
    ''' </summary>
    Private Function dbCmdSelectEstadosDocumentosSQLServer( _
                             ByVal iIdExpediente As Integer _
                             , ByVal iIdDocumento As Integer _
                             , ByVal aEstados() As Constantes.EstadosDocumento _
                             , ByVal bChequearEstadosHijos As Boolean _
                             , ByVal bDevolverDatos As Boolean _
                            ) As System.Data.IDbCommand
        Dim sbSql As StringBuilder

        Try
            sbSql = New StringBuilder(550)
            If Not bDevolverDatos _
            Then
                sbSql.Append("SELECT COUNT ( DISTINCT ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO ) AS NUMERO FROM ")
            Else
                sbSql.Append("SELECT  DISTINCT ESTADOS_DOCUMENTOS.*  FROM ")
            End If

            sbSql.Append("ESTADOS_DOCUMENTOS INNER JOIN ")
            sbSql.Append("DOCUMENTOS ON ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow ")
            sbSql.Append("INNER JOIN TIPOS_ESTADOS_DOCUMENTO ON ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            sbSql.Append("TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO ")
            sbSql.Append("WHERE ")
            ' Both ids are required here; unlike the -1 convention above, there is no value that
            ' turns these filters off.
            sbSql.Append(" ( DOCUMENTOS.ID_EXPEDIENTE = " & iIdExpediente & ")")
            sbSql.Append(" AND ( DOCUMENTOS.ID_DOCUMENTO = " & iIdDocumento & ")")
            sbSql.Append(" AND ( ESTADOS_DOCUMENTOs.FECHA_FINAL IS NULL ) ")
            sbSql.Append(" AND ( ")
            Dim i As Integer
            ' aEstados must not be Nothing, because reading Length on Nothing throws and ends as
            ' LogSavedException. A zero-length array leaves an empty "( )".
            For i = 0 To aEstados.Length - 1
                If i > 0 Then
                    sbSql.Append(" OR ")
                End If
                If bChequearEstadosHijos Then
                    ' With child checking, {4} gives "( ...ID_ESTADO_DOCUMENTO_PADRE = 4 OR
                    ' ...ID_ESTADO_DOCUMENTO = 4 )", which matches state 4 and every state type
                    ' whose parent is 4.
                    sbSql.Append("( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE = " & CInt(aEstados(i)) & "  ")
                    sbSql.Append("OR TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & CInt(aEstados(i)) & " ) ")
                Else
                    sbSql.Append("  ( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & CInt(aEstados(i)) & " ) ")
                End If
            Next
            sbSql.Append(" )  ")
            dbCmdSelectEstadosDocumentosSQLServer = Database.Item("DBCentral").NewCommand(sbSql.ToString())

        Catch ex As Exception
            If Not dbCmdSelectEstadosDocumentosSQLServer Is Nothing Then
                dbCmdSelectEstadosDocumentosSQLServer.Dispose()
                dbCmdSelectEstadosDocumentosSQLServer = Nothing
            End If
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Count-mode shortcut: it passes bDevolverDatos False, so the command returns NUMERO. If the
    ''' inner call already threw LogSavedException, this Catch logs that exception as well and
    ''' throws a new one.
    ''' </summary>
    Private Function dbCmdSelectEstadosDocumentosSQLServer( _
                                            ByVal iIdExpediente As Integer _
                                            , ByVal iIdDocumento As Integer _
                                            , ByVal aEstados() As Constantes.EstadosDocumento _
                                            , ByVal bChequearEstadosHijos As Boolean _
                                           ) As System.Data.IDbCommand
        Try
            Return dbCmdSelectEstadosDocumentosSQLServer(iIdExpediente, iIdDocumento, aEstados, bChequearEstadosHijos, False)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
    ''' <summary>
    ''' OleDb counterpart of the shortcut above. It forwards to the five-argument OleDb overload
    ''' with bDevolverDatos False.
    ''' </summary>
    Private Function dbCmdSelectEstadosDocumentosOleDb( _
                                       ByVal iIdExpediente As Integer _
                                      , ByVal iIdDocumento As Integer _
                                      , ByVal aEstados() As Constantes.EstadosDocumento _
                                      , ByVal bChequearEstadosHijos As Boolean _
                                      ) As System.Data.IDbCommand
        Try
            Return dbCmdSelectEstadosDocumentosOleDb(iIdExpediente, iIdDocumento, aEstados, bChequearEstadosHijos, False)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Always asks for count mode and exact states (no child states). The result is a command
    ''' returning the number of distinct open states of the document that appear in aEstados.
    ''' </summary>
    Friend Function dbCmdSelectEstadosDocumentos( _
                                            ByVal iIdExpediente As Integer _
                                          , ByVal iIdDocumento As Integer _
                                          , ByVal aEstados() As Constantes.EstadosDocumento _
                                         ) As System.Data.IDbCommand
        Try
            ' SqlServer uses the SQL Server builder; every other provider reported by DBCentral
            ' goes to the OleDb builder.
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectEstadosDocumentosSQLServer(iIdExpediente, iIdDocumento, aEstados, False)
            Else
                Return dbCmdSelectEstadosDocumentosOleDb(iIdExpediente, iIdDocumento, aEstados, False)
            End If

        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
End Module
