' Builds, without running them, IDbCommand objects against the DBCentral database that read
' document rows, the open states of a workflow document, and workflow process values for a
' document. The public entry points check the current provider and hand off to a SQL Server or an
' OleDb variant of the same SQL. The two variants differ only in how their joins are grouped.
' Every builder handles failure the same way: a partly built command is disposed, the exception is
' logged, and a LogSavedException is thrown in its place. Returned commands are not executed here;
' running and disposing them is left to the caller.
#If Not PocketPC Then
Imports System.Text
Imports System.Data

Imports Generic
Imports Generic.Databases
Imports Generic.Databases.Database

Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.ComunDatosBD

Partial Public Module Consultas

    ''' <summary>
    ''' Returns a command whose result has one row per document bound to the given workflow object
    ''' id. The id is written into the SQL text by the DBCentral QueryLiteral helper, not passed as
    ''' a parameter.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDeIdWorkflow(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim cmdSelectDocumentos As IDbCommand = Nothing
        Dim sb As System.Text.StringBuilder

        Try
            sb = New System.Text.StringBuilder(172)
            sb.Append("SELECT id_expediente , id_documento, id_delegacion_tramite,id_objeto_unico_avisable,id_tratamiento_Formato,fecha_entrada ")
            ' When TORNERA is set, the Interterritorial column is left out, so
            ' readers of this result must not expect it.
            If Not (TORNERA) Then
                sb.Append(", Interterritorial ")
            End If

            sb.Append("FROM documentos ")
            sb.Append("WHERE id_objeto_unico_workflow = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow) & " ")

            cmdSelectDocumentos = Database.Item("DBCentral").NewCommand(sb.ToString)

            Return cmdSelectDocumentos
        Catch ex As Exception
            ' Disposes the command only if NewCommand had already succeeded; otherwise
            ' cmdSelectDocumentos is still Nothing and there is nothing to release.
            If Not cmdSelectDocumentos Is Nothing Then
                cmdSelectDocumentos.Dispose()
                cmdSelectDocumentos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' The original exception is written to the log and replaced, so its type and message
            ' never reach the caller.
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This two-argument form matches only the exact states in aEstados. It behaves like the
    ''' three-argument overload called with bChequearHijos False.
    ''' </summary>
    Public Function dbCmdSelectInfoEstadosDocumentos(ByVal iIdObjetoWorkflow As Integer, _
                                                     ByVal aEstados() As EstadosDocumento) As IDbCommand

        Try

            If Database.Item("DBCentral").CurrentDBProvider() = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectInfoEstadosDocumentosSQLServer(iIdObjetoWorkflow, aEstados, False)
            Else
                Return dbCmdSelectInfoEstadosDocumentosOleDb(iIdObjetoWorkflow, aEstados, False)
            End If
        Catch ex As Exception
            ' This also catches the LogSavedException thrown by the builder, logs it, and throws a
            ' new one, so callers always receive a fresh LogSavedException.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Function
    ''' <summary>
    ''' With bChequearHijos True, a state also matches when its parent state is in aEstados, so
    ''' asking for a parent state also returns its child states.
    ''' </summary>
    Public Function dbCmdSelectInfoEstadosDocumentos(ByVal iIdObjetoWorkflow As Integer, _
                                                     ByVal aEstados() As EstadosDocumento, _
                                                     bChequearHijos As Boolean) As IDbCommand

        Try

            If Database.Item("DBCentral").CurrentDBProvider() = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectInfoEstadosDocumentosSQLServer(iIdObjetoWorkflow, aEstados, bChequearHijos)
            Else
                Return dbCmdSelectInfoEstadosDocumentosOleDb(iIdObjetoWorkflow, aEstados, bChequearHijos)
            End If
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Function

    ''' <summary>
    ''' Selects the state id and parent state id of each open state record of the document with this
    ''' workflow id whose state type passes the aEstados filter. A document with several matching
    ''' open states yields several rows.
    ''' </summary>
    Private Function dbCmdSelectInfoEstadosDocumentosSQLServer(ByVal iIdObjetoWorkflow As Integer, _
                                                     ByVal aEstados() As EstadosDocumento, bChequearHijos As Boolean) As IDbCommand
        Dim cmdEstadosDoc As IDbCommand = Nothing

        Dim sb As System.Text.StringBuilder

        Try


            sb = New System.Text.StringBuilder(550)

            sb.Append("Select TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO, TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE FROM ")
            sb.Append("ESTADOS_DOCUMENTOS INNER JOIN ")
            sb.Append("DOCUMENTOS On ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow ")
            sb.Append("INNER JOIN TIPOS_ESTADOS_DOCUMENTO On ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            sb.Append("TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO ")
            sb.Append("WHERE ")
            sb.Append(" ( DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW = " & iIdObjetoWorkflow & ")")
            ' Only state records without an end date count, so closed history rows are ignored.
            sb.Append(" And ( ESTADOS_DOCUMENTOS.FECHA_FINAL Is NULL ) ")
            ' The parenthesis opened here is closed after the loop. Without it, the Or terms would
            ' bind with the earlier And conditions and match other documents.
            sb.Append(" And (")

            ' A Nothing aEstados fails at Length and ends in LogSavedException. Example with
            ' aEstados = {3, 5} and bChequearHijos False: the loop appends "( ID_ESTADO_DOCUMENTO
            ' = 3 ) Or ( ID_ESTADO_DOCUMENTO = 5 )".
            For i As Integer = 0 To aEstados.Length - 1

                ' The first term gets no leading Or, so the terms come out as t1 Or t2 Or t3.
                If i > 0 Then
                    sb.Append(" Or ")
                End If

                If bChequearHijos Then
                    ' With bChequearHijos True, value 3 becomes "( ID_ESTADO_DOCUMENTO_PADRE = 3
                    ' Or ID_ESTADO_DOCUMENTO = 3 )". This matches the state itself and its direct
                    ' children only, since just one parent level is compared.
                    sb.Append("( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE = " & CInt(aEstados(i)) & "  ")
                    sb.Append("Or TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & CInt(aEstados(i)) & " ) ")
                Else
                    sb.Append(" ( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & CInt(aEstados(i)) & " ) ")
                End If

            Next i


            sb.Append(" )")

            cmdEstadosDoc = Database.Item("DBCentral").NewCommand(sb.ToString)

            Return cmdEstadosDoc
        Catch ex As Exception
            If Not cmdEstadosDoc Is Nothing Then
                cmdEstadosDoc.Dispose()
                cmdEstadosDoc = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Same selected columns and WHERE filter as the SQL Server builder. The only difference is
    ''' that the first join is wrapped in parentheses before the second join is applied.
    ''' </summary>
    Private Function dbCmdSelectInfoEstadosDocumentosOleDb(ByVal iIdObjetoWorkflow As Integer, _
                                                     ByVal aEstados() As EstadosDocumento, bChequearHijos As Boolean) As IDbCommand
        Dim cmdEstadosDoc As IDbCommand = Nothing

        Dim sb As System.Text.StringBuilder

        Try


            sb = New System.Text.StringBuilder(550)

            ' The parenthesis after FROM pairs with the one that closes after the DOCUMENTOS join
            ' condition, grouping the first two tables before TIPOS_ESTADOS_DOCUMENTO is joined.
            sb.Append("Select TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO, TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE FROM (")
            sb.Append("(ESTADOS_DOCUMENTOS INNER JOIN ")
            sb.Append("DOCUMENTOS On ESTADOS_DOCUMENTOS.Id_Objeto_Unico_WorkFlow = DOCUMENTOS.Id_Objeto_Unico_WorkFlow) ")
            sb.Append("INNER JOIN TIPOS_ESTADOS_DOCUMENTO On ESTADOS_DOCUMENTOS.ID_ESTADO_DOCUMENTO = ")
            sb.Append("TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO ")
            sb.Append("WHERE ")
            sb.Append(" ( DOCUMENTOS.ID_OBJETO_UNICO_WORKFLOW = " & iIdObjetoWorkflow & ")")
            sb.Append(" And ( ESTADOS_DOCUMENTOS.FECHA_FINAL Is NULL ) ")
            sb.Append(" And ( ")

            For i As Integer = 0 To aEstados.Length - 1

                If i > 0 Then
                    sb.Append(" Or ")
                End If

                ' The loop and its Or joining are identical to the SQL Server builder, so both
                ' variants return the same rows for the same input.
                If bChequearHijos Then
                    sb.Append("( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO_PADRE = " & CInt(aEstados(i)) & "  ")
                    sb.Append("Or TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & CInt(aEstados(i)) & " ) ")
                Else
                    sb.Append(" ( TIPOS_ESTADOS_DOCUMENTO.ID_ESTADO_DOCUMENTO = " & CInt(aEstados(i)) & " ) ")
                End If

            Next i

            sb.Append(" ) ")

            cmdEstadosDoc = Database.Item("DBCentral").NewCommand(sb.ToString)

            Return cmdEstadosDoc
        Catch ex As Exception
            If Not cmdEstadosDoc Is Nothing Then
                cmdEstadosDoc.Dispose()
                cmdEstadosDoc = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns a command giving the smallest procesar value over all workflow process objects
    ''' linked to the document identified by expediente id and document id. Being an aggregate
    ''' without GROUP BY, it yields one row, and that row holds NULL when nothing matches.
    ''' </summary>
    Friend Function dbCmdSelectWorkFlowProcesosObjetosActivo(ByVal iIdExpediente As Integer, _
                                                             ByVal iIdDocumento As Integer) As IDbCommand
        Dim cmdWorkflowProcesos As IDbCommand = Nothing

        Dim sb As System.Text.StringBuilder

        Try

            sb = New System.Text.StringBuilder(513)

            sb.Append("Select min ( workflow_procesos_objetos.procesar ) As todoslosestadosenproceso ")
            sb.Append("FROM workflow_procesos_objetos ")
            sb.Append("INNER JOIN documentos On workflow_procesos_objetos.id_objeto ")
            sb.Append("= documentos.id_objeto_unico_workflow ")
            sb.Append("WHERE ( documentos.id_expediente = ")
            ' Both ids pass through QueryLiteral.FromNumber, the same literal helper used by the
            ' document query above.
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" ) And ( documentos.id_documento = ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" )")

            cmdWorkflowProcesos = Database.Item("DBCentral").NewCommand(sb.ToString)

            Return cmdWorkflowProcesos
        Catch ex As Exception
            If Not cmdWorkflowProcesos Is Nothing Then
                cmdWorkflowProcesos.Dispose()
                cmdWorkflowProcesos = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' This array overload goes to the SQL Server builder without checking the provider, passing
    ''' every delegation id and the entity id unchanged.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEstadosPesoCache(dtFechaInicial As Date, dtFechaFinal As Date, _
                                                 iIdDelegacionTramite() As Integer, _
                                                 iEstadosWorkflowIn() As Constantes.EstadosWorkflow, _
                                                 iIdEntidadvisador As Integer) As IDbCommand
        Try

            Return dbCmdSelectDocumentosEstadosPesoCacheSqlServer(dtFechaInicial, dtFechaFinal, _
                                                     iIdDelegacionTramite, iEstadosWorkflowIn, iIdEntidadvisador)

        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Single-delegation overload. On SQL Server, the id is wrapped in a one-element array and
    ''' bPendientesEnvioEnCE is not passed on. On other providers, the flag is passed and 0 is sent
    ''' in place of iIdEntidadvisador.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEstadosPesoCache(dtFechaInicial As Date, dtFechaFinal As Date, _
                                                 iIdDelegacionTramite As Integer, _
                                                 iEstadosWorkflowIn() As Constantes.EstadosWorkflow, _
                                                 bPendientesEnvioEnCE As Boolean, _
                                                 iIdEntidadvisador As Integer) As IDbCommand
        Try

            If Database.Item("DBCentral").CurrentDBProvider() = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectDocumentosEstadosPesoCacheSqlServer(dtFechaInicial, dtFechaFinal, _
                                                         New Integer() {iIdDelegacionTramite}, iEstadosWorkflowIn, iIdEntidadvisador)
            Else
                Return dbCmdSelectDocumentosEstadosPesoCacheOleDb(dtFechaInicial, dtFechaFinal, _
                                                         iIdDelegacionTramite, iEstadosWorkflowIn, _
                                                         bPendientesEnvioEnCE, 0)
            End If


        Catch ex As Exception
            ' As in the other dispatchers, any exception from either builder, including their own
            ' LogSavedException, is logged here and replaced.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

End Module
#End If
