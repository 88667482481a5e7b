' Builds SQL SELECT commands for the DBCentral database that list documents, or the collegiates
' and case files behind them, according to the state each document currently holds. Every function
' follows the same path. It starts a StringBuilder with a fixed SELECT and its joins, then adds
' the required filter on the open state row. Optional filters are added only when their argument
' differs from its sentinel (Nothing, an empty string, -1, 0 or a non-positive number), and an
' ORDER BY closes the text. Argument values go straight into the text: enum and integer values as
' numbers, and dates through CDate and then the database's QueryLiteral.FromDateTime. Each
' function returns a new IDbCommand without running it. On any exception it writes the error with
' SaveErrorInLogFile and throws a LogSavedException in its place, and no state is kept between
' calls.
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Text
Imports Generic.ServiceComponents
Partial Public Module Consultas
    ''' <summary>
    ''' Consulta para obtener los documentos titulo formulario en estado X 
    ''' </summary>
    ''' <param name="iEstadoWorkflow">Estado Workflow X</param>
    ''' <param name="iEstadosWorkflowIn">Lista estados intermedios en la consulta SQL</param>
    ''' <param name="iEstadosWorkflowNotIn">Lista estados intermedios en la consulta SQL</param>
    ''' <param name="iIdDelegacion">Id Delegacion</param>
    ''' <param name="sdtFechaEntradaInicial">Fecha Entrada Inicial</param>
    ''' <param name="sdtFechaEntradaFinal">Data Entrada Final</param>
    ''' <param name="iIdExpediente">Id Expediente</param>
    ''' <param name="iIdDocumento">id Documento </param>
    ''' <returns>Comando</returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectEstadosWorkFlowDocumento(ByVal iEstadoWorkflow As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowIn As Constantes.EstadosWorkflow(), ByVal iEstadosWorkflowNotIn As Constantes.EstadosWorkflow(), ByVal iIdDelegacion As Generic.ServiceComponents.Number, ByVal sdtFechaEntradaInicial As String, ByVal sdtFechaEntradaFinal As String, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, iidEntidadUsuario As Integer) As System.Data.IDbCommand

        ' This overload also joins workflow ownership and users, so it can return
        ' id_nombre_usuario and, when iidEntidadUsuario is not 0, keep only the documents whose
        ' reviewer entity matches it.
        Dim sSQLCommand As Text.StringBuilder
        Try
            ' 571 is only the builder's starting capacity; the builder grows as filters are
            ' appended, so longer statements are not cut off.
            sSQLCommand = New Text.StringBuilder(571)
            ' Documento_Codigo joins the case file code, a comma and the document id; for example,
            ' code "A12" with document 3 gives "A12,3".
            sSQLCommand.Append("Select documentos.id_expediente ,documentos.id_documento, expedientes.Expediente_Codigo + ',' + convert(varchar,documentos.id_documento) as Documento_Codigo, documentos.titulo ")
            sSQLCommand.Append(", documentos.fecha_entrada, documentos.Fecha_Visado, id_nombre_usuario,  id_Delegacion_entrega ")
            sSQLCommand.Append("FROM workflow_procesos_objetos ")
            sSQLCommand.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
            sSQLCommand.Append("= documentos.id_objeto_unico_workflow ")
            sSQLCommand.Append("INNER JOIN expedientes ON documentos.id_expediente ")
            sSQLCommand.Append("= expedientes.id_expediente ")
            ' Outer joins keep documents that have no ownership or user row; for those documents
            ' the user columns come back NULL.
            sSQLCommand.Append(" LEFT OUTER JOIN WORKFLOW_Titularidad_Objetos ON ")
            sSQLCommand.Append(" WORKFLOW_Procesos_Objetos.Id_Objeto = WORKFLOW_Titularidad_Objetos.Id_Objeto_Unico_Workflow ")
            sSQLCommand.Append(" LEFT OUTER JOIN SEG_Usuarios ON ")
            sSQLCommand.Append(" WORKFLOW_Titularidad_Objetos.Id_entidad_visador = SEG_Usuarios.Id_Entidad ")
            ' A workflow row with no end date is the document's current step; rows with an end
            ' date are finished steps and are ignored here.
            sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS NULL ) ")
            sSQLCommand.Append("AND ( workflow_procesos_objetos.id_proceso = ")
            ' CInt writes the enum's numeric value into the SQL text, so the statement compares
            ' id_proceso with a plain number.
            sSQLCommand.Append(CInt(iEstadoWorkflow))
            sSQLCommand.Append(" ) ")

            ' The delegation filter is added only when the Number wrapper holds a value; otherwise
            ' every delegation passes.
            If Not iIdDelegacion.IsNothing Then
                sSQLCommand.Append("AND ( documentos.id_delegacion_tramite = ")
                sSQLCommand.Append(iIdDelegacion.Value)
                sSQLCommand.Append(" ) ")
            End If
            ' An empty string means no lower bound. A non-empty value that CDate cannot parse
            ' under the current culture throws, and the Catch block logs it.
            If sdtFechaEntradaInicial <> "" Then
                sSQLCommand.Append("AND (documentos.Fecha_entrada> = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaInicial)))
                sSQLCommand.Append(" ) ")
            End If

            If sdtFechaEntradaFinal <> "" Then
                ' Style 103 turns the entry date into day/month/year text with no time, and
                ' converting that text back drops the hour. An entry made late on the final day
                ' therefore still passes an upper bound set to that day, while the lower bound
                ' compares the full timestamp.
                sSQLCommand.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaFinal)))
                sSQLCommand.Append(" ) ")
            End If

            ' -1 means any case file; every other value, 0 included, becomes an equality filter.
            If iIdExpediente <> -1 Then
                sSQLCommand.Append("AND ( documentos.id_expediente = ")
                sSQLCommand.Append(iIdExpediente)
                sSQLCommand.Append(" ) ")
            End If
            'ID documento
            If iIdDocumento <> -1 Then
                sSQLCommand.Append("AND ( documentos.id_documento= ")
                sSQLCommand.Append(iIdDocumento)
                sSQLCommand.Append(" ) ")
            End If
            'ESTADOS PREVIOS
            Dim iIncrement As Integer
            ' Keeps only documents that already finished at least one of the listed processes,
            ' because the subquery looks at closed rows (end date not NULL). Pass Nothing to skip
            ' this filter: an empty array leaves nothing between the parentheses of the OR group.
            If Not iEstadosWorkflowIn Is Nothing Then
                sSQLCommand.Append(" AND documentos.id_objeto_unico_workflow in ")
                sSQLCommand.Append(" ( ")
                sSQLCommand.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sSQLCommand.Append("FROM workflow_procesos_objetos ")
                sSQLCommand.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
                sSQLCommand.Append("= documentos.id_objeto_unico_workflow ")
                sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS not NULL ) ")

                sSQLCommand.Append(" AND (")
                ' For example, an array of two states builds "ID_Proceso = a OR ID_Proceso = b",
                ' where a and b are their numeric values.
                For iIncrement = 0 To (iEstadosWorkflowIn.Length - 1)
                    ' The separator goes in front of every element except the first, so no OR is
                    ' left dangling.
                    If iIncrement <> 0 Then
                        sSQLCommand.Append(" OR ")
                    End If
                    sSQLCommand.Append(" workflow_procesos_objetos.ID_Proceso = " & CInt(iEstadosWorkflowIn(iIncrement)) & "  ")
                Next
                ' This parenthesis closes the OR group; the next one closes the IN subquery.
                sSQLCommand.Append(" )")

                sSQLCommand.Append(" ) ")
            End If
            'ESTADOS NOT IN 
            If Not iEstadosWorkflowNotIn Is Nothing Then
                ' The mirror of the IN filter: it drops any document that has a closed row in one
                ' of the listed processes, so a document that ever finished one of them is
                ' excluded even if it finished others too.
                sSQLCommand.Append(" AND documentos.id_objeto_unico_workflow not in ")
                sSQLCommand.Append(" ( ")
                sSQLCommand.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sSQLCommand.Append("FROM workflow_procesos_objetos ")
                sSQLCommand.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
                sSQLCommand.Append("= documentos.id_objeto_unico_workflow ")
                sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS not NULL ) ")
                sSQLCommand.Append(" AND (")
                For iIncrement = 0 To (iEstadosWorkflowNotIn.Length - 1)
                    If iIncrement <> 0 Then
                        sSQLCommand.Append(" OR ")
                    End If
                    sSQLCommand.Append(" workflow_procesos_objetos.ID_Proceso = " & CInt(iEstadosWorkflowNotIn(iIncrement)) & "  ")
                Next
                sSQLCommand.Append(" )")
                sSQLCommand.Append(" ) ")
            End If
            ' 0 means no user filter. With a nonzero value, documents without an ownership row
            ' drop out, because their NULL reviewer entity never equals the given number.
            If iidEntidadUsuario <> 0 Then
                sSQLCommand.Append(" AND WORKFLOW_Titularidad_Objetos.Id_entidad_visador= " + iidEntidadUsuario.ToString())
            End If

            ' Oldest entries come first; case file and document id break ties, so rows come back
            ' in the same order each time.
            sSQLCommand.Append(" Order by documentos.Fecha_Entrada,documentos.id_expediente ,documentos.id_documento")
            ' The command is only created here; the caller decides when to run it.
            Return Database("DBCentral").NewCommand(sSQLCommand.ToString())


        Catch oExcept As Exception
            If Not dbCmdSelectEstadosWorkFlowDocumento Is Nothing Then
                dbCmdSelectEstadosWorkFlowDocumento.Dispose()
                dbCmdSelectEstadosWorkFlowDocumento = Nothing
            End If
            ' Callers receive only LogSavedException; the original exception and its details are
            ' kept only in what SaveErrorInLogFile writes.
            SaveErrorInLogFile(oExcept)
            Throw New Generic.Log.LogSavedException()
        Finally
            ' Finally also runs after the Return inside Try, so the builder reference is cleared
            ' on both the normal and the failure path.
            sSQLCommand = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns a command that selects every column of documents joined to their document states,
    ''' for one fixed state id and a fixed lower limit on the state's start date. Its return type is
    ''' Object, so callers must cast the result to IDbCommand before using it.
    ''' </summary>
    Public Function ConsultaFirma() As Object
        Dim sSQLCommand As Text.StringBuilder
        ' Initialised to Nothing so that the Catch block can tell whether a command was already
        ' created before the failure.
        Dim dbCmdConsulta As System.Data.IDbCommand = Nothing
        Try
            sSQLCommand = New Text.StringBuilder()
            ' The comma join with the id match in WHERE acts as an inner join; documents with no
            ' state row are not listed.
            sSQLCommand.Append(" select * from documentos, estados_documentos where   documentos.id_objeto_unico_workflow=estados_documentos.id_objeto_unico_workflow and id_estado_documento=18 and fecha_inicial>='12/05/2015'")
            dbCmdConsulta = Database("DBCentral").NewCommand(sSQLCommand.ToString())
        Catch oExcept As Exception
            If Not dbCmdConsulta Is Nothing Then
                dbCmdConsulta.Dispose()
                dbCmdConsulta = Nothing
            End If
            SaveErrorInLogFile(oExcept)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSQLCommand = Nothing
        End Try
        ' This function returns the command after the Try block ends, whereas the other functions
        ' here return from inside Try.
        Return dbCmdConsulta

    End Function

    ''' <summary>
    ''' Consulta para obtener los documentos titulo formulario en estado X 
    ''' </summary>
    ''' <param name="iEstadoWorkflow">Estado Workflow X</param>
    ''' <param name="iEstadosWorkflowIn">Lista estados intermedios en la consulta SQL</param>
    ''' <param name="iEstadosWorkflowNotIn">Lista estados intermedios en la consulta SQL</param>
    ''' <param name="iIdDelegacion">Id Delegacion</param>
    ''' <param name="sdtFechaEntradaInicial">Fecha Entrada Inicial</param>
    ''' <param name="sdtFechaEntradaFinal">Data Entrada Final</param>
    ''' <param name="iIdExpediente">Id Expediente</param>
    ''' <param name="iIdDocumento">id Documento </param>
    ''' <returns>Comando</returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectEstadosWorkFlowDocumento(ByVal iEstadoWorkflow As Constantes.EstadosWorkflow, ByVal iEstadosWorkflowIn As Constantes.EstadosWorkflow(), ByVal iEstadosWorkflowNotIn As Constantes.EstadosWorkflow(), ByVal iIdDelegacion As Generic.ServiceComponents.Number, ByVal sdtFechaEntradaInicial As String, ByVal sdtFechaEntradaFinal As String, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As System.Data.IDbCommand

        ' This overload has no ownership or user joins. It returns a constant 0 under the same
        ' id_nombre_usuario column name, adds the interterritorial column, and has no user filter;
        ' the other filters behave as in the overload above.
        Dim sSQLCommand As Text.StringBuilder
        Try
            sSQLCommand = New Text.StringBuilder(571)
            sSQLCommand.Append("SELECT documentos.id_expediente ,documentos.id_documento, expedientes.Expediente_Codigo + ',' + convert(varchar,documentos.id_documento) as Documento_Codigo, documentos.titulo ")
            ' Aliasing the literal 0 as id_nombre_usuario keeps that column name in this result
            ' set, as in the other overload's result.
            sSQLCommand.Append(", documentos.fecha_entrada, documentos.Fecha_Visado,0  as id_nombre_usuario,id_Delegacion_entrega, interterritorial ")
            sSQLCommand.Append(" FROM         WORKFLOW_Procesos_Objetos INNER JOIN ")
            sSQLCommand.Append(" Documentos ON WORKFLOW_Procesos_Objetos.Id_Objeto = Documentos.Id_Objeto_Unico_WorkFlow INNER JOIN ")
            sSQLCommand.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente ")

            ' As above, only the open workflow row for the requested process counts as the
            ' document's current state.
            sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS NULL ) ")
            sSQLCommand.Append("AND ( workflow_procesos_objetos.id_proceso = ")
            sSQLCommand.Append(CInt(iEstadoWorkflow))
            sSQLCommand.Append(" ) ")

            If Not iIdDelegacion.IsNothing Then
                sSQLCommand.Append("AND ( documentos.id_delegacion_tramite = ")
                sSQLCommand.Append(iIdDelegacion.Value)
                sSQLCommand.Append(" ) ")
            End If
            If sdtFechaEntradaInicial <> "" Then
                sSQLCommand.Append("AND (documentos.Fecha_entrada> = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaInicial)))
                sSQLCommand.Append(" ) ")
            End If

            If sdtFechaEntradaFinal <> "" Then
                ' As in the other overload, the upper entry-date bound drops the time of day, so
                ' the whole final day is included.
                sSQLCommand.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaFinal)))
                sSQLCommand.Append(" ) ")
            End If

            If iIdExpediente <> -1 Then
                sSQLCommand.Append("AND ( documentos.id_expediente = ")
                sSQLCommand.Append(iIdExpediente)
                sSQLCommand.Append(" ) ")
            End If
            'ID documento
            If iIdDocumento <> -1 Then
                sSQLCommand.Append("AND ( documentos.id_documento= ")
                sSQLCommand.Append(iIdDocumento)
                sSQLCommand.Append(" ) ")
            End If
            'ESTADOS PREVIOS
            Dim iIncrement As Integer
            ' Same previous-state rule as above: pass Nothing to skip it, because an empty array
            ' produces an empty OR group.
            If Not iEstadosWorkflowIn Is Nothing Then
                sSQLCommand.Append(" AND documentos.id_objeto_unico_workflow in ")
                sSQLCommand.Append(" ( ")
                sSQLCommand.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sSQLCommand.Append("FROM workflow_procesos_objetos ")
                sSQLCommand.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
                sSQLCommand.Append("= documentos.id_objeto_unico_workflow ")
                sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS not NULL ) ")

                sSQLCommand.Append(" AND (")
                For iIncrement = 0 To (iEstadosWorkflowIn.Length - 1)
                    If iIncrement <> 0 Then
                        sSQLCommand.Append(" OR ")
                    End If
                    sSQLCommand.Append(" workflow_procesos_objetos.ID_Proceso = " & CInt(iEstadosWorkflowIn(iIncrement)) & "  ")
                Next
                sSQLCommand.Append(" )")

                sSQLCommand.Append(" ) ")
            End If
            'ESTADOS NOT IN 
            If Not iEstadosWorkflowNotIn Is Nothing Then
                sSQLCommand.Append(" AND documentos.id_objeto_unico_workflow not in ")
                sSQLCommand.Append(" ( ")
                sSQLCommand.Append("SELECT documentos.id_objeto_unico_workflow  ")
                sSQLCommand.Append("FROM workflow_procesos_objetos ")
                sSQLCommand.Append("INNER JOIN documentos ON workflow_procesos_objetos.id_objeto ")
                sSQLCommand.Append("= documentos.id_objeto_unico_workflow ")
                sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS not NULL ) ")
                sSQLCommand.Append(" AND (")
                For iIncrement = 0 To (iEstadosWorkflowNotIn.Length - 1)
                    If iIncrement <> 0 Then
                        sSQLCommand.Append(" OR ")
                    End If
                    sSQLCommand.Append(" workflow_procesos_objetos.ID_Proceso = " & CInt(iEstadosWorkflowNotIn(iIncrement)) & "  ")
                Next
                sSQLCommand.Append(" )")
                sSQLCommand.Append(" ) ")
            End If

            ' The sort order matches the other overload, so both return rows in the same order.
            sSQLCommand.Append(" Order by documentos.Fecha_Entrada,documentos.id_expediente ,documentos.id_documento")

            Return Database("DBCentral").NewCommand(sSQLCommand.ToString())


        Catch oExcept As Exception
            If Not dbCmdSelectEstadosWorkFlowDocumento Is Nothing Then
                dbCmdSelectEstadosWorkFlowDocumento.Dispose()
                dbCmdSelectEstadosWorkFlowDocumento = Nothing
            End If
            SaveErrorInLogFile(oExcept)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSQLCommand = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Recupera los datos de los documentos de un workflow dado que se encuentran en estado retirado y con ficheros asociados(tratamiento impreso)
    ''' </summary>
    ''' <param name="iEstadoWorkflow">workflow del documento.</param>
    ''' <param name="iIdDelegacion">id del colegio</param>
    ''' <param name="sdtFechaEntradaInicial">En lenguaje SQL.</param>
    ''' <param name="sdtFechaEntradaFinal">En lenguaje SQL.</param>
    ''' <returns>comando SQL de ejecución.</returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectDocumentosParaColaRetirado(ByVal iEstadoWorkflow As Constantes.EstadosWorkflow _
                            , ByVal iIdDelegacion As Generic.ServiceComponents.Number _
                            , ByVal sdtFechaEntradaInicial As String _
                            , ByVal sdtFechaEntradaFinal As String) As System.Data.IDbCommand

        ' Lists documents at a given workflow step, with their accepted flag, for one format
        ' treatment. It has no case file, document or previous-state filters.
        Dim sSQLCommand As Text.StringBuilder
        Try
            sSQLCommand = New Text.StringBuilder(571)
            sSQLCommand.Append("SELECT documentos.id_expediente ,documentos.id_documento, expedientes.Expediente_Codigo + ',' + convert(varchar,documentos.id_documento) as Documento_Codigo, documentos.titulo ")
            sSQLCommand.Append(", documentos.fecha_entrada, documentos.Fecha_Visado, Aceptado, id_delegacion_entrega ")
            sSQLCommand.Append(" FROM         WORKFLOW_Procesos_Objetos INNER JOIN ")
            sSQLCommand.Append(" Documentos ON WORKFLOW_Procesos_Objetos.Id_Objeto = Documentos.Id_Objeto_Unico_WorkFlow INNER JOIN ")
            sSQLCommand.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente LEFT OUTER JOIN ")
            ' The outer join on both case file and document id keeps documents that have no
            ' acceptance row; Aceptado is NULL for them.
            sSQLCommand.Append(" Documentos_Aceptados ON Documentos.Id_Expediente = Documentos_Aceptados.Id_Expediente AND  ")
            sSQLCommand.Append(" Documentos.Id_Documento = Documentos_Aceptados.Id_Documento ")
            sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS NULL ) ")
            sSQLCommand.Append("AND ( workflow_procesos_objetos.id_proceso = ")
            sSQLCommand.Append(CInt(iEstadoWorkflow))
            sSQLCommand.Append(" ) ")

            ' Same optional delegation filter as in the functions above, based on the Number
            ' wrapper holding a value.
            If Not iIdDelegacion.IsNothing Then
                sSQLCommand.Append("AND ( documentos.id_delegacion_tramite = ")
                sSQLCommand.Append(iIdDelegacion.Value)
                sSQLCommand.Append(" ) ")
            End If
            If sdtFechaEntradaInicial <> "" Then
                sSQLCommand.Append("AND (documentos.Fecha_entrada> = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaInicial)))
                sSQLCommand.Append(" ) ")
            End If

            If sdtFechaEntradaFinal <> "" Then
                ' The upper bound drops the time of day here too, so entries made at any hour on
                ' the final day are kept.
                sSQLCommand.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaFinal)))
                sSQLCommand.Append(" ) ")
            End If
            ' This fixed condition is always added after the optional filters. Every earlier
            ' clause starts with AND after an unconditional WHERE, so the statement stays valid
            ' whichever filters were added.
            sSQLCommand.Append("AND (documentos.id_tratamiento_formato=1 ) ")
            sSQLCommand.Append(" Order by documentos.Fecha_Entrada,documentos.id_expediente ,documentos.id_documento")

            Return Database("DBCentral").NewCommand(sSQLCommand.ToString())
        Catch oExcept As Exception
            If Not dbCmdSelectDocumentosParaColaRetirado Is Nothing Then
                dbCmdSelectDocumentosParaColaRetirado.Dispose()
                dbCmdSelectDocumentosParaColaRetirado = Nothing
            End If
            SaveErrorInLogFile(oExcept)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSQLCommand = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Recupera los datos de los documentos de un workflow dado junto con su número de copias (atributo 2)
    ''' </summary>
    ''' <param name="iEstadoWorkflow">workflow del documento.</param>
    ''' <param name="iIdDelegacion">id del colegio</param>
    ''' <param name="sdtFechaEntradaInicial">En lenguaje SQL.</param>
    ''' <param name="sdtFechaEntradaFinal">En lenguaje SQL.</param>
    ''' <returns>comando SQL de ejecución.</returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectDocumentosParaColaSelladoCopias(ByVal iEstadoWorkflow As Constantes.EstadosWorkflow _
                            , ByVal iIdDelegacion As Generic.ServiceComponents.Number _
                            , ByVal sdtFechaEntradaInicial As String _
                            , ByVal sdtFechaEntradaFinal As String) As System.Data.IDbCommand

        ' Lists documents at a given workflow step together with the value of their attribute 2,
        ' returned as Copias.
        Dim sSQLCommand As Text.StringBuilder
        Try
            sSQLCommand = New Text.StringBuilder(571)
            ' DISTINCT removes repeated identical rows. A document with several attribute-2 rows
            ' holding different values still appears once per value.
            sSQLCommand.Append(" SELECT     distinct Documentos.Id_Expediente, Documentos.Id_Documento, Expedientes.Expediente_Codigo + ',' + CONVERT(varchar, Documentos.Id_Documento) AS Documento_Codigo  ")
            sSQLCommand.Append(" , Documentos.Titulo, Documentos.Fecha_Entrada, Documentos.Fecha_Visado, Valor as Copias, id_Delegacion_entrega ")
            sSQLCommand.Append(" FROM         WORKFLOW_Procesos_Objetos INNER JOIN ")
            sSQLCommand.Append(" Documentos ON WORKFLOW_Procesos_Objetos.Id_Objeto = Documentos.Id_Objeto_Unico_WorkFlow INNER JOIN ")
            ' The join is written as outer, but the later condition on id_atributo needs an
            ' attribute row, so documents without attribute 2 are left out.
            sSQLCommand.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente left outer JOIN ")
            sSQLCommand.Append(" Documentos_Atributos ON Documentos.Id_Expediente = Documentos_Atributos.Id_Expediente AND  ")
            sSQLCommand.Append(" Documentos.Id_Documento = Documentos_Atributos.Id_Documento ")
            sSQLCommand.Append("WHERE ( workflow_procesos_objetos.fecha_final IS NULL ) ")
            sSQLCommand.Append("AND ( workflow_procesos_objetos.id_proceso = ")
            sSQLCommand.Append(CInt(iEstadoWorkflow))
            sSQLCommand.Append(" ) ")

            ' Delegation, start date and end date filters follow the same rules as in the
            ' functions above.
            If Not iIdDelegacion.IsNothing Then
                sSQLCommand.Append("AND ( documentos.id_delegacion_tramite = ")
                sSQLCommand.Append(iIdDelegacion.Value)
                sSQLCommand.Append(" ) ")
            End If
            If sdtFechaEntradaInicial <> "" Then
                sSQLCommand.Append("AND (documentos.Fecha_entrada> = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaInicial)))
                sSQLCommand.Append(" ) ")
            End If

            If sdtFechaEntradaFinal <> "" Then
                sSQLCommand.Append("AND ( convert(datetime,convert(varchar,documentos.Fecha_entrada,103))< = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaEntradaFinal)))
                sSQLCommand.Append(" ) ")
            End If
            ' This goes after the optional date filters and before ORDER BY; because it compares a
            ' column of the outer-joined table in WHERE, rows where that table is NULL are
            ' dropped.
            sSQLCommand.Append(" and documentos_Atributos.id_atributo=2 ")
            sSQLCommand.Append(" Order by documentos.Fecha_Entrada,documentos.id_expediente ,documentos.id_documento")

            Return Database("DBCentral").NewCommand(sSQLCommand.ToString())
        Catch oExcept As Exception
            If Not dbCmdSelectDocumentosParaColaSelladoCopias Is Nothing Then
                dbCmdSelectDocumentosParaColaSelladoCopias.Dispose()
                dbCmdSelectDocumentosParaColaSelladoCopias = Nothing
            End If
            SaveErrorInLogFile(oExcept)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSQLCommand = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Recupera los datos de los colegiados que tienen documentos en un estado dado y asociados a expedientes avisables.
    ''' </summary>
    ''' <param name="iEstado">Estado al que ha llegado el documento.</param>
    ''' <param name="bDigital">Indica si el documento se visó en digital.</param>
    ''' <param name="sdtFechaInicial">Fecha inicial del estado, no confundir con la de visado.</param>
    ''' <param name="sdtFechaInicialFinal">No confundir con la de visado.</param>
    ''' <returns>comando SQL de ejecución.</returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectColegiadosYExpedientesDeDocumentosEnEstadoParaAvisoRegistro(ByVal iEstado As Constantes.EstadosDocumento, ByVal bDigital As Boolean, ByVal sdtFechaInicial As String, ByVal sdtFechaInicialFinal As String) As System.Data.IDbCommand

        ' Returns one row per case file, notifiable object and collegiate whose documents are in a
        ' given state. Each row carries the earliest and latest start dates of those states.
        Dim sSQLCommand As Text.StringBuilder
        Try
            ' 572 is only the builder's starting capacity.
            sSQLCommand = New Text.StringBuilder(572)

            ' Because of the GROUP BY below, MIN and MAX are taken per case file and collegiate
            ' pair. For example, two documents of the same pair with states starting at t1 < t2
            ' give Fecha_inicial = t1 and Fecha_Inicial_Ultimo_Documento = t2.
            sSQLCommand.Append("SELECT   distinct Expedientes.Id_Expediente, Expedientes.Id_Objeto_Unico_Avisable,arq_colegiados.Id_Colegiado,MIN(Estados_Documentos.Fecha_Inicial) AS Fecha_inicial,max(Estados_Documentos.Fecha_Inicial) AS Fecha_Inicial_Ultimo_Documento  ")
            sSQLCommand.Append(" From Estados_Documentos INNER Join ")
            sSQLCommand.Append("    Documentos On Estados_Documentos.Id_Objeto_Unico_WorkFlow = Documentos.Id_Objeto_Unico_WorkFlow INNER Join ")
            sSQLCommand.Append(" Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente INNER Join ")
            sSQLCommand.Append(" Documentos_Colegiados On Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente And Documentos.Id_Documento = Documentos_Colegiados.Id_Documento INNER Join ")
            sSQLCommand.Append(" ARQ_Colegiados On Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ")
            ' In the digital branch iEstado is not used: the state is always enRegistrado. The two
            ' OR branches differ only in whether the document title type is in the fixed list, so
            ' together they accept any open enRegistrado state row whose type id is not NULL.
            If bDigital = True Then
                sSQLCommand.Append(" WHERE (")
                sSQLCommand.Append(" ( estados_documentos.fecha_final Is NULL ) And ( estados_documentos.id_estado_documento  = " & CInt(Constantes.EstadosDocumento.enRegistrado) & "  And   id_tipo_documento_titulo Not In (91,96,97 )) ")
                sSQLCommand.Append("  Or ( estados_documentos.id_estado_documento  = " & CInt(Constantes.EstadosDocumento.enRegistrado) & " And estados_documentos.fecha_final Is NULL And id_tipo_documento_titulo In (91,96,97) )")
                sSQLCommand.Append(" ) ")

                sSQLCommand.Append("And ( documentos.id_delegacion_tramite = ")
                ' The delegation id comes from the CodDelegacionDigital app setting and goes into
                ' the text as it is. If the key is missing, Get returns Nothing, ToString throws,
                ' and the Catch block logs the error.
                sSQLCommand.Append(System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital").ToString())
                sSQLCommand.Append(" ) ")
            Else
                ' The non-digital branch uses the requested state and a fixed list of delegation
                ' ids instead of the configured one.
                sSQLCommand.Append(" WHERE ( estados_documentos.fecha_final Is NULL ) ")
                sSQLCommand.Append(" And ( estados_documentos.id_estado_documento  = ")
                sSQLCommand.Append(CInt(iEstado))
                sSQLCommand.Append(" ) ")
                sSQLCommand.Append("And ( documentos.id_delegacion_tramite In  (1,2,3,4,5,6,7)  )")
            End If

            ' This bound is strict: a state that started exactly at sdtFechaInicial is not
            ' counted.
            If sdtFechaInicial <> "" Then
                sSQLCommand.Append("And (estados_documentos.Fecha_inicial > ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaInicial)))
                sSQLCommand.Append(" ) ")
            End If
            ' Document title types whose avisos_registro flag is 0 are excluded in both branches.
            sSQLCommand.Append("And documentos.id_tipo_documento_titulo Not In ( ")
            sSQLCommand.Append(" Select id_tipo_documento_titulo from tipos_documentos_titulos where avisos_registro=0 ")
            sSQLCommand.Append(" ) ")
            sSQLCommand.Append(" GROUP BY Expedientes.Id_Expediente, Expedientes.Id_Objeto_Unico_Avisable, arq_colegiados.Id_Colegiado ")
            ' Pairs whose earliest state started first come first; case file and collegiate ids
            ' break ties.
            sSQLCommand.Append(" ORDER BY MIN(Estados_Documentos.Fecha_Inicial), Expedientes.Id_Expediente, arq_colegiados.Id_Colegiado ")


            Return Database("DBCentral").NewCommand(sSQLCommand.ToString())

        Catch oExcept As Exception
            If Not dbCmdSelectColegiadosYExpedientesDeDocumentosEnEstadoParaAvisoRegistro Is Nothing Then
                dbCmdSelectColegiadosYExpedientesDeDocumentosEnEstadoParaAvisoRegistro.Dispose()
                dbCmdSelectColegiadosYExpedientesDeDocumentosEnEstadoParaAvisoRegistro = Nothing
            End If
            SaveErrorInLogFile(oExcept)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSQLCommand = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Obtiene los documentos de expedientes avisables que tienen documentos en el estado en el que se encuentran el documento visado.
    ''' </summary>
    ''' <param name="iEstado">Estado visado.</param>
    ''' <param name="sdtFechaInicial">Condición sobre fecha del visado, estado en visado del documento.</param>
    ''' <param name="sdtFechaFinal">Condición sobre fecha del visado, estado en visado del documento.</param>
    ''' <param name="iIdExpediente">Opcional.</param>
    ''' <param name="iIdColegiado">Opcional.</param>
    ''' <returns>comando SQL de ejecución.</returns>
    ''' <remarks></remarks>
    Friend Function dbCmdSelectDocumentosDeExpedientesConDocumentosEnEstadoParaAvisoRegistro(ByVal iEstado As Constantes.EstadosDocumento, ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String, ByVal iIdExpediente As Integer, ByVal iIdColegiado As Integer) As System.Data.IDbCommand

        ' Lists each document of notifiable case files that is in a given state, with its own
        ' title, the case file title and a display entry date. The case file and collegiate
        ' filters are optional.
        Dim sSQLCommand As Text.StringBuilder
        Try
            sSQLCommand = New Text.StringBuilder(571)
            sSQLCommand.Append("Select distinct documentos.id_expediente As Id_Expediente,documentos.id_documento As Id_Documento,documentos.Titulo As Titulo, Expedientes.Titulo as Titulo_Expediente, ")
            ' For telematic treatment the displayed date is the state's start date; otherwise it
            ' is the document's entry date. Both are formatted as day/month/year text with style
            ' 103, so the column is text and not a datetime.
            sSQLCommand.Append(" Fecha_Entrada=Case id_tratamiento_formato When " & CInt(Constantes.TratamientoFormato.Telematico) & " Then convert(varchar, estados_documentos.Fecha_inicial,103) Else convert(varchar, documentos.Fecha_Entrada,103) End ")
            sSQLCommand.Append(" FROM    Estados_Documentos INNER JOIN ")
            sSQLCommand.Append(" Documentos On Estados_Documentos.Id_objeto_unico_workflow = Documentos.Id_Objeto_Unico_WorkFlow INNER JOIN ")
            sSQLCommand.Append(" Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN ")
            sSQLCommand.Append(" Documentos_Colegiados On Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente And  ")
            sSQLCommand.Append(" Documentos.Id_Documento = Documentos_Colegiados.Id_Documento ")


            ' Only the open state row counts, so a document whose state has already ended is not
            ' returned.
            sSQLCommand.Append(" WHERE ( estados_documentos.fecha_final Is NULL ) ")
            sSQLCommand.Append(" And ( estados_documentos.id_estado_documento  = ")
            sSQLCommand.Append(CInt(iEstado))
            sSQLCommand.Append(" ) ")

            If sdtFechaInicial <> "" Then
                sSQLCommand.Append("And (estados_documentos.Fecha_inicial> = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaInicial)))
                sSQLCommand.Append(" ) ")
            End If

            If sdtFechaFinal <> "" Then
                ' Both date bounds compare full timestamps. Unlike the entry-date filters above,
                ' this upper bound does not drop the time of day, so a state that started later on
                ' the final day falls outside.
                sSQLCommand.Append("And ( estados_documentos.Fecha_inicial< = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromDateTime(CDate(sdtFechaFinal)))
                sSQLCommand.Append(" ) ")
            End If

            ' Only positive ids filter; 0 and negative values mean any case file. This value goes
            ' through QueryLiteral.FromNumber, unlike the plain integer appends in the other
            ' functions.
            If iIdExpediente > 0 Then
                sSQLCommand.Append("And ( Expedientes.id_Expediente  = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
                sSQLCommand.Append(" ) ")
            End If

            ' Only positive ids filter; 0 and negative values mean any collegiate, so a document
            ' with several collegiates can return once for each of them unless DISTINCT merges the
            ' rows.
            If iIdColegiado > 0 Then
                sSQLCommand.Append("And ( id_colegiado  = ")
                sSQLCommand.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
                sSQLCommand.Append(" ) ")
            End If

            ' Same exclusion as in the previous function: document title types with
            ' avisos_registro = 0 never appear.
            sSQLCommand.Append("And documentos.id_tipo_documento_titulo Not In ( ")
            sSQLCommand.Append(" Select id_tipo_documento_titulo from tipos_documentos_titulos where avisos_registro=0 ")
            sSQLCommand.Append(" ) ")
            ' Rows are grouped by case file and then by document, so all documents of one case
            ' file come together.
            sSQLCommand.Append(" Order by documentos.id_expediente,documentos.id_documento ")


            Return Database("DBCentral").NewCommand(sSQLCommand.ToString())

        Catch oExcept As Exception
            If Not dbCmdSelectDocumentosDeExpedientesConDocumentosEnEstadoParaAvisoRegistro Is Nothing Then
                dbCmdSelectDocumentosDeExpedientesConDocumentosEnEstadoParaAvisoRegistro.Dispose()
                dbCmdSelectDocumentosDeExpedientesConDocumentosEnEstadoParaAvisoRegistro = Nothing
            End If
            SaveErrorInLogFile(oExcept)
            Throw New Generic.Log.LogSavedException()
        Finally
            sSQLCommand = Nothing
        End Try

    End Function
End Module
