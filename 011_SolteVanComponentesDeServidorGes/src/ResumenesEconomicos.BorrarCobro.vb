' Deletes a collection and undoes what it caused, all inside one transaction on the DBCentral
' database, and supplies helpers for numbering, amounts and lookups used elsewhere in the class.
' BorrarCobro loads the summaries linked to the collection and uses the first one to decide
' between the Tortafen path and the minute-settlement path. On the minute-settlement path,
' CompruebaLiquidacionesDeMinutasEnCobro first checks that every linked settlement can be removed.
' The deletes and updates then run in a fixed order, and every helper receives the same
' transaction so its reads and writes commit or roll back together. Unexpected errors are logged
' once and rethrown as LogSavedException, which callers pass on unchanged.
Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.TablasBasicas

Partial Public Class ResumenesEconomicos
    Inherits System.MarshalByRefObject


#Region "Métodos de clase"


    ''' <summary>
    ''' Column and table names shared by the amount calculations, the settlement status check and
    ''' the document query below.
    ''' </summary>
    Private Const RESUMEN_DOCUMENTOS As String = "Resumen_Documentos"
    Private Const ESTATUS_RESUMEN As String = "Estatus_Resumen"
    Private Const IMPORTEIRPF As String = "Irpf"
    Private Const IVA As String = "Iva"

    ''' <summary>
    ''' Returns the Boolean outcome through an Integer, so VB conversion gives -1 when the
    ''' collection was removed and 0 when a linked settlement blocked it. A blocked delete still
    ''' commits, but nothing has been written by that point.
    ''' </summary>
    Public Function BorrarCobro(iIdCobro As Integer, sUsuario As String) As Integer

        Dim bCobroBorrado, bEsTortafenConcepto As Boolean
        Dim dbTransaction As IDbTransaction
        Dim dbConnection As IDbConnection
        Dim dbCmd As IDbCommand
        Dim dSetAux As DataSet
        Dim dtFechaCobro As Date
        Dim iDelegacionId, iIdResumen As Integer

        Dim oMovimientoContable As MovimientosContables
        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try

            dSetAux = New DataSet()
            ' Fills CobroResumenes with one row per summary in the collection. If the collection
            ' has no rows, Rows(0) throws before any transaction opens; the error is logged,
            ' rethrown as LogSavedException, and there is nothing to roll back.
            dbCmd = dbCmdSelectResumenesCobrosPagos(iIdCobro)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAux, "CobroResumenes")

            ' The date, delegation and summary used to classify the whole collection come from the
            ' first row only, so all rows are treated as the same kind.
            iIdResumen = dSetAux.Tables("CobroResumenes").Rows(0)("id_resumen")
            dtFechaCobro = dSetAux.Tables("CobroResumenes").Rows(0)("Fecha_Cobro")
            iDelegacionId = dSetAux.Tables("CobroResumenes").Rows(0)("id_delegacion")

            dbCmd = dbCmdSelectCaracterResumen(iIdResumen)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAux, "TIPO_RESUMEN")

            ' The transaction opens only after the read-only queries, and the Finally block uses
            ' it to decide whether the connection must be closed.
            dbTransaction = Database.Item("DBCentral").OpenTransaction()
            dbConnection = dbTransaction.Connection
            ' A non-null ID_RESUMEN_TORTAFEN selects the Tortafen path, which always proceeds.
            ' Otherwise, whether the delete proceeds depends on the settlement check, which may
            ' already remove grouped summaries within this transaction.
            If Not IsDBNull(dSetAux.Tables("TIPO_RESUMEN").Rows(0)("ID_RESUMEN_TORTAFEN")) Then
                bEsTortafenConcepto = True
                bCobroBorrado = True
            Else
                bEsTortafenConcepto = False
                bCobroBorrado = CompruebaLiquidacionesDeMinutasEnCobro(dSetAux.Tables("CobroResumenes"), dbTransaction, sUsuario)
            End If

            If bCobroBorrado Then
                oMovimientoContable = New MovimientosContables()
                ' Accounting movements are removed first, keyed by collection, delegation and
                ' collection date, so the later row deletes do not leave orphaned ledger entries.
                oMovimientoContable.EliminaMovimientosCobro(dbTransaction, iIdCobro, iDelegacionId, dtFechaCobro)

                dbCmd = dbCmdDeleteCobroAsientos(iIdCobro)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)


                ' VAT counters are rolled back before the invoice and collection rows are deleted,
                ' while the summary data this step reads is still present.
                If Not bEsTortafenConcepto Then
                    ActualizarNumerosIvaEntidadesResumenesMinutasEnCobro(dSetAux.Tables("CobroResumenes"), dtFechaCobro, iDelegacionId, dbTransaction, sUsuario)
                End If

                ' Only one of the two invoice tables is cleared, chosen by the same Tortafen flag
                ' as above.
                If bEsTortafenConcepto Then
                    dbCmd = dbCmdDeleteFacturasTortafenCobro(iIdCobro)
                    dbCmd.Transaction = dbTransaction
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                Else
                    dbCmd = dbCmdDeleteFacturasExternasCobro(iIdCobro)
                    dbCmd.Transaction = dbTransaction
                    Database.Item("DBCentral").ExecuteQuery(dbCmd)
                End If

                dbCmd = dbCmdUpdateResumenesConceptosEconomicosCobroEliminado(iIdCobro)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = dbCmdDeleteFacturasCobro(iIdCobro)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = dbCmdUpdateResumenesCobroEliminado(iIdCobro)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = dbCmdUpdateConceptosEconomicosCobroEliminado(iIdCobro)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                ' The link rows between summaries and the collection are deleted before the
                ' collection row itself.
                dbCmd = dbCmdDeleteResumenesCobroPago(iIdCobro)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                dbCmd = dbCmdDeleteCobroPago(iIdCobro)
                dbCmd.Transaction = dbTransaction
                Database.Item("DBCentral").ExecuteQuery(dbCmd)

                ' Runs after all deletes. On the Tortafen path, each summary receives a new
                ' provisional settlement number computed inside this transaction. On the other
                ' path, the economic concepts tied to each summary are removed.
                If bEsTortafenConcepto Then
                    ActualizarNumeroLiquidacionesEnCobro(dSetAux.Tables("CobroResumenes"), dtFechaCobro, iDelegacionId, dbTransaction, sUsuario)
                Else
                    EliminarConceptosRelacionadosResumenesMinutasEnCobro(dSetAux.Tables("CobroResumenes"), dbTransaction)
                End If

                bCobroBorrado = True
            End If


            dbTransaction.Commit()

        Catch E As Generic.Log.LogSavedException
            ' Rollback runs only if the failure came after OpenTransaction. An exception that was
            ' already logged is rethrown unchanged so it is not logged twice.
            If Not dbTransaction Is Nothing Then
                dbTransaction.Rollback()
            End If
            Throw E
        Catch ex As Exception
            If Not dbTransaction Is Nothing Then
                dbTransaction.Rollback()
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()

        Finally
            dSetAux = Nothing
            oMovimientoContable = Nothing
            ' Transaction and connection are closed together, whether the method committed or
            ' rolled back.
            If Not dbTransaction Is Nothing Then
                Database.Item("DBCentral").CloseTransaction(dbTransaction)
                Database.Item("DBCentral").CloseConnection(dbConnection)

            End If
        End Try
        Return bCobroBorrado
    End Function

    ''' <summary>
    ''' For each summary row, asks sDameNumLiquidacion for a provisional number for the collection's
    ''' date and delegation, then writes it to that summary. The number is computed anew in each
    ''' iteration, passing the same transaction each time.
    ''' </summary>
    Private Sub ActualizarNumeroLiquidacionesEnCobro(dTableResumenesCobro As DataTable, dtfecha As Date, iIdDelegacion As Integer, dbtrans As System.Data.IDbTransaction, sUsuario As String)

        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try
            For i As Integer = 0 To dTableResumenesCobro.Rows.Count - 1


                ActualizaLiquidacionNumResumenEconomicoTortafen(dTableResumenesCobro.Rows(i)("id_resumen"), sDameNumLiquidacion(dtfecha, iIdDelegacion, True, dbtrans), sUsuario, dbtrans)

            Next
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Removes, for each summary in the collection, the economic concepts linked to its settlement;
    ''' an empty table does nothing.
    ''' </summary>
    Private Sub EliminarConceptosRelacionadosResumenesMinutasEnCobro(dTableResumenesCobro As DataTable, dbtrans As System.Data.IDbTransaction)


        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try
            For i As Integer = 0 To dTableResumenesCobro.Rows.Count - 1

                'eliminar los conceptos relacionados con las liquidaciones
                EliminaConceptoEconomicoRelacionadoResumenMinuta(dTableResumenesCobro.Rows(i)("id_resumen"), dbtrans)

            Next
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Sub

    ''' <summary>
    ''' Works in two passes so the check is all-or-nothing. The first pass reads the settlement of
    ''' each collected minute and fails the check if any has a status other than "P". The second
    ''' pass changes data only when every one passed. For example, if three summaries have
    ''' settlements with statuses P, P and C, the method returns False and none of them is touched.
    ''' Summaries without a settlement row are skipped, and only the first returned row of each is
    ''' considered.
    ''' </summary>
    Private Function CompruebaLiquidacionesDeMinutasEnCobro(dTableResumenesCobro As DataTable, dbtrans As System.Data.IDbTransaction, sUsuario As String) As Boolean

        Dim dSetAux As DataSet
        Dim bCobroBorrado As Boolean = True
        Dim alResumenTortafenEliminados As ArrayList = New ArrayList()
        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try
            For i As Integer = 0 To dTableResumenesCobro.Rows.Count - 1
                dSetAux = dSetGetLiquidacionDeMinutaCobrada(dTableResumenesCobro.Rows(i)("id_resumen"))
                If dSetAux.Tables(0).Rows.Count > 0 Then
                    If dSetAux.Tables(0).Rows(0)(ESTATUS_RESUMEN) <> "P" Then
                        bCobroBorrado = False
                    Else
                        alResumenTortafenEliminados.Add(dSetAux.Tables(0).Rows(0)("id_resumen_tortafen"))
                    End If

                End If

            Next
            ' For each collected grouping id, its economic concepts are set back to status "A"
            ' before the grouping summary is removed.
            If bCobroBorrado Then
                For i As Integer = 0 To alResumenTortafenEliminados.Count - 1
                    'eliminamos de la agrupación los resumenes económicos ligados a la misma
                    ActualizarEstatusConceptosEconomicos(alResumenTortafenEliminados(i), "A", dbtrans, sUsuario)
                    EliminarResumen(alResumenTortafenEliminados(i), dbtrans)
                Next
            End If
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return bCobroBorrado
    End Function

    ''' <summary>
    ''' Undoes the VAT number consumed by each summary, but only when that number is still the
    ''' entity's latest for the delegation and the two-digit accounting year. A latest number above
    ''' 1 is decremented by one; a latest number of 1 or less has its counter row deleted instead.
    ''' Earlier numbers are left alone.
    ''' </summary>
    Private Sub ActualizarNumerosIvaEntidadesResumenesMinutasEnCobro(dTableResumenesMinutasCobro As DataTable, dtfecha As Date, iIdDelegacion As Integer, dbtrans As System.Data.IDbTransaction, sUsuario As String)

        Dim dbCmd As System.Data.IDbCommand
        Dim dSetAux As DataSet
        Dim iIdEntidad As Integer
        Dim sAnoContable, sNumeroIvaCob As String
        Dim oFactura As Facturacion
        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try
            ' Two-digit year used as the counter key, e.g. a collection dated in 2024 gives "24".
            sAnoContable = DateAndTime.Year(dtfecha).ToString().Substring(2, 2)
            oFactura = New Facturacion()
            For i As Integer = 0 To dTableResumenesMinutasCobro.Rows.Count - 1
                iIdEntidad = dTableResumenesMinutasCobro.Rows(i)("id_entidad_colegiado")
                dSetAux = New DataSet()

                dbCmd = dbCmdSelectResumenExterno(dTableResumenesMinutasCobro.Rows(i)("id_resumen"))
                dbCmd.Transaction = dbtrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAux, "ResumenExterno")
                ' The stored VAT number is passed through Facturacion.iGetNumIVA before
                ' comparison, so both sides use the same form as the entity counter.
                sNumeroIvaCob = dSetAux.Tables("ResumenExterno").Rows(0)("num_colexiado_iva")
                sNumeroIvaCob = oFactura.iGetNumIVA(sNumeroIvaCob)
                dbCmd = dbCmdSelectNumeroIVA(iIdEntidad, iIdDelegacion, sAnoContable)
                dbCmd.Transaction = dbtrans
                ' Reuses the same DataSet under another table name, so each row's lookups stay
                ' separate by table name.
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSetAux, "UltimoNumeroIvaEntidad")

                If dSetAux.Tables("UltimoNumeroIvaEntidad").Rows.Count > 0 Then
                    If dSetAux.Tables("UltimoNumeroIvaEntidad").Rows(0)("ultimo_numero_iva") = sNumeroIvaCob Then
                        If dSetAux.Tables("UltimoNumeroIvaEntidad").Rows(0)("ultimo_numero_iva") > 1 Then
                            dbCmd = dbCmdUpdateContadorEcoEntidadExterna(iIdEntidad, iIdDelegacion, sAnoContable, Now, sUsuario, -1)
                        Else
                            dbCmd = dbCmdDeleteContadorEcoEntidadExterna(iIdEntidad, iIdDelegacion, sAnoContable, Now, sUsuario, -1)
                        End If

                        dbCmd.Transaction = dbtrans
                        Database.Item("DBCentral").ExecuteQuery(dbCmd)
                    End If
                End If
            Next
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Sub


    ''' <summary>
    ''' Sums Importe - Irpf + Iva per row, rounding each row to 2 decimals and the total again. For
    ''' example, rows (100, 15, 21) and (50, 7.5, 10.5) give 106 + 53 = 159. An empty table gives 0.
    ''' </summary>
    Private Function dDameImporteResumenConceptosIncluidos(ByVal dTableResumenConceptos As DataTable) As Double

        Dim dRow As DataRow
        Dim dSubTotal As Double
        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try
            dSubTotal = 0
            For i As Integer = 0 To dTableResumenConceptos.Rows.Count - 1


                dRow = dTableResumenConceptos.Rows(i)
                dSubTotal += Utilities.Round(dRow("Importe") - dRow(IMPORTEIRPF) + dRow(IVA), 2)


            Next

            Return Utilities.Round(dSubTotal, 2)
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Single-row form of the same formula: Importe minus Irpf plus Iva, rounded to 2 decimals.
    ''' </summary>
    Private Function dDameImporteResumenConceptosIncluidos(ByVal dRowConceptoResumen As DataRow) As Double

        Dim dSubTotal As Double

        Try
            dSubTotal = 0

            dSubTotal += Utilities.Round(dRowConceptoResumen("Importe") - dRowConceptoResumen(IMPORTEIRPF) + dRowConceptoResumen(IVA), 2)
            Return dSubTotal

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' Overload without a transaction; the last-number query then runs outside any transaction.
    ''' </summary>
    Private Function sDameCodigoMinuta(iAno As Integer, iIdDelegacion As Integer, besObraoficial As Boolean) As String
        Try
            Return sDameCodigoMinuta(iAno, iIdDelegacion, besObraoficial, Nothing)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function
    ''' <summary>
    ''' Builds the code as delegation code + last two digits of the year + "O" (official work) or
    ''' "H" (otherwise) + a five-digit sequence. The sequence is the last stored number plus one, or
    ''' 00001 when none exists. For example, a last number of 41 in 2024 gives the delegation code
    ''' followed by "24H00042".
    ''' </summary>
    Private Function sDameCodigoMinuta(iAno As Integer, iIdDelegacion As Integer, besObraoficial As Boolean, dbtrans As IDbTransaction) As String

        Dim iUltimoNumero As Integer
        Dim bProcedeEspeciales As Boolean
        Dim sNumero, sCodigo, sNumActual, sPrefijo, sAno As String
        Dim dbCmd As System.Data.IDbCommand = Nothing
        Dim dbCmdMaxNum As System.Data.IDbCommand = Nothing
        Dim dbCmdCodDel As System.Data.IDbCommand = Nothing
        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try
            dbCmdCodDel = Consultas.dbCmdSelectCodigoDelegacion(iIdDelegacion)
            sCodigo = Database.Item("DBCentral").GetScalarFromQuery(dbCmdCodDel)
            sPrefijo = sCodigo
            sCodigo &= iAno.ToString().Substring(2)

            If besObraoficial Then
                bProcedeEspeciales = True
                sCodigo &= "O"
                dbCmdMaxNum = Consultas.dbCmdSelectUltimoCodigoMinuta(iAno, iIdDelegacion, True)

            Else
                bProcedeEspeciales = False
                sCodigo &= "H"
                dbCmdMaxNum = Consultas.dbCmdSelectUltimoCodigoMinuta(iAno, iIdDelegacion, False)

            End If

            ' Joins the caller's transaction only when one is given, so numbers taken earlier in
            ' the same unit of work are visible.
            If Not dbtrans Is Nothing Then
                dbCmdMaxNum.Transaction = dbtrans
            End If

            sNumActual = CType(Database.Item("DBCentral").GetScalarFromQuery(dbCmdMaxNum), String)

            If sNumActual Is Nothing Then
                sNumActual = sPrefijo & "00000"
                sNumero = "00001"
            Else
                iUltimoNumero = CInt(sNumActual)
                iUltimoNumero += 1
                sNumero = iUltimoNumero.ToString()
            End If

            ' Left-pads with zeros to five digits; numbers already five or more digits long are
            ' used as they are.
            Do While sNumero.Length < 5
                sNumero = "0" & sNumero
            Loop

            sCodigo &= sNumero

            Return sCodigo
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            If Not dbCmdCodDel Is Nothing Then
                dbCmdCodDel.Dispose()
                dbCmdCodDel = Nothing
            End If

            If Not dbCmdMaxNum Is Nothing Then
                dbCmdMaxNum.Dispose()
                dbCmdMaxNum = Nothing
            End If

            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Returns the delegation code followed by the next free number inside a per-year band.
    ''' Provisional numbers use offsets 10000–99999 and non-provisional ones use 0–9999, on top of
    ''' the year multiplied by 100000. For example, a year of 2023 gives 202310000–202399999 when
    ''' provisional and 202300000–202309999 otherwise.
    ''' </summary>
    Public Function sDameNumLiquidacion(dtFechaLiquidacion As Date, iIdDelegacion As Integer, bProvisional As Boolean, dbTrans As System.Data.IDbTransaction) As String

        Dim iAnoActualLiquidacion, iLimiteSuperior, iLimiteInferior As Long
        Dim iMaxNumero, iNumero As Long
        Dim sCodigoDelegacion, sResultadoCodigoLiquidacion As String
        Dim dbCmdNumMax, dbCmdCodDelgacion As System.Data.IDbCommand
        Dim oExceptionLogged As Generic.Log.LogSavedException
        Try
            iAnoActualLiquidacion = dtFechaLiquidacion.Year
            ' Year reduction as coded: 1998 becomes 98, 2005 becomes 20 + 5 = 25, and years from
            ' 2010 on are kept whole.
            If iAnoActualLiquidacion < 2000 Then
                iAnoActualLiquidacion = iAnoActualLiquidacion Mod 100
            ElseIf iAnoActualLiquidacion >= 2000 And iAnoActualLiquidacion < 2010 Then
                iAnoActualLiquidacion = (iAnoActualLiquidacion \ 100) + (iAnoActualLiquidacion Mod 10)
            End If
            iAnoActualLiquidacion *= 100000
            iLimiteSuperior = iAnoActualLiquidacion + IIf(bProvisional, 99999, 9999)
            iLimiteInferior = iAnoActualLiquidacion + IIf(bProvisional, 10000, 0)

            'obtener codigo delegacion
            dbCmdCodDelgacion = Consultas.dbCmdSelectCodigoDelegacion(iIdDelegacion)
            sCodigoDelegacion = Database.Item("DBCentral").GetScalarFromQuery(dbCmdCodDelgacion)

            'obtener último número de liquidación
            dbCmdNumMax = Consultas.dbCmdSelectUltimoNumLiquidacion(sCodigoDelegacion, sCodigoDelegacion.Length, iLimiteInferior, iLimiteSuperior)

            ' Only the last-number query uses the transaction; the delegation code query runs
            ' outside it.
            dbCmdNumMax.Transaction = dbTrans
            iMaxNumero = Database.Item("DBCentral").GetScalarFromQuery(dbCmdNumMax)
            ' A maximum of 0 starts the band at its lower bound; otherwise the next number is the
            ' maximum plus one.
            If IsDBNull(iMaxNumero) Or iMaxNumero = 0 Then
                iNumero = iLimiteInferior
            Else
                iNumero = iMaxNumero + 1
            End If
            sResultadoCodigoLiquidacion = ""
            sResultadoCodigoLiquidacion = sCodigoDelegacion & iNumero
            Return sResultadoCodigoLiquidacion
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try


    End Function


