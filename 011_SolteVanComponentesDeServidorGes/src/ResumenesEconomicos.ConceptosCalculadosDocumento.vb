' Maintains the economic concepts and summaries attached to a document of an expediente: it reads
' them, changes their status, deletes provisional summaries and inserts accounting, calculated and
' minuta concepts. The delete helpers chain from the TORTAFEN and external variants into
' EliminarResumenesProvisionalesDocumento, and all of them take the caller's transaction. The
' ActualizaConceptos methods open a DBCentralNavision transaction and, unless TORNERA is set, a
' second DBCentral one. They remove provisional rows, insert the selected rows of the caller's
' table and commit. Every method logs an ordinary exception once through LogServer and rethrows it
' as LogSavedException, and it passes an existing LogSavedException on unchanged.
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor

Partial Public Class ResumenesEconomicos
    Inherits MarshalByRefObject
    ''' <summary>
    ''' Table name handed to the sequence generator to obtain each new concept id in
    ''' InsertaConceptosEconomicosContabilidad.
    ''' </summary>
    Private Const TABLA_CONCEPTOS_ECONOMICOS As String = "Conceptos_Economicos"
    ''' <summary>
    ''' Name given to the DataSet table that DameDocumentoMinutas fills.
    ''' </summary>
    Private Const MINUTAS_DOCUMENTO As String = "Minutas_Documento"
    ''' <summary>
    ''' These names are column names read from concept rows, whether the rows come from the caller's
    ''' DataTables or from the discount info query.
    ''' </summary>
    Private Const ESTATUS_CONCEPTO As String = "Estatus"
    Private Const AUTOMATICO As String = "Automatico"
    Private Const DOCUMENTO_CONTABILIDAD As String = "Documento"
    Private Const CARGO_ABONO As String = "CargoAbono"
    Private Const ID_TIPO_CONCEPTO As String = "Id_Tipo_Concepto"
    Private Const TIPO_ENTIDAD_PARA_NAVISION As String = "Tipo_Entidad_Para_Navision"
    Private Const ID_INFORMACION As String = "Id_Informacion"

    ''' <summary>
    ''' Loads every summary of the document, keeps those matching sFiltro, and for each one whose
    ''' status is "P" sets its concepts to "A" and then deletes it. Both steps run on dbtrans, so
    ''' they commit or roll back with the caller's work. The function sets no return value.
    ''' </summary>
    Public Function EliminarResumenesProvisionalesDocumento(ByVal iIdExpediente As Integer, _
   ByVal iIdDocumento As Integer, _
                           ByVal dbtrans As IDbTransaction, _
                           ByVal sFiltro As String, ByVal sUsuario As String)
        Dim dbcmd As IDbCommand = Nothing
        Try
            Dim i As Integer
            Dim rowsResumen() As DataRow
            Dim dTableResumen As DataTable

            dTableResumen = dTableGetResumenesDocumento(iIdExpediente, iIdDocumento)
            ' sFiltro uses DataTable.Select expression syntax on the summary columns. An empty
            ' filter selects every row, so only the "P" test below limits the deletion.
            rowsResumen = dTableResumen.Select(sFiltro)
            For i = 0 To rowsResumen.GetLength(0) - 1
                ' Summaries in any status other than "P" are left untouched, together with their
                ' concepts.
                If (rowsResumen(i).Item(ESTATUS_RESUMEN) = "P") Then
                    ' The concepts linked to the summary are moved to status "A" before the
                    ' summary row is deleted. Both steps use the same transaction.
                    ActualizarEstatusConceptosEconomicos(rowsResumen(i).Item(ID_RESUMEN), "A", dbtrans, sUsuario)
                    EliminarResumen(CInt(rowsResumen(i).Item(ID_RESUMEN)), dbtrans)
                End If
            Next
        Catch exc As LogSavedException
            ' A LogSavedException has already been logged, so it is rethrown as is and not logged
            ' a second time. The same pattern appears in every method here.
            Throw exc
        Catch exc As Exception
            ' Any other exception is written to the log once and replaced by a bare
            ' LogSavedException, so callers only see that type.
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes only the provisional summaries that have id_resumen_tortafen set. sFiltro is ByVal,
    ''' so the condition added here never reaches the caller's variable.
    ''' ActualizaConceptosEconomicosCalculadosDocumento depends on this because it reuses its own
    ''' filter afterwards.
    ''' </summary>
    Public Function EliminarResumenesTORTAFENProvisionalesDocumento(ByVal iIdExpediente As Integer, _
   ByVal iIdDocumento As Integer, _
                           ByVal dbtrans As IDbTransaction, _
                           ByVal sFiltro As String, ByVal sUsuario As String)

        Try
            If sFiltro <> "" Then
                ' The caller's filter is kept and narrowed to summaries with
                ' id_resumen_tortafen set. An empty filter yields only this condition.
                sFiltro = sFiltro + " And id_resumen_tortafen is not null"
            Else
                ' For example, an empty filter becomes " id_resumen_tortafen is not null", and
                ' "Id_Expediente>0" becomes "Id_Expediente>0 And id_resumen_tortafen is not null".
                sFiltro = sFiltro + " id_resumen_tortafen is not null"
            End If
            EliminarResumenesProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, sFiltro, sUsuario)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the TORTAFEN variant, restricted to summaries that have id_resumen_externo
    ''' set. The caller's filter is combined with "And", and an empty filter yields the condition
    ''' alone.
    ''' </summary>
    Public Function EliminarResumenesExternosProvisionalesDocumento(ByVal iIdExpediente As Integer, _
  ByVal iIdDocumento As Integer, _
                          ByVal dbtrans As IDbTransaction, _
                          ByVal sFiltro As String, ByVal sUsuario As String)

        Try
            If sFiltro <> "" Then
                sFiltro = sFiltro + " And id_resumen_externo is not null"
            Else
                sFiltro = sFiltro + " id_resumen_externo is not null"
            End If
            EliminarResumenesProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, sFiltro, sUsuario)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds the filtered select through Consultas and fills a new DataSet under the name
    ''' ConceptosEconomicosDocumentoFiltro. It returns the table at index 0, the only table that
    ''' fill creates.
    ''' </summary>
    Public Function dTableGetConceptosEconomicosDocumentoFiltro(ByVal iIdExpediente As Integer, _
                            ByVal iIdDocumento As Integer, _
                            ByVal sFiltro As String, _
                             ByVal dbtrans As IDbTransaction) As DataTable
        Dim dbcmd As IDbCommand = Nothing

        Try
            Dim dSet As New DataSet

            dbcmd = Consultas.dbCmdSelectConceptoEconomicosDocumento(iIdExpediente, iIdDocumento, sFiltro)
            ' When no transaction is given, the query runs on its own outside any transaction.
            ' When one is given, the read takes part in it and can see rows written earlier in
            ' that transaction.
            If Not IsNothing(dbtrans) Then dbcmd.Transaction = dbtrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, "ConceptosEconomicosDocumentoFiltro")

            dTableGetConceptosEconomicosDocumentoFiltro = dSet.Tables(0)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that reads with no transaction by passing Nothing to the full version.
    ''' </summary>
    Public Function dTableGetConceptosEconomicosDocumentoFiltro(ByVal iIdExpediente As Integer, _
                            ByVal iIdDocumento As Integer, _
                            ByVal sFiltro As String) As DataTable
        Try
            Return dTableGetConceptosEconomicosDocumentoFiltro(iIdExpediente, iIdDocumento, sFiltro, Nothing)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sets every concept belonging to the summary iIdResumen to sStatusFinal, recording sUsuario,
    ''' with a single update command. dbtrans is ByRef but is only read, never reassigned.
    ''' </summary>
    Public Sub ActualizarEstatusConceptosEconomicos(ByVal iIdResumen As Integer, ByVal sStatusFinal As String, ByRef dbtrans As IDbTransaction, _
                                                   ByVal sUsuario As String)
        Dim dbcmd As IDbCommand = Nothing

        Try
            dbcmd = Consultas.dbCmdUpdateConceptosEconomicosResumenEstatus(iIdResumen, sStatusFinal, sUsuario)
            If Not IsNothing(dbtrans) Then
                dbcmd.Transaction = dbtrans
            End If
            Database.Item("DBCentral").ExecuteQuery(dbcmd)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Applies the single-summary update to each row of dTableResumenes using its ID_RESUMEN
    ''' column. An empty table does nothing. If a row fails, the updates already sent stay pending
    ''' in dbtrans, and the caller decides whether to roll them back.
    ''' </summary>
    Public Sub ActualizarEstatusConceptosEconomicos(ByVal dTableResumenes As DataTable, ByVal sStatusFinal As String, ByRef dbtrans As IDbTransaction, _
                                                  ByVal sUsuario As String)
        Dim dbcmd As IDbCommand = Nothing

        Try
            Dim i As Integer
            For i = 0 To dTableResumenes.Rows.Count - 1
                ActualizarEstatusConceptosEconomicos(dTableResumenes.Rows(i).Item(ID_RESUMEN), sStatusFinal, _
                                    dbtrans, sUsuario)
            Next
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the document's concepts of type TipoDescuentoMinuta in status "A". It runs outside any
    ''' transaction, so it only sees committed data.
    ''' </summary>
    Private Function DameDocumentoMinutas(ByVal iIdExpediente As Integer, _
                                           ByVal iIdDocumento As Integer) As DataTable
        Dim dbcmd As IDbCommand = Nothing
        Dim dSet As DataSet

        Try
            dSet = New DataSet
            dbcmd = Consultas.dbCmdSelectConceptoEconomicosDocumentoIdentificador(iIdExpediente, iIdDocumento, ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta, "A")
            Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSet, MINUTAS_DOCUMENTO)
            DameDocumentoMinutas = dSet.Tables(0)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
            ' Clearing dSet does not invalidate the returned table, because the function result
            ' still holds its own reference to that table.
            dSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates one new economic concept plus one accounting link row for each row of
    ''' dTableConceptosContabilidad. All inserts share one DBCentral transaction that is committed
    ''' after the loop, so either every row is stored or none is. A Nothing or empty table opens
    ''' nothing and writes nothing.
    ''' </summary>
    Public Sub InsertaConceptosEconomicosContabilidad(ByVal iIdColegiado As Integer, _
                                    ByVal dTableConceptosContabilidad As DataTable, _
                                    ByVal iIdDelegacionTramite As Integer, ByVal sUsuario As String)
        Dim dbcmd As IDbCommand = Nothing
        Dim dbcmdDocumentacion As IDbCommand = Nothing

        Dim iIdNuevoConceptoEconomico As Integer

        Dim iIdColegiadoEntidadHaber As Integer
        Dim iIdColegiadoEntidadDebe As Integer
        Dim rowConceptoEconomico As DataRow
        Dim dSetInfoDescuento As DataSet

        Dim iIdTipoConcepto As Integer
        Dim sConcepto As String
        Dim dblImporte As Double
        Dim dbc As IDbTransaction = Nothing
        Dim dbtrans As IDbTransaction = Nothing

        Try
            If Not dTableConceptosContabilidad Is Nothing AndAlso dTableConceptosContabilidad.Rows.Count > 0 Then
                dbtrans = Database.Item("DBCentral").OpenTransaction()

                ' The concept type and description are taken from the first row of the discount
                ' info for the current year and the processing delegation. If that query returns
                ' no rows, Rows(0) throws, and the transaction is rolled back.
                dSetInfoDescuento = dSetGetInfoDescuentoFromDb(9, Now.Year, iIdDelegacionTramite)

                iIdTipoConcepto = dSetInfoDescuento.Tables(0).Rows(0).Item(ID_TIPO_CONCEPTO)
                sConcepto = dSetInfoDescuento.Tables(0).Rows(0).Item("Descripcion")

                For iBucConceptos As Integer = 0 To dTableConceptosContabilidad.Rows.Count - 1

                    rowConceptoEconomico = dTableConceptosContabilidad.Rows(iBucConceptos)
                    ' Each row gets a fresh id from the sequence before its insert. The same id
                    ' links the concept to its accounting row further down.
                    iIdNuevoConceptoEconomico = Database.Item("DBCentral").Sequences.GetNextSequence(TABLA_CONCEPTOS_ECONOMICOS)

                    ' With "H", the colegiado's entity goes in the Haber slot, Debe is 0 and the
                    ' amount stays positive. With "D", the entity goes in Debe and the amount is
                    ' negated, so an Importe of 150 is stored as -150. Any other value leaves the
                    ' entity ids and amount as the previous row set them, or zero on the first
                    ' row.
                    If rowConceptoEconomico.Item(CARGO_ABONO) = "H" Then
                        iIdColegiadoEntidadDebe = 0
                        iIdColegiadoEntidadHaber = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectColegiadoEntidad(iIdColegiado))
                        dblImporte = rowConceptoEconomico.Item("Importe")

                    ElseIf rowConceptoEconomico.Item(CARGO_ABONO) = "D" Then
                        iIdColegiadoEntidadHaber = 0
                        iIdColegiadoEntidadDebe = Database.Item("DBCentral").GetScalarFromQuery(Consultas.dbCmdSelectColegiadoEntidad(iIdColegiado))
                        dblImporte = -1 * rowConceptoEconomico.Item("Importe")
                    End If

                    ' The concept is inserted with status "A", the current time, two zero amounts
                    ' and a null Number. Delegation and user come from the arguments.
                    dbcmd = Consultas.dbCmdInsertConceptoEconomico(iIdNuevoConceptoEconomico, iIdTipoConcepto, iIdColegiadoEntidadDebe, iIdColegiadoEntidadHaber, sConcepto, dblImporte, 0.0, 0.0, "A", Now, _
                                                         New Number(DBNull.Value), iIdDelegacionTramite, sUsuario)

                    dbcmd.Transaction = dbtrans
                    'DAO
                    Database.Item("DBCentral").ExecuteQuery(dbcmd)
                    ' The second insert records the row's Documento and CargoAbono against the new
                    ' concept id. It runs after the concept insert, in the same transaction.
                    dbcmdDocumentacion = Consultas.dbCmdInsertConceptoEconomicoContabilidad(iIdNuevoConceptoEconomico, rowConceptoEconomico.Item(DOCUMENTO_CONTABILIDAD), rowConceptoEconomico.Item(CARGO_ABONO), sConcepto, sUsuario)
                    dbcmdDocumentacion.Transaction = dbtrans
                    'DAO
                    Database.Item("DBCentral").ExecuteQuery(dbcmdDocumentacion)

                Next
                ' One commit after all rows, so an exception on any row leaves nothing stored.
                dbtrans.Commit()
            End If

        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            ' Rollback happens only if the transaction was actually opened. An empty input table
            ' never opens one.
            If Not dbtrans Is Nothing Then
                dbtrans.Rollback()
            End If
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            dbcmd = Nothing
            dbcmdDocumentacion = Nothing
            dSetInfoDescuento = Nothing

            If Not dbtrans Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtrans)
                Database.Item("DBCentral").CloseConnection(dbc)
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Rewrites the calculated concepts of a document. It first removes the provisional rows, then
    ''' inserts the selected rows of dTableConceptosEconomicosDocumento. It finally regenerates the
    ''' information ids and commits the Navision transaction, then the DBCentral transaction.
    ''' </summary>
    Public Sub ActualizaConceptosEconomicosCalculadosDocumento(ByVal iIdExpediente As Integer, _
                                                              ByVal iIdDocumento As Integer, _
                                                              ByVal dTableConceptosEconomicosDocumento As DataTable, _
                                                              ByVal dTableInfoAdicional As DataTable, _
                                                              ByVal bExcluirColsConEfectosConfirmados As Boolean, _
                                                              ByVal sUsuario As String)

        Dim dbtrans As IDbTransaction = Nothing
        Dim dbc As IDbConnection = Nothing
        Dim dbtransGES As IDbTransaction = Nothing
        Dim dbcGES As IDbConnection = Nothing
        Dim rowConceptoEconomico As DataRow
        Dim rowsCEDocumento() As DataRow
        Dim iDocInfo As Integer
        Dim sFiltro As String

        Try
            dbtrans = Database.Item("DBCentralNavision").OpenTransaction()
            dbc = dbtrans.Connection
            ' Under TORNERA no DBCentral transaction is opened, so dbtransGES stays
            ' Nothing and is passed as such to the calls below.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                dbtransGES = Database.Item("DBCentral").OpenTransaction()
                dbcGES = dbtransGES.Connection
            Else
                dbtransGES = Nothing
                dbcGES = Nothing
            End If

            ' The document's current information id is read inside the Navision transaction. It is
            ' then stamped on every selected row and checked for deletion at the end.
            iDocInfo = DameIdInformativoDocumento(dbtrans, iIdExpediente, iIdDocumento)


            ' In the default mode the filter excludes colegiados whose effects are confirmed and
            ' not annulled. That filter drives both the deletion of provisional TORTAFEN summaries
            ' and automatic concepts and the choice of rows to insert. In the other mode, every
            ' row with Id_Expediente>0 is used and no summaries are deleted.
            If Not bExcluirColsConEfectosConfirmados Then

                'Borrar sólo los conceptos insertados no confirmados-------------------------------------
                sFiltro = sDameFiltroColegiadosEfectosConfirmadosSinAnular(iIdExpediente, iIdDocumento)
                ' The same filter string is applied to the caller's table, so it has to be valid
                ' for both the database delete helpers and DataTable.Select.
                rowsCEDocumento = dTableConceptosEconomicosDocumento.Select(sFiltro)

                EliminarResumenesTORTAFENProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, sFiltro, sUsuario)

                EliminaConceptosEconomicosAutomaticosProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, dbtransGES, sFiltro, sUsuario)
            Else
                sFiltro = "Id_Expediente>0"
                rowsCEDocumento = dTableConceptosEconomicosDocumento.Select(sFiltro)

                EliminaConceptosEconomicosAutomaticosProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, dbtransGES, sFiltro, sUsuario)

            End If


            For iBucConceptos As Integer = 0 To rowsCEDocumento.GetLength(0) - 1

                rowConceptoEconomico = rowsCEDocumento(iBucConceptos)
                ' This writes into the caller's DataTable. The caller sees the new information id
                ' after the method returns.
                rowConceptoEconomico.Item(ID_INFORMACION) = iDocInfo

                'Insertar sólo las del colegio siguientes-----------------------------------------------
                If Not ((Not rowConceptoEconomico.RowState <> DataRowState.Unchanged) AndAlso rowConceptoEconomico.Item(AUTOMATICO) = 1 _
                    AndAlso (rowConceptoEconomico.Item(ESTATUS_CONCEPTO) = "A" Or rowConceptoEconomico.Item(ESTATUS_CONCEPTO) = "P")) Then

                    ' The outer test skips unchanged automatic rows in status "A" or "P". Of the
                    ' remaining rows, only Added or Modified ones are inserted. An unchanged
                    ' non-automatic row therefore passes the outer test but is still not inserted.
                    If rowConceptoEconomico.RowState = DataRowState.Added Or _
                       rowConceptoEconomico.RowState = DataRowState.Modified Then
                        ' The Navision variant of the insert receives both transactions. Under
                        ' TORNERA the second one is Nothing.
                        InsertaConceptoEconomicoDocumentoNav(rowConceptoEconomico, dbtrans, dbtransGES, sUsuario)
                        ' Errors in the other-professionals billing data are swallowed here. The
                        ' concept inserted just above therefore stays in the transaction and the
                        ' loop continues.
                        Try
                            If (rowConceptoEconomico.Item(TIPO_ENTIDAD_PARA_NAVISION) = ComponentesDeServidor.Constantes.TiposEntidadesParaNavision.OtrosProfesionales _
                            Or rowConceptoEconomico.Item(TIPO_ENTIDAD_PARA_NAVISION) = ComponentesDeServidor.Constantes.TiposEntidadesParaNavision.OtrosProfesionales) Then
                                ' The existing billing data for the row is deleted before it is
                                ' inserted again, so repeated saves do not leave duplicates.
                                EliminaDatosFacturacionOtrosProfesionales(rowConceptoEconomico, dbtrans)
                                InsertaDatosFacturacionOtrosProfesionales(rowConceptoEconomico, dbtrans, dbtransGES, sUsuario)
                            End If
                        Catch ex As Exception
                            'error al insertar datos facturación de otros profesionales
                        End Try
                        'insertar minuta 
                        If rowConceptoEconomico.Item(IDENTIFICADOR) = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta Then
                            ' Rows whose IDENTIFICADOR is TipoDescuentoMinuta also get a minuta
                            ' record. It is written on the DBCentral transaction, which is Nothing
                            ' under TORNERA.
                            InsertaMinuta(rowConceptoEconomico, dbtransGES, sUsuario)
                        End If

                    End If
                End If
            Next

            ' Information ids are regenerated only outside TORNERA.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                ' dTableInfoAdicional can be Nothing when the four-argument overload is used.
                GeneraInfoIdsDocumento(dbtrans, iIdExpediente, iIdDocumento, dTableInfoAdicional, sUsuario)

                ' The cleanup check runs only when the document had a positive information id
                ' before the rewrite.
                If iDocInfo > 0 Then CheckDeleteInfoId(dbtrans, iDocInfo)
            End If

            ' The two commits are separate operations, and the Navision transaction is committed
            ' first.
            dbtrans.Commit()
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                dbtransGES.Commit()
            End If

        Catch exc As LogSavedException
            ' Both transactions are rolled back if they were opened. A LogSavedException is then
            ' passed on, while any other exception is logged first.
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            If Not dbtransGES Is Nothing Then dbtransGES.Rollback()
            Throw exc
        Catch exc As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            If Not dbtransGES Is Nothing Then dbtransGES.Rollback()
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            ' Each transaction is closed on the database it was opened on, together with its
            ' connection, then disposed and cleared, whether the method succeeded or failed.
            If Not dbtransGES Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtransGES)
                Database.Item("DBCentral").CloseConnection(dbcGES)
                dbtransGES.Dispose()
                dbtransGES = Nothing
            End If

            If Not dbtrans Is Nothing Then
                Database.Item("DBCentralNavision").CloseTransaction(dbtrans)
                Database.Item("DBCentralNavision").CloseConnection(dbc)
                dbtrans.Dispose()
                dbtrans = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Overload that always takes the default mode, where colegiados with confirmed, non-annulled
    ''' effects are excluded from the rewrite.
    ''' </summary>
    Public Sub ActualizaConceptosEconomicosCalculadosDocumento(ByVal iIdExpediente As Integer, _
                                                              ByVal iIdDocumento As Integer, _
                                                              ByVal dTableConceptosEconomicosDocumento As DataTable, _
                                                              ByVal dTableInfoAdicional As DataTable, _
                                                              ByVal sUsuario As String)

        Try

            ActualizaConceptosEconomicosCalculadosDocumento(iIdExpediente, iIdDocumento, dTableConceptosEconomicosDocumento, dTableInfoAdicional, False, sUsuario)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Overload with no additional information table. It passes Nothing and uses the default mode.
    ''' </summary>
    Public Sub ActualizaConceptosEconomicosCalculadosDocumento(ByVal iIdExpediente As Integer, _
                                                              ByVal iIdDocumento As Integer, _
                                                              ByVal dTableConceptosEconomicosDocumento As DataTable, _
                                                              ByVal sUsuario As String)
        Try

            ActualizaConceptosEconomicosCalculadosDocumento(iIdExpediente, iIdDocumento, dTableConceptosEconomicosDocumento, Nothing, False, sUsuario)
        Catch exc As LogSavedException
            Throw exc
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the minuta concepts of a document. All provisional minuta concepts are deleted
    ''' first, and then the Added rows of the caller's table are inserted. The choice of insert
    ''' routines depends on TORNERA.
    ''' </summary>
    Public Sub ActualizaConceptosEconomicosMinutasDocumento(ByVal iIdExpediente As Integer, _
                                                            ByVal iIdDocumento As Integer, _
                                                            ByVal dTableConceptosEconomicosMinutasDocumento As DataTable, _
                                                            ByVal sUsuario As String)

        Dim dbtrans As IDbTransaction = Nothing
        Dim dbc As IDbConnection = Nothing
        Dim dbtransGES As IDbTransaction = Nothing
        Dim dbcGES As IDbConnection = Nothing
        Dim rowConceptoEconomico As DataRow
        Dim rowsCEDocumento() As DataRow
        Dim sFiltro As String


        Try

            dbtrans = Database.Item("DBCentralNavision").OpenTransaction()
            dbc = dbtrans.Connection
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                dbtransGES = Database.Item("DBCentral").OpenTransaction()
                dbcGES = dbtransGES.Connection
            Else
                ' With TORNERA both names point to the same transaction. Every insert
                ' below, Nav or not, then lands in the one DBCentralNavision transaction,
                ' which is committed once at the end.
                dbtransGES = dbtrans
                dbcGES = dbc
            End If

            ' The empty filter means every provisional minuta concept of the document is eligible
            ' for deletion, not just a subset.
            EliminaConceptosEconomicosMinutasProvisionalesDocumento(iIdExpediente, iIdDocumento, dbtrans, dbtransGES, "", sUsuario)


            ' Rows in status "Z" or "T" are never inserted, whatever their RowState.
            sFiltro = " Estatus<>'Z'  AND Estatus<>'T'"
            rowsCEDocumento = dTableConceptosEconomicosMinutasDocumento.Select(sFiltro) 'Minutas válidas--------------

            For iBucConceptos As Integer = 0 To rowsCEDocumento.GetLength(0) - 1

                rowConceptoEconomico = rowsCEDocumento(iBucConceptos)
                ' Minuta concepts are always stored with information id 0, and the caller's row is
                ' changed to match.
                rowConceptoEconomico.Item(ID_INFORMACION) = 0
                'cambios en el validador
                'No tomar las automáticas no editables(en facturación, por ejemplo) quitan validador
                If Not ((Not rowConceptoEconomico.RowState <> DataRowState.Unchanged) AndAlso rowConceptoEconomico.Item(AUTOMATICO) = 0 _
                AndAlso (rowConceptoEconomico.Item(ESTATUS_CONCEPTO) = "A" Or rowConceptoEconomico.Item(ESTATUS_CONCEPTO) = "P")) Then

                    ' After skipping unchanged non-automatic rows in "A" or "P", only Added rows
                    ' are inserted here. Modified rows are not, which differs from the
                    ' calculated-concepts method.
                    If rowConceptoEconomico.RowState = DataRowState.Added Then
                        ' Outside TORNERA the Navision insert routine gets both transactions.
                        ' Under TORNERA the plain insert runs on the shared transaction.
                        If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                            InsertaConceptoEconomicoDocumentoNav(rowConceptoEconomico, dbtrans, dbtransGES, sUsuario)
                        Else
                            InsertaConceptoEconomicoDocumento(rowConceptoEconomico, dbtransGES, sUsuario)
                        End If

                        'insertar minuta 
                        If rowConceptoEconomico.Item(IDENTIFICADOR) = ComponentesDeServidor.Constantes.iTiposConceptosEconomicos.TipoDescuentoMinuta Then
                            ' The minuta record also switches by TORNERA: the Nav variant on the
                            ' DBCentral transaction, or the plain variant on the Navision
                            ' transaction.
                            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                                InsertaMinutaNav(rowConceptoEconomico, dbtransGES, sUsuario)
                            Else
                                InsertaMinuta(rowConceptoEconomico, dbtrans, sUsuario)
                            End If
                        End If

                    End If
                End If
            Next
            dbtrans.Commit()

            ' A separate DBCentral transaction exists only outside TORNERA. Otherwise
            ' dbtransGES is the same object as dbtrans, which was committed just above, so it
            ' is not committed again here.
            If Not SolteVan.ComponentesDeServidor.Constantes.TORNERA Then
                dbtransGES.Commit()
            End If


        Catch exc As LogSavedException
            ' Both variables are rolled back when set. Under TORNERA they refer to the same
            ' transaction object.
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            If Not dbtransGES Is Nothing Then dbtransGES.Rollback()
            Throw exc
        Catch exc As Exception
            If Not dbtrans Is Nothing Then dbtrans.Rollback()
            If Not dbtransGES Is Nothing Then dbtransGES.Rollback()
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            If Not dbtransGES Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbtransGES)
                Database.Item("DBCentral").CloseConnection(dbcGES)
                dbtransGES.Dispose()
                dbtransGES = Nothing
            End If


            ' The Navision transaction and its connection are closed last, after the DBCentral
            ' one.
            If Not dbtrans Is Nothing Then
                Database.Item("DBCentralNavision").CloseTransaction(dbtrans)
                Database.Item("DBCentralNavision").CloseConnection(dbc)
                dbtrans.Dispose()
                dbtrans = Nothing
            End If
        End Try

    End Sub

End Class
