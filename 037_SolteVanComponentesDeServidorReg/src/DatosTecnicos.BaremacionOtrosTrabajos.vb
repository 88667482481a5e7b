' Loads, saves and deletes the fee assessment data of a document within an expediente for "otros
' trabajos", working against the DBCentral database. Loading runs a series of queries into one
' DataSet under fixed table names, then adds a one-row flag table for charged concepts and the
' delegation table from Documento. Saving reads those same table names back. It turns the first
' row of each table into an insert or an update according to its RowState, and it replaces all
' work parameters with a delete followed by one insert per row, all in one transaction. Deletion
' removes the four related record sets in one transaction and then clears the Baremado state.
' Every method logs unexpected errors once and rethrows them as LogSavedException, passing an
' already logged one through unchanged.
Imports System.Data
Imports Generic
Imports Generic.Databases
Partial Public Class DatosTecnicos
    Inherits MarshalByRefObject


#Region "Baremacion Otros Trabajos"

    ''' <summary>
    ''' Saves only Rows(0) of the table. An empty table makes Rows(0) throw, and that error ends up
    ''' logged and rethrown as LogSavedException. The first attempt passes every column, including
    ''' the OO_ status values and the cancel reason. If building that command throws for any reason,
    ''' the inner Catch builds a shorter command instead.
    ''' </summary>
    Public Function UpdateDocumentoDatosTecnicosObraOficial(ByVal dTableDocumentoDatosTecnicos As DataTable, ByVal sUsuario As String)
        Dim dbCmd As IDbCommand
        Dim drDatosTecnicos As DataRow
        Dim iOOTT As Integer
        Try
            'Solo guardamos un registro
            drDatosTecnicos = dTableDocumentoDatosTecnicos.Rows(0)
            Try
                ' Numeric columns are wrapped in Generic.ServiceComponents.Number. The cancel
                ' reason is passed as Nothing when its column is DBNull, because CStr on DBNull
                ' throws InvalidCastException.
                dbCmd = Consultas.dbCmdUpdateDocumentoDatosTecnicosObraOficial(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), CInt(drDatosTecnicos.Item("Id_Tipo")), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PC)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HB)), CDate(drDatosTecnicos.Item(FECHA)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(VIVIENDA_SOCIAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(EXPEDIENTE_ADMIN)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PORCEN_VIVIENDA_SOCIAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PORCEN_EXPEDIENTE_ADMIN)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(OO_COBRADO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(OO_ANULADO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(OO_PENDIENTE_CONFIRMAR)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(OO_ERROR_OBJETIVO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(OO_RECALCULO)), If(drDatosTecnicos.IsNull(OO_ANULADO_RAZON), Nothing, CStr(drDatosTecnicos.Item(OO_ANULADO_RAZON))), sUsuario)
            Catch ex As Exception
                ' The fallback keeps the key, Id_Tipo, PC, HB, the date and the four
                ' social-housing and admin values, and drops the OO_ fields and the cancel reason.
                ' An exception raised here is not caught locally and goes to the outer handlers.
                dbCmd = Consultas.dbCmdUpdateDocumentoDatosTecnicosObraOficial(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), CInt(drDatosTecnicos.Item("Id_Tipo")), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PC)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HB)), CDate(drDatosTecnicos.Item(FECHA)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(VIVIENDA_SOCIAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(EXPEDIENTE_ADMIN)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PORCEN_VIVIENDA_SOCIAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PORCEN_EXPEDIENTE_ADMIN)), sUsuario)
            End Try
            ' Runs as a single statement outside any transaction, and the affected-row count it
            ' returns is not checked.
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch exGenLog As Log.LogSavedException
            ' The error was already logged deeper down, so it is rethrown as it is to keep it from
            ' being logged twice.
            Throw exGenLog
        Catch ex As Exception
            ' Any other error is written to the server log file and replaced by a new
            ' LogSavedException, so callers only ever see that type while the details stay in the
            ' log.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' dbCmd is still Nothing when both command builds failed, and this check keeps a
            ' NullReferenceException from replacing the logged error.
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Builds the DataSet for the "otros trabajos" editing screen of one document. Every query is
    ''' appended to the same DataSet under its own table name. ActualizaBaremacionOtrosTrabajos
    ''' later reads back the names TABLA_BAREMACION_OTROSTRABAJOS,
    ''' TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS, "Honorarios", TABLA_HONORARIOS_OTROSTRABAJOS and
    ''' DOCUMENTOS_DATOS_TECNICOS, so renaming any of them breaks saving. The queries run one after
    ''' another with no transaction.
    ''' </summary>
    Public Function dSetGetDatosTecnicosOtrosTrabajos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Dim dbCmd As IDbCommand
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            'CELDAS DEL POPUP DE EDICION DE OTROSTRABAJOS (con calculo baremacion)
            dbCmd = Consultas.dbCmdSelectDocumentos(iIdExpediente, CStr(iIdDocumento))
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_DOCUMENTOS)
            ' Each command is disposed as soon as its result has been filled and before the
            ' variable is reused, so only the last command is left for the Finally block.
            dbCmd.Dispose()
            '****************** PARAMETROS DE CALCULO *************************
            dbCmd = Consultas.dbCmdSelectDocumentoOtrosTrabajosParametros(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS)
            dbCmd.Dispose()
            '********************************
            'Honorarios baremacion CELDAS del POPUP OTROSTRABAJOS y recuadro de valores de honorarios modificables
            dbCmd = Consultas.dbCmdSelectDocumentoOtrosTrabajos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_BAREMACION_OTROSTRABAJOS)
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentoHonorarios(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "Honorarios")
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectDocumentoHonorariosOtrosTrabajos(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, TABLA_HONORARIOS_OTROSTRABAJOS)
            dbCmd.Dispose()
            'CELDAS DEL FORMULARIO DE EDICION DE OTROSTRABAJOS --> VALORES POR DEFECTO
            dbCmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Baremado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, BAREMACION_CONFIRMACION)
            dbCmd.Dispose()
            dbCmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.Tramitado})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, DOCUMENTO_TRAMITADO)
            dbCmd.Dispose()

            dbCmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.AprobadoTecnico})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, DOCUMENTO_VISADO)
            dbCmd.Dispose()

            dbCmd = Consultas.dbCmdSelectEstadosDocumentos(iIdExpediente, iIdDocumento, New Constantes.EstadosDocumento() {Constantes.EstadosDocumento.DatosEconomicosIntroducidos})
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, DOCUMENTO_DATOSECONOMICOS_INTRODUCIDOS)
            dbCmd.Dispose()
            '*****************************
            'Datos tecnicos (Pem, superficie,...)
            dbCmd = Consultas.dbCmdSelectDocumentoDatosTecnicos(iIdExpediente, CStr(iIdDocumento))
            ' This command is not disposed right away; the Finally block disposes it.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, DOCUMENTOS_DATOS_TECNICOS)
            'VALOR POR DEFECTO del botón que indica si hay conceptos cobrados 
            Dim oConceptosEconomicos As New ConceptosEconomicos()
            ' This table is built in memory rather than queried. It has one Boolean column,
            ' Conceptos_Confirmados, and always exactly one row, True or False.
            Dim dt As New DataTable()
            dt.TableName = BAREMACION_CONCEPTOS_COBRADOS
            dt.Columns.Add("Conceptos_Confirmados", Type.GetType("System.Boolean"))
            ' AndAlso skips the Nav check entirely when TORNERA is set, and then only
            ' the local check decides. The flag is True if either check finds a charged
            ' concept.
            If ((Not Constantes.TORNERA AndAlso _
                    oConceptosEconomicos.bHayConceptosCobradosEnDocumentoNav(iIdExpediente, iIdDocumento, 0, -1, False, False, False)) OrElse _
                    oConceptosEconomicos.bHayConceptosCobradosEnDocumento(iIdExpediente, iIdDocumento, 0, -1)) Then
                dt.Rows.Add(True)
            Else
                dt.Rows.Add(False)
            End If
            dSet.Tables.Add(dt)
            Dim odocumento As New Documento()
            ' The delegation table from Documento is added as it is. Its name must differ from
            ' every table name already in dSet, because DataTableCollection.Add rejects duplicate
            ' names.
            dSet.Tables.Add(odocumento.DameDelegacionTramite(iIdExpediente, iIdDocumento))
            Return dSet
        Catch exGenLog As Log.LogSavedException
            Throw exGenLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Saves the edited DataSet that has the shape produced by dSetGetDatosTecnicosOtrosTrabajos.
    ''' For each of the four main tables only Rows(0) is examined: Added yields an insert, Modified
    ''' yields an update, and any other state yields no command. The parameters are always
    ''' rewritten. All commands go to a single ExecuteTransaction call. The method returns True
    ''' after that call; on failure it throws LogSavedException and never returns False.
    ''' </summary>
    Public Function ActualizaBaremacionOtrosTrabajos(ByVal dsetDatosTecnicos As DataSet, ByVal sUsuario As String) As Boolean
        Dim i As Integer
        Dim iIdExpediente As Integer
        Dim iIdDocumento As Integer

        Dim dbCmdDatosTecnicosDocumento As IDbCommand
        Dim dbCmdDocumentoTrabajos As IDbCommand
        Dim dbCmdHonorariosOtrosTrabajos As IDbCommand
        Dim dbCmdHonorarios As IDbCommand

        Dim dbCmdOtrosTrabajosParametrosDelete As IDbCommand
        Dim dbCmdOtrosTrabajosParametrosParaInsert() As IDbCommand
        Dim aComandosTransaccion As ArrayList
        Dim aComandosTransaccionArray() As IDbCommand
        Dim drDatosTecnicos As DataRow

        Try
            ' Commands are queued in execution order: work row, fees, technical data, per-work
            ' fees, parameter delete, then parameter inserts.
            aComandosTransaccion = New ArrayList

            ' Tables(name) returns Nothing for an unknown name, so a DataSet missing any of these
            ' tables fails with NullReferenceException, which is logged and rethrown.
            If dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS).Rows.Count > 0 Then
                drDatosTecnicos = dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS).Rows(0)
                ' The expediente and documento read here also key the parameter delete further
                ' down. If this table has no rows, they come from the first parameter row, if any.
                iIdExpediente = CInt(drDatosTecnicos.Item(ID_EXPEDIENTE))
                iIdDocumento = CInt(drDatosTecnicos.Item(ID_DOCUMENTO))
                If drDatosTecnicos.RowState = DataRowState.Added Then
                    dbCmdDocumentoTrabajos = Consultas.dbCmdInsertDocumentoOtrosTrabajos(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), CInt(drDatosTecnicos.Item(ID_TRABAJO)), sUsuario)
                ElseIf drDatosTecnicos.RowState = DataRowState.Modified Then
                    dbCmdDocumentoTrabajos = Consultas.dbCmdUpdateDocumentoOtrosTrabajos(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), CInt(drDatosTecnicos.Item(ID_TRABAJO)), sUsuario)
                End If
            End If
            ' The command is still Nothing when the table is empty or its first row is neither
            ' Added nor Modified, and in that case nothing is queued.
            If dbCmdDocumentoTrabajos IsNot Nothing Then
                aComandosTransaccion.Add(dbCmdDocumentoTrabajos)
            End If
            If dsetDatosTecnicos.Tables("Honorarios").Rows.Count > 0 Then
                ' Only the first fees row is saved; any further rows in "Honorarios" are ignored.
                drDatosTecnicos = dsetDatosTecnicos.Tables("Honorarios").Rows(0)
                If drDatosTecnicos.RowState = DataRowState.Added Then
                    dbCmdHonorarios = Consultas.dbCmdInsertDocumentoHonorarios(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HONORARIOS_REFERENCIA)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HONORARIOS_FINALES)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HONORARIOS_REALES)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(DIFICULTAD)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PRECIO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(DIFICULTAD_FINAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PRECIO_FINAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(ID_MOTIVO)), sUsuario)
                ElseIf drDatosTecnicos.RowState = DataRowState.Modified Then
                    dbCmdHonorarios = Consultas.dbCmdUpdateDocumentoHonorarios(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HONORARIOS_REFERENCIA)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HONORARIOS_FINALES)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(HONORARIOS_REALES)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(DIFICULTAD)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PRECIO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(DIFICULTAD_FINAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PRECIO_FINAL)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(ID_MOTIVO)), sUsuario)
                End If
            End If
            If dbCmdHonorarios IsNot Nothing Then
                aComandosTransaccion.Add(dbCmdHonorarios)
            End If
            If dsetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).Rows.Count > 0 Then
                ' Technical data follows the same first-row, Added-or-Modified rule as the other
                ' tables.
                drDatosTecnicos = dsetDatosTecnicos.Tables(DOCUMENTOS_DATOS_TECNICOS).Rows(0)
                If drDatosTecnicos.RowState = DataRowState.Added Then

                    dbCmdDatosTecnicosDocumento = Consultas.dbCmdInsertDocumentoDatosTecnicos(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PEM)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(NUMERO_VIVIENDAS)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(NUMERO_VIVIENDAS_AFECTADAS)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(SUPERFICIE)), sUsuario)

                ElseIf drDatosTecnicos.RowState = DataRowState.Modified Then

                    dbCmdDatosTecnicosDocumento = Consultas.dbCmdUpdateDocumentoDatosTecnicos(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(PEM)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(NUMERO_VIVIENDAS)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(NUMERO_VIVIENDAS_AFECTADAS)), New Generic.ServiceComponents.Number(drDatosTecnicos.Item(SUPERFICIE)), sUsuario)
                End If
            End If
            If dbCmdDatosTecnicosDocumento IsNot Nothing Then
                aComandosTransaccion.Add(dbCmdDatosTecnicosDocumento)
            End If
            If dsetDatosTecnicos.Tables(TABLA_HONORARIOS_OTROSTRABAJOS).Rows.Count > 0 Then
                drDatosTecnicos = dsetDatosTecnicos.Tables(TABLA_HONORARIOS_OTROSTRABAJOS).Rows(0)
                If drDatosTecnicos.RowState = DataRowState.Added Then
                    ' The per-work fee is converted with CDbl, not Number, so a DBNull in
                    ' Honorarios throws InvalidCastException here.
                    dbCmdHonorariosOtrosTrabajos = Consultas.dbCmdInsertDocumentoHonorariosOtrosTrabajos(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), CInt(drDatosTecnicos.Item(ID_TRABAJO)), CDbl(drDatosTecnicos.Item("Honorarios")), sUsuario)
                ElseIf drDatosTecnicos.RowState = DataRowState.Modified Then
                    dbCmdHonorariosOtrosTrabajos = Consultas.dbCmdUpdateDocumentoHonorariosOtrosTrabajos(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), CInt(drDatosTecnicos.Item(ID_TRABAJO)), CDbl(drDatosTecnicos.Item("Honorarios")), sUsuario)
                End If
            End If
            If dbCmdHonorariosOtrosTrabajos IsNot Nothing Then
                aComandosTransaccion.Add(dbCmdHonorariosOtrosTrabajos)
            End If
            ' For example, with no work row and two parameter rows for expediente 10 and documento
            ' 3, the delete targets (10, 3). When neither table has rows, both ids keep their
            ' default of 0 and the delete is keyed on (0, 0).
            If dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS).Rows.Count = 0 AndAlso dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count > 0 Then
                iIdExpediente = CInt(dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows(0).Item(ID_EXPEDIENTE))
                iIdDocumento = CInt(dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows(0).Item(ID_DOCUMENTO))
            End If
            ' The delete is queued unconditionally and before the inserts, so the document's
            ' stored parameters become exactly the rows in the table, whatever their RowState. An
            ' empty parameter table therefore clears them all.
            dbCmdOtrosTrabajosParametrosDelete = Consultas.dbCmdDeleteDocumentoOtrosTrabajosParametros(iIdExpediente, iIdDocumento)
            aComandosTransaccion.Add(dbCmdOtrosTrabajosParametrosDelete)
            ' When there are no rows, Count - 1 is -1, which gives an empty array rather than an
            ' error, and the Finally loop then has nothing to dispose.
            ReDim dbCmdOtrosTrabajosParametrosParaInsert(dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count - 1)
            'Creamos los comandos de Insert para cada parametro de trabajo
            If dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count > 0 Then
                drDatosTecnicos = dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows(0)
                For i = 0 To dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count - 1
                    drDatosTecnicos = dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows(i)
                    ' Each insert takes expediente and documento from its own row, not from the
                    ' ids used by the delete.
                    dbCmdOtrosTrabajosParametrosParaInsert(i) = Consultas.dbCmdInsertDocumentoOtrosTrabajosParametro(CInt(drDatosTecnicos.Item(ID_EXPEDIENTE)), CInt(drDatosTecnicos.Item(ID_DOCUMENTO)), CInt(drDatosTecnicos.Item(ID_PARAMETRO)), CDbl(drDatosTecnicos.Item(VALOR)), sUsuario)
                    aComandosTransaccion.Add(dbCmdOtrosTrabajosParametrosParaInsert(i))
                Next i
            End If

            ' For example, a Modified work row, an Added fees row, unchanged technical data, a
            ' Modified per-work fee and 3 parameters give 3 + 1 + 3 = 7 commands, at indexes 0 to
            ' 6.
            ReDim aComandosTransaccionArray(aComandosTransaccion.Count - 1)
            aComandosTransaccion.CopyTo(aComandosTransaccionArray)
            '*******************************************
            Database.Item("DBCentral").ExecuteTransaction(aComandosTransaccionArray)
            Return True
        Catch exGenLog As Log.LogSavedException
            Throw exGenLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' The array copy holds the same command objects, so disposing each variable also
            ' covers the commands passed to the transaction.
            If dbCmdDocumentoTrabajos IsNot Nothing Then
                dbCmdDocumentoTrabajos.Dispose()
                dbCmdDocumentoTrabajos = Nothing
            End If
            If dbCmdOtrosTrabajosParametrosParaInsert IsNot Nothing Then
                For i = 0 To dbCmdOtrosTrabajosParametrosParaInsert.Length - 1
                    If dbCmdOtrosTrabajosParametrosParaInsert(i) IsNot Nothing Then
                        dbCmdOtrosTrabajosParametrosParaInsert(i).Dispose()
                    End If
                Next i
                dbCmdOtrosTrabajosParametrosParaInsert = Nothing
            End If
            If dbCmdOtrosTrabajosParametrosDelete IsNot Nothing Then
                dbCmdOtrosTrabajosParametrosDelete.Dispose()
                dbCmdOtrosTrabajosParametrosDelete = Nothing
            End If
            If dbCmdHonorarios IsNot Nothing Then
                dbCmdHonorarios.Dispose()
                dbCmdHonorarios = Nothing
            End If
            If dbCmdHonorariosOtrosTrabajos IsNot Nothing Then
                dbCmdHonorariosOtrosTrabajos.Dispose()
                dbCmdHonorariosOtrosTrabajos = Nothing
            End If
            If dbCmdDatosTecnicosDocumento IsNot Nothing Then
                dbCmdDatosTecnicosDocumento.Dispose()
                dbCmdDatosTecnicosDocumento = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Upserts the work row of the document and then replaces all of its parameters. Nothing
    ''' happens at all when the parameter table is empty.
    ''' </summary>
    Private Sub ActualizaParametrosNuevoCalculoUrbanismoDemolicion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal dsetDatosTecnicos As DataSet, ByVal sUsuario As String)
        Dim dbCmdOtrosTrabajosParametrosDelete As IDbCommand
        Dim dbCmdOtrosTrabajosParametrosInsertArray() As IDbCommand
        Dim dbCmdOtrosTrabajosInsert As IDbCommand
        Dim dbCmdOtrosTrabajosUpdate As IDbCommand
        Dim iIdTrabajo As Integer
        Dim i As Integer
        Dim aComandosTransaccion As ArrayList
        Dim aComandosTransaccionArray() As IDbCommand
        Dim drDatosTrabajo As DataRow
        Try
            'borramos todos los parametros y los insertamos uno a uno
            If dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count > 0 Then
                ' The work type is taken from the first parameter only. If its id_parametro equals
                ' ParametrosTrabajosDemolicion.Volumen the id is ID_OTROSTRABAJOS_DEMOLICIONES;
                ' any other id gives ID_OTROSTRABAJOS_PLANEAMIENTO_URBANISMO.
                If dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows(0).Item("id_parametro") = ParametrosTrabajosDemolicion.Volumen Then
                    iIdTrabajo = ID_OTROSTRABAJOS_DEMOLICIONES
                Else
                    iIdTrabajo = ID_OTROSTRABAJOS_PLANEAMIENTO_URBANISMO
                End If
                dbCmdOtrosTrabajosUpdate = Consultas.dbCmdUpdateDocumentoOtrosTrabajos(iIdExpediente, iIdDocumento, iIdTrabajo, sUsuario)
                ' The update runs first. A result of 0 affected rows leads to an insert. Both run
                ' as separate statements before the parameter transaction and outside it, so they
                ' remain applied even if that transaction later fails.
                If Database.Item("DBCentral").ExecuteQuery(dbCmdOtrosTrabajosUpdate) = 0 Then
                    'Si no existe el registro lo insertamos
                    dbCmdOtrosTrabajosInsert = Consultas.dbCmdInsertDocumentoOtrosTrabajos(iIdExpediente, iIdDocumento, iIdTrabajo, sUsuario)
                    Database.Item("DBCentral").ExecuteQuery(dbCmdOtrosTrabajosInsert)
                End If
                aComandosTransaccion = New ArrayList

                ' The method's own iIdExpediente and iIdDocumento key the delete, while each
                ' insert below uses the ids stored in its row.
                dbCmdOtrosTrabajosParametrosDelete = Consultas.dbCmdDeleteDocumentoOtrosTrabajosParametros(iIdExpediente, iIdDocumento)
                aComandosTransaccion.Add(dbCmdOtrosTrabajosParametrosDelete)


                ReDim dbCmdOtrosTrabajosParametrosInsertArray(dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count - 1)
                drDatosTrabajo = dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows(0)

                'Creamos los comandos de Insert para cada parametro de trabajo comandosParaTransaccion
                For i = 0 To dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows.Count - 1
                    drDatosTrabajo = dsetDatosTecnicos.Tables(TABLA_BAREMACION_OTROSTRABAJOS_PARAMETROS).Rows(i)
                    dbCmdOtrosTrabajosParametrosInsertArray(i) = Consultas.dbCmdInsertDocumentoOtrosTrabajosParametro(CInt(drDatosTrabajo.Item(ID_EXPEDIENTE)), CInt(drDatosTrabajo.Item(ID_DOCUMENTO)), CInt(drDatosTrabajo.Item(ID_PARAMETRO)), CDbl(drDatosTrabajo.Item(VALOR)), sUsuario)
                    aComandosTransaccion.Add(dbCmdOtrosTrabajosParametrosInsertArray(i))
                Next i
                ReDim aComandosTransaccionArray(aComandosTransaccion.Count - 1)
                aComandosTransaccion.CopyTo(aComandosTransaccionArray)
                ' The delete and every insert go to one ExecuteTransaction call, in the order they
                ' were queued.
                Database.Item("DBCentral").ExecuteTransaction(aComandosTransaccionArray)
            End If
        Catch exGenLog As Log.LogSavedException
            Throw exGenLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmdOtrosTrabajosUpdate IsNot Nothing Then
                dbCmdOtrosTrabajosUpdate.Dispose()
                dbCmdOtrosTrabajosUpdate = Nothing
            End If
            If dbCmdOtrosTrabajosInsert IsNot Nothing Then
                dbCmdOtrosTrabajosInsert.Dispose()
                dbCmdOtrosTrabajosInsert = Nothing
            End If
            If dbCmdOtrosTrabajosParametrosDelete IsNot Nothing Then
                dbCmdOtrosTrabajosParametrosDelete.Dispose()
                dbCmdOtrosTrabajosParametrosDelete = Nothing
            End If
            If dbCmdOtrosTrabajosParametrosInsertArray IsNot Nothing Then
                For i = 0 To dbCmdOtrosTrabajosParametrosInsertArray.Length - 1
                    If dbCmdOtrosTrabajosParametrosInsertArray(i) IsNot Nothing Then
                        dbCmdOtrosTrabajosParametrosInsertArray(i).Dispose()
                    End If
                Next i
                dbCmdOtrosTrabajosParametrosInsertArray = Nothing
            End If
            ' Only the list reference is cleared here; its commands are disposed through the
            ' variables above.
            If aComandosTransaccion IsNot Nothing Then
                aComandosTransaccion = Nothing
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Removes all "otros trabajos" assessment data of a document in one transaction: parameters,
    ''' per-work fees, fees and the work row, in that order.
    ''' </summary>
    Public Function EliminaBaremacionOtrosTrabajos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String)
        Dim dbCmdDelHonorariosOtrosTrabajos As IDbCommand
        Dim dbCmdDelOtrosTrabajos As IDbCommand
        Dim dbCmdDelHonorarios As IDbCommand
        Dim dbCmdDelOtrosTrabajosParametros As IDbCommand
        Dim aComandos As ArrayList
        Dim aComandosArray() As IDbCommand
        Dim i As Integer
        Dim oDocumento As Documento
        Dim dbCmdBorrarAcuenta As IDbCommand
        Try
            aComandos = New ArrayList
            oDocumento = New Documento
            ' The builders only create commands; nothing runs until ExecuteTransaction, and the
            ' order in which commands are added to the list decides the execution order.
            dbCmdDelOtrosTrabajosParametros = Consultas.dbCmdDeleteDocumentoOtrosTrabajosParametros(iIdExpediente, iIdDocumento)
            dbCmdDelHonorariosOtrosTrabajos = Consultas.dbCmdDeleteDocumentoHonorariosOtrosTrabajos(iIdExpediente, iIdDocumento)
            dbCmdDelHonorarios = Consultas.dbCmdDeleteDocumentoHonorarios(iIdExpediente, iIdDocumento)
            dbCmdDelOtrosTrabajos = Consultas.dbCmdDeleteDocumentoOtrosTrabajos(iIdExpediente, iIdDocumento)
            aComandos.Add(dbCmdDelOtrosTrabajosParametros)
            aComandos.Add(dbCmdDelHonorariosOtrosTrabajos)
            aComandos.Add(dbCmdDelHonorarios)
            aComandos.Add(dbCmdDelOtrosTrabajos)

            ReDim aComandosArray(aComandos.Count - 1)
            aComandos.CopyTo(aComandosArray)
            Database.Item("DBCentral").ExecuteTransaction(aComandosArray)

            ' The Baremado state is removed after the transaction has committed and outside
            ' it. If this call fails, the assessment data is already gone while the state
            ' remains. The call is skipped entirely when TORNERA is set.
            If Not Constantes.TORNERA Then
                ' Takes documento before expediente, the reverse of this method's own parameters,
                ' and receives the user wrapped in an Object array.
                oDocumento.BorraEstadoDocumento(iIdDocumento, iIdExpediente, Constantes.EstadosDocumento.Baremado, New Object() {sUsuario})
            End If

        Catch exGenLog As Log.LogSavedException
            Throw exGenLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            If dbCmdDelOtrosTrabajos IsNot Nothing Then
                dbCmdDelOtrosTrabajos.Dispose()
                dbCmdDelOtrosTrabajos = Nothing
            End If
            If dbCmdDelOtrosTrabajosParametros IsNot Nothing Then
                dbCmdDelOtrosTrabajosParametros.Dispose()
                dbCmdDelOtrosTrabajosParametros = Nothing
            End If
            If dbCmdDelHonorarios IsNot Nothing Then
                dbCmdDelHonorarios.Dispose()
                dbCmdDelHonorarios = Nothing
            End If
            If dbCmdDelHonorariosOtrosTrabajos IsNot Nothing Then
                dbCmdDelHonorariosOtrosTrabajos.Dispose()
                dbCmdDelHonorariosOtrosTrabajos = Nothing
            End If
            If dbCmdBorrarAcuenta IsNot Nothing Then
                dbCmdBorrarAcuenta.Dispose()
                dbCmdBorrarAcuenta = Nothing
            End If
            oDocumento = Nothing
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Reads the assessment phases of one document into a new DataSet under BAREMACION_FASES. When
    ''' dbtrans is given, the command is enlisted in it, so the read happens inside a transaction
    ''' the caller already has open. When dbtrans is Nothing, the query runs on its own.
    ''' </summary>
    Public Function dSetGetDocumentosFasesParaBaremacion(ByVal dbtrans As IDbTransaction, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As DataSet
        Try
            Dim oDs As New DataSet
            Dim dbCmdSelectBaremacionFases As IDbCommand
            dbCmdSelectBaremacionFases = Consultas.dbCmdSelectBaremacionFases(iIdExpediente, iIdDocumento)
            If dbtrans IsNot Nothing Then
                dbCmdSelectBaremacionFases.Transaction = dbtrans
            End If
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSelectBaremacionFases, oDs, BAREMACION_FASES)
            Return oDs
        Catch exGenLog As Log.LogSavedException
            Throw exGenLog
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        End Try
    End Function



End Class