#End Region



    ''' <summary>
    ''' Returns the economic delegation of a concept as a single scalar converted to Integer.
    ''' </summary>
    Private Function DameDelegacionEconomicaConcepto(iIdconcepto As Integer) As Integer

        Dim dbCmd As System.Data.IDbCommand
        Dim iDelegacionEconomica As Integer

        Try

            dbCmd = dbCmdSelectDelegacionEconomicaConceptoVisado(iIdconcepto)
            iDelegacionEconomica = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            Return iDelegacionEconomica
        Catch e As Generic.Log.LogSavedException
            Throw e
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Tries the primary status query first and falls back to the Nav query when it yields an empty
    ''' string. In VB comparison, a Nothing result also counts as empty and triggers the fallback.
    ''' </summary>
    Private Function DameEstatusConcepto(iIdConcepto As Integer) As String

        Dim dbCmd As System.Data.IDbCommand
        Dim sEstatus As String

        Try

            dbCmd = dbCmdSelectConceptoEconomicoEstatus(iIdConcepto)
            sEstatus = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            If sEstatus = "" Then
                dbCmd = dbCmdSelectConceptoEconomicoEstatusNav(iIdConcepto)
                sEstatus = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            End If

            Return sEstatus
        Catch e As Generic.Log.LogSavedException
            Throw e
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Reads attribute 2 of the concept's file; only the value "1" means official work, and any
    ''' other value, including none, gives False.
    ''' </summary>
    Private Function bEsConceptoObraOficial(iIdconcepto As Integer) As Boolean

        Dim bObraOficial As Boolean = False
        Dim sObraOficial As String

        Try

            sObraOficial = Database.Item("DBCentral").GetScalarFromQuery(dbCmdSelectConceptosEconomicosInfoExpedienteAtributos(iIdconcepto, 2))
            If sObraOficial = "1" Then
                bObraOficial = True
            End If
            Return bObraOficial
        Catch e As Generic.Log.LogSavedException
            Throw e
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the documents of the summary's commissioning parties in a table named by
    ''' RESUMEN_DOCUMENTOS.
    ''' </summary>
    Public Function dSetGetResumenDocumentosImplicados(iIdResumen As Integer) As DataSet
        Try
            Dim dSet As New DataSet
            Dim dbCmd As System.Data.IDbCommand

            dbCmd = Consultas.dbCmdSelectDocumentosEncargantesEnResumen(iIdResumen)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, RESUMEN_DOCUMENTOS)

            Return dSet

        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Builds a filter for statuses A or P and delegates to
    ''' dTableGetConceptosEconomicosDocumentoFiltro. When bExcluirAsemas is set, rows with
    ''' identificador 6 are also excluded.
    ''' </summary>
    Public Function dTableGetConceptosEconomicosProvisionalesDocumento(iIdExpediente As Integer, iIdDocumento As Integer, bExcluirAsemas As Boolean, dbtrans As System.Data.IDbTransaction) As DataTable
        Try

            Dim dTable As New DataTable
            Dim sWhere As String

            sWhere = "Estatus_Concepto in ("

            sWhere &= "'A','P')"

            If bExcluirAsemas Then
                sWhere &= " AND identificador <>" & 6
            End If

            dTable = dTableGetConceptosEconomicosDocumentoFiltro(iIdExpediente, iIdDocumento, sWhere, dbtrans)

            Return dTable
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Same as the provisional variant, except that it filters statuses C, Z or T.
    ''' </summary>
    Public Function dTableGetConceptosEconomicosConfirmadosDocumento(iIdExpediente As Integer, iIdDocumento As Integer, bExcluirAsemas As Boolean, dbtrans As System.Data.IDbTransaction) As DataTable
        Try

            Dim dTable As New DataTable
            Dim sWhere As String

            sWhere = "Estatus_Concepto in ("

            sWhere &= "'C','Z','T')"

            If bExcluirAsemas Then
                sWhere &= " AND identificador <>" & 6
            End If

            dTable = dTableGetConceptosEconomicosDocumentoFiltro(iIdExpediente, iIdDocumento, sWhere, dbtrans)

            Return dTable
        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        End Try
    End Function

    ''' <summary>
    ''' Returns the first table of the filled DataSet, which is ResumenesDocumento because it is the
    ''' only table added.
    ''' </summary>
    Public Function dTableGetResumenesDocumento(iIdExpediente As Integer, iIdDocumento As Integer) As DataTable
        Dim dbCmd As System.Data.IDbCommand
        Dim dSet As DataSet
        Dim dTable As DataTable

        Try
            dSet = New DataSet
            dbCmd = dbCmdSelectResumenesDocumento(iIdExpediente, iIdDocumento)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "ResumenesDocumento")

            Return dSet.Tables(0)

        Catch oex As Generic.Log.LogSavedException
            Throw oex
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            dbCmd = Nothing
            dTable = Nothing
            dSet = Nothing
        End Try
    End Function

End Class
