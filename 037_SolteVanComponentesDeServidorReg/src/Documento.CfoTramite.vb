' These members of the Documento class record and read CFO tramite, CFO diligencia and observation
' data in the DBCentral database. Each method builds its commands through Consultas or
' ConsultasEstructuras and runs them on Database.Item("DBCentral"). Errors are handled one way
' throughout: an unexpected exception is logged with LogServer and replaced by
' Log.LogSavedException, while a LogSavedException that arrives is passed on without being logged
' again. The IniciarCFOTramitePorOtrosColegios overloads open their own transaction, produce or
' find the diligencia document, record its states, commit, and only then start the workflow.
' Overloads that take an IDbTransaction attach it to their commands, so a caller can group them
' with its own writes.
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Log.Server
Imports System.Data
Imports Generic.Databases

Partial Public Class Documento
    Inherits System.MarshalByRefObject
    Implements IAvisable

#Region "DBAgent"

    ''' <summary>
    ''' Writes the two observation texts and the revised flag to an observation row. With TORNERA it
    ''' then brings the stored reasons in line with dTableMotivos: a reason whose Valor is true is
    ''' updated or inserted, and a reason whose Valor is false is deleted. oAuditValues goes to the
    ''' update and insert commands but not to the delete. BusinessException is logged and rethrown
    ''' as the same object, so callers can still tell business errors apart.
    ''' </summary>
    Public Sub ActualizarDocumentoObservacion(ByVal iIdObservacion As Integer, _
                                                 ByVal iIdExpediente As Integer, _
                                                 ByVal iIdDocumento As Integer, _
                                                 ByVal iIdEstructura As Integer, _
                                                 ByVal sObservacion1 As String, _
                                                 ByVal sObservacion2 As String, _
                                                 ByVal dTableMotivos As DataTable, _
                                                 ByVal bRevisada As Boolean, _
                                                 ByVal oAuditValues() As Object)
        Dim cmd As IDbCommand
        Try

            'Actualizar en documento_observaciones los campos Observacion_1 y Observacion_2
            If Constantes.TORNERA Then
                ' With TORNERA the caller's texts are stored exactly as given.
                cmd = ConsultasEstructuras.dbCmdUpdateDocumentoObservacion(iIdObservacion, sObservacion1, sObservacion2, bRevisada, oAuditValues)
                Database.Item("DBCentral").ExecuteQuery(cmd)
            Else
                ' Without TORNERA both texts are stored as empty strings whatever the
                ' caller sent, and the reason table is never read, so it may be Nothing.
                cmd = ConsultasEstructuras.dbCmdUpdateDocumentoObservacion(iIdObservacion, "", "", bRevisada, oAuditValues)
                Database.Item("DBCentral").ExecuteQuery(cmd)
            End If

            If Constantes.TORNERA Then

                ' With TORNERA a Nothing table fails here and surfaces as
                ' LogSavedException.
                For Each rowMotivo As DataRow In dTableMotivos.Rows
                    ' Valor goes through CBool, so a DBNull or non-boolean cell throws and the
                    ' caller receives LogSavedException. Rows processed before that point have
                    ' already been written, because no transaction is used here.
                    If CBool(rowMotivo("Valor")) = True Then
                        'Actualizar o Insertar Motivo
                        cmd = ConsultasEstructuras.dbCmdUpdateDocumentoObservacionMotivos(iIdObservacion, CByte(rowMotivo("id_motivo")), oAuditValues)
                        ' A result of zero means no stored row matched the update, so the reason
                        ' is inserted instead. For example, if motivo 3 is ticked for the first
                        ' time, the update matches nothing and the insert adds it. If it is ticked
                        ' again on a later save, the update matches one row and the insert is
                        ' skipped.
                        If Database.Item("DBCentral").ExecuteQuery(cmd) = 0 Then
                            'Insertar
                            cmd = ConsultasEstructuras.dbCmdInsertDocumentoObservacionMotivos(iIdObservacion, CInt(rowMotivo("id_motivo")), iIdExpediente, iIdDocumento, iIdEstructura, oAuditValues)
                            Database.Item("DBCentral").ExecuteQuery(cmd)
                        End If
                    Else
                        'Si el valor es false eliminamos la entrada motivo si existe
                        cmd = ConsultasEstructuras.dbCmdDeleteDocumentoObservacionesMotivos(iIdObservacion, CInt(rowMotivo("id_motivo")))
                        Database.Item("DBCentral").ExecuteQuery(cmd)
                    End If
                Next
            End If

        Catch boEx As BusinessException
            LogServer.SaveErrorInLogFile(boEx)
            Throw boEx
        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Removes an observation and its reasons with two separate commands that do not share a
    ''' transaction. The reasons go first, before the observation they belong to. If the second
    ''' command fails, the reasons are already gone and the observation row remains.
    ''' </summary>
    Public Sub EliminarDocumentoObservacion(ByVal iIdObservacion As Integer, ByVal oAuditValues() As Object)
        Dim cmd As IDbCommand

        Try

            'Eliminar las entradas en Documento_Observaciones_Motivos
            cmd = ConsultasEstructuras.dbCmdDeleteDocumentoObservacionesMotivos(iIdObservacion, -1)
            Database.Item("DBCentral").ExecuteQuery(cmd)

            'Eliminar la entrada en documento_observaciones
            cmd = ConsultasEstructuras.dbCmdDeleteDocumentoObservaciones(iIdObservacion)
            Database.Item("DBCentral").ExecuteQuery(cmd)

        Catch boEx As BusinessException
            LogServer.SaveErrorInLogFile(boEx)
            Throw boEx
        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Overload for callers without a transaction; it passes Nothing to the transactional version.
    ''' </summary>
    Public Function dSetGetDiligencia(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim cmd As IDbCommand
        Dim oDataSet As New DataSet

        Try
            Return dSetGetDiligencia(Nothing, iIdExpediente, iIdDocumento)
        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Fills a new DataSet with table "CFO_Diligencias" for the given expediente and document. The
    ''' DataSet is returned even when the query finds no row, so callers must check the row count.
    ''' Setting cmd.Transaction to dbtrans lets the read see uncommitted writes made in the same
    ''' transaction.
    ''' </summary>
    Public Function dSetGetDiligencia(ByVal dbtrans As IDbTransaction, _
                                        ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer) As DataSet
        Dim cmd As IDbCommand
        Dim oDataSet As New DataSet

        Try

            cmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
            cmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDataSet, "CFO_Diligencias")


        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
        Return oDataSet
    End Function


    ''' <summary>
    ''' Reads the diligencia of the document that belongs to a workflow object. It first looks up
    ''' id_expediente and id_documento for iIdObjetoUnicoWorkflow, then delegates to the overload
    ''' above inside the same transaction.
    ''' </summary>
    Public Function dSetGetDiligencia(ByVal dbtrans As IDbTransaction, _
                                        ByVal iIdObjetoUnicoWorkflow As Integer) As DataSet
        Dim cmd As IDbCommand
        Dim oDataSet As New DataSet
        Dim oDataSetWorkflow As New DataSet
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer

        Try

            'Sacar el idexpediente y el iddocumento del workflow
            cmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoUnicoWorkflow)
            cmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDataSetWorkflow, "InfoFromWorkflow")
            ' The fresh DataSet holds only this table, so Tables("InfoFromWorkflow") and Tables(0)
            ' below are the same table. When no row exists, both ids stay 0 and the diligencia
            ' query runs with 0 and 0.
            If oDataSetWorkflow.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = CInt(oDataSetWorkflow.Tables(0).Rows(0).Item("id_expediente"))
                iIdDocumento = CInt(oDataSetWorkflow.Tables(0).Rows(0).Item("id_documento"))
            End If

            Return Me.dSetGetDiligencia(dbtrans, iIdExpediente, iIdDocumento)

        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Inicia un tramite CFO con orden y lo ejecuta.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdEntidadTramite"></param>
    ''' <param name="oColegiados"></param>
    ''' <param name="bCorrecion"></param>
    ''' <param name="sUsuario"></param>
    ''' <returns></returns>
    ''' <remarks>Tramite iniciado desde web , por un colegiado no catastral</remarks>
    Public Function IniciarCFOTramitePorOtrosColegios(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdEntidadTramite As Integer, _
                                                        ByVal oColegiados() As Object, _
                                                        ByVal bCorrecion As Boolean, _
                                                        ByVal sCodigoBELLAREX As String, _
                                                        ByVal sUsuario As String) As Integer

        ' Starts a CFO tramite for an expediente and returns the diligencia document id, or -1
        ' after rollback on any error. In a correction it reuses the existing diligencia document.
        ' Otherwise it copies the newest document of the expediente into a new document, registers
        ' a tramite row with sCodigoBELLAREX, and creates the diligencia row. When no document id
        ' above zero is obtained, the state steps are skipped, the empty transaction is committed,
        ' and that id (for example -1 from GetDocumentoDiligenciaExpediente) is returned.
        Dim dbtrans As IDbTransaction
        Dim dbconn As IDbConnection
        Dim iRetorno As Integer
        Dim iIdDocumento As Integer = -1

        Dim iIdDocSinCFO As Integer
        Dim dbCmd_join As IDbCommand
        Dim iIdTituloDocCFO As Number
        Dim sNombreTipoDocCFO As String
        Dim oDataset As DataSet
        Dim dbCmd As IDbCommand
        Dim iIdWorkFlow As Integer

        Try

            ' The connection is taken from the transaction so Finally can close both, even when
            ' Commit has already run.
            dbtrans = Database.Item("DBCentral").OpenTransaction()
            dbconn = dbtrans.Connection

            'Obtenemos el documento 
            If bCorrecion Then
                'El documento de diligencia se crea automaticamente desde que se inicia la entrada. obtenemos ese documento
                iIdDocumento = GetDocumentoDiligenciaExpediente(iIdExpediente)
            Else
                'El documento de diligencia se crea copiando el documento de solicitud del CFO
                'Copiamos el documento de solicitud
                dbCmd = Database.Item("DBCentral").NewCommand("SELECT MAX(id_documento) FROM documentos WHERE id_expediente = " & iIdExpediente)
                ' MAX(id_document) picks the highest document id in the expediente as the request
                ' document to copy. This query is not attached to dbtrans either.
                iIdDocSinCFO = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

                ' Title id 95 and document type 2 are used both for the name lookup and for the
                ' copy, so the new document's title and its stored name come from the same title
                ' entry.
                iIdTituloDocCFO = New Number(95)
                sNombreTipoDocCFO = CStr(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosNombre(95, 2)))

                ' The copy joins dbtrans, so it is rolled back together with the tramite and
                ' diligencia rows if a later step fails. The user goes in as the single audit
                ' value.
                iIdDocumento = CopiarDocumentoParaEntradaDesdeWeb(dbtrans, iIdExpediente, iIdDocSinCFO, 2, iIdTituloDocCFO, sNombreTipoDocCFO, "", Now, oColegiados, New Object() {sUsuario})

                'Damos de alta en cfo_tramite
                If iIdDocumento > 0 Then
                    ' The tramite row is only added when the copy produced a real document id.
                    InsertarCFOTramite(dbtrans, iIdExpediente, iIdDocumento, iIdEntidadTramite, sCodigoBELLAREX, sUsuario)
                End If

            End If

            'Creamos el trámite
            If iIdDocumento > 0 Then

                If bCorrecion Then
                    'Cambiamos el estado del trámite a Pendiente Revisar Tecnico

                    'Actualiza estado del document a "Pendiente revision del técnico"
                    ActualizarEstadoCFODiligencia(dbtrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.PendienteRevisarTecnico, _
                                                        -1, -1, "", -1, -1, sUsuario)
                    ' The -1 arguments are passed for the tramite's other values, while the new
                    ' sCodigoBELLAREX code is written to the tramite.
                    ActualizarCFOTramite(dbtrans, iIdExpediente, iIdDocumento, -1, -1, sCodigoBELLAREX, sUsuario)

                    ' Removing the earlier CFO files is best effort. Any exception is logged and
                    ' swallowed so that the state changes around it still reach Commit.
                    Try
                        EliminarArchivosCategoriaEnDocumento(dbtrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.ArchivosCFO, "", sUsuario)
                    Catch ex As Exception
                        LogServer.SaveErrorInLogFile(ex)
                    End Try

                    ' Records the document-level state PendienteAprobadoTecnico alongside the
                    ' diligencia state set above.
                    InsertarEstadoDocumento(dbtrans, iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteAprobadoTecnico, New Object() {sUsuario})
                Else
                    'CFO desde cero. enla revision tecnica apartir de este momento se trabaja sobre el documento de diligencia
                    InsertarCFODiligencia(dbtrans, iIdExpediente, iIdDocumento, 0, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.PendienteRevisarTecnico, sUsuario)
                End If

            End If

            ' Everything written so far is committed at once. The workflow steps below run outside
            ' this transaction, so they cannot undo these rows.
            dbtrans.Commit()

            ' A workflow is only created for a new CFO outside TORNERA. A correction keeps the
            ' workflow the document already has.
            If Not Constantes.TORNERA AndAlso Not bCorrecion Then
                'creamos el workflow con el documento de diligencia
                dbCmd_join = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
                ' The workflow id is read from the just-committed diligencia document and passed
                ' to OperacionesAltaDocumento.
                iIdWorkFlow = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd_join))
                OperacionesAltaDocumento(iIdExpediente, iIdWorkFlow)
            End If

            iRetorno = iIdDocumento

        Catch logEx As Log.LogSavedException
            ' The exception was already logged, so it is only rolled back and turned into the -1
            ' result. The Connection check skips Rollback for a transaction whose connection is no
            ' longer set.
            If Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                dbtrans.Rollback()
            End If
            iRetorno = -1
        Catch ex As Exception
            If Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                dbtrans.Rollback()
            End If
            ' Unlike the branch above, this error has not been logged yet. Either way, the method
            ' reports failure through -1 instead of throwing.
            LogServer.SaveErrorInLogFile(ex)
            iRetorno = -1
        Finally
            ' Runs on every path. dbtrans and dbconn are Nothing when OpenTransaction itself
            ' failed.
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(dbconn)
        End Try

        Return iRetorno
    End Function


    ''' <summary>
    ''' Inicia un tramite CFO con orden y lo ejecuta.
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdEntidadTramite"></param>
    ''' <param name="oColegiados"></param>
    ''' <param name="bCorrecion"></param>
    ''' <param name="sUsuario"></param>
    ''' <returns></returns>
    ''' <remarks>Tramite iniciado desde web , por un colegiado no catastral</remarks>
    Public Function IniciarCFOTramitePorOtrosColegios(ByVal iIdExpediente As Integer, _
                                                        ByVal iIdEntidadTramite As Integer, _
                                                        ByVal oColegiados() As Object, _
                                                        ByVal bCorrecion As Boolean, _
                                                        ByVal sUsuario As String) As Integer

        ' Same flow as the overload with sCodigoBELLAREX, with two differences. The tramite row is
        ' inserted with an empty code. The workflow is started directly through a WorkFlowEngine
        ' instead of OperacionesAltaDocumento.
        Dim dbtrans As IDbTransaction
        Dim dbconn As IDbConnection
        Dim iRetorno As Integer
        Dim iIdDocumento As Integer = -1

        Dim iIdDocSinCFO As Integer
        Dim iIdTituloDocCFO As Number
        Dim sNombreTipoDocCFO As String
        Dim oDataset As DataSet
        Dim dbCmd As IDbCommand

        Try

            dbtrans = Database.Item("DBCentral").OpenTransaction()
            dbconn = dbtrans.Connection

            'Obtenemos el documento 
            If bCorrecion Then
                'El documento de diligencia se crea automaticamente desde que se inicia la entrada. obtenemos ese documento
                iIdDocumento = GetDocumentoDiligenciaExpediente(iIdExpediente)
            Else
                'El documento de diligencia se crea copiando el documento de solicitud del CFO
                'Copiamos el documento de solicitud
                dbCmd = Database.Item("DBCentral").NewCommand("SELECT MAX(id_documento) FROM documentos WHERE id_expediente = " & iIdExpediente)
                iIdDocSinCFO = CInt(Database.Item("DBCentral").GetScalarFromQuery(dbCmd))

                iIdTituloDocCFO = New Number(95)
                sNombreTipoDocCFO = CStr(Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectTiposDocumentosTitulosNombre(95, 2)))

                iIdDocumento = CopiarDocumentoParaEntradaDesdeWeb(dbtrans, iIdExpediente, iIdDocSinCFO, 2, iIdTituloDocCFO, sNombreTipoDocCFO, "", Now, oColegiados, New Object() {sUsuario})

                'Damos de alta en cfo_tramite
                If iIdDocumento > 0 Then
                    ' An empty string takes the place of the code that the other overload stores.
                    InsertarCFOTramite(dbtrans, iIdExpediente, iIdDocumento, iIdEntidadTramite, "", sUsuario)
                End If

            End If

            'Creamos el trámite
            If iIdDocumento > 0 Then

                ' Unlike the overload with sCodigoBELLAREX, a correction here neither updates the
                ' tramite row nor deletes earlier CFO files.
                If bCorrecion Then
                    'Cambiamos el estado del trámite a Pendiente Revisar Tecnico

                    'Actualiza estado del document a "Pendiente revision del técnico"
                    ActualizarEstadoCFODiligencia(dbtrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.PendienteRevisarTecnico, -1, -1, "", -1, -1, sUsuario)

                    InsertarEstadoDocumento(dbtrans, iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.PendienteAprobadoTecnico, New Object() {sUsuario})
                Else
                    'CFO desde cero. enla revision tecnica apartir de este momento se trabaja sobre el documento de diligencia
                    InsertarCFODiligencia(dbtrans, iIdExpediente, iIdDocumento, 0, ComponentesDeServidor.Constantes.TiposEstadosCFODiligencia.PendienteRevisarTecnico, sUsuario)
                End If

            End If

            ' Commit comes before the workflow is started, so a workflow failure lands in the
            ' handlers below after the data has already been saved.
            dbtrans.Commit()

            If Not Constantes.TORNERA AndAlso Not bCorrecion Then
                'creamos el workflow con el documento de diligencia
                Dim objWorkFlow As New Generic.WorkFlow.WorkFlowEngine
                Dim cmd_join As IDbCommand = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
                Dim iIdWorkFlow As Integer = CInt(Database.Item("DBCentral").GetScalarFromQuery(cmd_join))
                ' The values 3 and 2 are passed to InsertObjectInitialProcess as they stand,
                ' together with the workflow id of the new diligencia document.
                objWorkFlow.InsertObjectInitialProcess(iIdWorkFlow, 3, 2)
            End If

            iRetorno = iIdDocumento

        Catch logEx As Log.LogSavedException
            If Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                dbtrans.Rollback()
            End If
            iRetorno = -1
        Catch ex As Exception
            If Not dbtrans Is Nothing AndAlso Not dbtrans.Connection Is Nothing Then
                dbtrans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            iRetorno = -1
        Finally
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(dbconn)
        End Try

        Return iRetorno
    End Function


    ''' <summary>
    ''' Delega un tramite CFO a un colegio. Esta funcionalidad no la usamos para delegar en otros colegios, delegamo de tecnico a tecnico
    ''' </summary>
    ''' <param name="iIdExpediente"></param>
    ''' <param name="iIdDocumento"></param>
    ''' <param name="iDelegacion"></param>
    ''' <param name="sUsuario"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DelegarDiligencia(ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal iDelegacion As Integer, _
                                        ByVal sUsuario As String) As Boolean

        ' Writes iDelegacion to the CFO diligencia of the given document without a transaction.
        ' Every other value is passed as -1 or an empty string. The method returns True or throws
        ' LogSavedException; it never returns False.
        Try

            ActualizarCFODiligencia(Nothing, iIdExpediente, iIdDocumento, -1, -1, -1, "", -1, iDelegacion, sUsuario)

            Return True

        Catch boEx As Generic.Log.LogSavedException
            Throw boEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)

            Throw New Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Overload for callers without a transaction; it passes Nothing, so each command in the other
    ''' overload runs by itself.
    ''' </summary>
    Public Function IniciarCFOTramitePorTORTAFEN(ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, _
                                                    ByVal sUsuario As String) As Integer

        Try


            Return IniciarCFOTramitePorTORTAFEN(Nothing, iIdExpediente, iIdDocumento, sUsuario)


        Catch logEx As Generic.Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Registers a tramite row for the document with entity 0 and an empty code. If the document's
    ''' title id is 97 or 214, it also links the tramite to a visado CFO document of the same
    ''' expediente. Exceptions follow the class pattern, so the caller decides whether to roll back
    ''' its transaction.
    ''' </summary>
    Public Function IniciarCFOTramitePorTORTAFEN(ByVal dbtrans As System.Data.IDbTransaction, _
                                                    ByVal iIdExpediente As Integer, _
                                                    ByVal iIdDocumento As Integer, _
                                                    ByVal sUsuario As String) As Integer

        Dim iCFOTramite As Integer
        Dim dataset As DataSet
        Dim iRetorno As Integer = 0
        Try

            ' The insert, like the update below, the title lookups and the visa query, joins the
            ' caller's transaction.
            InsertarCFOTramite(dbtrans, iIdExpediente, iIdDocumento, 0, "", sUsuario)

            'si el documento actual es un CFO. buscamos el exp de diligencia que visa ese cfo. actualizando el epx asociado (CFODiligencia) 
            ' con ese cfo, en la tabla de cfo_tramte
            If iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento) = 97 Or iDameIdTituloDocumento(dbtrans, iIdExpediente, iIdDocumento) = 214 Then

                ' When several visado CFO documents exist, only the first row returned by the
                ' query is linked.
                dataset = DameDocumentosCFOVisadosEnExpediente(dbtrans, iIdExpediente)
                ' With no visado CFO document, the tramite row stays unlinked and no error is
                ' raised.
                If dataset.Tables(0).Rows.Count > 0 Then
                    'Actualizamos el expediente cfo asociado a la tabla cfo_tramite
                    ActualizarCFOTramite(dbtrans, iIdExpediente, iIdDocumento, -1, -1, "", CInt(dataset.Tables(0).Rows(0).Item("id_expediente")), CInt(dataset.Tables(0).Rows(0).Item("id_documento")), sUsuario)
                End If

            End If

        Catch logEx As Generic.Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try

        Return iCFOTramite

    End Function


    ''' <summary>
    ''' Finds the entity id of the colegio de aparejadores for an expediente's municipality, or
    ''' returns -1. The municipality comes from the first address row that GetDireccionesExpediente
    ''' loads with argument 2. The colegio is then looked up for that Id_Municipio.
    ''' </summary>
    Public Function GetColegioAparejadoresExpediente(ByVal iIdExpediente As Integer) As Integer
        Dim cmd As IDbCommand
        Dim oDataSet As DataSet
        Dim oRow As DataRow
        Dim iRetorno As Integer = -1
        Dim objExpediente As Expediente


        Try

            oDataSet = New DataSet

            'Sacar el municipio por la direccion
            objExpediente = New Expediente()
            objExpediente.GetDireccionesExpediente(iIdExpediente, oDataSet, 2)

            ' Without an address row, no colegio query runs and -1 is returned.
            If Not oDataSet Is Nothing AndAlso oDataSet.Tables.Count > 0 AndAlso oDataSet.Tables(0).Rows.Count > 0 Then
                cmd = Consultas.dbCmdSelectColegioAparejadoresFromAyuntamiento(CInt(oDataSet.Tables(0).Rows(0).Item("Id_Municipio")))
                ' The colegio rows are added to the same DataSet as the addresses, which is why
                ' the check below requires more than one table.
                Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDataSet, "ColegioAparejadores")

                If oDataSet.Tables.Count > 1 AndAlso oDataSet.Tables("ColegioAparejadores").Rows.Count > 0 Then
                    For Each oRow In oDataSet.Tables("ColegioAparejadores").Rows
                        ' Every row is visited and the last non-null id wins. For example, rows
                        ' 12, DBNull and 7 give 7, while rows that are all DBNull leave -1.
                        If Not oRow("Id_Entidad_Colegio_Aparejadores") Is DBNull.Value Then
                            iRetorno = CInt(oRow("Id_Entidad_Colegio_Aparejadores"))
                        End If
                    Next
                End If

            End If

            Return iRetorno

        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the entity that should receive notices for a document, chosen by its title id. For
    ''' title 95 it reads Id_Entidad_Tramite from CFO_Tramite. For titles 223 and 247 it reads
    ''' Id_Entidad_diligencia from CFO_Diligencia. Any other title, or a title with no stored row,
    ''' gives -1.
    ''' </summary>
    Public Function GetColegioAparejadoresDeCFOOrDiligenciaParaAvisos(ByVal iIdExpediente As Integer, _
                                                                      ByVal iIdDocumento As Integer) As Integer
        Dim cmd As IDbCommand
        Dim oDataSet As DataSet
        Dim oRow As DataRow
        Dim iRetorno As Integer = -1
        Dim bIsSolicitudDesdeWeb As Boolean


        Try

            oDataSet = New DataSet

            ' This overload of iDameIdTituloDocumento takes no transaction, so it reads only
            ' committed data.
            Select Case iDameIdTituloDocumento(iIdExpediente, iIdDocumento)
                Case 95
                    cmd = Consultas.dbCmdSelectCFOTramite(iIdExpediente, iIdDocumento)
                    Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDataSet, "CFO_Tramite")
                    If Not oDataSet Is Nothing AndAlso oDataSet.Tables.Count > 0 AndAlso oDataSet.Tables("CFO_Tramite").Rows.Count > 0 Then
                        iRetorno = CInt(oDataSet.Tables("CFO_Tramite").Rows(0).Item("Id_Entidad_Tramite"))
                    End If

                Case 223
                    cmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                    Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDataSet, "CFO_Diligencia")
                    If Not oDataSet Is Nothing AndAlso oDataSet.Tables.Count > 0 AndAlso oDataSet.Tables("CFO_Diligencia").Rows.Count > 0 Then
                        iRetorno = CInt(oDataSet.Tables("CFO_Diligencia").Rows(0).Item("Id_Entidad_diligencia"))
                    End If

                Case 247
                    ' Title 247 is handled exactly like 223.
                    cmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
                    Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDataSet, "CFO_Diligencia")
                    If Not oDataSet Is Nothing AndAlso oDataSet.Tables.Count > 0 AndAlso oDataSet.Tables("CFO_Diligencia").Rows.Count > 0 Then
                        iRetorno = CInt(oDataSet.Tables("CFO_Diligencia").Rows(0).Item("Id_Entidad_diligencia"))
                    End If

                Case Else
                    iRetorno = -1
            End Select


            Return iRetorno

        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try

    End Function


    ''' <summary>
    ''' Returns the Id_Documento of the first diligencia document of the expediente, or -1 when none
    ''' exists. The query runs outside any transaction. A -1 makes IniciarCFOTramitePorOtrosColegios
    ''' skip its state updates and return -1.
    ''' </summary>
    Private Function GetDocumentoDiligenciaExpediente(ByVal iIdExpediente As Integer) As Integer
        Dim cmd As IDbCommand
        Dim oDataSet As DataSet


        Try
            oDataSet = New DataSet
            cmd = Consultas.dbCmdSelectDocumentoDiligenciaDeExpediente(iIdExpediente)
            Database.Item("DBCentral").GetDataSetFromQuery(cmd, oDataSet, "DocumentosDiligencia")

            If Not oDataSet Is Nothing AndAlso oDataSet.Tables.Count > 0 AndAlso oDataSet.Tables("DocumentosDiligencia").Rows.Count > 0 Then
                Return CInt(oDataSet.Tables("DocumentosDiligencia").Rows(0).Item("Id_Documento"))
            End If

            Return -1

        Catch logEx As Log.LogSavedException
            Throw logEx
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Stores an uploaded file under the ArchivosCFO category of a document in its own transaction
    ''' and returns the new file id. The two trailing zeros are passed to AsociarArchivoCategoria as
    ''' they stand. Unlike most methods here, failures are never thrown: the transaction is rolled
    ''' back and -1 is returned.
    ''' </summary>
    Public Function AsociarArchivoCFOTramite(ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                             ByVal iIdTipoArchivoCFO As Integer, _
                                             ByVal oArchivo() As Byte, _
                                             ByVal sNombreArchivo As String, _
                                             ByVal sUsuario As String) As Integer

        Dim dbconn As IDbConnection

        Dim dbtrans As IDbTransaction

        Try


            dbtrans = Database.Item("DBCentral").OpenTransaction()
            dbconn = dbtrans.Connection

            ' Commit only happens after this call succeeds, so a failed upload leaves no partial
            ' file record.
            Dim iIDArchivo As Integer = AsociarArchivoCategoria(dbtrans, iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.TiposCategoriasArchivos.ArchivosCFO, _
                                                        iIdTipoArchivoCFO, oArchivo, sNombreArchivo, sUsuario, 0, 0)

            dbtrans.Commit()

            Return iIDArchivo


        Catch boEx As Generic.Log.LogSavedException
            ' The exception was already logged, so this branch only rolls back before returning
            ' -1.
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Return -1
        Catch ex As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Return -1
        Finally
            ' Runs after Return as well, closing the transaction and its connection on every path.
            Database.Item("DBCentral").CloseTransaction(dbtrans)
            Database.Item("DBCentral").CloseConnection(dbconn)
        End Try

    End Function


#End Region

End Class
