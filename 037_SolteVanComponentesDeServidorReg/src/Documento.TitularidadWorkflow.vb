' Server-side data access for documents in an expediente and their titularidad workflow records,
' all run against the "DBCentral" database with commands built by Consultas. Read methods fill
' named tables in a DataSet or return a single scalar, and the one write method replays a
' DataTable's row states as delete, update or insert commands. Every method shares one error
' pattern: a LogSavedException passes straight through, and any other exception is written to the
' log file and replaced by a new LogSavedException, so each error is logged once. Inheriting
' MarshalByRefObject lets remoting callers use an instance by reference across an application
' domain boundary.
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Databases

Partial Public Class Documento
    Inherits MarshalByRefObject

#Region " Getters & Setters "

    ''' <summary>
    ''' Trae los documentos de un expediente, sus titulares y los colegiados con permisos
    ''' </summary>
    ''' <param name="iIdExpediente">Identificador del expediente a buscar</param>
    ''' <returns>DataSet</returns>
    Public Function dSetGetDocumentosDeExpedienteTitulares(ByVal iIdExpediente As Integer, ByVal iIdDelegacionTramite As Integer) As DataSet
        ' The result holds three tables in a fixed order: Documentos, then DocumentosTitulares,
        ' then the table of users with permissions, which keeps whatever name it already had.
        Try
            Dim dSetAux As New DataSet
            Dim dbCmd As IDbCommand

            ' primera tabla: numero (registro) y titulo de los documentos en el expediente
            dbCmd = Consultas.dbCmdSelectNumeroYTituloDeDocumentosEnExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAux, "Documentos")

            ' segunda tabla: titulares
            dbCmd = Consultas.dbCmdSelectDocumentosEnExpedienteWorkflowTitularidadObjetos(iIdExpediente, 0)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAux, "DocumentosTitulares")

            ' tercera tabla: los colegiados que tienen permisos
            Dim AdminSeguridad As Seguridad.AdminSeguridad
            AdminSeguridad = New ComponentesDeServidor.Seguridad.AdminSeguridad
            ' Copy returns a table that belongs to no DataSet, so Tables.Add cannot fail because
            ' the returned table is already owned by another DataSet.
            dSetAux.Tables.Add(AdminSeguridad.GetUsuariosConPermisos(6, 0).Copy)

            Return dSetAux
        Catch ex As LogSavedException
            ' An error that was already logged is rethrown as is, so it is not written to the log
            ' a second time.
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            ' The new exception carries no inner exception, so callers learn only that the error
            ' was logged, not its details.
            Throw New LogSavedException
        Finally
        End Try
    End Function

    Public Function DameUltimoDocumentoVisadoDeExpediente(ByVal iidExpediente As Integer) As Byte
        Try
            ' CByte accepts only 0 to 255, so a larger scalar raises an OverflowException, which
            ' is then logged and turned into a LogSavedException.
            Return CByte(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectUltimoDocumentoVisadoDeExpediente(iidExpediente)))
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Sends the table's pending changes to the database one row at a time, choosing the command
    ''' from each row's RowState; Unchanged rows send nothing, and AcceptChanges is never called, so
    ''' the caller's table keeps its row states afterwards.
    ''' </summary>
    Public Sub ActualizaDocumentosDeExpedienteWorkflowTitularidadObjeto(ByVal dTable As DataTable, ByVal oAuditValues() As Object)
        Dim dbCmd As IDbCommand
        Dim iLoop As Integer, iIdObjUnicoWF As Integer, iIdEntidadVisador As Integer
        Dim iIdEntidadVisadorAuditoria As Integer, iIdObjUnicoWFAuditoria As Integer
        Dim iIdEntidadTitular As Integer
        Dim dFechaInicio As DateTime, dFechaFinal As DateTime

        Try
            ' The loop runs by index over every row, deleted ones included, because rows marked
            ' Deleted stay in the collection until AcceptChanges.
            For iLoop = 0 To dTable.Rows.Count - 1
                ' Reading the current version of a deleted row throws
                ' DeletedRowInaccessibleException, so field values are read only for rows that are
                ' not deleted.
                If Not dTable.Rows(iLoop).RowState = DataRowState.Deleted Then
                    iIdEntidadVisador = dTable.Rows(iLoop).Item("id_entidad_visador")
                    iIdEntidadTitular = dTable.Rows(iLoop).Item("id_titular")
                    iIdObjUnicoWF = dTable.Rows(iLoop).Item("id_objeto_unico_workflow")
                    dFechaInicio = dTable.Rows(iLoop).Item("Fecha_inicial")

                    ' A null end date becomes Date.MinValue, and the update and insert commands
                    ' receive that value instead of DBNull.
                    If dTable.Rows(iLoop).Item("Fecha_Final") Is System.DBNull.Value Then
                        dFechaFinal = Date.MinValue
                    Else
                        dFechaFinal = dTable.Rows(iLoop).Item("Fecha_Final")
                    End If
                End If

                If dTable.Rows(iLoop).RowState = DataRowState.Deleted Then
                    ' A deleted row has only its Original version, so the key for the delete comes
                    ' from there.
                    iIdEntidadVisadorAuditoria = dTable.Rows(iLoop).Item("id_entidad_visador", DataRowVersion.Original)
                    iIdObjUnicoWFAuditoria = dTable.Rows(iLoop).Item("id_objeto_unico_workflow", DataRowVersion.Original)

                    dbCmd = Consultas.dbCmdDeleteWorkflowTitularidadObjetos(iIdEntidadVisadorAuditoria, _
                                                                            iIdObjUnicoWFAuditoria)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)

                ElseIf dTable.Rows(iLoop).RowState = DataRowState.Modified Then
                    ' The Original values find the stored record, so a change to the key itself
                    ' still updates the right record. For example, if the visador changes from 5
                    ' to 8, the update is keyed on 5 and writes 8.
                    iIdEntidadVisadorAuditoria = dTable.Rows(iLoop).Item("id_entidad_visador", DataRowVersion.Original)
                    iIdObjUnicoWFAuditoria = dTable.Rows(iLoop).Item("id_objeto_unico_workflow", DataRowVersion.Original)

                    dbCmd = Consultas.dbCmdUpdateWorkflowTitularidadObjetos(iIdEntidadVisadorAuditoria, _
                                                                            iIdObjUnicoWFAuditoria, _
                                                                            iIdEntidadVisador, _
                                                                            iIdObjUnicoWF, _
                                                                            iIdEntidadTitular, _
                                                                            dFechaInicio, _
                                                                            dFechaFinal, _
                                                                            oAuditValues)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)

                ElseIf dTable.Rows(iLoop).RowState = DataRowState.Added Then
                    ' The titular id is passed as text here, so 42 becomes "42", while the update
                    ' command above receives it as an Integer.
                    dbCmd = Consultas.dbCmdInsertWorkFlowTitularidadObjetos(iIdEntidadVisador, _
                                                                            iIdObjUnicoWF, _
                                                                            CStr(iIdEntidadTitular), _
                                                                            dFechaInicio, _
                                                                            dFechaFinal, _
                                                                            oAuditValues)
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)

                End If
            Next iLoop
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the visador for a known workflow object id. CInt on a DBNull scalar would throw,
    ''' and that error is logged and rethrown as a LogSavedException.
    ''' </summary>
    Public Function GetWorkflowTitularidadVisadorObjeto(ByVal iIdObjetoWorkflow As Integer) As Integer
        Dim dbCmd As IDbCommand

        Try
            dbCmd = Consultas.dbCmdSelectWorkflowTitularidadObjetoVisador(iIdObjetoWorkflow)

            Return CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Works out the workflow object from an expediente and a document id, then runs the same
    ''' visador query as the single-argument overload.
    ''' </summary>
    Public Function GetWorkflowTitularidadVisadorObjeto(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdDocumento As Integer) As Integer
        Dim dbCmd As IDbCommand
        Dim dSet As Object
        Dim iIdObjetoWorkflow As Integer

        Try
            ' dSet is declared As Object, so its Tables calls below are late-bound.
            dSet = New DataSet

            ' buscamos el objeto workflow adecuado
            Dim dbCmdDocumentos As IDbCommand
            ' The document id is passed to the document query as a string.
            dbCmdDocumentos = Consultas.dbCmdSelectDocumentos(iIdExpediente, CStr(iIdDocumento))

            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDocumentos, dSet, "InfoFromWorkflow")

            ' When no row matches, iIdObjetoWorkflow stays 0, and the visador query still runs,
            ' using 0 as the id.
            If (dSet.Tables("InfoFromWorkflow").Rows.Count > 0) Then
                ' Tables(0) is the same table as InfoFromWorkflow, because it is the only table
                ' added to this DataSet.
                iIdObjetoWorkflow = CInt(dSet.Tables(0).Rows(0)("id_objeto_unico_workflow"))
            End If

            dbCmd = Consultas.dbCmdSelectWorkflowTitularidadObjetoVisador(iIdObjetoWorkflow)

            Return CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Returns a single Documentos table, and the date bounds are passed on as the strings the
    ''' caller supplied.
    ''' </summary>
    Public Function DameColegiadosExpedientesDeDocumentosEnEstadoParaAvisoRegistro(ByVal iEstado As Constantes.EstadosDocumento, ByVal bDigital As Boolean, _
                                                                                   ByVal sdtFechaInicial As String, ByVal sdtFechaFinal As String) As DataSet
        Dim dSetAux As DataSet
        Dim dbCmd As IDbCommand

        Try
            dSetAux = New DataSet
            dbCmd = Consultas.dbCmdSelectColegiadosYExpedientesDeDocumentosEnEstadoParaAvisoRegistro(Constantes.EstadosDocumento.EnTramite, bDigital, _
                                                                                                     sdtFechaInicial, sdtFechaFinal)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAux, "Documentos")
            Return dSetAux
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The command is disposed whether the query succeeded or failed, and the Nothing check
            ' covers a failure that happens before the command exists.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns two tables, AvisosPendientes and AvisosEnviados, both filtered by the same object,
    ''' entidad, series type and channel.
    ''' </summary>
    Public Function dSetAvisosGeneradosEntidadObjetoAvisable(ByVal iIdObjetoUnicoAvisable As Integer, _
                                                             ByVal iIdEntidad As Integer, _
                                                             ByVal ETipoSerieAviso As ComponentesDeServidor.Constantes.ETipoSerie, _
                                                             ByVal ETipoCanal As ComponentesDeServidor.Constantes.ETipoCanal) As DataSet
        Dim dSet As DataSet
        Dim dbCmd As IDbCommand

        Try
            dSet = New DataSet

            'Avisos pendientes
            dbCmd = Consultas.dbCmdSelectAvisosPendientesEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "AvisosPendientes")

            'Avisos enviados
            dbCmd = Consultas.dbCmdSelectAvisosEnviadosEntidadObjetoAvisable(iIdObjetoUnicoAvisable, iIdEntidad, ETipoSerieAviso, ETipoCanal)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "AvisosEnviados")

            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Clearing the local variable here does not affect the caller, because Return has
            ' already handed back the reference to the DataSet.
            dSet = Nothing
        End Try
    End Function

#End Region

End Class
