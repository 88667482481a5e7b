' Builds the SQL commands the workflow engine runs against its tables, each as a shared function
' that concatenates integer ids and provider-formatted dates into text and wraps it with
' Database.Item(WorkFlowEngine.dbProvider).NewCommand. One group manages the
' WORKFLOW_Objetos_A_Comprobar queue, ordered by Id_Orden_Proceso: read its head, read its highest
' order, insert and delete entries. Another group works on WORKFLOW_Procesos_Objetos rows, where a
' null Fecha_Final marks an object as still in a process and Procesar = 1 marks it as pending. The
' rest read graph transitions and rollback paths. The caller receives an unexecuted command and is
' responsible for attaching a transaction, running it and disposing it.
Imports System.Text
Imports Generic.Log
Imports Generic.Databases
Imports Generic.Log.Server
Friend Class Querys

    ''' <summary>
    ''' Returns the queue entry with the lowest Id_Orden_Proceso, so entries are taken in
    ''' insertion-order number; columns come back as order, object, graph, and an empty queue yields
    ''' no row.
    ''' </summary>
    Public Shared Function dbCmdSelectFirsObjectInGraph() As IDbCommand

        Dim dbCmd As IDbCommand

        Try
            With New StringBuilder(1)
                .Append("SELECT top 1 Id_Orden_Proceso, Id_Objeto, Id_Grafo FROM WORKFLOW_Objetos_A_Comprobar ORDER BY Id_Orden_Proceso")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With
        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
           
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Removes one queue entry by its order number, the value read from the first column of
    ''' dbCmdSelectFirsObjectInGraph.
    ''' </summary>
    Public Shared Function dbCmdDeleteObjectInGraph(ByVal iOrder As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Try
            With New StringBuilder(2)
                .Append("Delete WORKFLOW_Objetos_A_Comprobar WHERE Id_Orden_Proceso = " & iOrder)
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With
        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
          
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Ends the object's open stay in the process by stamping Fecha_Final with the current time;
    ''' rows already closed are left unchanged.
    ''' </summary>
    Public Shared Function dbCmdUpdateProcessStatusObject(ByVal iProcess As Int32, ByVal iIdObject As Int32) As IDbCommand

        Dim dbCmd As IDbCommand
        Try

            With New StringBuilder
                .Append("Update WORKFLOW_Procesos_Objetos SET Fecha_Final = " & Database.Item(WorkFlowEngine.dbProvider).QueryLiteral.FromDateTime(DateTime.Now) & " WHERE Id_Proceso = " & iProcess)
                .Append(" AND Id_Objeto = " & iIdObject & " AND Fecha_final is null ")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With

        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
           
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Keeps the row open but sets Procesar to 0, which excludes it from dbCmdSelectProcessInGraph
    ''' and dbCmdSelectProcessWithOutTransition, since both filter on Procesar = 1.
    ''' </summary>
    Public Shared Function dbCmdUpdateNoProcessObject(ByVal iProcess As Int32, ByVal iIdObject As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Try

            With New StringBuilder
                .Append("Update WORKFLOW_Procesos_Objetos SET Procesar = " & 0 & " WHERE Id_Proceso = " & iProcess)
                .Append(" AND Id_Objeto = " & iIdObject & " AND Fecha_final is null ")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With

        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
          
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns a single value, the highest order in the queue; because SQL MAX over no rows yields
    ''' NULL, callers must handle an empty queue.
    ''' </summary>
    Public Shared Function dbCmdSelectMaximumOrderTestedObjects() As IDbCommand

        Dim dbCmd As IDbCommand

        Try

            With New StringBuilder(114)
                .Append("SELECT ")
                .Append("MAX (")
                .Append("ID_ORDEN_PROCESO ")
                .Append(") ")
                .Append("AS ")
                .Append("ID_ORDEN_PROCESO ")
                .Append("FROM ")
                .Append("WORKFLOW_OBJETOS_A_COMPROBAR ")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Stores iMaxOrder exactly as passed in Id_Orden_Proceso; the head query orders by this value,
    ''' so it decides when this entry is read.
    ''' </summary>
    Public Shared Function dbCmdInsertObjectInGraph(ByVal iIdObject As Int32, ByVal iGraphId As Int32, ByVal iMaxOrder As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Try
            With New StringBuilder(3)
                .Append("INSERT INTO WORKFLOW_Objetos_A_Comprobar (ID_objeto, ID_Grafo,Id_Orden_Proceso)")
                .Append(" VALUES (" & iIdObject)
                .Append(" , " & iGraphId & "," & iMaxOrder & ")")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With

        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
           
            LogServer.SaveErrorInLogFile(ex, iIdObject, iGraphId)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' For each open, pending process of the object, returns the transitions in the given graph
    ''' that start from that process; for example, if object 42 is open in process 7 and graph 3 has
    ''' transitions 7 to 8 and 7 to 9, two rows are returned.
    ''' </summary>
    Public Shared Function dbCmdSelectProcessInGraph(ByVal iIdObjeto As Int32, ByVal iGraphId As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Try
            With New StringBuilder
                .Append("SELECT WORKFLOW_Transiciones.Id_Transicion, Id_Proceso_Origen, Id_Proceso_Destino FROM WORKFLOW_Transiciones, WORKFLOW_Grafos_Transiciones, WORKFLOW_Procesos, WORKFLOW_Procesos_objetos")
                .Append(" Where WORKFLOW_Procesos_objetos.ID_objeto = " & iIdObjeto)
                .Append(" AND WORKFLOW_Grafos_Transiciones.ID_Transicion = WORKFLOW_Transiciones.ID_Transicion ")
                .Append(" AND WORKFLOW_Grafos_Transiciones.ID_Grafo = " & iGraphId)
                ' The join to WORKFLOW_Procesos means that only origins present in that table
                ' produce rows.
                .Append(" AND WORKFLOW_Transiciones.ID_Proceso_Origen = WORKFLOW_Procesos.Id_Proceso")
                .Append(" AND WORKFLOW_Procesos_Objetos.Id_Proceso = WORKFLOW_Procesos.Id_Proceso")
                .Append(" AND WORKFLOW_Procesos_Objetos.Fecha_Final is null")
                .Append(" AND WORKFLOW_Procesos_Objetos.Procesar = " & 1)
                .Append(" ORDER BY WORKFLOW_Procesos_Objetos.Id_Proceso ")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With
        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex, iIdObjeto, iGraphId)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the object's open, pending processes that are a destination but never an origin in
    ''' the graph, the graph's end points; with only 7 to 8 in graph 3, an object open in 8 is
    ''' returned and one open in 7 is not.
    ''' </summary>
    Public Shared Function dbCmdSelectProcessWithOutTransition(ByVal iIdObjeto As Int32, ByVal iGraphId As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Try
            With New StringBuilder
                .Append("SELECT Id_Proceso FROM WORKFLOW_Procesos_objetos")
                .Append(" WHERE ID_objeto = " & iIdObjeto)
                .Append(" AND Procesar = " & 1)
                .Append(" AND Fecha_Final is  null  ")
                ' The NOT IN subquery removes every process that starts a transition in this
                ' graph.
                .Append(" AND Id_Proceso NOT IN (SELECT  WORKFLOW_Transiciones.Id_Proceso_Origen AS Expr1 FROM WORKFLOW_Transiciones INNER JOIN ")
                .Append(" WORKFLOW_Grafos_Transiciones ON WORKFLOW_Transiciones.Id_Transicion = WORKFLOW_Grafos_Transiciones.Id_Transicion")
                .Append(" WHERE     WORKFLOW_Grafos_Transiciones.Id_Grafo = " & iGraphId & ")")
                ' The IN subquery keeps only processes that some transition in this graph leads
                ' to, so a process with no transitions at all is not returned.
                .Append(" AND Id_Proceso IN (SELECT workflow_transiciones.id_proceso_destino FROM")
                .Append(" workflow_transiciones INNER JOIN workflow_grafos_transiciones ON ")
                .Append(" workflow_transiciones.id_transicion = ")
                .Append(" workflow_grafos_transiciones.id_transicion ")
                .Append(" WHERE ")
                .Append(" workflow_grafos_transiciones.id_grafo = " & iGraphId & ")")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With

        Catch lscEx As LogSavedException
            Throw lscEx
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
          
            LogServer.SaveErrorInLogFile(ex, iIdObjeto, iGraphId)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Counts the object's open rows for one process; a result of 0 means the object is not
    ''' currently in that process, the same test Process applies before inserting.
    ''' </summary>
    Public Shared Function dbCmdSelectExistingProcess(ByVal iIdObjetoWorkflow As Int32, ByVal iIdProcess As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Try
            With New StringBuilder(550)
                .Append(" SELECT     COUNT(Id_Objeto) AS Numero ")
                .Append(" FROM         WORKFLOW_Procesos_Objetos ")
                .Append(" WHERE     (Id_Objeto = " & iIdObjetoWorkflow & ") AND (Fecha_Final IS NULL) ")
                .Append(" AND (")
                .Append(" ID_Proceso = " & iIdProcess & "  ")
                .Append(" )")

                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)

            End With

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
           
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists the origin and destination of each transition on one rollback path, sorted by that
    ''' path's Orden so callers can step through them in sequence.
    ''' </summary>
    Public Shared Function dbCmdSelectRollbackPathProcesses(ByVal iPathId As Int32) As IDbCommand

        Dim dbCmd As IDbCommand

        Try

            With New StringBuilder()
                .Append("SELECT     WORKFLOW_Transiciones.Id_Proceso_Origen, WORKFLOW_Transiciones.Id_Proceso_Destino, ")
                .Append("WORKFLOW_TRANSICIONES_CAMINOS_DESHACER.Orden ")
                .Append("FROM         WORKFLOW_TRANSICIONES_CAMINOS_DESHACER INNER JOIN ")
                .Append("                      WORKFLOW_Transiciones ON  ")
                .Append("                      WORKFLOW_TRANSICIONES_CAMINOS_DESHACER.Id_Transicion = WORKFLOW_Transiciones.Id_Transicion INNER JOIN ")
                ' The inner join with WORKFLOW_CAMINOS_DESHACER means that a path id missing from
                ' that table returns no rows, even if transition links exist.
                .Append("                      WORKFLOW_CAMINOS_DESHACER ON  ")
                .Append("			WORKFLOW_TRANSICIONES_CAMINOS_DESHACER.Id_Camino = WORKFLOW_CAMINOS_DESHACER.Id_Camino ")
                .Append("			WHERE(WORKFLOW_CAMINOS_DESHACER.Id_Camino = " & iPathId & " ) ")
                .Append(" ORDER BY WORKFLOW_TRANSICIONES_CAMINOS_DESHACER.Orden ")
                dbCmd = Database.Item(WorkFlowEngine.dbProvider).NewCommand(.ToString)
            End With

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
          
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
        Return dbCmd
    End Function
End Class
