' Keeps the diligence CFO record of a document inside an expediente: it reads the record's state,
' moves it between NoCreada, Pendiente, Visado and Desestimado, copies replaced rows to a history
' table, and builds and stores the diligence PDF when the record becomes Visado. Public entry
' points take an expediente code string, expediente and document ids, or a workflow object id. The
' workflow form first resolves the ids through a DBCentral query. All state changes end in the
' ten-argument ActualizarEstadoCFODiligencia, which reads the single current row and chooses
' between an in-place update, no action, or history-delete-insert, based on the current and
' requested states. Writes are built by Consultas and run on DBCentral, attached to the caller's
' transaction when one is given, and nothing here commits or rolls back. Every method logs
' unexpected exceptions once through LogServer and rethrows them as LogSavedException, while a
' LogSavedException passes straight through.
Imports Generic.Databases
Imports Generic.Resources
Imports Generic.ServiceComponents
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Documental
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports ZipForge

Partial Public Class Documento
    Inherits MarshalByRefObject
    Implements IAvisable

#Region "CFOs"

#Region "CFO Diligencia"

    Public Function ConsultarEstadoCFODiligencia(ByVal sCodigoExpediente As String) As Integer
        Try
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer
            Dim oAParamsP() As String
            Dim iEstado As Integer = 0

            Dim oExpediente As New Expediente()

            ' Both parts are trimmed below, so spaces around the comma are allowed. A third comma
            ' gives three parts and falls back to the default 0.
            oAParamsP = sCodigoExpediente.Split(","c)
            If oAParamsP.GetLength(0) = 2 Then

                iIdExpediente = oExpediente.GetIdExpedienteCodigo(oAParamsP(0).Trim)
                ' A non-numeric second part makes CInt throw, which the general catch logs before
                ' raising LogSavedException.
                iIdDocumento = CInt(oAParamsP(1).Trim)

                iEstado = ConsultarEstadoCFODiligencia(iIdExpediente, iIdDocumento)
            End If

            Return iEstado

        Catch ex As LogSavedException
            ' The error was already written to the log lower in the call chain, so it is rethrown
            ' unchanged to keep it from being logged twice.
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            ' Any other error is logged here and replaced by a LogSavedException, which tells
            ' callers further up that logging is done. The same two catches close every method in
            ' this class section.
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the diligence PDF for one document and stores it within the caller's transaction as a
    ''' CFO file of type 5 named Diligencia.pdf. It then asks the state machine to move the
    ''' diligence to Visado, with that file id, empty observations and -1 for the used and delegated
    ''' flags. The local iIdEstadoCFODiligencia, still -1, goes in the notice position.
    ''' </summary>
    Public Function GenerarCFODiligenciaPorTORTAFEN(ByVal dbTrans As IDbTransaction, _
                                                ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdioma As Integer, _
                                                ByVal sUsuario As String) As Integer
        Dim iIdEstadoCFODiligencia As Integer = -1
        Try
            Dim bytCFODiligencia As Byte()
            Dim iIdArchivoCFODiligencia As Integer

            Dim oExpediente As New Expediente()
            Dim sCodigoExpediente As String
            ' The PDF generator works from the expediente code, not the id, so the id is
            ' translated first.
            sCodigoExpediente = oExpediente.DameExpedienteCodigo(iIdExpediente)

            'Generamos el CFO como un pdf
            bytCFODiligencia = GenerarPdfCFODiligencia(sCodigoExpediente, iIdDocumento, iIdioma)

            'Grabamos el archivo
            iIdArchivoCFODiligencia = AsociarArchivoCFOTramite(dbTrans, iIdExpediente, iIdDocumento, 5, bytCFODiligencia, "Diligencia.pdf", sUsuario)

            'Actualizamos el estado de la diligencia
            ActualizarEstadoCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, _
                                          TiposEstadosCFODiligencia.Visado, iIdEstadoCFODiligencia, _
                                          iIdArchivoCFODiligencia, "", -1, -1, _
                                          sUsuario)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Workflow-driven form: reads the expediente and document behind a workflow object and
    ''' delegates to the id-based overload with the same transaction. The lookup command is not
    ''' attached to dbTrans. If the lookup returns no rows, Rows(0) throws and the caller receives a
    ''' LogSavedException.
    ''' </summary>
    Public Function GenerarCFODiligenciaPorTORTAFEN(ByVal dbTrans As IDbTransaction, _
                                                ByVal iIdObjetoWorkFlow As Integer, _
                                                ByVal iIdioma As Integer, _
                                                ByVal sUsuario As String) As Integer
        Try
            Dim oVisadoDs As New DataSet
            Dim oCmd As IDbCommand

            oCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkFlow)
            Database("DBCentral").GetDataSetFromQuery(oCmd, oVisadoDs, "InfoFromWorkflow")

            ' Only the first row of the lookup is used. Both columns are converted with CInt, so a
            ' null in either one throws.
            Return GenerarCFODiligenciaPorTORTAFEN(dbTrans, CInt(oVisadoDs.Tables(0).Rows(0).Item("Id_Expediente")), CInt(oVisadoDs.Tables(0).Rows(0).Item("Id_Documento")), iIdioma, sUsuario)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Overload for callers without a transaction. It passes Nothing as dbTrans, so the commands
    ''' built further down have no transaction assigned, and it passes -1 for both the used and
    ''' delegated flags.
    ''' </summary>
    Public Function ActualizarEstadoCFODiligencia(ByVal iIdExpediente As Integer, _
                                                  ByVal iIdDocumento As Integer, _
                                                  ByVal iEstadoCFODiligencia As TiposEstadosCFODiligencia, _
                                                  ByVal iIdAviso As Integer, _
                                                  ByVal iIdArchivo As Integer, _
                                                  ByVal sObservaciones As String, _
                                                  ByVal sUsuario As String) As Integer
        Try
            ActualizarEstadoCFODiligencia(Nothing, iIdExpediente, iIdDocumento, iEstadoCFODiligencia, iIdAviso, iIdArchivo, sObservaciones, -1, -1, sUsuario)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Workflow-driven state change. It resolves expediente and document from the workflow object
    ''' id, then requests iIdEstado with no notice (-1), no file (-1), empty observations and -1 for
    ''' both flags.
    ''' </summary>
    Public Sub ActualizarEstadoCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                             ByVal iIdObjetoWorkflow As Integer, _
                                             ByVal iIdEstado As TiposEstadosCFODiligencia, _
                                             ByVal sUsuario As String)
        Try
            Dim iIdExpediente As Integer
            Dim iIdDocumento As Integer
            Dim oCmd As IDbCommand
            Dim oPresentacionDocumentoDs As New DataSet

            oCmd = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database("DBCentral").GetDataSetFromQuery(oCmd, oPresentacionDocumentoDs, "Documento")
            ' An empty result throws on Rows(0) here, before any write is attempted.
            iIdExpediente = CInt(oPresentacionDocumentoDs.Tables(0).Rows(0).Item("Id_Expediente"))
            iIdDocumento = CInt(oPresentacionDocumentoDs.Tables(0).Rows(0).Item("Id_Documento"))

            ActualizarEstadoCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, iIdEstado, -1, -1, "", -1, -1, sUsuario)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' State machine for the diligence record. It reads the current row for the expediente and
    ''' document. When exactly one row exists, the current and requested states decide whether to
    ''' update the row in place, do nothing, or copy it to history, delete it and insert a new one.
    ''' When the row count is anything other than one, only a NoCreada request has an effect: a new
    ''' row is inserted for the expediente's colegio de aparejadores, and other requests are ignored
    ''' without error.
    ''' </summary>
    Public Function ActualizarEstadoCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                                  ByVal iIdExpediente As Integer, _
                                                  ByVal iIdDocumento As Integer, _
                                                  ByVal iEstadoCFODiligenciaNuevo As TiposEstadosCFODiligencia, _
                                                  ByVal iIdAviso As Integer, _
                                                  ByVal iIdArchivo As Integer, _
                                                  ByVal sObservaciones As String, _
                                                  ByVal iUtilizada As Integer, _
                                                  ByVal iDelegada As Integer, _
                                                  ByVal sUsuario As String) As Integer
        ' Declared outside the Try. It holds either the entity of the existing row or the colegio
        ' looked up for the expediente, and it becomes the entity of every row reinserted below.
        Dim iIdColegioAparejador As Integer
        Try
            Dim oCFODiligenciaDs As New DataSet
            Dim oCmd As IDbCommand
            Dim oDRCFODiligencia As DataRow

            Dim iEstadoCFODiligenciaActual As TiposEstadosCFODiligencia
            Dim dFechaSolicitada As DateTime
            Dim dFechaDiligenciada As DateTime
            Dim iIdArchivoDiligencia As Integer
            Dim iIdAvisoDiligencia As Integer
            Dim sObservacionesDiligencia As String
            Dim iUtilizadaDiligencia As Integer
            Dim iDelegadaDiligencia As Integer

            oCmd = Consultas.dbCmdSelectCFODiligencia(iIdExpediente, iIdDocumento)
            Database("DBCentral").GetDataSetFromQuery(oCmd, oCFODiligenciaDs, "CFO_Diligencias")
            ' If the DataSet is missing or has no tables, all work is skipped and the call ends
            ' with no change.
            If Not oCFODiligenciaDs Is Nothing AndAlso oCFODiligenciaDs.Tables.Count > 0 Then
                ' One current row per expediente and document is expected. The
                ' history-delete-insert branches keep this rule by deleting the old row before
                ' inserting its replacement.
                If oCFODiligenciaDs.Tables("CFO_Diligencias").Rows.Count = 1 Then
                    oDRCFODiligencia = oCFODiligenciaDs.Tables("CFO_Diligencias").Rows(0)
                    iIdColegioAparejador = CInt(oDRCFODiligencia.Item("Id_Entidad_Diligencia"))
                    iEstadoCFODiligenciaActual = CType(oDRCFODiligencia.Item("Id_Estatus_Diligencia"), TiposEstadosCFODiligencia)
                    ' A null date becomes Nothing, which CDate turns into DateTime.MinValue. The
                    ' history insert and the delete below therefore receive that value instead of
                    ' a database null.
                    dFechaSolicitada = CDate(IIf(oDRCFODiligencia.Item("Fecha_Solicitada") Is DBNull.Value, Nothing, oDRCFODiligencia.Item("Fecha_Solicitada")))
                    dFechaDiligenciada = CDate(IIf(oDRCFODiligencia.Item("Fecha_Diligenciada") Is DBNull.Value, Nothing, oDRCFODiligencia.Item("Fecha_Diligenciada")))
                    ' A missing file or notice id becomes -1, the same marker the public overloads
                    ' pass for "none". Missing observations become an empty string.
                    iIdArchivoDiligencia = CInt(IIf(oDRCFODiligencia.Item("Id_Archivo_Diligencia") Is DBNull.Value, -1, oDRCFODiligencia.Item("Id_Archivo_Diligencia")))
                    iIdAvisoDiligencia = CInt(IIf(oDRCFODiligencia.Item("Id_Aviso") Is DBNull.Value, -1, oDRCFODiligencia.Item("Id_Aviso")))
                    sObservacionesDiligencia = CStr(IIf(oDRCFODiligencia.Item("Observaciones") Is DBNull.Value, "", oDRCFODiligencia.Item("Observaciones")))
                    ' Null used and delegated flags default to 0. These stored flags only matter
                    ' when the row is copied to history.
                    iUtilizadaDiligencia = CInt(IIf(oDRCFODiligencia.Item("Utilizada") Is DBNull.Value, 0, oDRCFODiligencia.Item("Utilizada")))
                    iDelegadaDiligencia = CInt(IIf(oDRCFODiligencia.Item("Delegada") Is DBNull.Value, 0, oDRCFODiligencia.Item("Delegada")))

                    'Dependiendo del estado actual realizaremos una u otra acción
                    Select Case iEstadoCFODiligenciaActual
                        ' From NoCreada, a request for NoCreada, Visado or Pendiente is written in
                        ' place with the caller's notice, file, observations and flags. Because
                        ' this is an update, a NoCreada row that is visado here gets no new
                        ' diligence date.
                        Case TiposEstadosCFODiligencia.NoCreada
                            Select Case iEstadoCFODiligenciaNuevo
                                Case TiposEstadosCFODiligencia.NoCreada, _
                                     TiposEstadosCFODiligencia.Visado, _
                                     TiposEstadosCFODiligencia.Pendiente
                                    ActualizarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, _
                                                           iEstadoCFODiligenciaNuevo, iIdAviso, iIdArchivo, _
                                                           sObservaciones, iUtilizada, iDelegada, sUsuario)
                                ' Each Desestimado branch passes iEstadoCFODiligenciaActual as the
                                ' new state. The stored state therefore stays as it was, and only
                                ' notice, file, observations and flags are rewritten.
                                Case TiposEstadosCFODiligencia.Desestimado
                                    ActualizarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, _
                                                           iEstadoCFODiligenciaActual, iIdAviso, iIdArchivo, _
                                                           sObservaciones, iUtilizada, iDelegada, sUsuario)
                            End Select

                            Exit Select

                        Case TiposEstadosCFODiligencia.Pendiente
                            Select Case iEstadoCFODiligenciaNuevo
                                ' The old row goes to history with the used flag forced to 1 and
                                ' its own delegated flag. A bare NoCreada row for the same entity
                                ' then replaces it, so the caller's notice, file and observations
                                ' are not carried over.
                                Case TiposEstadosCFODiligencia.NoCreada
                                    'Incorporamos todo a histórico, eliminamos el propio y nos quedamos con el de la entidad que nos da el proceso
                                    InsertarCFODiligenciaHistorico(dbTrans, iIdExpediente, iIdDocumento, _
                                                                   iIdColegioAparejador, dFechaSolicitada, dFechaDiligenciada, _
                                                                   iIdArchivoDiligencia, iEstadoCFODiligenciaActual, sObservacionesDiligencia, _
                                                                   iIdAvisoDiligencia, 1, _
                                                                   iDelegadaDiligencia, sUsuario)
                                    ' The delete matches on the request date read above, so it
                                    ' removes the row just copied. Running it before the history
                                    ' insert would lose the old values.
                                    EliminarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, dFechaSolicitada)
                                    ' This is the six-argument insert, so the new row gets only
                                    ' entity and state, with an empty string in place of
                                    ' observations.
                                    InsertarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, iIdColegioAparejador, _
                                                           iEstadoCFODiligenciaNuevo, sUsuario)

                                ' A Pendiente diligence becoming Visado keeps its original request
                                ' date, stamps Now as the diligence date, and stores the caller's
                                ' file and observations in the new row. For example, when called
                                ' from GenerarCFODiligenciaPorTORTAFEN, a Pendiente row with file
                                ' -1 becomes a Visado row whose file is the id of the PDF just
                                ' stored.
                                Case TiposEstadosCFODiligencia.Visado
                                    'Incorporamos todo a histórico, eliminamos el propio y nos quedamos con el de la entidad que nos da el proceso
                                    InsertarCFODiligenciaHistorico(dbTrans, iIdExpediente, iIdDocumento, iIdColegioAparejador, dFechaSolicitada, dFechaDiligenciada, _
                                                                   iIdArchivoDiligencia, iEstadoCFODiligenciaActual, sObservacionesDiligencia, _
                                                                   iIdAvisoDiligencia, 1, iDelegadaDiligencia, sUsuario)
                                    EliminarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, dFechaSolicitada)
                                    InsertarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, iIdColegioAparejador, _
                                                           iEstadoCFODiligenciaNuevo, dFechaSolicitada, Now, iIdArchivo, _
                                                           sObservaciones, sUsuario)

                                ' Pendiente to Pendiente uses the eight-argument private overload,
                                ' which does not pass the used and delegated flags to the command
                                ' builder.
                                Case TiposEstadosCFODiligencia.Pendiente
                                    ActualizarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, _
                                                           iEstadoCFODiligenciaNuevo, iIdAviso, iIdArchivo, _
                                                           sObservaciones, sUsuario)

                                Case TiposEstadosCFODiligencia.Desestimado
                                    ActualizarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, _
                                                           iEstadoCFODiligenciaActual, iIdAviso, iIdArchivo, _
                                                           sObservaciones, iUtilizada, iDelegada, sUsuario)
                            End Select

                            Exit Select

                        Case TiposEstadosCFODiligencia.Visado
                            Select Case iEstadoCFODiligenciaNuevo
                                Case TiposEstadosCFODiligencia.NoCreada, _
                                     TiposEstadosCFODiligencia.Visado, _
                                     TiposEstadosCFODiligencia.Pendiente
                                    'No permitido. Un CFO de diligencia ya visado no puede volver a un estado anterior
                                Case TiposEstadosCFODiligencia.Desestimado
                                    ' From Visado, only Desestimado writes anything. It updates
                                    ' notice, file, observations and flags, and keeps Visado as
                                    ' the state.
                                    ActualizarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, _
                                                           iEstadoCFODiligenciaActual, iIdAviso, iIdArchivo, _
                                                           sObservaciones, iUtilizada, iDelegada, sUsuario)
                            End Select

                            Exit Select

                        ' From Desestimado, any other request copies the row to history with its
                        ' stored used flag, not forced to 1 as in the Pendiente branches. It then
                        ' deletes the row and inserts a bare row in the requested state. For
                        ' Visado, this path passes no dates or file, unlike the
                        ' Pendiente-to-Visado path.
                        Case TiposEstadosCFODiligencia.Desestimado
                            Select Case iEstadoCFODiligenciaNuevo
                                Case TiposEstadosCFODiligencia.NoCreada, _
                                     TiposEstadosCFODiligencia.Visado, _
                                     TiposEstadosCFODiligencia.Pendiente
                                    InsertarCFODiligenciaHistorico(dbTrans, iIdExpediente, iIdDocumento, _
                                                                   iIdColegioAparejador, dFechaSolicitada, dFechaDiligenciada, _
                                                                   iIdArchivoDiligencia, iEstadoCFODiligenciaActual, sObservacionesDiligencia, _
                                                                   iIdAvisoDiligencia, iUtilizadaDiligencia, iDelegadaDiligencia, sUsuario)
                                    EliminarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, dFechaSolicitada)
                                    InsertarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, iIdColegioAparejador, _
                                                           iEstadoCFODiligenciaNuevo, sUsuario)
                                Case TiposEstadosCFODiligencia.Desestimado
                                    ActualizarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, _
                                                           iEstadoCFODiligenciaActual, iIdAviso, iIdArchivo, _
                                                           sObservaciones, iUtilizada, iDelegada, sUsuario)
                            End Select

                            Exit Select
                    End Select
                Else
                    'Si el CFO de diligencia no existe y me piden generar uno, lo creo
                    If iEstadoCFODiligenciaNuevo = TiposEstadosCFODiligencia.NoCreada Then
                        ' With no single current row, the entity comes from the expediente's
                        ' colegio de aparejadores rather than from an existing row.
                        iIdColegioAparejador = GetColegioAparejadoresExpediente(iIdExpediente)
                        InsertarCFODiligencia(dbTrans, iIdExpediente, iIdDocumento, iIdColegioAparejador, _
                                               iEstadoCFODiligenciaNuevo, sUsuario)
                    End If
                End If
            End If

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Updates the state, file, notice and observations of the current row within dbTrans, without
    ''' the used and delegated flags. Only the Pendiente-to-Pendiente branch calls it.
    ''' </summary>
    Private Sub ActualizarCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                        ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal iEstadoCFODiligenciaNuevo As TiposEstadosCFODiligencia, _
                                        ByVal iIdAviso As Integer, _
                                        ByVal iIdArchivo As Integer, _
                                        ByVal sObservaciones As String, _
                                        ByVal sUsuario As String)
        Try
            Dim oCmd As IDbCommand
            oCmd = Consultas.dbCmdUpdateCFODiligencia(iIdExpediente, iIdDocumento, _
                                                      iEstadoCFODiligenciaNuevo, iIdArchivo, _
                                                      iIdAviso, sObservaciones, New Object() {sUsuario})
            ' Assigning Transaction puts the command in the caller's unit of work. With Nothing,
            ' as passed by the non-transactional public overload, no transaction is assigned.
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same update, but the used and delegated flags are also sent. The public entry points above
    ''' pass -1 for both when they have no value to set.
    ''' </summary>
    Public Sub ActualizarCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                       ByVal iIdExpediente As Integer, _
                                       ByVal iIdDocumento As Integer, _
                                       ByVal iEstadoCFODiligenciaNuevo As TiposEstadosCFODiligencia, _
                                       ByVal iIdAviso As Integer, _
                                       ByVal iIdArchivo As Integer, _
                                       ByVal sObservaciones As String, _
                                       ByVal iUtilizada As Integer, _
                                       ByVal iDelegada As Integer, _
                                       ByVal sUsuario As String)
        Try
            Dim oCmd As IDbCommand
            oCmd = Consultas.dbCmdUpdateCFODiligencia(iIdExpediente, iIdDocumento, _
                                                      iEstadoCFODiligenciaNuevo, iIdArchivo, _
                                                      iIdAviso, sObservaciones, iUtilizada, _
                                                      iDelegada, New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the current row identified by expediente, document and request date. A row whose
    ''' request date was null is looked up with DateTime.MinValue, as read in the state machine.
    ''' </summary>
    Private Sub EliminarCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                      ByVal iIdExpediente As Integer, _
                                      ByVal iIdDocumento As Integer, _
                                      ByVal dFechaSolicitada As DateTime)
        Try
            Dim oCmd As IDbCommand
            oCmd = Consultas.dbCmdDeleteCFODiligencia(iIdExpediente, iIdDocumento, dFechaSolicitada)
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates a current row with only entity and state, passing an empty string where the
    ''' seven-argument overload passes observations. The state machine uses it for new NoCreada rows
    ''' and for rows replacing Pendiente or Desestimado ones.
    ''' </summary>
    Public Sub InsertarCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                     ByVal iIdExpediente As Integer, _
                                     ByVal iIdDocumento As Integer, _
                                     ByVal iIdEntidadDiligencia As Integer, _
                                     ByVal iIdEstadoDiligencia As TiposEstadosCFODiligencia, _
                                     ByVal sUsuario As String)
        Try
            Dim oCmd As IDbCommand

            oCmd = Consultas.dbCmdInsertCFODiligencia(iIdExpediente, iIdDocumento, iIdEntidadDiligencia, iIdEstadoDiligencia, "", New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Same insert as the six-argument form, but the caller supplies the observations text.
    ''' </summary>
    Public Sub InsertarCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                     ByVal iIdExpediente As Integer, _
                                     ByVal iIdDocumento As Integer, _
                                     ByVal iIdEntidadDiligencia As Integer, _
                                     ByVal iIdEstadoDiligencia As TiposEstadosCFODiligencia, _
                                     ByVal sObservaciones As String, _
                                     ByVal sUsuario As String)
        Try
            Dim oCmd As IDbCommand

            oCmd = Consultas.dbCmdInsertCFODiligencia(iIdExpediente, iIdDocumento, iIdEntidadDiligencia, iIdEstadoDiligencia, sObservaciones, New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Creates a current row that carries request date, diligence date and file id. The state
    ''' machine uses it when a Pendiente diligence becomes Visado, so the request date survives the
    ''' delete-and-reinsert.
    ''' </summary>
    Public Sub InsertarCFODiligencia(ByVal dbTrans As IDbTransaction, _
                                     ByVal iIdExpediente As Integer, _
                                     ByVal iIdDocumento As Integer, _
                                     ByVal iIdEntidadDiligencia As Integer, _
                                     ByVal iIdEstadoDiligencia As TiposEstadosCFODiligencia, _
                                     ByVal dFechaSolicitada As DateTime, _
                                     ByVal dFechaDiligenciada As DateTime, _
                                     ByVal iIdArchivo As Integer, _
                                     ByVal sObservaciones As String, _
                                     ByVal sUsuario As String)
        Try
            Dim oCmd As IDbCommand

            ' This Consultas overload takes both dates and the file id, unlike the one used by the
            ' two shorter inserts.
            oCmd = Consultas.dbCmdInsertCFODiligencia(iIdExpediente, iIdDocumento, iIdEntidadDiligencia, _
                                                      iIdEstadoDiligencia, dFechaSolicitada, dFechaDiligenciada, _
                                                      iIdArchivo, sObservaciones, New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Writes the values read from the current row into the history table before that row is
    ''' deleted. The caller supplies the used flag, which lets the Pendiente branches force it to 1
    ''' while the Desestimado branch keeps the stored value.
    ''' </summary>
    Private Sub InsertarCFODiligenciaHistorico(ByVal dbTrans As IDbTransaction, _
                                               ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal iIdEntidadDiligencia As Integer, _
                                               ByVal dFechaSolicitada As DateTime, _
                                               ByVal dFechaDiligenciada As DateTime, _
                                               ByVal iIdArchivoDiligencia As Integer, _
                                               ByVal iIdEstadoDiligencia As TiposEstadosCFODiligencia, _
                                               ByVal sObservaciones As String, _
                                               ByVal iIdAviso As Integer, _
                                               ByVal iUtilizada As Integer, _
                                               ByVal iDelegada As Integer, _
                                               ByVal sUsuario As String)
        Try
            Dim oCmd As IDbCommand
            oCmd = Consultas.dbCmdInsertCFODiligenciaHistorico(iIdExpediente, iIdDocumento, _
                                                               dFechaSolicitada, dFechaDiligenciada, _
                                                               iIdArchivoDiligencia, iIdEntidadDiligencia, _
                                                               iIdEstadoDiligencia, sObservaciones, _
                                                               iIdAviso, iUtilizada, iDelegada, _
                                                               New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Sets only the notice id of the current diligence row. No transaction is assigned to the
    ''' command, and the row's state is not checked.
    ''' </summary>
    Public Sub ActualizarCFODiligenciaIdAviso(ByVal iIdExpediente As Integer, _
                                              ByVal iIdDocumento As Integer, _
                                              ByVal iIdAviso As Integer)
        Try
            Dim oCmd As IDbCommand
            oCmd = Consultas.dbCmdUpdateCFODiligenciaIdAviso(iIdExpediente, iIdDocumento, iIdAviso)
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

#End Region

#Region "CFO de Tramitacion"

    ''' <summary>
    ''' Inserts a tramitación CFO row for an entity within dbTrans, passing an empty string as the
    ''' text argument to the command builder.
    ''' </summary>
    Private Sub InsertarCFOTramite(ByVal dbTrans As IDbTransaction, _
                                   ByVal iIdExpediente As Integer, _
                                   ByVal iIdDocumento As Integer, _
                                   ByVal iIdEntidadTramite As Integer, _
                                   ByVal sCodigoBELLAREX As String, _
                                   ByVal sUsuario As String)
        Try
            Dim oCmd As IDbCommand

            oCmd = Consultas.dbCmdInsertCFOTramite(iIdExpediente, iIdDocumento, iIdEntidadTramite, "", New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reserves the next id from the Archivos sequence before inserting. The same id can then be
    ''' written into the new CFO file row and returned to the caller without being read back.
    ''' </summary>
    Private Function InsertarCFOArchivo(ByVal dbTrans As IDbTransaction, _
                                        ByVal iIdExpediente As Integer, _
                                        ByVal iIdDocumento As Integer, _
                                        ByVal iIdTipoArchivoCFO As Integer, _
                                        ByVal sRutaArchivo As String, _
                                        ByVal sUsuario As String) As Integer
        Try
            Dim iIdArchivo As Integer
            Dim oCmd As IDbCommand

            ' The sequence call does not take dbTrans, while the insert that uses the id does.
            iIdArchivo = Database("DBCentral").Sequences.GetNextSequence("Archivos")
            oCmd = Consultas.dbCmdInsertCFOArchivo(iIdArchivo, iIdExpediente, iIdDocumento, iIdTipoArchivoCFO, sRutaArchivo, New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

            Return iIdArchivo

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

#End Region

#End Region

#Region "Funciones Privadas Varias"

    ''' <summary>
    ''' Inserts a categorised file row and returns its id. Without a structure, the id comes from
    ''' the Archivos sequence, as in InsertarCFOArchivo. With a structure, the id is the one
    ''' EstructuraDocumental reports for that structure inside dbTrans, so the file row takes the id
    ''' tied to that documentary structure.
    ''' </summary>
    Private Function InsertarArchivosCategorias(ByVal dbTrans As IDbTransaction, _
                                                ByVal iIdExpediente As Integer, _
                                                ByVal iIdDocumento As Integer, _
                                                ByVal iIdEstructura As Number, _
                                                ByVal iIdTipoCategoriaArchivos As TiposCategoriasArchivos, _
                                                ByVal iIdTipoArchivo As Integer, _
                                                ByVal sClasificador As String, _
                                                ByVal sRutaArchivo As String, _
                                                ByVal sUsuario As String) As Integer
        Try
            Dim iIdArchivo As Integer
            Dim oCmd As IDbCommand

            ' Nothing means no documentary structure. The same possibly-Nothing value is also
            ' passed to the command builder below.
            If iIdEstructura Is Nothing Then
                iIdArchivo = Database("DBCentral").Sequences.GetNextSequence("Archivos")
            Else
                Dim oEstructuraDocumental As New EstructuraDocumental
                ' The structure's Value is converted with CInt before the lookup, which receives
                ' the same transaction as the insert.
                iIdArchivo = oEstructuraDocumental.DameIdArchivoDeEstructuraDocumental(dbTrans, CInt(iIdEstructura.Value))
            End If
            oCmd = Consultas.dbCmdInsertArchivosCategorias(iIdArchivo, iIdExpediente, iIdDocumento, _
                                                           iIdEstructura, iIdTipoCategoriaArchivos, _
                                                           iIdTipoArchivo, sClasificador, sRutaArchivo, _
                                                           New Object() {sUsuario})
            oCmd.Transaction = dbTrans
            Database("DBCentral").ExecuteQuery(oCmd)

            Return iIdArchivo

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Public form without a structure. Passing a Nothing Number sends the private overload down
    ''' the sequence path, so each call gets a fresh id from Archivos.
    ''' </summary>
    Public Function InsertarArchivosCategorias(ByVal dbTrans As IDbTransaction, _
                                               ByVal iIdExpediente As Integer, _
                                               ByVal iIdDocumento As Integer, _
                                               ByVal iIdTipoCategoriaArchivos As TiposCategoriasArchivos, _
                                               ByVal iIdTipoArchivo As Integer, _
                                               ByVal sClasificador As String, _
                                               ByVal sRutaArchivo As String, _
                                               ByVal sUsuario As String) As Integer
        Try
            Return InsertarArchivosCategorias(dbTrans, iIdExpediente, iIdDocumento, CType(Nothing, Number), _
                                              iIdTipoCategoriaArchivos, iIdTipoArchivo, sClasificador, _
                                              sRutaArchivo, sUsuario)

        Catch ex As LogSavedException
            Throw ex

        Catch ex As Exception
            Dim oEx As Exception = ex
            LogServer.SaveErrorInLogFile(oEx)
            Throw New LogSavedException
        End Try
    End Function

#End Region

End Class
