' Builds economic summaries from economic concepts on the central database and maintains them
' afterwards. Generation opens its own transaction for each summary. It takes a new id from the
' Resumenes_Economicos sequence, writes a header with the summed amount and status P, links each
' concept and moves it to P, assigns minute codes to minute-discount concepts, and adds either a
' TORTAFEN record or an external record. The public entry points pass either a whole table of
' concepts, which becomes one summary, or one minute row at a time, which gives one summary per
' row. The update and delete methods instead run on a transaction supplied by the caller, which
' they never commit or close; every method logs unexpected errors and rethrows them as
' LogSavedException.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Drawing.Imaging
Imports System.Drawing
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Partial Public Class ResumenesEconomicos
    Inherits System.MarshalByRefObject

#Region " Constantes "

    ''' <summary>
    ''' Name of the sequence that hands out new summary ids in both GeneraResumen overloads.
    ''' </summary>
    Private Const TABLA_RESUMENES_ECONOMICOS As String = "Resumenes_Economicos"
    Private Const ID_RESUMEN As String = "Id_Resumen"
    Private Const ID_CONCEPTO As String = "Id_Concepto"
    ''' <summary>
    ''' Public, unlike the other constants; GeneraResumen uses it to read the emitting entity from
    ''' the first concept row.
    ''' </summary>
    Public Const ID_ENTIDAD_EMISORA As String = "Id_Entidad_Emisora"
    ''' <summary>
    ''' Column that gives each minute row its own processing delegation in
    ''' GeneraResumenesAutomaticosDocumento.
    ''' </summary>
    Private Const ID_CONCEPTO_DELEGACION As String = "id_Delegacion"
    ''' <summary>
    ''' Column compared with TipoDescuentoMinuta to pick out the concepts that need a minute code.
    ''' </summary>
    Private Const IDENTIFICADOR As String = "Identificador"
