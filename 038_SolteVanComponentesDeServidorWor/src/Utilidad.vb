Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

''' <summary>
''' Shared server helpers for the workflow. Every public entry point lets a LogSavedException
''' pass through unchanged and logs any other exception before replacing it with a new
''' LogSavedException, so each error is written to the log file only once and the original
''' exception is available only there.
''' </summary>
Friend Module Utilidad

#Region "Estados"

    ''' <summary>
    ''' Devuelve si una transicion del Workflow está habilitada o no.
    ''' </summary>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del Workflow</param>
    ''' <param name="ETipoTransicion">Transicion que se quiere comprobar</param>
    ''' <returns>Si está deshabilitada una transición del Workflow</returns>
    Public Function ComprobarSiTransicionAutomatica(ByVal iIdObjetoWorkFlow As Integer, _
                                  ByVal ETipoTransicion As Constantes.ETransicionesAutomaticas) As Boolean

        Try
            ' Passing Nothing runs the query without a transaction.
            Return ComprobarSiTransicionAutomatica(Nothing, _
                                                   iIdObjetoWorkFlow, _
                                                   ETipoTransicion)
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            ' The original exception goes only to the log file. The caller receives a new
            ' LogSavedException with no details.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Devuelve si una transicion del Workflow está habilitada o no.
    ''' </summary>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del Workflow</param>
    ''' <param name="ETipoTransicion">Transicion que se quiere comprobar</param>
    ''' <returns>Si está deshabilitada una transición del Workflow</returns>
    Public Function ComprobarSiTransicionAutomatica(ByVal dbTrans As IDbTransaction, ByVal iIdObjetoWorkFlow As Integer, _
                                  ByVal ETipoTransicion As Constantes.ETransicionesAutomaticas) As Boolean

        Dim bTransicionDeshabilitada As Boolean

        'Select del tipo de documento para saber que transiciones habilitar o deshabilitar
        Dim cmdSelectTipoDocumento As IDbCommand
        Dim dsTipoDocumento As New DataSet
        Try

            dsTipoDocumento = New DataSet

            cmdSelectTipoDocumento = dbCmdSelectTransicionesAutomaticasTipoDocumento(iIdObjetoWorkFlow)
            ' The read joins the caller's transaction only when one is given. With Nothing it
            ' runs on its own.
            If dbTrans IsNot Nothing Then
                cmdSelectTipoDocumento.Transaction = dbTrans
            End If
            Database.Item("DBCentral").GetDataSetFromQuery(cmdSelectTipoDocumento, dsTipoDocumento, "Transiciones")

            ' The returned value means the transition is disabled, not enabled. A transition
            ' type not listed here leaves the default False.
            Select Case ETipoTransicion

                Case Constantes.ETransicionesAutomaticas.Devenga

                    ' Rows(0) requires the type query to return at least one row. An empty
                    ' result throws, and the error reaches the caller as a LogSavedException.
                    bTransicionDeshabilitada = Not CBool(dsTipoDocumento.Tables("Transiciones").Rows(0)("Devenga"))

                Case Constantes.ETransicionesAutomaticas.barema

                    bTransicionDeshabilitada = Not CBool(dsTipoDocumento.Tables("Transiciones").Rows(0)("Barema"))

                Case Constantes.ETransicionesAutomaticas.Sella

                    ' Stamping and approval only depend on the document type settings when the
                    ' document has physical handling. A purely electronic document gets False
                    ' here, meaning not disabled, whatever the Sella or Visa column holds.
                    If ComprobarTratamientoFisicoDocumento(dbTrans, iIdObjetoWorkFlow) Then

                        bTransicionDeshabilitada = Not CBool(dsTipoDocumento.Tables("Transiciones").Rows(0)("Sella"))

                    Else

                        bTransicionDeshabilitada = False

                    End If

                Case Constantes.ETransicionesAutomaticas.Visa

                    If ComprobarTratamientoFisicoDocumento(dbTrans, iIdObjetoWorkFlow) Then

                        bTransicionDeshabilitada = Not CBool(dsTipoDocumento.Tables("Transiciones").Rows(0)("Visa"))

                    Else

                        bTransicionDeshabilitada = False

                    End If

            End Select

            Return bTransicionDeshabilitada

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si el estado introducido en la fase de workflow está activo
    ''' </summary>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase de workflow</param>
    ''' <param name="iEstado">Estado que se quiere comprobar si está activo</param>
    ''' <returns>Si el estado indicado está activo</returns>
    Public Function ComprobarEstadosWorkflow(ByVal iIdObjetoWorkFlow As Integer, _
                                  ByVal iEstado As RegistroDocumental.Constantes.EstadosWorkflow) As Boolean
        Try
            ' Wraps the single state in a one-element array, so it follows the same rule as
            ' checking all states in a list.
            Return (ComprobarEstadosWorkflow(iIdObjetoWorkFlow, New RegistroDocumental.Constantes.EstadosWorkflow() {iEstado}))
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si los estados introducidos en la fase de workflow están todos activos
    ''' </summary>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase de workflow</param>
    ''' <param name="aEstados">Array de estados que se quieren comprobar activos</param>
    ''' <returns>Si todos los estados indicados están activos</returns>
    Public Function ComprobarEstadosWorkflow(ByVal iIdObjetoWorkFlow As Integer, _
                                  ByVal aEstados() As RegistroDocumental.Constantes.EstadosWorkflow) As Boolean

        Try
            Dim bResultado As Boolean
            bResultado = False

            Dim cmdWF As IDbCommand = dbCmdSelectEstadosWorkflow(iIdObjetoWorkFlow, aEstados)
            Dim resultado As Integer

            resultado = Database.Item("DBCentral").GetScalarFromQuery(cmdWF)

            ' All requested states are active only when the count returned by the query equals
            ' the array length. For example, asking for 3 states and getting back 2 returns
            ' False.
            If resultado = aEstados.Length Then

                bResultado = True

            End If

            Return bResultado

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si el estado introducida en la fase de workflow del documento introducido está activo
    ''' </summary>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase de workflow</param>
    ''' <param name="iEstado">Estado que se quiere comprobar activo</param>
    ''' <returns>Si el estado indicado está activo</returns>
    Public Function ComprobarEstados(ByVal iIdObjetoWorkFlow As Integer, _
                                     ByVal iEstado As RegistroDocumental.Constantes.EstadosDocumento) As Boolean
        Try
            ' Passing Nothing runs the check without a transaction, using the array overload
            ' with a single element.
            Return (ComprobarEstados(Nothing, _
                                     iIdObjetoWorkFlow, _
                                     New RegistroDocumental.Constantes.EstadosDocumento() {iEstado}))
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si el estado introducida en la fase de workflow del documento introducido está activo
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase de workflow</param>
    ''' <param name="iEstado">Estado que se quiere comprobar activo</param>
    ''' <returns>Si el estado indicado está activo</returns>
    Public Function ComprobarEstados(ByVal dbTrans As IDbTransaction, _
                                     ByVal iIdObjetoWorkFlow As Integer, _
                                     ByVal iEstado As RegistroDocumental.Constantes.EstadosDocumento) As Boolean
        Try
            ' Wraps the single state in a one-element array so the parent-state matching rule
            ' applies here too.
            Return (ComprobarEstados(dbTrans, _
                                     iIdObjetoWorkFlow, _
                                     New RegistroDocumental.Constantes.EstadosDocumento() {iEstado}))
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si los estados introducidos en la fase de workflow del documento introducido están todos activos
    ''' </summary>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase de workflow</param>
    ''' <param name="aEstados">Array de estados que se quieren comprobar activos</param>
    ''' <returns>Si todos los estados indicados están activos</returns>
    Public Function ComprobarEstados(ByVal iIdObjetoWorkFlow As Integer, _
                                     ByVal aEstados() As RegistroDocumental.Constantes.EstadosDocumento) As Boolean
        Try
            ' Runs the array check without a transaction.
            Return (ComprobarEstados(Nothing, _
                                     iIdObjetoWorkFlow, _
                                     aEstados))
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si los estados introducidos en la fase de workflow del documento introducido están todos activos
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase de workflow</param>
    ''' <param name="aEstados">Array de estados que se quieren comprobar activos</param>
    ''' <returns>Si todos los estados indicados están activos</returns>
    Public Function ComprobarEstados(ByVal dbTrans As IDbTransaction, _
                                     ByVal iIdObjetoWorkFlow As Integer, _
                                     ByVal aEstados() As RegistroDocumental.Constantes.EstadosDocumento) As Boolean
        Try

            Dim bResultado As Boolean
            Dim bResultadoEstado As Boolean

            bResultado = True

            ' The query is built from the requested states. Matching each state against the
            ' returned rows, including their parent states, happens below.
            Dim cmdSelectEstadosActuales As IDbCommand = dbCmdSelectInfoEstadosDocumentos(iIdObjetoWorkFlow, aEstados)
            If dbTrans IsNot Nothing Then
                cmdSelectEstadosActuales.Transaction = dbTrans
            End If

            Dim dsEstados As New DataSet

            Database.Item("DBCentral").GetDataSetFromQuery(cmdSelectEstadosActuales, dsEstados, "ESTADOS_DOCUMENTO")

            ' With fewer rows than requested states this returns False without scanning. An
            ' empty array passes this check, skips the loop and returns True.
            If dsEstados.Tables("ESTADOS_DOCUMENTO").Rows.Count >= aEstados.Length Then

                Dim dr As DataRow
                Dim estado As RegistroDocumental.Constantes.EstadosDocumento

                Dim i As Integer = 0
                ' Stops at the first requested state with no matching row. The result is True
                ' only if every state in the array matched at least one row.
                While bResultado AndAlso i < aEstados.Length

                    bResultadoEstado = False
                    estado = aEstados(i)

                    Dim ix As Integer = 0
                    While Not bResultadoEstado AndAlso ix < dsEstados.Tables("ESTADOS_DOCUMENTO").Rows.Count

                        dr = dsEstados.Tables("ESTADOS_DOCUMENTO").Rows(ix)

                        ' A requested state counts as active when a row carries it directly or
                        ' as its parent. Asking for a parent state P is satisfied by a row
                        ' whose own state is a child C of P, so callers can ask for a general
                        ' state without knowing which child state is recorded.
                        If dr("ID_ESTADO_DOCUMENTO") = estado Then ' Comprueba el estado buscado

                            bResultadoEstado = True

                        ElseIf dr("ID_ESTADO_DOCUMENTO_PADRE") IsNot DBNull.Value Then 'Comprueba el estado padre del buscado

                            If dr("ID_ESTADO_DOCUMENTO_PADRE") = estado Then

                                bResultadoEstado = True

                            End If

                        End If

                        ix += 1
                    End While

                    ' Once a state fails to match, the result stays False for the rest of the
                    ' loop.
                    bResultado = bResultado And bResultadoEstado

                    i += 1
                End While

            Else

                bResultado = False

            End If

            Return bResultado

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

