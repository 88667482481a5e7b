' Server-side web entry points for reading, updating and deleting an expedient and for working out
' the state of its encargo (commission). Most entry points first build a processed-messages table,
' then run a check that adds messages and sets bError, and do the real work only if that flag
' stays False; every DataSet they return ends with a copy of that messages table. Update and
' delete methods write failures into the messages table and return normally. Read methods record
' the failure and then rethrow it as LogSavedException. WebCeGetInfoEncomenda loads expedient data
' through WebCeDatosExpediente and sorts the encargo into a numbered case for the assistant.
Imports SolteVan.ComponentesDeServidor.Constantes
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Log.Server.LogServer
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.ServiceComponents.Utilities
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Utilidades
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Class Expediente
    Inherits MarshalByRefObject
    Implements SolteVan.ComponentesDeServidor.IAvisable

#Region "FUNCIONES PUBLICAS WEBCE"

    ''' <summary>
    ''' Shorter overload that forwards to the fuller WebCeUpdateExpediente, passing Nothing for the
    ''' argument that follows sCodigoAntecedente.
    ''' </summary>
    Public Function WebCeUpdateExpediente(ByVal iIdExpediente As Integer, ByVal sCodigoExpedienteEstudio As String, ByVal dtFechaEntrada As Date, ByVal sTitulo As String, ByVal sObservaciones As String, ByVal sCodigoAntecedente As String, _
                                       ByVal iIdEntidadPropietario As Integer, ByVal idIdioma As Byte, ByVal bForzarOperacion As Boolean, ByVal sUsuario As String) As DataSet
        Try
            Return WebCeUpdateExpediente(iIdExpediente, sCodigoExpedienteEstudio, dtFechaEntrada, sTitulo, sObservaciones, sCodigoAntecedente, Nothing, iIdEntidadPropietario, idIdioma, bForzarOperacion, sUsuario)
        Catch logEx As LogSavedException
            ' A LogSavedException has already been logged, so it is passed up unchanged.
            Throw logEx
        Catch ex As Exception
            ' Any other exception is logged once here and replaced by a LogSavedException, so the
            ' catchers above it rethrow without logging again.
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Inserts the study observations row for an expedient inside the caller's transaction.
    ''' </summary>
    Friend Sub InsertarExpedienteObservacionesEstudio(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal sObservacionEstudio As String, ByVal oAuditValues As Object())
        Try
            Try
                Dim dbcmd As IDbCommand = Consultas.dbCmdInsertExpedienteObservacionesEstudio(iIdExpediente, sObservacionEstudio, oAuditValues)
                ' Attaching the caller's transaction lets the insert commit or roll back together
                ' with the caller's other statements.
                dbcmd.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmd)
            Catch ex As Exception
                Throw
            End Try
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Upsert of the study observations: it tries an UPDATE first and falls back to an INSERT, both
    ''' on the transaction it is given.
    ''' </summary>
    Friend Function ActualizarExpedienteObservacionesEstudio(ByVal dbtrans As System.Data.IDbTransaction, ByVal iIdExpediente As Integer, ByVal sObservacionesEstudio As String, ByVal oAuditValues As Object()) As Byte
        Try
            Try
                ' A Nothing value leaves the stored observations untouched. An empty string is not
                ' Nothing, so it is still written.
                If sObservacionesEstudio IsNot Nothing Then
                    Dim dbcmd As IDbCommand = Consultas.dbCmdUpdateExpedienteObservacionesEstudio(iIdExpediente, sObservacionesEstudio, oAuditValues)
                    dbcmd.Transaction = dbtrans
                    Dim iNumRecords As Integer = Database.Item("DBCentral").ExecuteQuery(dbcmd)
                    ' Zero affected rows means the expedient has no observations row yet. For
                    ' example, for a new expedient the UPDATE touches 0 rows and the INSERT then
                    ' creates the row.
                    If iNumRecords = 0 Then
                        dbcmd = Consultas.dbCmdInsertExpedienteObservacionesEstudio(iIdExpediente, sObservacionesEstudio, oAuditValues)
                        dbcmd.Transaction = dbtrans
                        iNumRecords = Database.Item("DBCentral").ExecuteQuery(dbcmd)
                    End If
                End If
            Catch ex As Exception
                Throw
            End Try
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Saves the study observations after the operating checks pass and returns only the messages
    ''' table.
    ''' </summary>
    Public Function WebCeUpdateExpedienteDatosEstudio(ByVal iIdExpediente As Integer, ByVal sObservaciones As String, ByVal bIgnorarObservaciones As Boolean, ByVal iIdEntidadPropietario As Integer, ByVal idIdioma As Byte, ByVal sUsuario As String) As DataSet
        Dim dtMensajesProcesados As New DataTable
        Dim result As New DataSet
        Try
            Dim bError As Boolean

            CargarRecursosEnIdioma(idIdioma)
            dtMensajesProcesados = WebCeMensajesProcesadoGenerarTabla()

            ' bIgnorarObservaciones is passed to the check, which can set bError and add rows to
            ' dtMensajesProcesados.
            WebCeComprobacionesSelectExpedienteParaOperar(dtMensajesProcesados, bError, bIgnorarObservaciones, idIdioma, iIdEntidadPropietario, iIdExpediente)
            If Not bError Then
                ' The call runs without a transaction, so the update or insert commits on its own.
                ' The user name is the only audit value.
                ActualizarExpedienteObservacionesEstudio(Nothing, iIdExpediente, sObservaciones, New Object() {sUsuario})
            End If
        Catch logEx As LogSavedException
            ' Failures here are written into the messages table and not rethrown, so the caller
            ' always receives a DataSet and must inspect that table.
            WebCeMensajesProcesadoError(dtMensajesProcesados, logEx.Message)
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajesProcesados, ex.Message)
            SaveErrorInLogFile(ex)
        Finally
            ' A copy is added so the returned table is separate from the local one.
            result.Tables.Add(dtMensajesProcesados.Copy)
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Returns the expedient's data for viewing, followed by the messages table.
    ''' </summary>
    Public Function WebCeGetExpediente(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Integer, Optional ByVal bMostrarDatosTrabajosCompletos As Boolean = False) As DataSet
        Dim dSet As New DataSet
        Dim dtMensajesProcesados As New DataTable
        Dim documento As New Documento
        Try
            Dim bError As Boolean

            CargarRecursosEnIdioma(iIdioma)
            dtMensajesProcesados = WebCeMensajesProcesadoGenerarTabla()

            ' Uses the consultation check rather than the operating check, with observations
            ' always ignored.
            WebCeComprobacionesSelectExpedienteParaConsulta(dtMensajesProcesados, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente)
            If Not bError Then
                ' WebCeDatosExpediente replaces dSet through its ByRef parameter.
                WebCeDatosExpediente(iIdExpediente, iIdEntidadPropietario, iIdioma, dSet, "sa", bMostrarDatosTrabajosCompletos)
            End If
        Catch logEx As LogSavedException
            WebCeMensajesProcesadoError(dtMensajesProcesados, logEx.Message)
            ' After recording the message the error is rethrown. The Finally block still appends
            ' the messages table, but this DataSet never reaches the caller.
            Throw logEx
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajesProcesados, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dtMensajesProcesados.Copy)
        End Try
        Return dSet
    End Function
    ''' <summary>
    ''' Returns the works of an expedient, following the same check and error pattern as
    ''' WebCeGetExpediente.
    ''' </summary>
    Public Function WebCeGetExpedienteTrabajos(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Integer) As DataSet
        Dim dSet As New DataSet
        Dim dtMensajesProcesados As New DataTable
        Dim documento As New Documento
        Try
            Dim bError As Boolean

            CargarRecursosEnIdioma(iIdioma)
            dtMensajesProcesados = WebCeMensajesProcesadoGenerarTabla()

            ' Unlike WebCeGetExpediente, this uses the operating check.
            WebCeComprobacionesSelectExpedienteParaOperar(dtMensajesProcesados, bError, True, iIdioma, iIdEntidadPropietario, iIdExpediente)
            If Not bError Then
                ' The works are loaded by Documento into dSet, with -1 and three False flags.
                documento.WebCeDatosTrabajo(iIdExpediente, -1, iIdioma, iIdEntidadPropietario, dSet, False, False, False)
            End If
        Catch logEx As LogSavedException
            WebCeMensajesProcesadoError(dtMensajesProcesados, logEx.Message)
            Throw logEx
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajesProcesados, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet.Tables.Add(dtMensajesProcesados.Copy)
        End Try
        Return dSet
    End Function
    ''' <summary>
    ''' Deletes an expedient after two checks pass. The outcome is reported only through the
    ''' messages table.
    ''' </summary>
    Public Function WebCeDeleteExpediente(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Integer, ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        Dim dtMensajesProcesados As New DataTable
        Dim result As New DataSet
        Dim iUpdatedRows As Integer
        Dim m_Entidad As New Entidad
        Try
            Dim bError As Boolean
            CargarRecursosEnIdioma(iIdioma)
            'GENERAR TABLA DE RESULTADOS
            dtMensajesProcesados = WebCeMensajesProcesadoGenerarTabla()
            WebCeComprobacionesSelectExpedienteParaOperar(dtMensajesProcesados, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente)
            If Not bError Then
                ' The delete-specific check runs only if the operating check found no error, so
                ' its messages appear only for an operable expedient.
                WebCeComprobacionesDeleteExpediente(dtMensajesProcesados, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente)
            End If
            If Not bError Then
                ' The entity address linked to the expedient is removed first, then the expedient
                ' itself.
                m_Entidad.BorrarDomicilioDeEntidad(Nothing, iIdExpediente, -1)
                iUpdatedRows = BorrarExpediente(iIdExpediente)
            End If
        Catch logEx As LogSavedException
            WebCeMensajesProcesadoError(dtMensajesProcesados, logEx.Message)
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            WebCeMensajesProcesadoError(dtMensajesProcesados, ex.Message)
        Finally
            result.Tables.Add(dtMensajesProcesados.Copy)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Gathers the current encargo of an expedient, its colegiados, promoters and works, and picks
    ''' one assistant case (1 to 5). The result tables are, in order: EncomendaActual, colegiados,
    ''' Promotores, expedient, TrabajosEnEncomendaActual, optionally ColegiadosDeUsuario,
    ''' CasosAsistenteModificacionEncomenda, and the messages table.
    ''' </summary>
    Public Function WebCeGetInfoEncomenda(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Integer, ByVal bIgnorarObservaciones As Boolean, ByVal bIgnorarIncidencias As Boolean, ByVal sUsuario As String) As DataSet
        Dim dsResult As New DataSet
        Dim dsInfo As DataSet
        Dim dtMensajesProcesados As New DataTable
        Dim iIdTrabajoEncomenda As Integer
        Dim bError As Boolean
        Dim trabajos As New Documento
        Dim dvTrabajos As DataView
        Dim dvTrabajosEncomendaActual As DataView
        Dim dtCasosEncomenda As New DataTable
        Dim dtTrabajosEncomendaActual As New DataTable
        Dim dtColegiados As New DataTable
        Dim sFechaEntrada As String
        Dim dtFechaEntrada As Date
        Dim bDocAntiguo As Boolean
        Dim bPrimeraAccion As Boolean
        Dim bDocReciente As Boolean
        Dim bTrabajoEncomendaPresentado As Boolean
        Dim bTrabajoEncomendaIncidencia As Boolean
        Dim bExisteTrabajoGeneradoActual As Boolean
        Dim m_Arquitecto As New Arquitecto

        'DECLARACIONES DE VARIABLES PARA CALCULAR SI ENL EXPEDIENTE EXISTE YA UNA ENCOMENDA
        Dim bExisteTrabajoEncomendaPresentado As Boolean
        Dim iIdUltimoExpediente As Integer

        Dim iIdColegiado As Integer
        Dim iIdColegiadoActual As Integer


        Try
            dtMensajesProcesados = WebCeMensajesProcesadoGenerarTabla()
            WebCeComprobacionesSelectExpedienteParaOperar(dtMensajesProcesados, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente)
            If Not bError Then
                'LLAMADA A NUEVA FUNCION QUE NOS DEVOLCERA EL IDTRABAJO DE LA ENCOMENDA QUE SE ESTA TRABAJANDO EN EL EXPEDIENTE'
                'SI DEVUELVE -1 EL idTrabajo , DEBERA CREAR UNA NUEVA ENCOMENDA (IDENTIFICADOR DE TRABAJO LABORAL NO ASOCIADO A TRAMITACION)'
                'SI DEVUELVE VALOR MAYOR QUE 0 , ESTARA LIGADO A UNA ENCOMENDA AL QUE DEBERA PODER ACCEDER A MOFICICARLA DESEMPEÑANDO ALGUNOS DE LOS PASOS' '
                'PROPIOS DEL ASISTENTE'
                iIdTrabajoEncomenda = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, True, False, bExisteTrabajoGeneradoActual, iIdUltimoExpediente)
                ' Returns the encargo work id. bExisteTrabajoGeneradoActual and
                ' iIdUltimoExpediente are read right after this call, so they come back through
                ' it.
                iIdColegiadoActual = m_Arquitecto.GetIdColegiadoActualFromIdEntidad(iIdEntidadPropietario)
                ' When the encargo work was generated in another expedient, that expedient's data
                ' is loaded first.
                If bExisteTrabajoGeneradoActual Then
                    WebCeDatosExpediente(iIdUltimoExpediente, iIdEntidadPropietario, iIdioma, dsInfo, "sa")
                    ' If that expedient has no work tied to this encargo id, the data is
                    ' discarded. The id is reset to 0, which sends the method into the date-based
                    ' cases 1 and 2.
                    If dsInfo.Tables("Trabajos").Select("Id_trabajo_encomenda = " & iIdTrabajoEncomenda.ToString).Length = 0 Then
                        dsInfo = New DataSet
                        iIdTrabajoEncomenda = 0
                        WebCeDatosExpediente(iIdExpediente, iIdEntidadPropietario, iIdioma, dsInfo, "sa")
                    Else
                        ' The column is made writable so the loaded work can be shown as belonging
                        ' to the current expedient. Only the first Trabajos row is rewritten.
                        dsInfo.Tables("Trabajos").Columns("id_expediente").ReadOnly = False
                        dsInfo.Tables("Trabajos").Rows(0)("id_expediente") = iIdExpediente
                    End If
                Else
                    WebCeDatosExpediente(iIdExpediente, iIdEntidadPropietario, iIdioma, dsInfo, "sa")
                End If

                ' These helper columns are dropped before the tables are copied to the result.
                dsInfo.Tables(TABLA_COLEGIADOS).Columns.Remove("id_trabajo_encomenda_Actual")
                dsInfo.Tables("promotores").Columns.Remove("id_trabajo_encomenda_Actual")

                ' WebCeDatosExpediente adds ExpedientePropietarios only when there are no works.
                ' It is removed so it never reaches the result.
                If dsInfo.Tables.Contains("ExpedientePropietarios") Then dsInfo.Tables.Remove("ExpedientePropietarios")
                ' TrabajosEnEncomendaActual is built before the column removals below, so it keeps
                ' the phase and procedure columns that the Trabajos copy loses.
                dvTrabajosEncomendaActual = New DataView(dsInfo.Tables("Trabajos"))
                dvTrabajosEncomendaActual.RowFilter = "Id_trabajo_encomenda = " & iIdTrabajoEncomenda.ToString
                dtTrabajosEncomendaActual = dvTrabajosEncomendaActual.ToTable
                dtTrabajosEncomendaActual.TableName = "TrabajosEnEncomendaActual"
                ' The case filters further down use only Fecha_tramitacion, Entrega_Cerrada,
                ' presentado, id_trabajo and id_trabajo_encomenda, so removing these columns does
                ' not affect them.
                dsInfo.Tables("trabajos").Columns.Remove("id_tipo_fase")
                dsInfo.Tables("trabajos").Columns.Remove("id_tipo_tramite")
                dsInfo.Tables("trabajos").Columns.Remove("tipo_fase")
                dsInfo.Tables("trabajos").Columns.Remove("tipo_tramite")
                dsInfo.Tables("trabajos").Columns.Remove("Incidencias")

                dvTrabajos = New DataView(dsInfo.Tables("Trabajos"))

                ' Keeps only the work whose own id equals the encargo id. The copy keeps the
                ' source table name Trabajos, which is renamed to EncomendaActual below.
                dvTrabajos.RowFilter = "Id_trabajo = " & iIdTrabajoEncomenda.ToString
                'CARGAMOS DATOS EN EL DATASET DE SALIDA
                dsResult.Tables.Add(dvTrabajos.ToTable.Copy)
                dsResult.Tables.Add(dsInfo.Tables(TABLA_COLEGIADOS).Copy)
                dsResult.Tables.Add(dsInfo.Tables("Promotores").Copy)
                dsResult.Tables.Add(dsInfo.Tables(TABLA_EXPEDIENTE).Copy)
                dsResult.Tables("Trabajos").TableName = "EncomendaActual"
                dsResult.Tables.Add(dtTrabajosEncomendaActual.Copy)

                ' When the expedient has no colegiados yet, a list of colegiados the user may add
                ' is returned as ColegiadosDeUsuario.
                If dsInfo.Tables(TABLA_COLEGIADOS).Rows.Count = 0 Then
                    Dim dtAltaColegiado As DataTable
                    dtAltaColegiado = m_Arquitecto.DameInfoParaAñadirColegiadoDocumento(iIdColegiadoActual, Now()).Tables(TABLA_COLEGIADOS)
                    dtColegiados = WebCeGetUniversoDeColegiados(iIdEntidadPropietario, 2, iIdColegiadoActual).Tables(0)
                    dtColegiados.TableName = "ColegiadosDeUsuario"

                    ' The current colegiado's own entries stay only if the lookup found a row, the
                    ' colegial status differs from 2 and the labour status equals 1. Otherwise the
                    ' list is emptied.
                    If Not (dtAltaColegiado.Rows.Count > 0 AndAlso dtAltaColegiado.Rows(0)("id_estatus_colegial") <> 2 AndAlso dtAltaColegiado.Rows(0)("id_estatus_laboral") = 1) Then
                        dtColegiados.Rows.Clear()
                        ' AcceptChanges makes the cleared rows disappear from the table outright
                        ' before the society rows are appended.
                        dtColegiados.AcceptChanges()
                    End If

                    ' Each society of the colegiado that passes the same status test adds its own
                    ' entries, even when the current colegiado's entries were cleared.
                    For Each row As DataRow In m_Arquitecto.GetSociedadesDeColegiado(iIdColegiadoActual, True).Rows
                        dtAltaColegiado = m_Arquitecto.DameInfoParaAñadirColegiadoDocumento(CInt(row("id_Colegiado")), Now()).Tables(TABLA_COLEGIADOS)
                        If dtAltaColegiado.Rows.Count > 0 AndAlso dtAltaColegiado.Rows(0)("id_estatus_colegial") <> 2 AndAlso dtAltaColegiado.Rows(0)("id_estatus_laboral") = 1 Then
                            AppendRowsToDataTable(dtColegiados, WebCeGetUniversoDeColegiados(iIdEntidadPropietario, 2, row("id_colegiado")).Tables(0))
                        End If
                    Next
                    dsResult.Tables.Add(dtColegiados.Copy)

                End If
                'INFORMACION Y ROWS A INSERTAR EN LA TABLA DE CASOS DE LA ENCOMENDA
                dtCasosEncomenda.TableName = "CasosAsistenteModificacionEncomenda"
                ' Columns.Add without a type creates string columns, so the integer case numbers
                ' are stored as text.
                dtCasosEncomenda.Columns.Add("Id_Caso")
                dtCasosEncomenda.Columns.Add("Descripcion_Breve")
                dtCasosEncomenda.Columns.Add("Descripcion_Detallada")

                If iIdTrabajoEncomenda > 0 Then
                    ' True when some untramitado work has an id greater than the encargo work.
                    bPrimeraAccion = IIf(dsInfo.Tables("Trabajos").Select("Fecha_tramitacion Is null And id_trabajo>" & iIdTrabajoEncomenda.ToString).Length > 0, True, False)
                    ' True when an untramitado work of this encargo with a closed delivery has an
                    ' id at or above the encargo id.
                    bDocReciente = IIf(dsInfo.Tables("Trabajos").Select("Fecha_tramitacion Is null And Entrega_Cerrada=1 And id_trabajo_encomenda= " & iIdTrabajoEncomenda.ToString & " And id_trabajo>=" & iIdTrabajoEncomenda.ToString).Length > 0, True, False)
                    ' Inverted test: True when no untramitado, presented work of this encargo
                    ' comes after the encargo work.
                    bTrabajoEncomendaPresentado = IIf(dsInfo.Tables("Trabajos").Select("Fecha_tramitacion Is null And  presentado=1 And id_trabajo_encomenda= " & iIdTrabajoEncomenda.ToString & " And id_trabajo>" & iIdTrabajoEncomenda.ToString).Length > 0, False, True)
                    ' True when the encargo work itself is untramitado and its delivery is still
                    ' open.
                    bTrabajoEncomendaIncidencia = IIf(dsInfo.Tables("Trabajos").Select("Fecha_tramitacion Is null And entrega_cerrada=0 And id_trabajo_encomenda= " & iIdTrabajoEncomenda.ToString & " And id_trabajo=" & iIdTrabajoEncomenda.ToString).Length > 0, True, False)
                    ' True when the encargo work already has a tramitación date.
                    bExisteTrabajoEncomendaPresentado = IIf(dtTrabajosEncomendaActual.Rows.Count > 0 AndAlso dtTrabajosEncomendaActual.Rows(0)("fecha_tramitacion") IsNot DBNull.Value, True, False)
                    ' Case 3 applies while the encargo is not tramitado and either nothing later
                    ' is pending, or nothing later is presented and its own delivery is open.
                    ' Example: encargo 100 open and untramitado with no other works gives
                    ' bPrimeraAccion False, so case 3.
                    If Not bExisteTrabajoEncomendaPresentado And ((Not bPrimeraAccion) Or (bTrabajoEncomendaPresentado And bTrabajoEncomendaIncidencia)) Then
                        dtCasosEncomenda.Rows.Add(New Object() {3, ResourcesPool.GetStringServidor("TextCambioEncargo", iIdioma), ResourcesPool.GetStringServidor("TextMensajeAsistenteEncargoExistenteEnExpediente", iIdioma)})
                    ElseIf bDocReciente Then
                        dtCasosEncomenda.Rows.Add(New Object() {4, ResourcesPool.GetStringServidor("TextCambioEncargo", iIdioma), ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosEnTortafen", iIdioma)})
                        ' The warning is also written to the messages table unless incidences are
                        ' ignored.
                        If Not bIgnorarIncidencias Then WebCeMensajesProcesadoNuevoRegistro(dtMensajesProcesados, TiposProcesadoMensajes.Advertencia, ResourcesPool.GetStringServidor("TextMensajeAsistenteModificarEncargoConTrabajosAbiertosEnTortafen", iIdioma))
                    Else
                        ' Case 5 covers the remaining combinations. The information message
                        ' appears only when the encargo is tramitado and observations are not
                        ' ignored.
                        dtCasosEncomenda.Rows.Add(New Object() {5, ResourcesPool.GetStringServidor("TextCambioEncargo", iIdioma), ResourcesPool.GetStringServidor("TextMensajeAsistenteEncargoExistenteEnExpediente", iIdioma)})
                        If bExisteTrabajoEncomendaPresentado And Not bIgnorarObservaciones Then WebCeMensajesProcesadoNuevoRegistro(dtMensajesProcesados, TiposProcesadoMensajes.Informacion, ResourcesPool.GetStringServidor("TextMensajeAsistenteEncargoExistenteEnExpediente", iIdioma))
                    End If
                End If

                ' Id 0 means there is no encargo. A negative id matches neither this block nor the
                ' one above, so no case row is added.
                If iIdTrabajoEncomenda = 0 Then
                    sFechaEntrada = DameValorCampoEnTabla("Expedientes", FECHA_ENTRADA, "id_expediente", iIdExpediente)
                    ' If the entry date is not found, dtFechaEntrada keeps the Date default, which
                    ' is earlier than any configured date and therefore leads to case 1.
                    If sFechaEntrada IsNot Nothing Then dtFechaEntrada = CDate(sFechaEntrada)
                    'GESTIONAR CASO 1: EXPEDIENTE ANTIGUO TODAVIA NO EN CAMBIO A ENCOMENDA'
                    If dtFechaEntrada <= CDate(System.Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad")) Or dsInfo.Tables("Trabajos").Rows.Count > 0 Then
                        bDocAntiguo = True
                        dtCasosEncomenda.Rows.Add(New Object() {1, ResourcesPool.GetStringServidor("TextAdaptacionGuiaExpediente", iIdioma), ResourcesPool.GetStringServidor("TextMensajeAsistenteNoHayEncargoEnExpedienteExistente", iIdioma)})
                    Else
                        dtCasosEncomenda.Rows.Add(New Object() {2, ResourcesPool.GetStringServidor("TextAltaEncargo", iIdioma), ResourcesPool.GetStringServidor("TextMensajeAsistentePrimerDocumento", iIdioma)})
                    End If
                End If

                dsResult.Tables.Add(dtCasosEncomenda.Copy)
            End If
        Catch logEx As LogSavedException
            WebCeMensajesProcesadoError(dtMensajesProcesados, logEx.Message)
            Throw logEx
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajesProcesados, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' The messages table is appended in every outcome, including errors that are rethrown.
            dsResult.Tables.Add(dtMensajesProcesados.Copy)
            m_Arquitecto = Nothing
        End Try
        Return dsResult
    End Function
    ''' <summary>
    ''' Runs the same encargo checks as WebCeGetInfoEncomenda but returns only the messages, as
    ''' warnings when the expedient has no encargo.
    ''' </summary>
    Friend Function WebCeGetInfoCrearTrabajo(ByVal iIdExpediente As Integer, iIdEntidadPropietario As Integer, ByVal iIdioma As Integer, ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataTable
        Dim dsResult As New DataSet
        Dim dsInfo As New DataSet
        Dim dtMensajesProcesados As New DataTable
        Dim iIdTrabajoEncomenda As Integer
        Dim bError As Boolean
        Dim trabajos As New Documento
        Dim dtCasosEncomenda As New DataTable
        Dim dtColegiados As New DataTable
        Dim sFechaEntrada As String
        Dim dtFechaEntrada As Date
        Try
            dtMensajesProcesados = WebCeMensajesProcesadoGenerarTabla()
            WebCeComprobacionesSelectExpedienteParaOperar(dtMensajesProcesados, bError, bIgnorarObservaciones, iIdioma, iIdEntidadPropietario, iIdExpediente)
            If Not bError Then
                'LLAMADA A NUEVA FUNCION QUE NOS DEVOLCERA EL IDTRABAJO DE LA ENCOMENDA QUE SE ESTA TRABAJANDO EN EL EXPEDIENTE'
                'SI DEVUELVE -1 EL idTrabajo , DEBERA CREAR UNA NUEVA ENCOMENDA (IDENTIFICADOR DE TRABAJO LABORAL NO ASOCIADO A TRAMITACION)'
                'SI DEVUELVE VALOR MAYOR QUE 0 , ESTARA LIGADO A UNA ENCOMENDA AL QUE DEBERA PODER ACCEDER A MOFICICARLA DESEMPEÑANDO ALGUNOS DE LOS PASOS' '
                'PROPIOS DEL ASISTENTE'
                iIdTrabajoEncomenda = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente)
                ' The works are loaded through Documento rather than WebCeDatosExpediente. The row
                ' count below uses its Trabajos table.
                trabajos.WebCeDatosTrabajo(iIdExpediente, -1, iIdioma, iIdEntidadPropietario, dsInfo, True, True, False)

                If iIdTrabajoEncomenda = 0 Then
                    sFechaEntrada = DameValorCampoEnTabla("Expedientes", FECHA_ENTRADA, "id_expediente", iIdExpediente)
                    If sFechaEntrada IsNot Nothing Then dtFechaEntrada = CDate(sFechaEntrada)
                    Dim bDocAntiguo As Boolean
                    ' Same date and row-count rule as cases 1 and 2 in WebCeGetInfoEncomenda.
                    If dtFechaEntrada <= CDate(System.Configuration.ConfigurationSettings.AppSettings("FechaEntradaNuevoCalculoComplejidad")) Or dsInfo.Tables("Trabajos").Rows.Count > 0 Then
                        bDocAntiguo = True
                        If Not bIgnorarObservaciones Then WebCeMensajesProcesadoNuevoRegistro(dtMensajesProcesados, TiposProcesadoMensajes.Advertencia, ResourcesPool.GetStringServidor("TextMensajeAsistenteNoHayEncargoEnExpedienteExistente", iIdioma))
                    Else
                        ' The first-document warning is added even when observations are ignored.
                        WebCeMensajesProcesadoNuevoRegistro(dtMensajesProcesados, TiposProcesadoMensajes.Advertencia, ResourcesPool.GetStringServidor("TextMensajeAsistentePrimerDocumento", iIdioma))
                    End If
                End If
            End If
        Catch logEx As LogSavedException
            WebCeMensajesProcesadoError(dtMensajesProcesados, logEx.Message)
            Throw logEx
        Catch ex As Exception
            WebCeMensajesProcesadoError(dtMensajesProcesados, ex.Message)
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
        ' Only the messages table is returned. The works loaded above are used only to make the
        ' decision.
        Return dtMensajesProcesados
    End Function
    ''' <summary>
    ''' Forwards to the six-argument WebCeGetInfoEncomenda with incidences not ignored.
    ''' </summary>
    Public Function WebCeGetInfoEncomenda(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Integer, ByVal bIgnorarObservaciones As Boolean, ByVal sUsuario As String) As DataSet
        Try
            Return WebCeGetInfoEncomenda(iIdExpediente, iIdEntidadPropietario, iIdioma, bIgnorarObservaciones, False, sUsuario)
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Fills dSet with the expedient's data, replacing any DataSet the caller passed in.
    ''' </summary>
    Private Sub WebCeDatosExpediente(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer, ByVal iIdioma As Byte, ByRef dSet As DataSet,
                                             ByVal sUsuario As String, Optional ByVal bMostrarDatosTrabajosCompletos As Boolean = False)
        Try
            dSet = WebCeDameDatosExpediente(iIdExpediente, iIdioma, iIdEntidadPropietario, bMostrarDatosTrabajosCompletos)
            ' When the expedient has no works, the owners query fills an ExpedientePropietarios
            ' table in the same DataSet.
            If dSet.Tables("Trabajos").Rows.Count = 0 Then
                Dim dbcmd As IDbCommand = Consultas.dbCmdSelectExpedientePropietario(iIdExpediente, 0)
                Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, "ExpedientePropietarios")
            End If
        Catch logEx As LogSavedException
            Throw logEx
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
        End Try
    End Sub

End Class