#End Region
    'En tabla de tr_documentos_domiciliados se han dado de alta conceptos económicos --> Obtenemos importe sumado para generar y grabar resumen
    Public Function GeneracionResumenesDocumentoDomiciliado(ByVal iIdObjetoWorkflow As Integer, ByVal dtFechaResumen As DateTime, ByVal sUsuario As String) As Integer
        Dim dbcmdSelectDocumentoDeIdWorkflow As IDbCommand
        Dim dsInfoWorkflow As DataSet
        Dim iIdDelegacionTramite As Integer
        Dim iIdDocumento As Integer
        Dim iIdExpediente As Integer
        Try
            dsInfoWorkflow = New DataSet
            ' Looks up the expediente, document and processing delegation recorded for the
            ' workflow object. It then hands them, with the date and user, to the five-argument
            ' overload and returns that overload's result.
            dbcmdSelectDocumentoDeIdWorkflow = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectDocumentoDeIdWorkflow, dsInfoWorkflow, "InfoFromWorkflow")
            ' With no matching row, the three ids keep their Integer default of 0 and are still
            ' passed on, so a missed lookup raises no error at this point.
            If dsInfoWorkflow.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iIdExpediente = CType(dsInfoWorkflow.Tables(0).Rows(0)("id_expediente"), Integer)
                iIdDocumento = CType(dsInfoWorkflow.Tables(0).Rows(0)("id_documento"), Integer)
                iIdDelegacionTramite = CType(dsInfoWorkflow.Tables(0).Rows(0)("id_delegacion_tramite"), Integer)
            End If
            Return GeneracionResumenesDocumentoDomiciliado(iIdExpediente, iIdDocumento, iIdDelegacionTramite, dtFechaResumen, sUsuario)
        Catch clse As LogSavedException
            ' A LogSavedException has already been written to the log, so it passes through
            ' unchanged. Any other exception is logged here and replaced by a LogSavedException,
            ' so an outer method using the same pattern does not log it a second time.
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Generates one summary for a table of concepts. It then returns a new DataSet with two
    ''' tables: the destination entity's concepts in status A for the delegation, and the TORTAFEN
    ''' summaries found for the new summary id.
    ''' </summary>
    Public Function GeneracionResumenEntidad(ByVal dTableResumenConceptos As DataTable, ByVal bResumenExterno As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtfechaResumen As DateTime, ByVal iIdCanal As Integer, ByVal sUsuario As String, Optional ByVal sResena As String = "") As DataSet
        Dim dbcmdSelectConceptosEconomicosEntidad As IDbCommand
        Dim dbcmdSelectResumenesGenerados As IDbCommand
        Dim dsResultado As DataSet
        Try
            Dim iIdEntidadDestino As Integer
            Dim iIdResumen As Integer
            If dTableResumenConceptos.Rows.Count > 0 Then
                ' All rows are taken to share one destination entity, which is read from the first
                ' row only.
                iIdEntidadDestino = CType(dTableResumenConceptos.Rows(0)(ID_ENTIDAD_DESTINO), Integer)
                iIdResumen = GeneraResumen(dTableResumenConceptos, bResumenExterno, iIdDelegacionTramite, dtfechaResumen, iIdCanal, sUsuario, sResena)
            Else
                ' With an empty table no summary is written and -1 is used for both ids. Both
                ' queries still run, so the caller always receives both tables.
                iIdEntidadDestino = -1
                iIdResumen = -1
            End If
            dsResultado = New DataSet
            dbcmdSelectConceptosEconomicosEntidad = Consultas.dbCmdSelectConceptosEconomicosEntidadDestino(iIdEntidadDestino, iIdDelegacionTramite, "A")
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectConceptosEconomicosEntidad, dsResultado, CONCEPTOS_ECONOMICOS_ENTIDAD)
            dbcmdSelectResumenesGenerados = Consultas.dbCmdSelectResumenesTORTAFENGenerados(iIdResumen)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectResumenesGenerados, dsResultado, RESUMENES_GENERADOS)
            Return dsResultado
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmdSelectConceptosEconomicosEntidad = Nothing
            dbcmdSelectResumenesGenerados = Nothing
            ' Clearing dsResultado here does not affect the caller, because Return has already
            ' taken the reference before Finally runs.
            dsResultado = Nothing
        End Try
    End Function

    Public Function GeneraResumenesAutomaticosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal sUsuario As String) As DataSet
        Dim dsResultado As DataSet
        Dim drowMinuta As DataRow
        Dim dTableMinutas As DataTable
        Dim i As Integer
        Try
            ' Creates one external summary for each minute row of the document. Each goes through
            ' the DataRow overload of GeneraResumen with the row's own delegation, the current
            ' time, channel 1 and an empty resena.
            dTableMinutas = DameDocumentoMinutas(iIdExpediente, iIdDocumento)
            If dTableMinutas.Rows.Count > 0 Then
                ' Each call commits its own transaction, so if a later row fails, the summaries
                ' already written for earlier rows remain.
                For i = 0 To dTableMinutas.Rows.Count - 1
                    drowMinuta = dTableMinutas.Rows(i)
                    GeneraResumen(drowMinuta, True, CType(drowMinuta(ID_CONCEPTO_DELEGACION), Integer), Now, 1, sUsuario, "")
                Next
            End If
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dTableMinutas = Nothing
        End Try
        Return dsResultado
    End Function

    ''' <summary>
    ''' Writes one summary covering every row of the table in a single transaction and returns its
    ''' new id. The entities come from the first row; the amount comes from
    ''' dDameImporteResumenConceptosIncluidos over the whole table. An empty table opens no
    ''' transaction, writes nothing and returns 0, the default value of iIdResumen.
    ''' </summary>
    Private Function GeneraResumen(ByVal dTableResumenConceptos As DataTable, ByVal bResumenExterno As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaResumen As DateTime, ByVal iIdCanal As Integer, ByVal sUsuario As String, Optional ByVal sResena As String = "") As Integer
        Dim dbconn As IDbConnection
        Dim dbtrans As IDbTransaction
        Dim iIdResumen As Integer
        Dim bObraOficial As Boolean
        Dim dbcmdUpdateEstatusConcepto As IDbCommand
        Dim dbcmdUpdateContadorMinuta As IDbCommand
        Dim dbcmdUpdateCodigoMinuta As IDbCommand
        Dim dbcmdInsertResumenConcepto As IDbCommand
        Dim dbcmdInsertResumen As IDbCommand
        Dim dbcmdInsertResumenTortafen As IDbCommand
        Dim dbcmdInsertResumenExterno As IDbCommand
        Dim dImporte As Double
        Dim drowConcepto As DataRow
        Dim dsAux As DataSet
        Dim i As Integer
        Dim iIdEntidadDestino As Integer
        Dim iIdEntidadEmisora As Integer
        Dim sCodigoMinuta As String
        Try
            If dTableResumenConceptos.Rows.Count > 0 Then
                dbtrans = Database.Item("DBCentral").OpenTransaction()
                dbconn = dbtrans.Connection
                ' The id is drawn from the sequence before anything is written. The header and
                ' every record linked to it below share this id.
                iIdResumen = Database.Item("DBCentral").Sequences.GetNextSequence(TABLA_RESUMENES_ECONOMICOS)
                dImporte = dDameImporteResumenConceptosIncluidos(dTableResumenConceptos)
                iIdEntidadDestino = CType(dTableResumenConceptos.Rows(0)(ID_ENTIDAD_DESTINO), Integer)
                iIdEntidadEmisora = CType(dTableResumenConceptos.Rows(0)(ID_ENTIDAD_EMISORA), Integer)
                ' The date goes through ToShortDateString and back through CDate to drop the time
                ' part, both conversions using the current culture; for example, a date at 14:35
                ' becomes midnight of the same day. The header starts in status P with the summed
                ' amount.
                dbcmdInsertResumen = Consultas.dbCmdInsertResumenEconomico(iIdResumen, iIdDelegacionTramite, CDate(dtFechaResumen.ToShortDateString()), 0, dImporte, "P", iIdCanal, sUsuario)
                dbcmdInsertResumen.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumen)
                For i = 0 To dTableResumenConceptos.Rows.Count - 1
                    drowConcepto = dTableResumenConceptos.Rows(i)
                    ' Each concept is linked to the summary and set to status P.
                    ' EliminarResumenesTORTAFENProvisionalesEntidad later returns concepts of
                    ' provisional summaries to status A.
                    dbcmdInsertResumenConcepto = Consultas.dbCmdInsertResumenConceptoEconomico(iIdResumen, CType(drowConcepto(ID_CONCEPTO), Integer), sUsuario)
                    dbcmdInsertResumenConcepto.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumenConcepto)
                    dbcmdUpdateEstatusConcepto = Consultas.dbCmdUpdateConceptosEconomicosEstatus(CType(drowConcepto(ID_CONCEPTO), Integer), "P", sUsuario)
                    dbcmdUpdateEstatusConcepto.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateEstatusConcepto)
                    ' Only minute-discount concepts get a code. The code is read on this
                    ' transaction. The counter for the same year, delegation and official flag is
                    ' then advanced by 1 on that transaction before the next loop pass, so a
                    ' second minute row in the same table reads after the first row's increment.
                    If drowConcepto(IDENTIFICADOR) = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta Then
                        bObraOficial = bEsConceptoObraOficial(CType(drowConcepto(ID_CONCEPTO), Integer))
                        sCodigoMinuta = sDameCodigoMinuta(dtFechaResumen.Year, iIdDelegacionTramite, bObraOficial, dbtrans)
                        dbcmdUpdateCodigoMinuta = Consultas.dbCmdUpdateCodigoMinuta(CType(drowConcepto(ID_CONCEPTO), Integer), sCodigoMinuta, sUsuario)
                        dbcmdUpdateCodigoMinuta.Transaction = dbtrans
                        Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateCodigoMinuta)
                        dbcmdUpdateContadorMinuta = Consultas.dbCmdUpdateContadorMinuta(dtFechaResumen.Date.Year, CStr(iIdDelegacionTramite), bObraOficial, 1, sUsuario)
                        dbcmdUpdateContadorMinuta.Transaction = dbtrans
                        Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateContadorMinuta)
                    End If
                Next
                ' A non-external summary gets a TORTAFEN record with a settlement number obtained
                ' on the same transaction. An external summary gets an external record with code
                ' "0" and both the emitting and destination entities.
                If Not bResumenExterno Then
                    dbcmdInsertResumenTortafen = Consultas.dbCmdInsertResumenEconomicoTORTAFEN(iIdResumen, sDameNumLiquidacion(dtFechaResumen, iIdDelegacionTramite, True, dbtrans), iIdEntidadDestino, sUsuario)
                    dbcmdInsertResumenTortafen.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumenTortafen)
                Else
                    dbcmdInsertResumenExterno = Consultas.dbCmdInsertResumenEconomicoExterno(iIdResumen, CStr(0), iIdEntidadEmisora, iIdEntidadDestino, sUsuario)
                    dbcmdInsertResumenExterno.Transaction = dbtrans
                    Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumenExterno)
                End If
                ' Nothing is committed until the header, the concept links, the status changes and
                ' the TORTAFEN or external record are all written. Any failure rolls all of it
                ' back.
                dbtrans.Commit()
            End If
            Return iIdResumen
        Catch clse As LogSavedException
            ' dbtrans is Nothing only when the failure happened before OpenTransaction returned,
            ' in which case there is nothing to roll back.
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Throw clse
        Catch ex As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmdInsertResumen = Nothing
            dbcmdInsertResumenConcepto = Nothing
            dbcmdUpdateEstatusConcepto = Nothing
            dbcmdUpdateCodigoMinuta = Nothing
            dsAux = Nothing
            ' The transaction and its connection are closed whether the method succeeds or fails.
            ' With an empty table neither was opened, so both calls are skipped.
            If Not dbtrans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtrans)
                Database.Item("DBCentral").CloseConnection(dbconn)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as the table overload for a single concept row, but it opens a
    ''' transaction unconditionally. The two record types are filled the other way round: the
    ''' TORTAFEN record gets "0" as its number, while the external record gets the minute code.
    ''' </summary>
    Private Function GeneraResumen(ByVal drowResumenConcepto As DataRow, ByVal bResumenExterno As Boolean, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaResumen As DateTime, ByVal iIdCanal As Integer, ByVal sUsuario As String, Optional ByVal sResena As String = "") As Integer
        Dim bObraOficial As Boolean
        Dim dbcmdUpdateEstatusConcepto As IDbCommand
        Dim dbcmdUpdateContadorMinuta As IDbCommand
        Dim dbcmdUpdateCodigoMinuta As IDbCommand
        Dim dbcmdInsertResumenConcepto As IDbCommand
        Dim dbcmdInsertResumen As IDbCommand
        Dim dbcmdInsertResumenTortafen As IDbCommand
        Dim dbcmdInsertResumenExterno As IDbCommand
        Dim dbconn As IDbConnection
        Dim dbtrans As IDbTransaction
        Dim dImporte As Double
        Dim dsAux As DataSet
        Dim iIdEntidadDestino As Integer
        Dim iIdEntidadEmisora As Integer
        Dim iIdResumen As Integer
        Dim sCodigoMinuta As String
        Try
            dbtrans = Database.Item("DBCentral").OpenTransaction()
            dbconn = dbtrans.Connection
            iIdResumen = Database.Item("DBCentral").Sequences.GetNextSequence(TABLA_RESUMENES_ECONOMICOS)
            dImporte = dDameImporteResumenConceptosIncluidos(drowResumenConcepto)
            iIdEntidadDestino = CType(drowResumenConcepto(ID_ENTIDAD_DESTINO), Integer)
            iIdEntidadEmisora = CType(drowResumenConcepto(ID_ENTIDAD_EMISORA), Integer)
            dbcmdInsertResumen = Consultas.dbCmdInsertResumenEconomico(iIdResumen, iIdDelegacionTramite, CDate(dtFechaResumen.ToShortDateString()), 0, dImporte, "P", iIdCanal, sUsuario)
            dbcmdInsertResumen.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumen)
            dbcmdInsertResumenConcepto = Consultas.dbCmdInsertResumenConceptoEconomico(iIdResumen, CType(drowResumenConcepto(ID_CONCEPTO), Integer), sUsuario)
            dbcmdInsertResumenConcepto.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumenConcepto)
            dbcmdUpdateEstatusConcepto = Consultas.dbCmdUpdateConceptosEconomicosEstatus(CType(drowResumenConcepto(ID_CONCEPTO), Integer), "P", sUsuario)
            dbcmdUpdateEstatusConcepto.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateEstatusConcepto)
            If drowResumenConcepto(IDENTIFICADOR) = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta Then
                bObraOficial = bEsConceptoObraOficial(CType(drowResumenConcepto(ID_CONCEPTO), Integer))
                ' sCodigoMinuta is set only in this branch. For any other concept type it is still
                ' Nothing when the external record is written below.
                sCodigoMinuta = sDameCodigoMinuta(dtFechaResumen.Year, iIdDelegacionTramite, bObraOficial)
                dbcmdUpdateCodigoMinuta = Consultas.dbCmdUpdateCodigoMinuta(CType(drowResumenConcepto(ID_CONCEPTO), Integer), sCodigoMinuta, sUsuario)
                dbcmdUpdateCodigoMinuta.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateCodigoMinuta)
                dbcmdUpdateContadorMinuta = Consultas.dbCmdUpdateContadorMinuta(dtFechaResumen.Date.Year, CStr(iIdDelegacionTramite), bObraOficial, 1, sUsuario)
                dbcmdUpdateContadorMinuta.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateContadorMinuta)
            End If
            If Not bResumenExterno Then
                dbcmdInsertResumenTortafen = Consultas.dbCmdInsertResumenEconomicoTORTAFEN(iIdResumen, CStr(0), iIdEntidadDestino, sUsuario)
                dbcmdInsertResumenTortafen.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumenTortafen)
            Else
                dbcmdInsertResumenExterno = Consultas.dbCmdInsertResumenEconomicoExterno(iIdResumen, sCodigoMinuta, iIdEntidadEmisora, iIdEntidadDestino, sUsuario)
                dbcmdInsertResumenExterno.Transaction = dbtrans
                Database.Item("DBCentral").ExecuteQuery(dbcmdInsertResumenExterno)
            End If
            dbtrans.Commit()
            Return iIdResumen
        Catch clse As LogSavedException
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            Throw clse
        Catch ex As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmdInsertResumen = Nothing
            dbcmdInsertResumenConcepto = Nothing
            dbcmdUpdateEstatusConcepto = Nothing
            dbcmdUpdateCodigoMinuta = Nothing
            dbcmdUpdateContadorMinuta = Nothing
            dsAux = Nothing
            If Not dbtrans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtrans)
                Database.Item("DBCentral").CloseConnection(dbconn)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sets the settlement number on an existing TORTAFEN record. The command joins the caller's
    ''' transaction, which this method neither commits nor closes, so the change lasts only once the
    ''' caller commits.
    ''' </summary>
    Public Sub ActualizaLiquidacionNumResumenEconomicoTortafen(ByVal iIdResumen As Integer, ByVal sNumLiquidacion As String, ByVal sUsuario As String, ByRef dbtrans As IDbTransaction)
        Dim dbcmdUpdateLiquidacion As IDbCommand
        Try
            dbcmdUpdateLiquidacion = Consultas.dbCmdUpdateLiquidacionNumResumenEconomicoTortafen(iIdResumen, sNumLiquidacion, sUsuario)
            dbcmdUpdateLiquidacion.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateLiquidacion)
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmdUpdateLiquidacion = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Changes the status of one summary on the caller's transaction without committing it.
    ''' </summary>
    Public Sub ActualizaEstatusResumenEconomico(ByVal iIdResumen As Integer, ByVal sEstatusResumen As String, ByRef dbtrans As IDbTransaction, ByVal sUsuario As String)
        Try
            Dim dbcmdUpdateEstatus As IDbCommand = Consultas.dbCmdUpdateResumenEconomicoEstatus(iIdResumen, sEstatusResumen, sUsuario)
            dbcmdUpdateEstatus.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateEstatus)
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Applies the single-id overload to each row's Id_Resumen, converted implicitly to Integer; an
    ''' empty table does nothing. The loop stops at the first failure, and the updates already made
    ''' stay pending in the caller's transaction, for the caller to commit or roll back.
    ''' </summary>
    Public Sub ActualizaEstatusResumenEconomico(ByVal dTableResumenes As DataTable, ByVal sEstatusResumen As String, ByRef dbtrans As IDbTransaction, ByVal sUsuario As String)
        Dim i As Integer
        Try
            For i = 0 To dTableResumenes.Rows.Count - 1
                ActualizaEstatusResumenEconomico(dTableResumenes.Rows(i)(ID_RESUMEN), sEstatusResumen, dbtrans, sUsuario)
            Next
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' The date is passed as given, without the date-only conversion that GeneraResumen applies to
    ''' the header date.
    ''' </summary>
    Public Sub ActualizaFechaResumenEconomico(ByVal iIdResumen As Integer, ByVal dtFecha As DateTime, ByVal sUsuario As String, ByRef dbtrans As IDbTransaction)
        Try
            Dim dbcmdUpdateFecha As IDbCommand = Consultas.dbCmdUpdateResumenEconomicoFecha(iIdResumen, dtFecha, sUsuario)
            dbcmdUpdateFecha.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdUpdateFecha)
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same row-by-row pattern as the status overload, applying one date to every summary
    ''' in the table.
    ''' </summary>
    Public Sub ActualizaFechaResumenEconomico(ByVal dTableResumenes As DataTable, ByVal dtFecha As DateTime, ByVal sUsuario As String, ByRef dbtrans As IDbTransaction)
        Dim i As Integer
        Try
            For i = 0 To dTableResumenes.Rows.Count - 1
                ActualizaFechaResumenEconomico(dTableResumenes.Rows(i)(ID_RESUMEN), dtFecha, sUsuario, dbtrans)
            Next
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    Public Sub EliminarResumenesTORTAFENProvisionalesEntidad(ByVal iIdEntidad As Integer, ByVal iIdDelegacionTramite As Integer, ByVal dbtrans As IDbTransaction, ByVal sUsuario As String)
        Dim dsResumenes As DataSet
        Dim i As Integer
        Try
            ' Undoes the provisional TORTAFEN summaries of an entity and delegation. Summaries in
            ' status P are read, their concepts are returned to status A, and each summary is
            ' removed through EliminarResumen, with both steps on the caller's transaction.
            dsResumenes = dSetGetResumenesTortafenEntidad(iIdEntidad, "P", iIdDelegacionTramite)
            Dim dTableResumenes As DataTable = dsResumenes.Tables(RESUMENES_GENERADOS)
            If dTableResumenes.Rows.Count > 0 Then
                For i = 0 To dTableResumenes.Rows.Count - 1
                    ' The concept status reset runs while the summary and its concept links still
                    ' exist, before EliminarResumen deletes them.
                    ActualizarEstatusConceptosEconomicos(dTableResumenes.Rows(i)(ID_RESUMEN), "A", dbtrans, sUsuario)
                    EliminarResumen(CType(dTableResumenes.Rows(i)(ID_RESUMEN), Integer), dbtrans)
                Next
            End If
            dTableResumenes = Nothing
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dsResumenes = Nothing
        End Try
    End Sub

    Public Sub EliminarResumen(ByVal iIdResumen As Integer, ByVal dbtrans As IDbTransaction)
        Dim dbcmdDeleteResumenTortafen As IDbCommand
        Dim dbcmdDeleteResumenConceptos As IDbCommand
        Dim dbcmdDeleteResumen As IDbCommand
        Dim dbcmdDeleteResumenExterno As IDbCommand
        Try
            ' Dependent rows are deleted first: the external record, the TORTAFEN record and the
            ' concept links. The summary row itself goes last.
            dbcmdDeleteResumenExterno = Consultas.dbCmdDeleteResumenExterno(iIdResumen)
            ' When dbtrans is Nothing, each delete command is executed with no transaction set.
            If Not IsNothing(dbtrans) Then dbcmdDeleteResumenExterno.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdDeleteResumenExterno)
            ' A summary written by GeneraResumen has only one of the external and TORTAFEN
            ' records, yet both deletes are issued whichever type the summary is.
            dbcmdDeleteResumenTortafen = Consultas.dbCmdDeleteResumenTORTAFEN(iIdResumen)
            If Not IsNothing(dbtrans) Then dbcmdDeleteResumenTortafen.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdDeleteResumenTortafen)
            dbcmdDeleteResumenConceptos = Consultas.dbCmdDeleteResumenConceptos(iIdResumen)
            If Not IsNothing(dbtrans) Then dbcmdDeleteResumenConceptos.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdDeleteResumenConceptos)
            dbcmdDeleteResumen = Consultas.dbCmdDeleteResumen(iIdResumen)
            If Not IsNothing(dbtrans) Then dbcmdDeleteResumen.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbcmdDeleteResumen)
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmdDeleteResumenTortafen = Nothing
            dbcmdDeleteResumenExterno = Nothing
            dbcmdDeleteResumenConceptos = Nothing
            dbcmdDeleteResumen = Nothing
        End Try
    End Sub

    Public Function BorrarLiquidacion(ByVal iIdResumen As Integer, ByVal sUsuario As String) As Boolean
        Dim bResultado As Boolean
        Dim dbcmdSelectCobrosPagos As IDbCommand
        Try
            Dim dsCobrosPagos As DataSet = New DataSet
            ' Finds the collection or payment tied to the summary and removes it through
            ' BorrarCobro. Only the first row of the lookup is used.
            dbcmdSelectCobrosPagos = Consultas.dbCmdSelectCobrosPagosResumen(iIdResumen)
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmdSelectCobrosPagos, dsCobrosPagos, "CobroPagoResumenes")
            ' With no row, Rows(0) throws; the error is logged and rethrown as LogSavedException.
            ' The method therefore either returns True or throws, and never returns False.
            Dim iIdCobroPago As Integer = CType(dsCobrosPagos.Tables("CobroPagoResumenes").Rows(0)("id_cobro_pago"), Integer)
            BorrarCobro(iIdCobroPago, sUsuario)
            bResultado = True
        Catch clse As LogSavedException
            Throw clse
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dbcmdSelectCobrosPagos = Nothing
        End Try
        Return bResultado
    End Function
End Class
