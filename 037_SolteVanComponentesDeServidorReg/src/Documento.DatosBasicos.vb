' Reads and writes document data in the "DBCentral" database. It records document states, opens
' and closes workflow process entries, checks whether a document exists, and builds DataSets that
' describe a document for display or cloning. The read methods build commands through Consultas
' and fill named tables into one DataSet, then add small computed one-row tables.
' DameAgentesDocumento is the shared step that adds the colegiados, Encargantes and Profesionales
' tables and reshapes their name columns by the TORNERA flag and the caller's application origin.
' Every method rethrows a LogSavedException untouched and turns any other exception into a logged
' error plus a new LogSavedException, so each failure is written to the log file once.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region " INSERTAR ESTADO DOCUMENTO "
    ''' <summary>
    ''' Writes every requested state through the overload that takes the transaction first, all
    ''' inside one transaction, and commits only after the loop ends. If any state fails, the
    ''' earlier ones are rolled back with it. For example, two states [A, B] give two inserts and a
    ''' single commit. Having no As clause, the function returns Object and leaves it Nothing.
    ''' </summary>
    Public Function InsertarEstadoDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal oAuditValues() As Object, ByVal iIdEstadosDocumento() As Constantes.EstadosDocumento)
        Dim dbCmd As IDbCommand
        Dim dbtrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Try
            ' With a Nothing or empty array no transaction is opened, so the call returns without
            ' touching the database and the Finally block skips the closing steps.
            If Not iIdEstadosDocumento Is Nothing AndAlso iIdEstadosDocumento.Length > 0 Then
                dbtrans = Generic.Databases.Database.Item("DBCentral").OpenTransaction
                ' The connection is kept apart from the transaction because CloseConnection in
                ' Finally still needs it after CloseTransaction has run.
                dbCon = dbtrans.Connection
                Dim i As Integer
                For i = 0 To iIdEstadosDocumento.Length - 1
                    dbCmd = InsertarEstadoDocumento(dbtrans, iIdDocumento, iIdExpediente, iIdEstadosDocumento(i), oAuditValues)
                Next
                dbtrans.Commit()
            End If
        Catch exLog As Log.LogSavedException
            ' A LogSavedException was already logged where it was raised, so it is only rolled
            ' back and rethrown here, and not logged a second time.
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Closing depends on dbtrans being set, and that only happens when the state array had
            ' at least one entry.
            If Not dbtrans Is Nothing Then
                Generic.Databases.Database.Item("DBCentral").CloseTransaction(dbtrans)
                Generic.Databases.Database.Item("DBCentral").CloseConnection(dbCon)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Works in two steps with no shared transaction. It looks up the workflow id that belongs to
    ''' the document and expediente, then runs the insert command for that id, passing the workflow
    ''' state as its integer value. Each step commits on its own.
    ''' </summary>
    Public Function InsertarObjetoProceso(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdProcesoDocumento As Constantes.EstadosWorkflow, ByVal oAuditValues() As Object)
        Dim dbCmd As IDbCommand = Nothing
        Try

            dbCmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
            Dim iIdWorkFlow As Integer = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            dbCmd = Consultas.dbCmdInsertObjetoProceso(iIdWorkFlow, CInt(iIdProcesoDocumento), oAuditValues)
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses the same workflow-id lookup as InsertarObjetoProceso, then runs the command from
    ''' dbCmdUpdateFechaFinalProceso for that id and process. It runs an update command, not a
    ''' delete command.
    ''' </summary>
    Public Function BorrarObjetoProceso(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdProcesoDocumento As Constantes.EstadosWorkflow, ByVal oAuditValues() As Object)
        Dim dbCmd As IDbCommand = Nothing
        Try

            dbCmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
            Dim iIdWorkFlow As Integer = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            dbCmd = Consultas.dbCmdUpdateFechaFinalProceso(iIdWorkFlow, CInt(iIdProcesoDocumento), oAuditValues)
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbCmd = Nothing
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Same workflow-id lookup as the methods above, but it can join a caller's transaction. Note
    ''' the parameter order: expediente comes before documento here, while the Consultas call takes
    ''' documento first.
    ''' </summary>
    Public Function iGetObjetoWorkflow(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
            ' With a transaction, the lookup runs inside it and so can see rows the caller has
            ' written but not yet committed. With Nothing, the command runs on its own.
            If Not dbtrans Is Nothing Then dbCmd.Transaction = dbtrans
            Return Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Maps a workflow object id to its avisable object id through a single scalar query,
    ''' optionally inside the caller's transaction.
    ''' </summary>
    Public Function iGetObjetoAvisable(ByVal dbtrans As IDbTransaction, ByVal iIdObjetoUnicoWorkflow As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand = Consultas.dbCmdSelectIdObjetoAvisableDeIdObjetoWorkflow(iIdObjetoUnicoWorkflow)
            If Not dbtrans Is Nothing Then dbCmd.Transaction = dbtrans
            Return Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Reads the document's workflow id and then opens a transaction. Inside it, the command from
    ''' dbCmdUpdateFechaEstadosDocumentos runs for that state and, unless TORNERA is set, the object
    ''' is queued in the workflow engine's tested queue for GRAFO_DOCUMENTO. Both writes commit or
    ''' roll back together.
    ''' </summary>
    Public Function BorraEstadoDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdEstadoDocumento As Constantes.EstadosDocumento, ByVal oAuditValues() As Object)
        Dim dbCmd As IDbCommand = Nothing
        Dim iObjetoWorkflow As Integer
        Dim dbtrans As IDbTransaction = Nothing
        Dim dbCon As IDbConnection = Nothing
        Try
            ' This lookup runs before the transaction is opened, so it is not part of the later
            ' commit or rollback.
            dbCmd = Consultas.dbCmdSelectIdWorkFlowDocumento(iIdDocumento, iIdExpediente)
            iObjetoWorkflow = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd)

            dbtrans = Generic.Databases.Database.Item("DBCentral").OpenTransaction
            dbCon = dbtrans.Connection

            dbCmd = Consultas.dbCmdUpdateFechaEstadosDocumentos(iIdEstadoDocumento, iObjetoWorkflow, oAuditValues)
            ' The update is enlisted so that it and the queue insert below succeed or fail as one
            ' unit.
            dbCmd.Transaction = dbtrans
            Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbCmd)

            ' Under TORNERA the state date is still updated, but no queue entry is made.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                Dim oWfEngine As New Generic.WorkFlow.WorkFlowEngine
                ' The engine receives dbtrans, so its queue insert belongs to the same commit as
                ' the date update.
                oWfEngine.InsertObjectInTestedQueue(iObjetoWorkflow, GRAFO_DOCUMENTO, dbtrans)

            End If
            dbtrans.Commit()
        Catch exLog As Log.LogSavedException
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Throw exLog
        Catch ex As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' These closing steps run on every path, after either Commit or Rollback has run.
            Generic.Databases.Database.Item("DBCentral").CloseTransaction(dbtrans)
            Generic.Databases.Database.Item("DBCentral").CloseConnection(dbCon)
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that runs the count outside any transaction by passing Nothing.
    ''' </summary>
    Public Function bExisteDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Try
            Return bExisteDocumento(Nothing, iIdExpediente, iIdDocumento)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Counts the matching document rows and returns True when the count is above zero. For
    ''' example, a count of 0 gives False and a count of 2 gives True. Passing Nothing as dbtrans
    ''' leaves the command outside any transaction.
    ''' </summary>
    Public Function bExisteDocumento(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectNumDocumentos(iIdExpediente, iIdDocumento)
            dbCmd.Transaction = dbtrans
            Return Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd) > 0
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Overload keyed by the expediente code string instead of its numeric id. It always runs
    ''' outside a transaction.
    ''' </summary>
    Public Function bExisteDocumento(ByVal sCodExpediente As String, ByVal iIdDocumento As Integer) As Boolean
        Dim dbCmd As IDbCommand
        Try
            dbCmd = Consultas.dbCmdSelectNumDocumentos(sCodExpediente, iIdDocumento)
            Return Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmd) > 0
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' The function's own return variable is created as an empty DataSet. DameDatosBasicosDocumento
    ''' and then DameDocumentoInfoAdicional add their tables to it, and that object is what the
    ''' caller receives.
    ''' </summary>
    Public Function DameDocumento(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            DameDocumento = New DataSet
            DameDatosBasicosDocumento(iIdioma, iIdExpediente, iIdDocumento, DameDocumento)
            DameDocumentoInfoAdicional(iIdExpediente, iIdDocumento, DameDocumento)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as DameDocumento, using the "Nuevo" fillers for both the basic data and the
    ''' extra information.
    ''' </summary>
    Public Function DameDocumentoNuevo(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            DameDocumentoNuevo = New DataSet
            DameDatosBasicosDocumentoNuevo(iIdioma, iIdExpediente, iIdDocumento, DameDocumentoNuevo)
            DameDocumentoNuevoInfoAdicional(iIdExpediente, iIdDocumento, DameDocumentoNuevo)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Variant of DameDatosBasicosDocumento. It also loads TipoDocumento, but it does not load
    ''' EstadosDocumento or Visador. Its agents come from the four-argument overload, so
    ''' representantes are left out. A failure while loading Tipos_Modificaciones does not abort the
    ''' call.
    ''' </summary>
    Private Function DameDatosBasicosDocumentoNuevo(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetResultados As DataSet)
        Dim dbCmdSelectDocumento As IDbCommand = Nothing
        Dim dbCmdSelectCarpetas As IDbCommand
        Dim dbCmdSelectAtributosDocumento As IDbCommand
        Dim dbCmdSelectFasesDocumento As IDbCommand
        Dim dbCmdSelectDocumentoTipoDocumento As IDbCommand
        Dim dbCmdSelectDocumentoTipologiaExpediente As IDbCommand
        Dim dbCmdSelectEquipo As IDbCommand
        Dim dbCmdSelectProfesionales As IDbCommand
        Dim dbCmdSelectCoordinadorPlantilla As IDbCommand

        Dim dbCmdSelectTipoModificacion As IDbCommand

        Dim dbCmdSelectEncargantesDocumento As IDbCommand

        Dim oTipologia As Object
        Dim iTipologia As Integer
        Dim dr As DataRow


        Try
            ' Obtenemos los datos del documento
            dbCmdSelectDocumento = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)

            ' Obtenemos las carpetas del expediente
            dbCmdSelectCarpetas = Consultas.dbCmdSelectCarpetas(iIdExpediente, iIdioma)

            ' Obtenemos los atributos del documento
            dbCmdSelectAtributosDocumento = Consultas.dbCmdSelectAtributosDocumento(iIdioma, iIdDocumento, iIdExpediente)

            ' Obtenemos las tipologia del expediente
            dbCmdSelectDocumentoTipologiaExpediente = Consultas.dbCmdSelectTipologiaExpediente(iIdExpediente)

            'obtenemos las fases del documento
            dbCmdSelectFasesDocumento = Consultas.dbCmdSelectFasesDocumento(iIdioma, iIdExpediente, iIdDocumento)

            ' Obtenemos el tipo de documento 
            dbCmdSelectDocumentoTipoDocumento = Consultas.dbCmdSelectDocumentoTipoDocumento(iIdExpediente, iIdDocumento)


            dbCmdSelectEncargantesDocumento = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, False)


            'Obtener tipo de modificacion
            dbCmdSelectTipoModificacion = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)

            ' All commands are built first and then run one after another. Each
            ' GetDataSetFromQuery call adds its result to dSetResultados under the given table
            ' name, and later code looks the tables up by those names.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dSetResultados, "Documento")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectCarpetas, dSetResultados, "Carpetas")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAtributosDocumento, dSetResultados, "Atributos")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectFasesDocumento, dSetResultados, "Fases")

            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumentoTipoDocumento, dSetResultados, "TipoDocumento")

            ' The four-argument overload passes bIncluirRepresentantes = False, so the Encargantes
            ' query is built with True as its third argument.
            DameAgentesDocumento(Nothing, dSetResultados, iIdExpediente, iIdDocumento)


            ' A failure loading Tipos_Modificaciones is caught here. Outside TORNERA it
            ' is dropped, and the data set is returned without that table. Under TORNERA
            ' the query runs once more, and a second failure goes to the outer handler.
            Try
                Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoModificacion, dSetResultados, "Tipos_Modificaciones")
            Catch ex As Exception
                If SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                    'hay que meter el objeto dataset dSetResultadosHe metido este if porque al recibir el objeto tras pasar por el servidor hay un bug (creemos) y desaparece la tabla
                    Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoModificacion, dSetResultados, "Tipos_Modificaciones")
                End If
            End Try


            ' ConvenioAdministracion is a one-row table with a single Boolean column. It carries
            ' the result of bCompruebaDocumentoConvenioAdministracion for the expediente to
            ' callers, next to the query tables.
            dSetResultados.Tables.Add(New DataTable("ConvenioAdministracion"))
            dSetResultados.Tables("ConvenioAdministracion").Columns.Add("ConvenioAdministracion", Type.GetType("System.Boolean"))
            Dim drConvenio As DataRow = dSetResultados.Tables("ConvenioAdministracion").NewRow
            drConvenio(0) = bCompruebaDocumentoConvenioAdministracion(iIdExpediente)
            dSetResultados.Tables("ConvenioAdministracion").Rows.Add(drConvenio)

            oTipologia = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelectDocumentoTipologiaExpediente)
            ' A DBNull tipologia becomes -1. For example, a query returning DBNull stores -1 and a
            ' query returning 7 stores 7.
            If oTipologia Is DBNull.Value Then
                iTipologia = -1
            Else
                iTipologia = CInt(oTipologia)
            End If

            dSetResultados.Tables.Add(New DataTable("TipologiaExpediente"))
            ' The column is created with no type, so it defaults to String, and the row holds the
            ' text form of iTipologia, such as "-1".
            dSetResultados.Tables("TipologiaExpediente").Columns.Add(New DataColumn("id_tipologia"))
            dr = dSetResultados.Tables("TipologiaExpediente").NewRow
            dr(0) = iTipologia
            dSetResultados.Tables("TipologiaExpediente").Rows.Add(dr)


        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmdSelectDocumento Is Nothing Then dbCmdSelectDocumento.Dispose()
        End Try
        ' Returns the same DataSet the caller passed in. Because the function has no As clause,
        ' its declared result type is Object.
        Return dSetResultados
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet with the document, carpetas, atributos, fases, document states,
    ''' visador, modification types and agents, representantes included. It then adds the
    ''' ConvenioAdministracion and TipologiaExpediente tables. Unlike the "Nuevo" variant, any
    ''' failing query aborts the whole call.
    ''' </summary>
    Public Function DameDatosBasicosDocumento(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dSetResultados As DataSet)
        Dim dbCmdSelectDocumento As IDbCommand = Nothing
        Dim dbCmdSelectCarpetas As IDbCommand
        Dim dbCmdSelectAtributosDocumento As IDbCommand
        Dim dbCmdSelectFasesDocumento As IDbCommand
        Dim dbCmdSelectDocumentoTipoDocumento As IDbCommand
        Dim dbCmdSelectDocumentoTipologiaExpediente As IDbCommand
        Dim dbCmdSelectEquipo As IDbCommand
        Dim dbCmdSelectProfesionales As IDbCommand
        Dim dbCmdSelectCoordinadorPlantilla As IDbCommand
        Dim dbCmdSelectVisador As IDbCommand
        Dim dbCmdSelectEstadosDocumento As IDbCommand
        Dim dbCmdSelectEncargantesDocumento As IDbCommand
        Dim oTipologia As Object
        Dim iTipologia As Integer
        Dim dr As DataRow
        Dim dbCmdSelectTipoModificacion As IDbCommand

        Try
            ' Obtenemos los datos del documento
            dbCmdSelectDocumento = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)

            ' Obtenemos las carpetas del expediente
            dbCmdSelectCarpetas = Consultas.dbCmdSelectCarpetas(iIdExpediente, iIdioma)

            ' Obtenemos los atributos del documento
            dbCmdSelectAtributosDocumento = Consultas.dbCmdSelectAtributosDocumento(iIdioma, iIdDocumento, iIdExpediente)

            'obtenemos las fases del documento
            dbCmdSelectFasesDocumento = Consultas.dbCmdSelectFasesDocumento(iIdioma, iIdExpediente, iIdDocumento)

            ' Obtenemos las tipologia del expediente
            dbCmdSelectDocumentoTipologiaExpediente = Consultas.dbCmdSelectTipologiaExpediente(iIdExpediente)

            ' Obtenemos el visador
            dbCmdSelectVisador = Consultas.dbCmdSelectVisador(iIdExpediente, iIdDocumento)

            'Obtener el estado del documento.
            dbCmdSelectEstadosDocumento = Consultas.dbCmdSelectEstadosDocumentoBarraProgreso(iIdExpediente, iIdDocumento, iIdioma)


            'Obtener tipo de modificacion
            dbCmdSelectTipoModificacion = Consultas.dbCmdSelectDocumentoTiposModificaciones(iIdExpediente, iIdDocumento)


            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, dSetResultados, "Documento")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectCarpetas, dSetResultados, "Carpetas")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAtributosDocumento, dSetResultados, "Atributos")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectFasesDocumento, dSetResultados, "Fases")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEstadosDocumento, dSetResultados, "EstadosDocumento")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectVisador, dSetResultados, "Visador")
            ' There is no inner Try here, so a failure loading Tipos_Modificaciones goes straight
            ' to the outer handler.
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectTipoModificacion, dSetResultados, "Tipos_Modificaciones")

            'agentes
            DameAgentesDocumento(Nothing, dSetResultados, iIdExpediente, iIdDocumento, True)


            dSetResultados.Tables.Add(New DataTable("ConvenioAdministracion"))
            dSetResultados.Tables("ConvenioAdministracion").Columns.Add("ConvenioAdministracion", Type.GetType("System.Boolean"))
            Dim drConvenio As DataRow = dSetResultados.Tables("ConvenioAdministracion").NewRow
            drConvenio(0) = bCompruebaDocumentoConvenioAdministracion(iIdExpediente)
            dSetResultados.Tables("ConvenioAdministracion").Rows.Add(drConvenio)
            ' The primary key on id_estado_documento lets callers use Rows.Find by state id. If
            ' the query returns duplicate ids, setting the key throws, and the call ends in the
            ' logged error path.
            dSetResultados.Tables("EstadosDocumento").PrimaryKey = New DataColumn() {dSetResultados.Tables("EstadosDocumento").Columns("id_estado_documento")}

            oTipologia = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelectDocumentoTipologiaExpediente)
            ' A DBNull tipologia becomes -1, which is stored in an untyped String column below,
            ' exactly as in the "Nuevo" variant.
            If oTipologia Is DBNull.Value Then
                iTipologia = -1
            Else
                iTipologia = CInt(oTipologia)
            End If

            dSetResultados.Tables.Add(New DataTable("TipologiaExpediente"))
            dSetResultados.Tables("TipologiaExpediente").Columns.Add(New DataColumn("id_tipologia"))
            dr = dSetResultados.Tables("TipologiaExpediente").NewRow
            dr(0) = iTipologia
            dSetResultados.Tables("TipologiaExpediente").Rows.Add(dr)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmdSelectDocumento Is Nothing Then dbCmdSelectDocumento.Dispose()
        End Try
        Return dSetResultados
    End Function

    ''' <summary>
    ''' Adds three agent tables to dSetResultados: a copy of the first table from
    ''' DameColegiadosDeDocumento, the Encargantes query result, and a copy of the first table from
    ''' DameProfesionalesDeDocumento. Unless TORNERA is set, it then keeps one naming scheme for the
    ''' name columns. AplicacionOrigen defaults to 0, which takes the branch for origins other than
    ''' ConcellosWeb.
    ''' </summary>
    Public Sub DameAgentesDocumento(ByVal dbtrans As IDbTransaction, ByRef dSetResultados As DataSet, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bIncluirRepresentantes As Boolean, Optional ByVal AplicacionOrigen As SolteVan.ComponentesDeServidor.Constantes.TiposAplicacionesOrigen = 0)
        Dim dbCmdSelectEquipo As IDbCommand
        Dim dbCmdSelectProfesionales As IDbCommand
        Dim dbCmdSelectCoordinadorPlantilla As IDbCommand
        Dim dbCmdSelectVisador As IDbCommand
        Dim dbCmdSelectEncargantesDocumento As IDbCommand = Nothing
        Try
            ' Copy is needed because a DataTable can belong to only one DataSet at a time. Adding
            ' the original table, which is still owned by the returned DataSet, would throw.
            dSetResultados.Tables.Add(Me.DameColegiadosDeDocumento(dbtrans, iIdExpediente, iIdDocumento, True).Tables(0).Copy)

            ' The flag is inverted for the query. bIncluirRepresentantes True passes False, and
            ' False passes True.
            dbCmdSelectEncargantesDocumento = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, Not bIncluirRepresentantes)
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectEncargantesDocumento, dSetResultados, "Encargantes")
            ' Ids_Funciones and Firma are empty columns for callers to fill. The lowercase lookups
            ' below still find them because DataColumnCollection falls back to case-insensitive
            ' name matching.
            dSetResultados.Tables("Encargantes").Columns.Add("Ids_Funciones")
            dSetResultados.Tables("Encargantes").Columns.Add("Firma")
            ' Porcentaje is made writable so callers can edit it. The Encargantes query must
            ' return this column; otherwise the lookup yields Nothing and the call fails into the
            ' logged error path.
            dSetResultados.Tables("Encargantes").Columns("Porcentaje").ReadOnly = False
            ' Values written to Ids_Funciones are limited to 50 characters.
            dSetResultados.Tables("Encargantes").Columns("ids_funciones").MaxLength = 50
            dSetResultados.Tables("Encargantes").Columns("ids_funciones").ReadOnly = False
            dSetResultados.Tables("Encargantes").Columns("firma").ReadOnly = False


            ' The Remove calls below rely on the copied tables being named "colegiados" and
            ' "Profesionales".
            dSetResultados.Tables.Add(Me.DameProfesionalesDeDocumento(dbtrans, iIdExpediente, iIdDocumento).Tables(0).Copy)

            ' Under TORNERA all name columns are kept as the queries return them.
            ' Otherwise the column set depends on AplicacionOrigen.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then

                ' For any origin other than ConcellosWeb, Nombre_Completo is dropped from all
                ' three tables and Profesionales keeps only Nombre. For ConcellosWeb,
                ' Profesionales drops Nombre and renames NombreSolo to Nombre, keeping the surname
                ' columns and Nombre_Completo. Removing a column that is not there throws, which
                ' leads to the logged error path.
                If Not AplicacionOrigen = SolteVan.ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.ConcellosWeb Then
                    'esto lo hago porque para el concello valdrá para los dos idiomas
                    dSetResultados.Tables("colegiados").Columns.Remove("Nombre_Completo")
                    dSetResultados.Tables("Encargantes").Columns.Remove("Nombre_Completo")
                    dSetResultados.Tables("Profesionales").Columns.Remove("Nombre_Completo")

                    dSetResultados.Tables("Profesionales").Columns.Remove("NombreSolo")
                    dSetResultados.Tables("Profesionales").Columns.Remove("Apellido1")
                    dSetResultados.Tables("Profesionales").Columns.Remove("Apellido2")
                Else
                    dSetResultados.Tables("Profesionales").Columns.Remove("Nombre")
                    dSetResultados.Tables("Profesionales").Columns("NombreSolo").ColumnName = "Nombre"


                End If
            End If

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmdSelectEncargantesDocumento Is Nothing Then dbCmdSelectEncargantesDocumento.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Overload that leaves out representantes and uses the default application origin.
    ''' </summary>
    Public Sub DameAgentesDocumento(ByVal dbtrans As IDbTransaction, ByRef dSetResultados As DataSet, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer)
        Try
            DameAgentesDocumento(dbtrans, dSetResultados, iIdExpediente, iIdDocumento, False)
        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Loads the agents with the ConcellosWeb column layout, then formats them in the given
    ''' language with WebCeFormatearTablasAgentes. The formatter therefore sees Nombre already
    ''' renamed from NombreSolo.
    ''' </summary>
    Friend Sub WebCeDameAgentesDocumento(ByVal dbtrans As IDbTransaction, ByRef dSetResultados As DataSet, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Byte)
        Try

            DameAgentesDocumento(dbtrans, dSetResultados, iIdExpediente, iIdDocumento, False, SolteVan.ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.ConcellosWeb)
            WebCeFormatearTablasAgentes(dSetResultados, iIdioma, False)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as WebCeDameAgentesDocumento, but the tables are formatted by
    ''' ConcellosFormatearTablasAgentes.
    ''' </summary>
    Friend Sub ConcellosDameAgentesDocumento(ByVal dbtrans As IDbTransaction, ByRef dSetResultados As DataSet, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Byte)
        Try

            DameAgentesDocumento(dbtrans, dSetResultados, iIdExpediente, iIdDocumento, False, SolteVan.ComponentesDeServidor.Constantes.TiposAplicacionesOrigen.ConcellosWeb)
            ConcellosFormatearTablasAgentes(dSetResultados, iIdioma, False)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub


#Region "CLONADO DOCUMENTO"

    ''' <summary>
    ''' Builds a new DataSet holding only the tables needed to clone a document: Documento,
    ''' Carpetas, Atributos and Fases, plus the agents without representantes. It adds none of the
    ''' computed one-row tables that the display variants add.
    ''' </summary>
    Public Function DameDatosBasicosDocumentoParaClonado(ByVal iIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmdSelectDocumento As IDbCommand = Nothing
        Dim dbCmdSelectCarpetas As IDbCommand
        Dim dbCmdSelectAtributosDocumento As IDbCommand
        Dim dbCmdSelectFasesDocumento As IDbCommand
        Dim dbCmdSelectEstadoDocumento As IDbCommand
        Dim dbCmdSelectEncargantesDocumento As IDbCommand

        Try
            DameDatosBasicosDocumentoParaClonado = New DataSet()
            ' Obtenemos los datos del documento
            dbCmdSelectDocumento = Consultas.dbCmdSelectDocumento(iIdExpediente, iIdDocumento)

            dbCmdSelectEncargantesDocumento = Consultas.dbCmdSelectEncargantesDocumento(iIdExpediente, iIdDocumento, False)

            ' Obtenemos las carpetas del expediente
            dbCmdSelectCarpetas = Consultas.dbCmdSelectCarpetas(iIdExpediente, iIdioma)

            ' Obtenemos los atributos del documento
            dbCmdSelectAtributosDocumento = Consultas.dbCmdSelectAtributosDocumento(iIdioma, iIdDocumento, iIdExpediente)

            'obtenemos las fases del documento
            dbCmdSelectFasesDocumento = Consultas.dbCmdSelectFasesDocumento(iIdioma, iIdExpediente, iIdDocumento)

            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectDocumento, DameDatosBasicosDocumentoParaClonado, "Documento")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectCarpetas, DameDatosBasicosDocumentoParaClonado, "Carpetas")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectAtributosDocumento, DameDatosBasicosDocumentoParaClonado, "Atributos")
            Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectFasesDocumento, DameDatosBasicosDocumentoParaClonado, "Fases")
            ' The function's return variable is passed ByRef, so the agent tables land in the
            ' DataSet that this function returns.
            DameAgentesDocumento(Nothing, DameDatosBasicosDocumentoParaClonado, iIdExpediente, iIdDocumento)

        Catch exLog As Log.LogSavedException
            Throw exLog
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            If Not dbCmdSelectDocumento Is Nothing Then dbCmdSelectDocumento.Dispose()
        End Try
    End Function

#End Region

End Class