#End Region

#Region "Documentos"

    ''' <summary>
    ''' Indica si el documento puede enviarse completo en la fase de notificación de una resolución
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el documento puede enviarse completo en la fase de notificación de una resolución</returns>
    Public Function ComprobarEnvioCompletoDocumento(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            ' Passing Nothing runs the check without a transaction.
            Return (ComprobarEnvioCompletoDocumento(Nothing, _
                                                    iIdObjetoWorkflow))
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Indica si el documento puede enviarse completo en la fase de notificación de una resolución
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el documento puede enviarse completo en la fase de notificación de una resolución</returns>
    Public Function ComprobarEnvioCompletoDocumento(ByVal dbTrans As IDbTransaction, _
                                                    ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            Dim bResultado As Boolean
            bResultado = False

            Dim cmdSelect As IDbCommand = RegistroDocumental.dbCmdSelectEnvioCompletoDocumento(iIdObjetoWorkflow)
            If dbTrans IsNot Nothing Then
                cmdSelect.Transaction = dbTrans
            End If

            Dim resultado As Integer = Database.Item("DBCentral").GetScalarFromQuery(cmdSelect)
            ' Only a scalar of exactly 1 counts as True. Any other value returns False.
            If resultado = 1 Then

                bResultado = True

            End If

            Return bResultado

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Indica si para el documento existe tratamiento físico o es puramente electrónico
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el documento tiene tratamiento físico o es puramente electrónico</returns>
    Public Function ComprobarTratamientoFisicoDocumento(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            ' Passing Nothing runs the check without a transaction.
            Return (ComprobarTratamientoFisicoDocumento(Nothing, _
                                                        iIdObjetoWorkflow))
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Indica si para el documento existe tratamiento físico o es puramente electrónico
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el documento tiene tratamiento físico o es puramente electrónico</returns>
    Public Function ComprobarTratamientoFisicoDocumento(ByVal dbTrans As IDbTransaction, _
                                                        ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            Dim bResultado As Boolean
            bResultado = False

            Dim cmdSelect As IDbCommand = RegistroDocumental.dbCmdSelectTratamientoFisicoDocumento(iIdObjetoWorkflow)
            If dbTrans IsNot Nothing Then
                cmdSelect.Transaction = dbTrans
            End If

            Dim resultado As Integer = Database.Item("DBCentral").GetScalarFromQuery(cmdSelect)
            ' Only a scalar of exactly 1 means the document has physical handling. Any other
            ' value is treated as purely electronic.
            If resultado = 1 Then

                bResultado = True

            End If

            Return bResultado

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Indica si el libro ha tenido tratamiento físico
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el libro tiene tratamiento físico o es puramente electrónico</returns>
    Public Function ComprobarTratamientoFisicoLibroOrdenes(ByVal dbTrans As IDbTransaction, _
                                                           ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            Dim bResultado As Boolean
            bResultado = False

            Dim cmdSelect As IDbCommand = RegistroDocumental.dbCmdSelectTratamientoFisicoLibroOrdenes(iIdObjetoWorkflow)
            If dbTrans IsNot Nothing Then
                cmdSelect.Transaction = dbTrans
            End If

            Dim resultado As Integer = Database.Item("DBCentral").GetScalarFromQuery(cmdSelect)
            ' Only a scalar of exactly 1 counts as physical handling for the book.
            If resultado = 1 Then

                bResultado = True

            End If

            Return bResultado

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Indica si el libro ha tenido tratamiento físico 
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el libro tiene tratamiento físico</returns>
    Public Function ComprobarTratamientoFisicoLibroIncidencias(ByVal dbTrans As IDbTransaction, _
                                                               ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            Dim bResultado As Boolean
            bResultado = False

            Dim cmdSelect As IDbCommand = RegistroDocumental.dbCmdSelectTratamientoFisicoLibroIncidencias(iIdObjetoWorkflow)
            If dbTrans IsNot Nothing Then
                cmdSelect.Transaction = dbTrans
            End If

            Dim resultado As Integer = Database.Item("DBCentral").GetScalarFromQuery(cmdSelect)
            ' Only a scalar of exactly 1 counts as physical handling for the book.
            If resultado = 1 Then

                bResultado = True

            End If

            Return bResultado

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Indica si el documento es un mandamiento de ejecución subsidiaria o no
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el documento es mandamiento de ejecución subsidiaria o no</returns>
    Public Function ComprobarDocumentoESS(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            ' Passing Nothing runs the check without a transaction.
            Return (ComprobarDocumentoESS(Nothing, _
                                          iIdObjetoWorkflow))
        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Indica si el documento es un mandamiento de ejecución subsidiaria o no
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del WF</param>
    ''' <returns>Si el documento es mandamiento de ejecución subsidiaria o no</returns>
    Public Function ComprobarDocumentoESS(ByVal dbTrans As IDbTransaction, _
                                          ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            Dim bResultado As Boolean
            bResultado = False

            Dim cmdSelect As IDbCommand = RegistroDocumental.dbCmdSelectTipoTrabajo(iIdObjetoWorkflow)
            If dbTrans IsNot Nothing Then
                cmdSelect.Transaction = dbTrans
            End If

            Dim resultado As Integer = Database.Item("DBCentral").GetScalarFromQuery(cmdSelect)
            ' Only the value 10 returned by the work type query makes this True. Any other
            ' value, including 0, returns False.
            If resultado = 10 Then

                bResultado = True

            End If

            Return bResultado

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Borra el estado indicado en el WorkFlow
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del WF</param>
    ''' <param name="iEstadoDocumento">Estado</param>
    Public Function BorrarEstado(ByVal dbTrans As IDbTransaction, _
                                 ByVal iIdObjetoWorkFlow As Integer, _
                                 ByVal iEstadoDocumento As RegistroDocumental.Constantes.EstadosDocumento)
        Try
            Dim cmdEstados As IDbCommand

            ' The state is closed with an update through the date-update command, not by
            ' deleting the row. "WORKFLOW" is passed as the audit values.
            cmdEstados = dbCmdUpdateFechaEstadosDocumentos(iEstadoDocumento, _
                                                           iIdObjetoWorkFlow, _
                                                           New Object() {"WORKFLOW"})

            ' Unlike the read helpers, the transaction is assigned even when it is Nothing, so
            ' callers are expected to pass their open transaction.
            cmdEstados.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdEstados)

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try


    End Function

    ''' <summary>
    ''' Borra el proceso en curso
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del WF</param>
    ''' <param name="iProceso">Proceso en curso</param>
    Public Function BorrarProceso(ByVal dbTrans As IDbTransaction, _
                                  ByVal iIdObjetoWorkFlow As Integer, _
                                  ByVal iProceso As RegistroDocumental.Constantes.EstadosWorkflow)
        Try
            Dim cmdEstados As IDbCommand

            cmdEstados = dbCmdUpdateFechaFinalProceso(iProceso, _
                                                      iIdObjetoWorkFlow, _
                                                      New Object() {"WORKFLOW"})

            ' The process end is recorded with an update inside the caller's transaction,
            ' using "WORKFLOW" as the audit values.
            cmdEstados.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdEstados)

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try


    End Function

    ''' <summary>
    ''' Inserta un estado en la tabla de estados de documento
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del WF</param>
    ''' <param name="iEstadoDocumento">Estado que se introduce</param>
    Public Function InsertarEstado(ByVal dbTrans As IDbTransaction, _
                                   ByVal iIdObjetoWorkFlow As Integer, _
                                   ByVal iEstadoDocumento As RegistroDocumental.Constantes.EstadosDocumento)

        Dim cmdEstados As IDbCommand

        Dim iCount As Integer
        Try

            Try

                cmdEstados = dbCmdSelectEstadosDocumentos(iIdObjetoWorkFlow, _
                                                          New RegistroDocumental.Constantes.EstadosDocumento() {iEstadoDocumento})

                ' The existence check and the insert share the caller's transaction.
                cmdEstados.Transaction = dbTrans
                iCount = Database.Item("DBCentral").GetScalarFromQuery(cmdEstados)
                ' The state is inserted only when it is not already recorded, so calling this
                ' again for an existing state changes nothing.
                If iCount = 0 Then
                    cmdEstados = dbCmdInsertEstadoDocumento(iEstadoDocumento, iIdObjetoWorkFlow, New Object() {"WORKFLOW"})
                    cmdEstados.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(cmdEstados)
                End If

            Catch ex As Exception

                ' A duplicate key error means the state row already exists, so the insert is
                ' treated as done. Any other database error is passed to the outer handler,
                ' which logs it.
                If Not Database.Item("DBCentral").CheckErrorNumber(ex, DBProvider.ErrorTypes.UniqueKeyViolated) Then
                    Throw ex
                End If

            End Try

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Pone el indicador de Envio Completo en la fase del workflow
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del WF</param>
    Public Sub PonerEnvioCompleto(ByVal dbTrans As IDbTransaction, _
                                  ByVal iIdObjetoWorkFlow As Integer, _
                                  ByVal oAuditValues() As Object)

        Dim cmdEnvioCompleto As IDbCommand
        Dim strSqlAuditValues As String = ""

        Try

            ' The audit SQL fragment is built only when the audit columns exist. Otherwise an
            ' empty string is passed and the update leaves the audit columns alone.
            If Audit.IsAuditColumnsPresent Then
                strSqlAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            ' Sets the complete delivery flag to True through an update that runs inside the
            ' caller's transaction.
            cmdEnvioCompleto = RegistroDocumental.dbCmdUpdateEnvioCompletoObjetoWorkflow(iIdObjetoWorkFlow, True, strSqlAuditValues)

            cmdEnvioCompleto.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdEnvioCompleto)

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            ' The log entry is tagged with the module and method name so failures of this
            ' update can be located in the log file.
            LogServer.SaveErrorInLogFile(ex, "WORKFLOW, PonerEnvioCompleto")
            Throw New LogSavedException

        End Try


    End Sub

    ''' <summary>
    ''' Quita el indicador de Envio Completo en la fase del workflow
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del WF</param>
    Public Sub QuitarEnvioCompleto(ByVal dbTrans As IDbTransaction, _
                                   ByVal iIdObjetoWorkFlow As Integer, _
                                   ByVal oAuditValues() As Object)

        Dim cmdEnvioCompleto As IDbCommand
        Dim dbConnection As IDbConnection = Nothing
        Dim dbTrans2 As IDbTransaction = Nothing
        Dim bTieneTratamientofisico As Boolean
        Dim strSqlAuditValues As String = ""

        Try

            ' The physical handling flag is read before the complete delivery flag is cleared.
            ' No transaction is passed to this read.
            bTieneTratamientofisico = ComprobarTratamientoFisicoDocumento(Nothing, iIdObjetoWorkFlow)

            ' Same rule as for setting the flag: audit values are used only when the audit
            ' columns exist.
            If Audit.IsAuditColumnsPresent Then
                strSqlAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            cmdEnvioCompleto = RegistroDocumental.dbCmdUpdateEnvioCompletoObjetoWorkflow(iIdObjetoWorkFlow, False, strSqlAuditValues)

            cmdEnvioCompleto.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(cmdEnvioCompleto)

            ' A document without physical handling gets a delivery created straight away,
            ' inside the caller's transaction, so the cleared flag and the new delivery commit
            ' or roll back together.
            If Not bTieneTratamientofisico Then
                Dim structDocumento As RegistroDocumental.EstructuraDocumental
                structDocumento = New RegistroDocumental.EstructuraDocumental()
                structDocumento.CrearEntrega(dbTrans, iIdObjetoWorkFlow)

            End If

        Catch exForamtted As LogSavedException

            If Not dbTrans2 Is Nothing Then
                dbTrans2.Rollback()
            End If
            Throw exForamtted

        Catch ex As Exception

            If Not dbTrans2 Is Nothing Then
                dbTrans2.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex, "WORKFLOW, QuitarEnvioCompleto")
            Throw New LogSavedException

        Finally

            If dbTrans2 IsNot Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTrans2)
                Database.Item("DBCentral").CloseConnection(dbConnection)
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Comprueba si se genera una copia del documento
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del Workflow</param>
    ''' <returns>Si se generan copias del documento</returns>
    Public Function ComprobarSiGeneraCopias(ByVal dbTrans As IDbTransaction, _
                                      ByVal iIdObjetoWorkFlow As Integer) As Boolean

        Dim cmdTiposDocumentosTitulos As IDbCommand
        Dim dsTipoDocumento As New DataSet
        Try

            dsTipoDocumento = New DataSet

            cmdTiposDocumentosTitulos = dbCmdSelectTransicionesAutomaticasTipoDocumento(iIdObjetoWorkFlow)

            If dbTrans IsNot Nothing Then
                cmdTiposDocumentosTitulos.Transaction = dbTrans
            End If

            Database.Item("DBCentral").GetDataSetFromQuery(cmdTiposDocumentosTitulos, dsTipoDocumento, "TiposDocumentos")

            ' Uses the same type settings query as the automatic transitions and reads only
            ' the first row. An empty result throws, and the error is logged and rethrown.
            Return CBool(dsTipoDocumento.Tables("TiposDocumentos").Rows(0)("Genera_Copias"))

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si se genera un aviso económico del documento
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkFlow">Identificador de la fase del Workflow</param>
    ''' <returns>Si se generan avisos económicos del documento</returns>
    Public Function ComprobarSiGeneraAvisosEconomicos(ByVal dbTrans As IDbTransaction, _
                                      ByVal iIdObjetoWorkFlow As Integer) As Boolean

        Dim cmdTiposDocumentosTitulos As IDbCommand
        Dim dsTipoDocumento As New DataSet
        Try

            dsTipoDocumento = New DataSet

            cmdTiposDocumentosTitulos = dbCmdSelectTransicionesAutomaticasTipoDocumento(iIdObjetoWorkFlow)

            If dbTrans IsNot Nothing Then
                cmdTiposDocumentosTitulos.Transaction = dbTrans
            End If
            Database.Item("DBCentral").GetDataSetFromQuery(cmdTiposDocumentosTitulos, dsTipoDocumento, "TiposDocumentos")

            ' Same query and first-row rule as for copies, reading the Avisos_Economicos
            ' column instead.
            Return CBool(dsTipoDocumento.Tables("TiposDocumentos").Rows(0)("Avisos_Economicos"))

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Obtiene la entidad a la que se ha enviado el documento
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del Workflow</param>
    ''' <returns>Identificador de la entidad a la que se ha enviado el documento</returns>
    Public Function GetEnvioAdministracionDocumento(ByVal iIdObjetoWorkflow As Integer) As DataSet

        Try

            Dim cmdEnvioAdministracionDocumento As IDbCommand
            Dim dsDocumento As DataSet = New DataSet

            'Select de la entidad a la que se el envía el documento

            cmdEnvioAdministracionDocumento = dbCmdSelectEnvioAdministracionDocumento(iIdObjetoWorkflow)
            ' Runs without a transaction. The result is returned in a table named Documento,
            ' which may be empty if nothing matches.
            Database.Item("DBCentral").GetDataSetFromQuery(cmdEnvioAdministracionDocumento, dsDocumento, "Documento")

            Return dsDocumento

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Devuelve la informacion del documento
    ''' </summary>
    ''' <param name="dbTrans">Transacción abierta</param>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del Workflow</param>
    ''' <returns>Información del documento</returns>
    Friend Function GetDatosDocumento(ByVal dbTrans As IDbTransaction, _
                                    ByVal iIdObjetoWorkflow As Integer) As DataSet

        Try

            Dim cmdDocumento As IDbCommand
            Dim dsDocumento As DataSet = New DataSet
            Dim iTipoTitulo As Integer
            'Select de cual es el Tipo del Documento

            cmdDocumento = dbCmdSelectIdTituloDocumento(iIdObjetoWorkflow)
            ' The transaction is assigned unconditionally here, so the caller's open
            ' transaction is expected.
            cmdDocumento.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumento, dsDocumento, "Tipo_Documento")

            ' The type query must return a row, otherwise Rows(0) throws before the document
            ' query runs.
            iTipoTitulo = dsDocumento.Tables("Tipo_Documento").Rows(0)("Id_Tipo_Documento_Titulo")

            'Select del documento

            cmdDocumento = dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            cmdDocumento.Transaction = dbTrans
            ' Both queries fill the same DataSet, so the caller gets the Tipo_Documento and
            ' Documento tables together.
            Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumento, dsDocumento, "Documento")

            Return dsDocumento

        Catch exForamtted As LogSavedException

            Throw exForamtted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Comprueba si el tipo de documento es de VISA NO-APROBADO tecnicamente
    ''' </summary>
    ''' <param name="iIdObjetoWorkflow">Identificador de la fase del Workflow</param>
    ''' <returns>True / False</returns>
    Friend Function ComprobarSiDocumentoVisa(ByVal iIdObjetoWorkflow As Integer) As Boolean
        Try
            Dim cmdDocumentoTipoDocumento As System.Data.IDbCommand
            Dim ds As New System.Data.DataSet

            cmdDocumentoTipoDocumento = dbCmdSelectDocumentoTipoDocumento(iIdObjetoWorkflow)

            Database.Item("DBCentral").GetDataSetFromQuery(cmdDocumentoTipoDocumento, ds, "TiposDocumentosTitulos")

            ' A null column and any value other than 1 both return False. Tables(0) is the
            ' TiposDocumentosTitulos table just filled, and Rows(0) requires at least one row,
            ' otherwise the error is logged and rethrown.
            If ds.Tables(0).Rows(0)("Aprueba_Tecnicamente_No_Visa") Is System.DBNull.Value OrElse Not ds.Tables(0).Rows(0)("Aprueba_Tecnicamente_No_Visa") = 1 Then

                Return False

            End If

            Return True

        Catch exFormatted As LogSavedException

            Throw exFormatted

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()

        End Try

    End Function

#End Region

End Module
