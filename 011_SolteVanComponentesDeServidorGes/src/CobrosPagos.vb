' Reads and writes the collections and payments linked to economic summaries in the DBCentral
' database. Read methods fill DataSets whose table names are the constants declared here, and the
' client looks those tables up by name. The write paths (collecting, confirming, transferring,
' editing advances, deleting payments) open one transaction each. They pass it down through
' private helpers such as InsertarCobroResumenes, ConfirmarResumenes and the GeneraMovimientos
' methods, commit only after every step succeeds and roll back otherwise. Each method logs an
' unexpected exception once and replaces it with a LogSavedException, while an already logged
' LogSavedException is rethrown untouched. Accounting entries are produced only for dates before
' the FechaMaximaCobroCX application setting.
Imports System.Configuration
Imports Generic.DataBases
Imports SolteVan.ComponentesDeServicio
Imports Generic.ServiceComponents
Imports SolteVan
Imports Generic.Log


''' <summary>
''' Derives from MarshalByRefObject, so remote callers reach an instance by reference instead of
''' receiving a copy. Each method builds its own commands, DataSets and transactions, and no method
''' reads the instance fields, so calls do not depend on one another through the object.
''' </summary>
Public Class CobrosPagos
    Inherits MarshalByRefObject

    Private m_iIdDelegacionEconomica As Integer
    Private m_sUsuario As String

    ''' <summary>
    ''' Sequence names given to Sequences.GetNextSequence: the first yields new payment header ids
    ''' in InsertarCobroResumenes and InsertarPagosResumenes, the second yields new advance ids in
    ''' ActualizaAnticipos.
    ''' </summary>
    Private Const TABLA_COBROS_PAGOS As String = "Cobros_Pagos"
    Private Const TABLA_ANTICIPOS As String = "Anticipos"

    Private Const PREFIJO_CUENTA_MOVIMIENTOS As String = "Mov000"

    'Tablas
    Public Const COBROS_RESUMEN As String = "Cobros_Resumen"
    ''' <summary>
    ''' Public names of tables placed in returned DataSets; clients read the tables by these exact
    ''' strings, so renaming one breaks callers that index by name.
    ''' </summary>
    Public Const RESUMENES_COBRO As String = "Resumenes_Cobro"
    Public Const RESUMENES_GENERADOS As String = "Resumenes_Generados"
    Public Const RESUMENES_CUENTAS As String = "Resumenes_Cuentas"
    Public Const FACTURA_RESUMEN As String = "Factura_Resumen"
    Public Const CONTADOR_ANUAL_CSB As String = "Contador_Anual_Csb"

    ''' <summary>
    ''' Table names used for DataSets built in this class; several of them still reach the client,
    ''' for example Resumenes_Transferidos from the transfer searches and the two Asiento tables
    ''' from dsetGetAsientos.
    ''' </summary>
    Private Const ANTICIPOS_RESUMEN As String = "Anticipos_Resumen"
    Private Const RESUMENES_TRANSFERIDOS As String = "Resumenes_Transferidos"
    Private Const RESUMENES_DOMICILIADOS As String = "Resumenes_Domiciliados"
    Private Const RESUMENES_CONFIRMADOS As String = "Resumenes_Confirmados"
    Private Const ASIENTO_COBRO As String = "Asiento_Cobro"
    Private Const ASIENTO_LIQUIDACION As String = "Asiento_Liquidacion"

    Private Const RESUMEN_DOCUMENTOS As String = "Resumen_Documentos"
    'Campos
    Private Const ID_COBRO_PAGO As String = "Id_Cobro_Pago"
    ''' <summary>
    ''' Column names read from the DataTables that callers pass in; a caller's table lacking one of
    ''' the columns a method reads makes that row lookup throw, and the caller then gets a
    ''' LogSavedException.
    ''' </summary>
    Private Const ID_COBRO_PAGO_LINEA As String = "Id_Cobro_Pago_Linea"
    Private Const CUENTA As String = "Cuenta"
    Private Const FECHA As String = "Fecha"
    Private Const IMPORTE As String = "Importe"
    Private Const CONCEPTO_COBRO As String = "Concepto"
    Private Const CANAL As String = "Id_Canal"
    Private Const SIGNO As String = "Signo"
    Private Const ID_ANTICIPO As String = "Id_Anticipo"
    Private Const ID_RESUMEN As String = "Id_Resumen"
    Private Const RESUMEN_NUM As String = "Resumen_Num"
    Private Const ID_ENTIDAD_COLEGIADO As String = "Id_Entidad_Colegiado"
    Private Const ID_ENTIDAD_ENCARGANTE As String = "Id_Entidad_Encargante"
    Private Const ID_ENTIDAD_EMISORA As String = "Id_Entidad_Emisora"

    ''' <summary>
    ''' Invoice series handed to GeneraFacturaDeResumen for every summary confirmed in
    ''' ConfirmarResumenes.
    ''' </summary>
    Private Const SERIE_FACTURAS As String = "LC"

    Private Const ESTATUS_CSB_GENERADO As Integer = 1
    Private Const ESTATUS_CSB_PENDIENTE As Integer = 0

    Private Const m_MESSAGE_TRANSFERIR_ERROR As String = "TextTransferirResumenError"

    ''' <summary>
    ''' Account written on the single collection line that CobrarResumenesDocumentoDomiciliado
    ''' builds for each destination entity.
    ''' </summary>
    Private Const CUENTA_COBROS_DOMICILIADOS As String = "B880"


    ''' <summary>
    ''' Loads one summary's advances under Anticipos_Resumen; dObtieneImporteAnticiposResumen
    ''' indexes the result by that name and ActualizaAnticipos returns it after committing.
    ''' </summary>
    Public Function dSetGetAnticiposResumen(ByVal iIdResumen As Integer) As System.Data.DataSet
        Try
            Dim dDataSet As New DataSet
            Dim cmdSelect As IDbCommand

            cmdSelect = Consultas.dbCmdSelectAnticiposResumen(iIdResumen)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, ANTICIPOS_RESUMEN)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            ' An exception already logged deeper down passes through as is, so the same failure is
            ' not written to the log twice.
            Throw ex
        Catch ex As Exception
            ' Any other failure is written to the log file here and replaced by a
            ' LogSavedException, which tells callers that the details are already recorded.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Summaries attached to one payment, returned under Resumenes_Cobro.
    ''' </summary>
    Public Function dSetGetResumenenesCobroPago(ByVal iIdCobroPago As Integer) As System.Data.DataSet
        Try
            Dim dDataSet As New DataSet
            Dim cmdSelectResumenes As IDbCommand

            cmdSelectResumenes = Consultas.dbCmdSelectResumenesCobrosPagos(iIdCobroPago)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelectResumenes, dDataSet, RESUMENES_COBRO)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


    ''' <summary>
    ''' Builds the full view of one summary in four tables: its kind, the summary row, the payments
    ''' it belongs to and its invoices. CobrarResumenesLiquidacion and CobrarResumenesMinuta return
    ''' this view, with one extra table, once they finish.
    ''' </summary>
    Public Function dSetGetCobroPagosResumen(ByVal iIdResumen As Integer) As DataSet
        '01/02/2010
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet

            Dim cmdSelectFacturas As IDbCommand
            Dim MisResumenes As New ResumenesEconomicos
            Dim dsetTipoResumen As DataSet

            cmdSelect = Consultas.dbCmdSelectCaracterResumen(iIdResumen)
            ' The summary id must exist: when TIPO_RESUMEN comes back empty, Rows(0) below throws
            ' and the caller receives a LogSavedException.
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, "TIPO_RESUMEN")

            ' A non-null Id_Resumen_Tortafen selects the TORTAFEN query and anything else selects
            ' the external-summary query. Both fill the same Resumenes_Generados table, so callers
            ' read one table name whichever kind the summary is.
            If Not IsDBNull(dDataSet.Tables("TIPO_RESUMEN").Rows(0)("Id_Resumen_Tortafen")) Then
                'Es un resumen TORTAFEN
                cmdSelect = Consultas.dbCmdSelectResumenesTortafenEnCobroPago(iIdResumen)
                Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_GENERADOS)
            Else
                'Es un resumen externo
                cmdSelect = Consultas.dbCmdSelectResumenesExternosEnCobroPago(iIdResumen)
                Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_GENERADOS)
            End If

            cmdSelect = Consultas.dbCmdSelectCobrosPagosResumen(iIdResumen)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, COBROS_RESUMEN)

            cmdSelectFacturas = Consultas.dbCmdSelectFacturasResumen(iIdResumen)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelectFacturas, dDataSet, FACTURA_RESUMEN)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            ' Return has already captured the DataSet reference before Finally runs, so clearing
            ' the local does not affect what the caller receives.
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one payment; the table is named Resumenes_Cobro, the same name
    ''' dSetGetResumenesCobroPago uses, so client code reads both results the same way.
    ''' </summary>
    Public Function dSetGetCobroPago(ByVal iIdCobroPago As Integer) As System.Data.DataSet
        Try
            Dim dDataSet As New DataSet
            Dim cmdSelectCobrosPagos As IDbCommand

            cmdSelectCobrosPagos = Consultas.dbCmdSelectCobrosPagos(iIdCobroPago)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelectCobrosPagos, dDataSet, RESUMENES_COBRO)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Deletes one payment in a single transaction: its summary links first, then the payment
    ''' itself, so both deletes commit together or neither does. The function never assigns a
    ''' result, so callers receive Nothing.
    ''' </summary>
    Public Function EliminaCobroPago(ByVal iIdCobroPago As Integer) As DataSet
        Dim cmdDelete As IDbCommand
        Dim dbConnection As IDbConnection
        Dim dbTrans As IDbTransaction


        Try
            ' The connection is taken from the transaction so that Finally can close both, whether
            ' the work committed or rolled back.
            dbTrans = Database.item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            cmdDelete = Consultas.dbCmdDeleteResumenesCobroPago(iIdCobroPago)
            cmdDelete.Transaction = dbTrans
            Database.item("DBCentral").ExecuteQuery(cmdDelete)

            cmdDelete = Consultas.dbCmdDeleteCobroPago(iIdCobroPago)
            cmdDelete.Transaction = dbTrans
            Database.item("DBCentral").ExecuteQuery(cmdDelete)

            dbTrans.Commit()
        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Release happens only when a transaction was actually opened, which also covers
            ' OpenTransaction itself failing.
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Applies the client's edited advances table in one transaction and returns the refreshed
    ''' advances of iIdResumen. A missing or empty table opens no transaction and returns Nothing.
    ''' </summary>
    Public Function ActualizaAnticipos(ByVal iIdResumen As Integer, ByVal dTableAnticipos As DataTable, ByVal sUsuario As String) As DataSet
        Dim cmdInsert As IDbCommand
        Dim cmdUpdate As IDbCommand
        Dim dbConnection As IDbConnection
        Dim dbTrans As IDbTransaction
        Dim iIndiceAnticipos As Integer
        Dim drowAnticipos As DataRow
        Dim iNumEntrada As Integer
        Dim iNextId As Integer

        Try
            If Not dTableAnticipos Is Nothing AndAlso dTableAnticipos.Rows.Count > 0 Then
                dbTrans = Database.item("DBCentral").OpenTransaction
                dbConnection = dbTrans.Connection

                ' Rows are handled by state and id. A deleted row is deleted by its original
                ' Id_Anticipo. Id_Anticipo -1 marks a new row that takes the next Anticipos
                ' sequence id. An id of 0 or more is updated in place. Any other negative id is
                ' left untouched.
                For iIndiceAnticipos = 0 To dTableAnticipos.Rows.Count - 1
                    drowAnticipos = dTableAnticipos.Rows.Item(iIndiceAnticipos)

                    ' Deleted rows must be recognised before any value is read, because reading
                    ' the current version of a deleted DataRow throws; that is why the delete
                    ' branch asks for DataRowVersion.Original.
                    If drowAnticipos.RowState <> DataRowState.Deleted Then
                        If drowAnticipos.Item(ID_ANTICIPO) = -1 Then
                            iNextId = Database.item("DBCentral").Sequences.GetNextSequence(TABLA_ANTICIPOS)
                            ' The new advance takes its summary id from the row's own Id_Resumen,
                            ' not from iIdResumen, and its date as a short date string formatted
                            ' by the server's current culture.
                            cmdInsert = Consultas.dbCmdInsertAnticiposResumen(iNextId, drowAnticipos.Item(ID_RESUMEN), drowAnticipos.Item(IMPORTE), CDate(drowAnticipos.Item(FECHA)).ToShortDateString, sUsuario)
                            cmdInsert.Transaction = dbTrans
                            Database.item("DBCentral").ExecuteQuery(cmdInsert)
                        ElseIf drowAnticipos.Item(ID_ANTICIPO) >= 0 Then
                            cmdUpdate = Consultas.dbCmdUpdateAnticipo(drowAnticipos.Item(ID_ANTICIPO), drowAnticipos.Item(IMPORTE), CDate(drowAnticipos.Item(FECHA)).ToShortDateString, sUsuario)
                            cmdUpdate.Transaction = dbTrans
                            Database.item("DBCentral").ExecuteQuery(cmdUpdate)
                        End If
                    ElseIf drowAnticipos.RowState = DataRowState.Deleted Then
                        cmdUpdate = Consultas.dbCmdDeleteAnticipo(drowAnticipos.Item(ID_ANTICIPO, DataRowVersion.Original))
                        cmdUpdate.Transaction = dbTrans
                        Database.item("DBCentral").ExecuteQuery(cmdUpdate)
                    End If
                Next
                ' The advances are read again only after the commit, so the returned DataSet
                ' reflects the rows written here; Finally still closes the transaction after this
                ' Return.
                dbTrans.Commit()

                Return dSetGetAnticiposResumen(iIdResumen)
            End If
        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If
            cmdUpdate = Nothing
            cmdInsert = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Net amount to collect for a set of summaries: each summary's Importe, passed through
    ''' Utilities.Round with 2 digits, minus the signed total of its advances, summed into the
    ''' function's own name, which starts at 0. Example: summaries of 100 and 50 whose advances net
    ''' 20 and 0 give (100 - 20) + (50 - 0) = 130. A null or empty table yields 0.
    ''' </summary>
    Private Function dObtieneImporteCobro(ByVal dtableResumenesCobro As DataTable) As Double
        Dim ImporteAnticiposResumen As Double

        Try
            Dim irow As Integer

            If Not IsNothing(dtableResumenesCobro) AndAlso dtableResumenesCobro.Rows.Count > 0 Then
                For irow = 0 To dtableResumenesCobro.Rows.Count - 1
                    ' One advances query runs per summary row, so the work grows with the number
                    ' of rows.
                    ImporteAnticiposResumen = dObtieneImporteAnticiposResumen(dtableResumenesCobro.Rows(irow)(ID_RESUMEN))
                    dObtieneImporteCobro = dObtieneImporteCobro + Generic.ServiceComponents.Utilities.Round(dtableResumenesCobro.Rows(irow)(IMPORTE), 2) - ImporteAnticiposResumen
                Next
            Else
                dObtieneImporteCobro = 0
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Nets a summary's advances by their Signo column: Signo 1 adds the rounded Importe and any
    ''' other value subtracts it. Example: 30 and 10 with Signo 1 plus 5 with Signo -1 net to 35. A
    ''' summary without advances gives 0.
    ''' </summary>
    Private Function dObtieneImporteAnticiposResumen(ByVal iIdResumen As Integer) As Double
        Dim ImporteAnticiposResumen As Double

        Try
            Dim dsAnticiposResumen As DataSet
            Dim cmdSelect As IDbCommand
            Dim irow As Integer

            dsAnticiposResumen = dSetGetAnticiposResumen(iIdResumen)

            For irow = 0 To dsAnticiposResumen.Tables(ANTICIPOS_RESUMEN).Rows.Count - 1
                ' Each comparison reads Signo from the row; a null Signo would not compare as 1
                ' and would throw on conversion, ending in a LogSavedException.
                If dsAnticiposResumen.Tables(ANTICIPOS_RESUMEN).Rows(irow)(SIGNO) = 1 Then
                    ImporteAnticiposResumen = ImporteAnticiposResumen + Generic.ServiceComponents.Utilities.Round(dsAnticiposResumen.Tables(ANTICIPOS_RESUMEN).Rows(irow)(IMPORTE), 2)
                Else
                    ImporteAnticiposResumen = ImporteAnticiposResumen - Generic.ServiceComponents.Utilities.Round(dsAnticiposResumen.Tables(ANTICIPOS_RESUMEN).Rows(irow)(IMPORTE), 2)
                End If
            Next

            Return ImporteAnticiposResumen
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Links one accounting entry number to every summary in the table, one row per summary tagged
    ''' with sTipoAsiento; GeneraMovimientosCobroResumenes passes C. It runs in the caller's
    ''' transaction, so the links commit or roll back with the entry that produced them.
    ''' </summary>
    Private Sub InsertaResumenAsiento(ByVal iAsiento As Integer, ByVal sTipoAsiento As String, ByVal dTableResumenes As DataTable, ByVal dbtrans As IDbTransaction, ByVal sUsuario As String)
        Dim cmdInsert As IDbCommand
        Dim drowResumen As DataRow
        Dim irow As Integer

        Try
            ' The inner Try does the usual log-once conversion, and the outer Finally only drops
            ' the command reference, whichever way the inner block ended.
            Try
                ' paso todos los resumenes asociados al cobro
                For irow = 0 To dTableResumenes.Rows.Count - 1

                    drowResumen = dTableResumenes.Rows(irow)
                    '_____Inserta_en_Resumen_Movimientos____________________
                    cmdInsert = Consultas.dbcmdInsertResumenesAsiento(drowResumen(ID_RESUMEN), iAsiento, sTipoAsiento, sUsuario)
                    cmdInsert.Transaction = dbtrans
                    Database.item("DBCentral").ExecuteQuery(cmdInsert)
                    '_______________________________________________________
                Next
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        Finally
            cmdInsert = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Single-summary form of the link above, called per row by the transfer and liquidation entry
    ''' generators with kinds T and L.
    ''' </summary>
    Private Sub InsertaResumenAsiento(ByVal iAsiento As Integer, ByVal sTipoAsiento As String, ByVal iIdResumen As Integer, ByVal dbtrans As IDbTransaction, ByVal sUsuario As String)
        Dim cmdInsert As IDbCommand

        Try
            Try
                cmdInsert = Consultas.dbcmdInsertResumenesAsiento(iIdResumen, iAsiento, sTipoAsiento, sUsuario)
                cmdInsert.Transaction = dbtrans
                Database.item("DBCentral").ExecuteQuery(cmdInsert)
                '_______________________________________________________
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        Finally
            cmdInsert = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Marks, in one transaction, every payment whose Id_Cobro_Pago appears in the rows by writing
    ''' the literal 1 through dbcmdUpdateCobrosPagosEstatusCSB. A row repeating an id simply updates
    ''' that payment again, and an empty table commits an empty transaction.
    ''' </summary>
    Public Sub ActualizaResumensEstatusCSBGenerado(ByVal dTableTrans As DataTable, ByVal sUsuario As String)
        Dim cmdUpdate As IDbCommand
        Dim dbConnection As IDbConnection
        Dim dbTrans As IDbTransaction
        Dim drowResumen As DataRow
        Dim i As Integer

        Try
            ' A single transaction means either every payment in the batch is marked or, on any
            ' failure, none is.
            dbTrans = Database.item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            For i = 0 To dTableTrans.Rows.Count - 1
                drowResumen = dTableTrans.Rows(i)
                '29/08/2008
                cmdUpdate = Consultas.dbcmdUpdateCobrosPagosEstatusCSB(drowResumen(ID_COBRO_PAGO), 1, sUsuario)
                cmdUpdate.Transaction = dbTrans
                Database.item("DBCentral").ExecuteQuery(cmdUpdate)
            Next

            dbTrans.Commit()

        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If
            cmdUpdate = Nothing
        End Try
    End Sub

    'funcion nueva que recibe el numero de CSB anual
    Public Sub ActualizaResumensEstatusCSBGenerado(ByVal dTableTrans As DataTable, ByVal iContadorCsbAnual As Integer, ByVal sUsuario As String)
        ' Same batch update as the two-argument overload, but every payment in the batch receives
        ' the yearly CSB counter supplied by the caller instead of 1.
        Dim cmdUpdate As IDbCommand
        Dim dbConnection As IDbConnection
        Dim dbTrans As IDbTransaction
        Dim drowResumen As DataRow
        Dim i As Integer

        Try
            dbTrans = Database.item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            ' All rows get the same counter, so one call stamps a whole batch with one yearly
            ' number; dSetGetUltimoContadorCsbAnual reads the latest counter for a year.
            For i = 0 To dTableTrans.Rows.Count - 1
                drowResumen = dTableTrans.Rows(i)
                '09/11/2009
                cmdUpdate = Consultas.dbcmdUpdateCobrosPagosEstatusCSB(drowResumen(ID_COBRO_PAGO), iContadorCsbAnual, sUsuario)
                cmdUpdate.Transaction = dbTrans
                Database.item("DBCentral").ExecuteQuery(cmdUpdate)
            Next

            dbTrans.Commit()

        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If
            cmdUpdate = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Returns True at the first summary in the table that is already linked to a payment and stops
    ''' checking. An empty table, or one with no linked summary, falls through and returns the
    ''' default False.
    ''' </summary>
    Public Function bComprobarExisteResumenCobroPago(ByVal dtableresumenes As DataTable) As Boolean
        Try
            Dim irow As Integer

            For irow = 0 To dtableresumenes.Rows.Count - 1
                If bComprobarExisteResumenCobroPago(dtableresumenes.Rows(irow)(ID_RESUMEN)) Then Return True
            Next
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Runs the same query that fills Cobros_Resumen in dSetGetCobroPagosResumen and only counts
    ''' the rows: one or more rows means the summary is already attached to a payment, zero leaves
    ''' the default False.
    ''' </summary>
    Public Function bComprobarExisteResumenCobroPago(ByVal iIdResumen As Integer) As Boolean
        'Se comprueba si actualmente hay un resumen relacionado con el pago.
        Dim cmdSelectResumenes As IDbCommand
        Dim dDataSet As System.Data.DataSet

        Try
            dDataSet = New DataSet
            cmdSelectResumenes = Consultas.dbCmdSelectCobrosPagosResumen(iIdResumen)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelectResumenes, dDataSet, "ResumenCobroPago")

            If dDataSet.Tables("ResumenCobroPago").Rows.Count > 0 Then
                bComprobarExisteResumenCobroPago = True
            End If
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelectResumenes = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads a collection entry and a liquidation entry for the year of dtFecha into Asiento_Cobro
    ''' and Asiento_Liquidacion. Both queries join the caller's transaction, so they run on its
    ''' connection alongside rows that transaction has written. The liquidation entry number arrives
    ''' as a String and is passed on as given.
    ''' </summary>
    Public Function dsetGetAsientos(ByVal iAsientoCobro As Integer, ByVal iAsientoliquidacion As String, ByVal dtfecha As Date, ByRef dbtrans As IDbTransaction) As DataSet
        Try
            Dim cmdselect As IDbCommand
            Dim dsetAsiento As New DataSet

            cmdselect = Consultas.dbCmdSelectAsiento(iAsientoCobro, dtfecha.Year, "3")
            cmdselect.Transaction = dbtrans
            Database.item("DBCentral").GetDataSetFromQuery(cmdselect, dsetAsiento, ASIENTO_COBRO)

            cmdselect = Consultas.dbCmdSelectAsiento(iAsientoliquidacion, dtfecha.Year, "3")
            cmdselect.Transaction = dbtrans
            Database.item("DBCentral").GetDataSetFromQuery(cmdselect, dsetAsiento, ASIENTO_LIQUIDACION)

            Return dsetAsiento
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Transferred summaries of one delegation whose dates fall between the two limits, returned
    ''' under Resumenes_Transferidos.
    ''' </summary>
    Public Function dSetGetResumenesTransferidosEntreFechas(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdDelegacion As Integer) As DataSet
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectResumenesTransferidosEntreFechas(dtFechaInicial, dtFechaFinal, iIdDelegacion)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_TRANSFERIDOS)

            Return dDataSet

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' General search of transferred summaries; both dates are turned into short date strings
    ''' before the query is built, so any time part is dropped.
    ''' </summary>
    Public Function dSetGetResumenesTransferidosBusquedaGeneral(ByVal sNumLiquidacion As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iCanal As Integer, ByVal iIdDelegacion As Integer) As DataSet
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectResumenesTransferidosBusquedaGeneral(sNumLiquidacion, dtFechaInicial.ToShortDateString, dtFechaFinal.ToShortDateString, iCanal, iIdDelegacion)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_TRANSFERIDOS)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns two tables: transferred summaries between the dates, searched with an empty
    ''' liquidation number and channel -1, and the delegation's TORTAFEN summaries with status C,
    ''' the status ConfirmarResumenes writes. TransferirResumenesLiquidacion returns this DataSet
    ''' right after its commit.
    ''' </summary>
    Public Function dSetGetResumenesPagoPendientesYPagadosEntreFechas(ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal iIdDelegacion As Integer) As DataSet
        'Se genera el set de datos para mostrar a la antigua las liquidaciones pagadas fuera del modulo
        'Fecha: 12-05-2009

        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet

            'Se obtienen los resumenes transferidos entre dos fechas
            cmdSelect = Consultas.dbCmdSelectResumenesTransferidosBusquedaGeneral("", dtFechaInicial, dtFechaFinal, -1, iIdDelegacion)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_TRANSFERIDOS)

            cmdSelect = Consultas.dbCmdSelectResumenesTORTAFENGenerados("C", iIdDelegacion)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_GENERADOS)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Transferred summaries by status T, the status TransferirResumenesLiquidacion writes, with
    ''' Date.MinValue on both date limits. The last two query arguments, 0 and False, differ from
    ''' the -1 and True that the general searches below pass.
    ''' </summary>
    Public Function dSetGetResumenesTransferidosCSBPendientes(ByVal iIdDelegacion As Integer) As DataSet
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectResumenesBusquedaGeneralCuentasBancarias("", Date.MinValue, Date.MinValue, "T", 1, iIdDelegacion, 0, False)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_TRANSFERIDOS)
            Return dDataSet

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same bank-account search as dSetGetResumenesBusquedaGeneralCuentasBancarias, but the result
    ''' table is named Resumenes_Transferidos and the channel passed to the query is the literal 1.
    ''' </summary>
    Public Function dSetGetResumenesTransferidosBusquedaGeneralCuentasBancarias(ByVal sNumLiquidacion As String, ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal sEstatus As String, ByVal iCanal As Integer, ByVal iIdDelegacion As Integer) As DataSet
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectResumenesBusquedaGeneralCuentasBancarias(sNumLiquidacion, dtFechaInicial.ToShortDateString, dtFechaFinal.ToShortDateString, sEstatus, 1, iIdDelegacion, -1, True)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_TRANSFERIDOS)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bank-account search of summaries by liquidation number, date range, status, channel and
    ''' delegation, returned under Resumenes_Cuentas.
    ''' </summary>
    Public Function dSetGetResumenesBusquedaGeneralCuentasBancarias(ByVal sNumLiquidacion As String, ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal sEstatus As String, ByVal iCanal As Integer, ByVal iIdDelegacion As Integer) As DataSet
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectResumenesBusquedaGeneralCuentasBancarias(sNumLiquidacion, dtFechaInicial.ToShortDateString, dtFechaFinal.ToShortDateString, sEstatus, iCanal, iIdDelegacion, -1, True)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_CUENTAS)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Direct-debit counterpart of the search above; only the query builder differs, and the result
    ''' keeps the Resumenes_Cuentas table name, so the client can read both results with the same
    ''' code.
    ''' </summary>
    Public Function dSetGetResumenesBusquedaGeneralCuentasBancariasParaDomiciliacion(ByVal sNumLiquidacion As String, ByVal dtFechaInicial As DateTime, ByVal dtFechaFinal As DateTime, ByVal sEstatus As String, ByVal iCanal As Integer, ByVal iIdDelegacion As Integer) As DataSet
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectResumenesBusquedaGeneralCuentasBancariasParaDomiciliacion(sNumLiquidacion, dtFechaInicial.ToShortDateString, dtFechaFinal.ToShortDateString, sEstatus, iCanal, iIdDelegacion, -1, True)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_CUENTAS)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the yearly CSB counter for the year of dtFecha as a single scalar; the three-argument
    ''' ActualizaResumensEstatusCSBGenerado takes such a counter and writes it on a batch of
    ''' payments.
    ''' </summary>
    Public Function dSetGetUltimoContadorCsbAnual(ByVal dtFecha As Date) As Integer
        Dim cmdSelect As IDbCommand

        Try
            Dim dDataSet As New DataSet

            cmdSelect = Consultas.dbCmdSelectContadorCsbAnual(dtFecha.Year)
            dSetGetUltimoContadorCsbAnual = Database.item("DBCentral").GetScalarFromQuery(cmdSelect)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bank-account lookup for an explicit set of summaries: the whole table goes to the query
    ''' builder, together with the channel, the CSB number and the delegation.
    ''' </summary>
    Public Function dSetGetResumenesBusquedaGeneralCuentasBancarias(ByVal dTableResumenes As DataTable, ByVal iCanal As Integer, ByVal iCsb As Integer, ByVal iIdDelegacion As Integer) As DataSet
        '25/09/2008
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectResumenesCuentasBancarias(dTableResumenes, iCanal, iCsb, iIdDelegacion, "")
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, RESUMENES_CUENTAS)

            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shorter overload that forwards to the full one with channel -1.
    ''' </summary>
    Public Function dTableGetCanalPagoCobroEntidad(ByVal iIdEntidad As Integer, ByVal iIdTipoPago As String, ByVal sCobroPago As String, ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer, ByRef dbtrans As IDbTransaction) As DataTable
        Try
            dTableGetCanalPagoCobroEntidad = dTableGetCanalPagoCobroEntidad(iIdEntidad, iIdTipoPago, sCobroPago, dtFecha, iIdDelegacion, dbtrans, -1)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Looks up the channel configured for an entity at a date. The transaction is optional: when
    ''' one is given the query joins it and runs on that connection, otherwise it runs without one.
    ''' The first table is returned even when empty, so callers test Rows.Count, as
    ''' InsertarCobroResumenes and InsertarPagosResumenes do.
    ''' </summary>
    Public Function dTableGetCanalPagoCobroEntidad(ByVal iIdEntidad As Integer, ByVal iIdTipoPago As String, ByVal sCobroPago As String, ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer, ByRef dbtrans As IDbTransaction, ByVal iIdcanal As Integer) As DataTable
        Try
            Dim cmdSelect As IDbCommand
            Dim dDataSet As New System.Data.DataSet

            cmdSelect = Consultas.dbCmdSelectCanalPagoCobroEntidad(iIdEntidad, iIdTipoPago, sCobroPago, dtFecha, iIdDelegacion, iIdcanal)

            If Not IsNothing(dbtrans) Then
                cmdSelect.Transaction = dbtrans
            End If
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, "Canal_PagoCobro_Entidad")

            ' The DataSet is created here and filled once, so Tables(0) is the
            ' Canal_PagoCobro_Entidad table.
            Return dDataSet.Tables(0)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Collects an entity's name and tax id row (EntidadNombreNif) and its address rows
    ''' (EntidadDirecciones) in one DataSet.
    ''' </summary>
    Public Function dSetGetNombeNifDireccionesEntidad(ByVal iIdEntidad As Integer) As DataSet
        Dim dDataSet As DataSet
        Dim cmdSelect As IDbCommand

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdSelectNifEntidad(iIdEntidad)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, "EntidadNombreNif")

            cmdSelect = Consultas.dbCmdSelectDomiciliosEntidad(iIdEntidad, 2, -1, False)
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, "EntidadDirecciones")
            Return dDataSet
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
            dDataSet = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Updates the account of each collection line through ActualizarCanalCobro, then re-reads the
    ''' payments of the summary named in the first row. No transaction is opened here, each row
    ''' being executed separately. All rows are assumed to share one summary, since only row 0
    ''' chooses what is returned; an empty table makes Rows(0) throw after zero updates.
    ''' </summary>
    Public Function ActualizarCanalesCobro(ByVal dTableLineasCobro As DataTable, ByVal sUsuario As String) As DataTable
        Dim cmdSelect As IDbCommand
        Dim dDataSet As DataSet
        Dim irow As Integer

        Try
            dDataSet = New DataSet

            For irow = 0 To dTableLineasCobro.Rows.Count - 1
                ActualizarCanalCobro(dTableLineasCobro.Rows(irow)(ID_COBRO_PAGO), dTableLineasCobro.Rows(irow)(ID_COBRO_PAGO_LINEA), dTableLineasCobro.Rows(irow)(CUENTA), sUsuario)
            Next

            cmdSelect = Consultas.dbCmdSelectCobrosPagosResumen(dTableLineasCobro.Rows(0)(ID_RESUMEN))
            Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dDataSet, COBROS_RESUMEN)

            Return dDataSet.Tables(COBROS_RESUMEN)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Changes the account of one payment line and returns whatever ExecuteQuery reports for the
    ''' update.
    ''' </summary>
    Public Function ActualizarCanalCobro(ByVal iIdCobroPago As Integer, ByVal iIdCobroPagoLinea As Integer, ByVal sIdCuenta As String, ByVal sUsuario As String) As Integer
        Dim cmdSelect As IDbCommand
        Dim dDataSet As DataSet

        Try
            dDataSet = New DataSet
            cmdSelect = Consultas.dbCmdUpdateCobrosPagosCuenta(iIdCobroPago, iIdCobroPagoLinea, sIdCuenta, sUsuario)
            ActualizarCanalCobro = Database.item("DBCentral").ExecuteQuery(cmdSelect)
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Latest date of a definitive liquidation for the delegation in the year of dtFecha. The
    ''' collection paths compare the invoice date against it and refuse any date earlier than this
    ''' one.
    ''' </summary>
    Public Function DameUltimaFechaDeLiquidacionDefinitiva(ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer) As DateTime
        Dim cmdSelect As IDbCommand

        Try

            cmdSelect = Consultas.dbCmdSelectUltimaFechaConfirmacionLiquidacion(dtFecha.Year, iIdDelegacion)
            DameUltimaFechaDeLiquidacionDefinitiva = Database.item("DBCentral").GetScalarFromQuery(cmdSelect)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdSelect = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Public entry that confirms summaries in a transaction of its own by handing it to the
    ''' overload below. When the date check fails, that overload writes nothing and returns False,
    ''' and the empty transaction still commits.
    ''' </summary>
    Public Function ConfirmarResumenesLiquidacion(ByVal dTableResumenes As DataTable, ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer, ByVal sUsuario As String) As Boolean
        Dim dbTrans As IDbTransaction
        Dim dbConnection As IDbConnection
        Dim bReturn As Boolean

        Try
            dbTrans = Database.item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            bReturn = ConfirmarResumenesLiquidacion(dTableResumenes, dtFecha, iIdDelegacion, dbTrans, sUsuario)
            dbTrans.Commit()

            Return bReturn
        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If
        End Try
    End Function
    '--------------------------------------------------------------
    'Nueva funcionalidad. Cobro automático documentos domiciliados
    '--------------------------------------------------------------
#Region "Cobro automático documentos domiciliados"
    ''' <summary>
    ''' Resolves a workflow object to its case file, document and processing delegation, then runs
    ''' the direct-debit collection for that document. With no matching row the three ids stay 0 and
    ''' the overload still runs with them. No result is ever assigned, so callers receive Nothing.
    ''' </summary>
    Public Function CobrarResumenesDocumentoDomiciliado(ByVal iIdObjetoWorkflow As Integer, ByVal dtFechaFactura As DateTime, ByVal sUsuario As String) As DataSet
        Try
            Dim cmdselect As IDbCommand
            Dim dsetResult As New DataSet
            Dim iExpediente As Integer
            Dim iDocumento As Integer
            Dim iDelegacionTramite As Integer

            cmdselect = Consultas.dbCmdSelectDocumentoDeIdWorkflow(iIdObjetoWorkflow)
            Database.item("DBCentral").GetDataSetFromQuery(cmdselect, dsetResult, "InfoFromWorkflow")
            If dsetResult.Tables("InfoFromWorkflow").Rows.Count > 0 Then
                iExpediente = dsetResult.Tables(0).Rows(0)("id_expediente")
                iDocumento = dsetResult.Tables(0).Rows(0)("id_documento")
                iDelegacionTramite = dsetResult.Tables(0).Rows(0)("id_delegacion_tramite")
            End If

            CobrarResumenesDocumentoDomiciliado(iExpediente, iDocumento, iDelegacionTramite, dtFechaFactura, sUsuario)

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' For a document paid by direct debit, finds the destination entities with pending items and
    ''' collects each entity's pending TORTAFEN summaries through CobrarResumenesLiquidacion,
    ''' passing channel 4. Each collection runs in its own transaction, so earlier entities stay
    ''' collected when a later one fails. A BusinessException from one entity is swallowed and the
    ''' loop continues; any other error ends it.
    ''' </summary>
    Public Function CobrarResumenesDocumentoDomiciliado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDelegacionTramite As Integer, ByVal dtFechaFactura As DateTime, ByVal sUsuario As String)
        Try
            Dim drowLineaCobro As DataRow
            Dim dsLiquidacion As DataSet
            Dim dtableLineasCobro As DataTable
            Dim i As Integer
            Dim j As Integer
            Dim iIdEntidadDestino As Integer
            Dim iEntidadDestinoAsociadaDocumento As Integer
            Dim ObjResumenesEconomicos As New ResumenesEconomicos
            Dim dsDestinosMinutasPdtesLiquidar As DataSet

            dsDestinosMinutasPdtesLiquidar = ObjResumenesEconomicos.dSetGetEntidadesDestinoConceptosPendientesDocumentoDomiciliacion(iIdExpediente, iIdDocumento, iIdDelegacionTramite)
            'Para cada Entidad destino genero un cobro de resumen
            If dsDestinosMinutasPdtesLiquidar.Tables("Entidades_Destino_Minutas_pendientes_liquidar").Rows.Count > 0 Then
                For i = 0 To dsDestinosMinutasPdtesLiquidar.Tables("Entidades_Destino_Minutas_pendientes_liquidar").Rows.Count - 1
                    iEntidadDestinoAsociadaDocumento = dsDestinosMinutasPdtesLiquidar.Tables("Entidades_Destino_Minutas_pendientes_liquidar").Rows(i)("Id_Entidad_Destino")
                    ' Repeats are detected only against the previous row, starting from 0.
                    ' Example: entities 7, 7, 9, 7 in that order give collections for 7, 9 and 7
                    ' again, and a first row whose entity id is 0 is skipped.
                    If Not (iEntidadDestinoAsociadaDocumento = iIdEntidadDestino) Then
                        'Es una entidad destino nueva, por tanto la guardo para poder comparar con las siguientes lineas
                        'Así evito cobrar minutas de la misma entidad destino en varias lineas.
                        iIdEntidadDestino = iEntidadDestinoAsociadaDocumento
                        'Obtengo las liquidaciones de la entidad destino
                        dsLiquidacion = ObjResumenesEconomicos.dSetGetResumenesTortafenEntidad(iIdEntidadDestino, "P", iIdDelegacionTramite, 1, 4)
                        ' Only an entity with at least one summary returned gets a collection line
                        ' and a collection attempt.
                        If dsLiquidacion.Tables(RESUMENES_GENERADOS).Rows.Count > 0 Then
                            dtableLineasCobro = CreaTablaLineasCobro()

                            drowLineaCobro = dtableLineasCobro.NewRow
                            ' The -1 ids are placeholders: InsertarCobroResumenes overwrites
                            ' Id_Cobro_Pago with the new payment id and numbers lines by position,
                            ' and it never reads this Id_Resumen.
                            drowLineaCobro.Item(ID_COBRO_PAGO) = -1
                            drowLineaCobro.Item(ID_RESUMEN) = -1
                            drowLineaCobro.Item(ID_COBRO_PAGO_LINEA) = 1
                            drowLineaCobro.Item(CUENTA) = CUENTA_COBROS_DOMICILIADOS
                            drowLineaCobro.Item(FECHA) = dtFechaFactura
                            ' The single line carries the sum of the amounts of all liquidation
                            ' rows, and the whole liquidation table is passed as the
                            ' summaries to collect.
                            drowLineaCobro.Item(IMPORTE) = 0
                            ' Example: summaries of 120.50 and 79.50 leave one line of 200.00, and
                            ' that amount is the one InsertarCobroResumenes stores for the line.
                            For j = 0 To dsLiquidacion.Tables(RESUMENES_GENERADOS).Rows.Count - 1
                                drowLineaCobro.Item(IMPORTE) = drowLineaCobro.Item(IMPORTE) + dsLiquidacion.Tables(RESUMENES_GENERADOS).Rows(j)(IMPORTE)
                            Next
                            dtableLineasCobro.Rows.Add(drowLineaCobro)
                            Try
                                ' Passing the entity's whole summaries table makes a single
                                ' payment header cover every summary returned for that entity.
                                CobrarResumenesLiquidacion(dtFechaFactura, dtableLineasCobro, dsLiquidacion.Tables(RESUMENES_GENERADOS), iIdDelegacionTramite, 4, sUsuario)
                            Catch Ex As BusinessException
                                'Se pone aqui porque el CobrarResumenesLiquidacion devuelve un error que falta el campo canal de cobro.
                                'es para los documentos que se pagan en otras entidades.
                            End Try

                        End If
                    End If
                Next
            End If


        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Collects TORTAFEN liquidation summaries. If the first summary is already linked to a payment
    ''' and its status is no longer P, nothing is written and its current view is returned.
    ''' Otherwise, when the invoice date is allowed, one transaction confirms and invoices the
    ''' summaries, inserts the payment, moves summaries and concepts to Z and writes the collection
    ''' entry. The result is dSetGetCobroPagosResumen's view plus a one-row PodemosCobrar table.
    ''' </summary>
    Public Function CobrarResumenesLiquidacion(ByVal dtFechaFactura As DateTime, ByVal dTableLineasCobro As DataTable, ByVal dTableResumenesCobro As DataTable, _
                                            ByVal iIdDelegacion As Integer, ByVal iIdCanalCobro As Integer, ByVal sUsuario As String) As DataSet
        Dim cmdSelect As IDbCommand
        Dim dbConnection As IDbConnection
        Dim dbTrans As IDbTransaction
        Dim dsResultado As DataSet
        Dim drowLcobro As DataRow
        Dim podemos_cobrar As Boolean
        Dim dtUltimafechaLiq As DateTime

        Dim i As Integer
        Dim iIdResumen As Integer
        Dim objFacturacion As Facturacion
        Dim ObjResumenes As ResumenesEconomicos
        Try
            dsResultado = New DataSet

            ' Comprobar que no han desaparecido los resumenes sobre los que se va a hacer el cobro
            If bComprobarExisteResumenCobroPago(dTableResumenesCobro) = True Then
                If dTableResumenesCobro.Rows.Count > 0 Then
                    ' i is still 0 here, so only the first summary's status is checked, and the
                    ' lookup assumes the query returns a row for it.
                    cmdSelect = Consultas.dbCmdSelectResumenesTORTAFENGenerados(dTableResumenesCobro.Rows(i)(ID_RESUMEN))
                    Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dsResultado, "Resumen")
                    ' A status other than P returns before any transaction opens; this early
                    ' result has no PodemosCobrar table, so callers must allow for its absence.
                    If dsResultado.Tables("resumen").Rows(0)("Estatus") <> "P" Then
                        Return dSetGetCobroPagosResumen(dTableResumenesCobro.Rows(i)(ID_RESUMEN))
                    End If
                End If
            End If

            podemos_cobrar = True

            If dTableLineasCobro.Rows.Count > 0 Then
            End If

            If dTableResumenesCobro.Rows.Count > 0 Then
                ' The first summary's id chooses the view returned at the end; with an empty table
                ' it stays 0.
                iIdResumen = dTableResumenesCobro.Rows(0)(ID_RESUMEN)
            End If

            dtUltimafechaLiq = DameUltimaFechaDeLiquidacionDefinitiva(dtFechaFactura, iIdDelegacion)
            ' Example: an invoice dated five days before the last definitive liquidation gives
            ' Compare < 0, so the collection is refused and only the view with PodemosCobrar =
            ' False comes back; the same day as that liquidation is allowed.
            If DateTime.Compare(dtFechaFactura, dtUltimafechaLiq) < 0 Then
                podemos_cobrar = False
            End If

            'Provisional
            If dtFechaFactura.Year = 2008 Then
                ' Invoices dated in the year tested above are always allowed, overriding the check
                ' just made; ConfirmarResumenesLiquidacion exempts the same year.
                podemos_cobrar = True
            End If
            objFacturacion = New Facturacion
            ObjResumenes = New ResumenesEconomicos

            If podemos_cobrar = True Then
                dbTrans = Database.item("DBCentral").OpenTransaction
                dbConnection = dbTrans.Connection

                ' Step order inside the transaction: confirmation first sets status C, numbers and
                ' invoices each summary and writes its liquidation entry; then the payment is
                ' inserted and status Z is set on summaries and concepts, so Z overwrites the
                ' interim C; the collection entry comes last.
                ConfirmarResumenesLiquidacion(dTableResumenesCobro, dtFechaFactura, iIdDelegacion, dbTrans, sUsuario)
                InsertarCobroResumenes(dTableResumenesCobro, dTableLineasCobro, dbTrans, dtFechaFactura, iIdCanalCobro, iIdDelegacion, sUsuario)
                ObjResumenes.ActualizaEstatusResumenEconomico(dTableResumenesCobro, "Z", dbTrans, sUsuario)
                ObjResumenes.ActualizarEstatusConceptosEconomicos(dTableResumenesCobro, "Z", dbTrans, sUsuario)

                GeneraMovimientosCobroResumenes(dTableResumenesCobro, dTableLineasCobro, dtFechaFactura, iIdDelegacion, dbTrans, sUsuario)

                dbTrans.Commit()
            End If
            ' Read after the commit, or without any write when refused, so the view matches what
            ' the database now holds.
            dsResultado = dSetGetCobroPagosResumen(iIdResumen)

            'Añadimos una tabla para saber si se ha podido hacer el cobro o no.
            dsResultado.Tables.Add(New System.Data.DataTable("PodemosCobrar"))
            ' One boolean column and exactly one row; the client reads it by name to tell a
            ' refused collection from a completed one.
            dsResultado.Tables("PodemosCobrar").Columns.Add("PodemosCobrar", Type.GetType("System.Boolean"))
            drowLcobro = dsResultado.Tables("PodemosCobrar").NewRow


            drowLcobro.Item(0) = podemos_cobrar

            dsResultado.Tables("PodemosCobrar").Rows.Add(drowLcobro)

            Return dsResultado

        Catch ex As BusinessException
            ' A BusinessException, such as the missing direct-debit channel raised by
            ' InsertarCobroResumenes, rolls back and reaches the caller unchanged;
            ' CobrarResumenesDocumentoDomiciliado catches exactly this type.
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If
            ObjResumenes = Nothing
            objFacturacion = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Writes one payment in the caller's transaction: a new header id from the Cobros_Pagos
    ''' sequence, one line per collection row and one link per summary. On the Domiciliacion channel
    ''' it first requires a direct-debit channel for every summary's member at dtFecha and throws a
    ''' BusinessException at the first member without one, before anything is written.
    ''' </summary>
    Private Sub InsertarCobroResumenes(ByVal dTableResumenesCobro As DataTable, ByVal dTableLineasCobro As DataTable, ByVal dbtrans As IDbTransaction, ByVal dtFecha As DateTime, ByVal iIdCanal As Integer, ByVal iIdDelegacion As Integer, ByVal sUsuario As String)
        Dim cmdSelect As IDbCommand
        Dim cmdinsert As IDbCommand
        Dim iIndice As Integer           'Indice del recorrido de los datos
        Dim drowCobro As DataRow
        Dim dTableCanal As DataTable
        Dim dtFechaCobro As DateTime

        Dim iIdCobroPago As Integer
        Try
            Try
                If iIdCanal = ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Domiciliacion AndAlso dTableResumenesCobro.Rows.Count > 0 Then
                    For iIndice = 0 To dTableResumenesCobro.Rows.Count - 1
                        drowCobro = dTableResumenesCobro.Rows(iIndice)

                        dTableCanal = dTableGetCanalPagoCobroEntidad(drowCobro.Item(ID_ENTIDAD_COLEGIADO), 1, "", dtFecha, iIdDelegacion, dbtrans, ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Domiciliacion)

                        If dTableCanal.Rows.Count = 0 Then
                            ' The missing channel is logged with member and delegation before
                            ' throwing, since CobrarResumenesLiquidacion rethrows the
                            ' BusinessException without logging it.
                            Generic.Log.Server.LogServer.SaveErrorInLogFile("No hay canal de pago asociado a domiciliación de liquidaciones para el colegiado " & drowCobro.Item(ID_ENTIDAD_COLEGIADO).ToString & " en la delegacion " & iIdDelegacion.ToString)
                            'No hay pago para esta domiciliación
                            Throw New BusinessException("NoHayCanalPagoDomiciliacionAsociadoLiquidacionesEntidad")
                        End If
                    Next
                End If

                'Obtengo el siguiente ID
                iIdCobroPago = Database.item("DBCentral").Sequences.GetNextSequence(TABLA_COBROS_PAGOS)

                'Recorro las lineas de cobro y creo cada linea
                If dTableLineasCobro.Rows.Count > 0 Then

                    ' Every line is stored with the first line's date: lines dated on two
                    ' different days both get the first one.
                    dtFechaCobro = dTableLineasCobro.Rows(0).Item(FECHA)
                    For iIndice = 0 To dTableLineasCobro.Rows.Count - 1
                        'Creo la Linea
                        drowCobro = dTableLineasCobro.Rows(iIndice)
                        ' This writes into the caller's DataTable, so after the call its rows
                        ' carry the new payment id.
                        drowCobro.Item(ID_COBRO_PAGO) = iIdCobroPago

                        Dim iId_Linea_Cobro_Pago As Integer = iIndice + 1
                        ' Both optional numeric fields go in as null through Number(DBNull.Value);
                        ' the transfer path in InsertarPagosResumenes fills one of them for
                        ' cheques or transfers.
                        cmdinsert = Consultas.dbCmdInsertCobrosPagos(iIdCobroPago, iId_Linea_Cobro_Pago, iIdCanal, drowCobro.Item(CUENTA), dtFechaCobro.ToShortDateString, drowCobro.Item(IMPORTE), "", New Number(DBNull.Value), New Number(DBNull.Value), sUsuario)
                        cmdinsert.Transaction = dbtrans
                        Database.item("DBCentral").ExecuteQuery(cmdinsert)
                    Next
                End If

                'Adjuntar los resumenes TORTAFEN al Cobro
                If dTableResumenesCobro.Rows.Count > 0 Then
                    For iIndice = 0 To dTableResumenesCobro.Rows.Count - 1
                        drowCobro = dTableResumenesCobro.Rows(iIndice)

                        ' Each summary is linked to the single new header, so one payment covers
                        ' the whole set of summaries.
                        cmdinsert = Consultas.dbCmdInsertResumenCobrosPagos(drowCobro.Item(ID_RESUMEN), iIdCobroPago, sUsuario)
                        cmdinsert.Transaction = dbtrans
                        Database.item("DBCentral").ExecuteQuery(cmdinsert)
                    Next
                End If

            Catch ex As BusinessException
                Throw ex
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        Finally
            cmdinsert = Nothing
            cmdSelect = Nothing
            dTableCanal = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Collects external minuta summaries with the same early status check and result shape as
    ''' CobrarResumenesLiquidacion. There is no date restriction, so PodemosCobrar is always True.
    ''' Confirmation uses ConfirmarResumenes with type 1, so no liquidation number or liquidation
    ''' entry is produced. The payment uses channel CanalCobro.CAJA_XUNTA, and fee concepts are
    ''' inserted after the collection entry.
    ''' </summary>
    Public Function CobrarResumenesMinuta(ByVal dtFechaFactura As DateTime, ByVal dTableLineasCobro As DataTable, ByVal dTableResumenesCobro As DataTable, _
                                            ByVal iIdDelegacion As Integer, ByVal sUsuario As String) As DataSet
        Dim cmdSelect As IDbCommand
        Dim dbConnection As IDbConnection
        Dim dbTrans As IDbTransaction
        Dim dsResultado As DataSet
        Dim drowLcobro As DataRow
        Dim podemos_cobrar As Boolean

        Dim i As Integer
        Dim iIdResumen As Integer
        Try
            dsResultado = New DataSet

            ' Comprobar que no han desaparecido los resumenes sobre los que se va a hacer el cobro
            If bComprobarExisteResumenCobroPago(dTableResumenesCobro) = True Then
                If dTableResumenesCobro.Rows.Count > 0 Then

                    ' Uses the external-summary query, the counterpart of the TORTAFEN one; again
                    ' only the first row is checked, since i is 0.
                    cmdSelect = Consultas.dbCmdSelectResumenesExternosGenerados(dTableResumenesCobro.Rows(i)(ID_RESUMEN))
                    Database.item("DBCentral").GetDataSetFromQuery(cmdSelect, dsResultado, "Resumen")
                    If dsResultado.Tables("resumen").Rows(0)("Estatus") <> "P" Then
                        Return dSetGetCobroPagosResumen(dTableResumenesCobro.Rows(i)(ID_RESUMEN))
                    End If
                End If
            End If

            podemos_cobrar = True

            If dTableLineasCobro.Rows.Count > 0 Then
            End If

            If dTableResumenesCobro.Rows.Count > 0 Then
                iIdResumen = dTableResumenesCobro.Rows(0)(ID_RESUMEN)
            End If

            If podemos_cobrar = True Then
                Dim objFacturacion As New Facturacion
                Dim ObjResumenes As New ResumenesEconomicos

                dbTrans = Database.item("DBCentral").OpenTransaction
                dbConnection = dbTrans.Connection

                ' Type 1 skips the numbering branch of ConfirmarResumenes but still sets status C,
                ' the date and the invoice; status Z is set afterwards, as in the liquidation
                ' path.
                ConfirmarResumenes(dTableResumenesCobro, dtFechaFactura, iIdDelegacion, 1, dbTrans, sUsuario)
                InsertarCobroResumenes(dTableResumenesCobro, dTableLineasCobro, dbTrans, dtFechaFactura, CanalCobro.CAJA_XUNTA, iIdDelegacion, sUsuario)
                ObjResumenes.ActualizaEstatusResumenEconomico(dTableResumenesCobro, "Z", dbTrans, sUsuario)
                ObjResumenes.ActualizarEstatusConceptosEconomicos(dTableResumenesCobro, "Z", dbTrans, sUsuario)

                GeneraMovimientosCobroResumenes(dTableResumenesCobro, dTableLineasCobro, dtFechaFactura, iIdDelegacion, dbTrans, sUsuario)
                ' Runs after the accounting entries and inside the same transaction, so a failure
                ' here also undoes the payment and the status changes.
                ObjResumenes.InsertaConceptosHonorariosMinutasCobradas(dTableResumenesCobro, dtFechaFactura, dbTrans, sUsuario)

                dbTrans.Commit()
            End If

            dsResultado = dSetGetCobroPagosResumen(iIdResumen)

            'Añadimos una tabla para saber si se ha podido hacer el cobro o no.
            dsResultado.Tables.Add(New System.Data.DataTable("PodemosCobrar"))
            dsResultado.Tables("PodemosCobrar").Columns.Add("PodemosCobrar", Type.GetType("System.Boolean"))
            drowLcobro = dsResultado.Tables("PodemosCobrar").NewRow

            drowLcobro.Item(0) = podemos_cobrar

            dsResultado.Tables("PodemosCobrar").Rows.Add(drowLcobro)

            Return dsResultado

        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If

        End Try

    End Function

    ''' <summary>
    ''' Confirms liquidation summaries in the caller's transaction when dtFecha is on or after the
    ''' last definitive liquidation date, or falls in the exempted year. Each summary is set to C,
    ''' numbered, invoiced and given a liquidation entry. Returns True when the date passes, even
    ''' with an empty table, and False otherwise without writing anything.
    ''' </summary>
    Public Function ConfirmarResumenesLiquidacion(ByVal dTableResumenes As DataTable, ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer, _
                                            ByRef dbtrans As IDbTransaction, ByVal sUsuario As String) As Boolean
        Dim dtUltimafechaLiq As DateTime
        Dim objFacturacion As Facturacion
        Dim bExisteResumen As Boolean

        Try
            objFacturacion = New Facturacion

            dtUltimafechaLiq = DameUltimaFechaDeLiquidacionDefinitiva(dtFecha, iIdDelegacion)
            ' Example: dtFecha equal to the last definitive liquidation date gives Compare = 0 and
            ' is accepted, matching CobrarResumenesLiquidacion, where only a result below 0
            ' refuses.
            If DateTime.Compare(dtFecha, dtUltimafechaLiq) >= 0 Or dtFecha.Year = 2008 Then
                If dTableResumenes.Rows.Count > 0 Then
                    ConfirmarResumenes(dTableResumenes, dtFecha, iIdDelegacion, 0, dbtrans, sUsuario)

                    GeneraMovimientosLiquidacionResumenes(dTableResumenes, dtFecha, iIdDelegacion, dbtrans, sUsuario)
                End If
                bExisteResumen = True
            End If

            Return bExisteResumen

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objFacturacion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each summary, in the caller's transaction: status C on the summary and its concepts, the
    ''' summary date set to dtFecha, and an invoice in series LC. With iTipoFactura 0 it also draws
    ''' a liquidation number for the date and delegation and stores it on the summary and in the
    ''' caller's row; any other value skips numbering. It returns True after the loop, and every
    ''' failure surfaces as an exception.
    ''' </summary>
    Public Function ConfirmarResumenes(ByVal dTableResumenes As DataTable, ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer, ByVal iTipoFactura As Integer, ByRef dbtrans As IDbTransaction, ByVal sUsuario As String) As Boolean
        ' Se envia el numero de liquidacion (sLiquidacionNumero), aunque no es importante en esta situacion en las siguientes llamadas utilizadas
        ' desde el componente de servicio.
        Dim irow As Integer
        Dim drowResumen As DataRow
        Dim objFacturacion As Facturacion
        Dim ResumenesEconomicos As ResumenesEconomicos
        Dim sLiquidacionNumero As String

        Try
            objFacturacion = New Facturacion
            ResumenesEconomicos = New ResumenesEconomicos

            If dTableResumenes.Rows.Count > 0 Then
                For irow = 0 To dTableResumenes.Rows.Count - 1
                    drowResumen = dTableResumenes.Rows(irow)
                    'Actualizamos el estatus del resumen a Cobrado (C).
                    ResumenesEconomicos.ActualizaEstatusResumenEconomico(drowResumen.Item(ID_RESUMEN), "C", dbtrans, sUsuario)
                    ResumenesEconomicos.ActualizaFechaResumenEconomico(CInt(drowResumen.Item(ID_RESUMEN)), dtFecha.ToShortDateString, sUsuario, dbtrans)

                    ResumenesEconomicos.ActualizarEstatusConceptosEconomicos(drowResumen.Item(ID_RESUMEN), "C", dbtrans, sUsuario)

                    If iTipoFactura = 0 Then
                        ' One number is drawn per summary, in table order, through the same
                        ' transaction as the other writes.
                        sLiquidacionNumero = ResumenesEconomicos.sDameNumLiquidacion(dtFecha.ToShortDateString, iIdDelegacion, False, dbtrans)
                        ResumenesEconomicos.ActualizaLiquidacionNumResumenEconomicoTortafen(drowResumen.Item(ID_RESUMEN), sLiquidacionNumero, sUsuario, dbtrans)
                        ' The caller's table may name the column Resumen_Num or num_liq: if the
                        ' first assignment throws, the second name is tried, and if neither column
                        ' exists the exception reaches the outer handler and is logged.
                        Try
                            drowResumen.Item(RESUMEN_NUM) = sLiquidacionNumero
                        Catch ex As Exception
                            drowResumen.Item("num_liq") = sLiquidacionNumero
                        End Try

                    End If
                    'Realizamos la factura asociada al resumen
                    objFacturacion.GeneraFacturaDeResumen(drowResumen.Item(ID_RESUMEN), SERIE_FACTURAS, iIdDelegacion, dtFecha.ToShortDateString, sUsuario, dbtrans)
                Next
            End If

            Return True

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            objFacturacion = Nothing
            ResumenesEconomicos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pays out summaries in one transaction. InsertarPagosResumenes creates payments for the
    ''' unpaid negative-amount ones; every row of the table, including skipped ones, then gets
    ''' status T with its concepts, and transfer entries are written. After the commit it returns
    ''' the transfers and status-C summaries for dtFecha's day.
    ''' </summary>
    Public Function TransferirResumenesLiquidacion(ByVal dTableResumenes As DataTable, ByVal sCuentaTrans As String, ByVal sCuentaTalon As String, ByVal dtFecha As DateTime, ByVal iNumTalon As Integer, ByVal iIdDelegacion As Integer, ByVal sUsuario As String) As DataSet
        Dim dbTrans As IDbTransaction
        Dim dbConnection As IDbConnection
        Dim drowResumen As DataRow
        Dim dtableCanal As System.Data.DataTable
        Dim ResumenesEconomicos As ResumenesEconomicos
        Dim iIdCobroPagoNew As Integer
        Dim iIdCanal As Integer
        Dim sCuenta As String

        Dim i As Integer

        Try
            ResumenesEconomicos = New ResumenesEconomicos
            dbTrans = Database.item("DBCentral").OpenTransaction
            dbConnection = dbTrans.Connection

            ' Payments go in before the status change to T, so a failure while creating any
            ' payment leaves every summary in its previous status.
            InsertarPagosResumenes(dTableResumenes, sCuentaTrans, sCuentaTalon, dtFecha, iNumTalon, iIdDelegacion, dbTrans, sUsuario)

            ResumenesEconomicos.ActualizaEstatusResumenEconomico(dTableResumenes, "T", dbTrans, sUsuario)
            ResumenesEconomicos.ActualizarEstatusConceptosEconomicos(dTableResumenes, "T", dbTrans, sUsuario)

            GeneraMovimientosTransferenciaResumenes(dTableResumenes, sCuentaTrans, dtFecha, iIdDelegacion, dbTrans, sUsuario)

            dbTrans.Commit()

            ' Passing the same short date as start and end limits the view to that single day; the
            ' strings convert back to DateTime for the parameters.
            Return dSetGetResumenesPagoPendientesYPagadosEntreFechas(dtFecha.ToShortDateString, dtFecha.ToShortDateString, iIdDelegacion)

        Catch ex As Generic.ServiceComponents.BusinessException
            Throw ex
        Catch ex As Generic.Log.LogSavedException
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Throw ex
        Catch ex As Exception
            If Not dbTrans Is Nothing Then dbTrans.Rollback()
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ResumenesEconomicos = Nothing
            If Not dbTrans Is Nothing Then
                Database.item("DBCentral").CloseTransaction(dbTrans)
                Database.item("DBCentral").CloseConnection(dbConnection)
            End If
            ResumenesEconomicos = Nothing
        End Try
    End Function

    ''' <summary>
    ''' For each summary with no linked payment and a negative Importe, creates a one-line payment
    ''' on the member's configured channel and links the summary to it; summaries already linked, or
    ''' with zero or positive amounts, are skipped. A member without a channel aborts the whole
    ''' transfer with a BusinessException, logged here first.
    ''' </summary>
    Private Sub InsertarPagosResumenes(ByVal dTableResumenes As DataTable, ByVal sCuentaTrans As String, ByVal sCuentaTalon As String, ByVal dtFecha As DateTime, ByVal iNumTalon As Integer, ByVal iIdDelegacion As Integer, ByVal dbTrans As IDbTransaction, ByVal sUsuario As String)
        Dim cmdSelect As IDbCommand
        Dim cmdInsert As IDbCommand
        Dim irow As Integer
        Dim drowResumen As DataRow
        Dim dTableCanal As DataTable
        Dim iIdCobroPagoNew As Integer
        Dim iIdCanal As Integer
        Dim sCuenta As String
        Dim iNumTalonSinitializar As Integer
        Try
            Try
                ' Cheque numbers continue from iNumTalon and increase before use: with 100 and
                ' three cheque summaries they are 101, 102 and 103, and summaries on other
                ' channels between them take no number.
                iNumTalonSinitializar = iNumTalon
                ' paso todos los resumenes asociados al pago
                If dTableResumenes.Rows.Count > 0 Then
                    For irow = 0 To dTableResumenes.Rows.Count - 1

                        drowResumen = dTableResumenes.Rows(irow)
                        'if el resumen económico no existe en pago resumen 
                        If bComprobarExisteResumenCobroPago(drowResumen.Item(ID_RESUMEN)) = False Then
                            'Si el importe es negativo es una transferencia inversa a diferencia del cobro efectuado por resumen que es positivo
                            If drowResumen.Item(IMPORTE) < 0 Then
                                iIdCobroPagoNew = Database.item("DBCentral").Sequences.GetNextSequence(TABLA_COBROS_PAGOS)

                                ' The channel is looked up at the summary's own Fecha rather than
                                ' at dtFecha, using the open transaction.
                                dTableCanal = dTableGetCanalPagoCobroEntidad(drowResumen.Item(ID_ENTIDAD_COLEGIADO), 1, "", drowResumen.Item(FECHA), iIdDelegacion, dbTrans)

                                If dTableCanal.Rows.Count = 0 Then
                                    Generic.Log.Server.LogServer.SaveErrorInLogFile("No hay canal de pago asociado a liquidaciones para el colegiado " & drowResumen.Item(ID_ENTIDAD_COLEGIADO).ToString & " en la delegacion " & iIdDelegacion.ToString)

                                    'No hay pago para esta liquidación
                                    Throw New Generic.ServiceComponents.BusinessException("NoHayCanalPagoAsociadoLiquidacionesEntidad")
                                End If

                                iIdCanal = dTableCanal.Rows(0)(CANAL)
                                sCuenta = sCuentaTrans

                                ' The channel decides the two numeric fields: a cheque stores its
                                ' number in the first, a transfer stores 0 in the second, and any
                                ' other channel leaves both null.
                                If iIdCanal = ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Talon Then
                                    iNumTalonSinitializar = iNumTalonSinitializar + 1
                                    iNumTalon = iNumTalonSinitializar
                                    ' The concept text embeds the summary's Resumen_Num, so the
                                    ' caller's rows must carry that column.
                                    cmdInsert = Consultas.dbCmdInsertCobrosPagos(iIdCobroPagoNew, 1, iIdCanal, sCuenta, dtFecha.ToShortDateString, drowResumen.Item(IMPORTE), "Transfer Liq: " & drowResumen.Item(RESUMEN_NUM), New Number(iNumTalon), New Number(DBNull.Value), sUsuario)
                                ElseIf iIdCanal = ComponentesDeServidor.Constantes.iTiposCanalesEconomicos.Transferencia Then
                                    cmdInsert = Consultas.dbCmdInsertCobrosPagos(iIdCobroPagoNew, 1, iIdCanal, sCuenta, dtFecha.ToShortDateString, drowResumen.Item(IMPORTE), "Transfer Liq: " & drowResumen.Item(RESUMEN_NUM), New Number(DBNull.Value), New Number(0), sUsuario)
                                Else
                                    cmdInsert = Consultas.dbCmdInsertCobrosPagos(iIdCobroPagoNew, 1, iIdCanal, sCuenta, dtFecha.ToShortDateString, drowResumen.Item(IMPORTE), "Transfer Liq: " & drowResumen.Item(RESUMEN_NUM), New Number(DBNull.Value), New Number(DBNull.Value), sUsuario)
                                End If


                                cmdInsert.Transaction = dbTrans
                                Database.item("DBCentral").ExecuteQuery(cmdInsert)

                                cmdInsert = Consultas.dbCmdInsertResumenCobrosPagos(drowResumen.Item(ID_RESUMEN), iIdCobroPagoNew, sUsuario)

                                cmdInsert.Transaction = dbTrans
                                Database.item("DBCentral").ExecuteQuery(cmdInsert)
                            End If
                        End If

                    Next
                End If
            Catch ex As Generic.ServiceComponents.BusinessException
                Throw ex
            Catch ex As Generic.Log.LogSavedException
                Throw ex
            Catch ex As Exception
                Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
                Throw New Generic.Log.LogSavedException
            End Try
        Finally
            cmdInsert = Nothing
            cmdSelect = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes one transfer accounting entry per summary and links the returned number to that
    ''' summary with kind T. Entries are produced only when dtFecha is strictly before the
    ''' FechaMaximaCobroCX application setting; from that date on nothing is written.
    ''' </summary>
    Private Sub GeneraMovimientosTransferenciaResumenes(ByVal dTableResumenes As DataTable, ByVal sCuenta As String, ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer, ByVal dbTrans As IDbTransaction, ByVal sUsuario As String)
        Dim dtFechaLimitecx As DateTime
        Dim drowResumen As DataRow
        Dim irow As Integer
        Dim hayeapunte As Integer
        Dim iAsiento As Integer

        Try
            Try
                ' A setting that CDate cannot turn into a date throws, and the inner Catch
                ' substitutes the fixed fallback date.
                dtFechaLimitecx = CDate(ConfigurationSettings.AppSettings("FechaMaximaCobroCX"))
            Catch ex As Exception
                dtFechaLimitecx = "01/01/2008"
            End Try

            ' Example: with the limit on the first day of a year, a transfer dated the day before
            ' still gets entries, while one dated on the limit itself gets none.
            If DateTime.Compare(dtFecha, dtFechaLimitecx) < 0 Then

                '_________________________________________________________________'
                '_ Integracion Contable: Función que genera el array de apuntes _'
                '_________________________________________________________________'
                Dim ProcesaMovimientosContables As New MovimientosContables
                For irow = 0 To dTableResumenes.Rows.Count - 1
                    drowResumen = dTableResumenes.Rows(irow)

                    ' The integer GenerarMovimientosDeTransferencia returns is taken as the entry
                    ' number linked to the summary just below.
                    hayeapunte = ProcesaMovimientosContables.GenerarMovimientosDeTransferencia(drowResumen, sCuenta, dtFecha.ToShortDateString, iIdDelegacion, sUsuario, dbTrans)
                    iAsiento = hayeapunte
                    InsertaResumenAsiento(iAsiento, "T", drowResumen.Item(ID_RESUMEN), dbTrans, sUsuario)

                Next
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Same date gate and per-summary linking as the transfer version, but writes liquidation
    ''' entries with kind L; ConfirmarResumenesLiquidacion is its caller.
    ''' </summary>
    Private Sub GeneraMovimientosLiquidacionResumenes(ByVal dTableResumenes As DataTable, ByVal dtFecha As Date, ByVal iIdDelegacion As Integer, ByVal dbTrans As IDbTransaction, ByVal sUsuario As String)
        Dim dtFechaLimitecx As Date
        Dim drowResumen As DataRow
        Dim irow As Integer
        Dim hayeapunte As Integer
        Dim iAsiento As Integer

        Try
            Try
                dtFechaLimitecx = CDate(ConfigurationSettings.AppSettings("FechaMaximaCobroCX"))
            Catch ex As Exception
                dtFechaLimitecx = "01/01/2008"
            End Try

            If DateTime.Compare(dtFecha, dtFechaLimitecx) < 0 Then

                '_________________________________________________________________'
                '_ Integracion Contable: Función que genera el array de apuntes _'
                '_________________________________________________________________'
                Dim ProcesaMovimientosContables As New MovimientosContables
                For irow = 0 To dTableResumenes.Rows.Count - 1
                    drowResumen = dTableResumenes.Rows(irow)

                    hayeapunte = ProcesaMovimientosContables.GenerarMovimientosDeLiquidacion(drowResumen, dtFecha.ToShortDateString, iIdDelegacion, sUsuario, dbTrans)

                    iAsiento = hayeapunte
                    InsertaResumenAsiento(iAsiento, "L", drowResumen.Item(ID_RESUMEN), dbTrans, sUsuario)

                Next
            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the per-summary generators, makes a single collection entry from all collection lines
    ''' and summaries together, and links that one number to every summary with kind C; the same
    ''' FechaMaximaCobroCX gate applies.
    ''' </summary>
    Private Sub GeneraMovimientosCobroResumenes(ByVal dTableResumenes As DataTable, ByVal dTableLineasCobro As DataTable, ByVal dtFecha As DateTime, ByVal iIdDelegacion As Integer, ByVal dbTrans As IDbTransaction, ByVal sUsuario As String)
        Dim dtFechaLimitecx As DateTime
        Dim i As Integer

        Try

            Try
                dtFechaLimitecx = CDate(ConfigurationSettings.AppSettings("FechaMaximaCobroCX"))
            Catch ex As Exception
                dtFechaLimitecx = "01/01/2008"
            End Try

            ' At or after the limit, no entry is made and no link row is written, while the
            ' payment and status changes made by the caller still commit.
            If DateTime.Compare(dtFecha, dtFechaLimitecx) < 0 Then
                Dim iAsiento As Integer
                '_________________________________________________________________'
                '_ Integracion Contable: Función que genera el array de apuntes _'
                '_________________________________________________________________'
                Dim ProcesaMovimientosContables As New MovimientosContables

                i = ProcesaMovimientosContables.GenerarMovimientosDeCobro(dTableLineasCobro, dTableResumenes, dtFecha.ToShortDateString, iIdDelegacion, sUsuario, dbTrans)
                '_____Inserta_en_Resumen_Movimientos____________________
                iAsiento = i
                InsertaResumenAsiento(iAsiento, "C", dTableResumenes, dbTrans, sUsuario)

            End If

        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Reads two delegation settings, the accounting accounts for transfer credits and for cheque
    ''' credits, each into a table named after its own key.
    ''' </summary>
    Public Function DameCuentasContabilidadAbonos(ByVal iIdDelegacion As Integer) As DataSet
        Dim dsContabilidadAbonos As DataSet
        Dim cmdselect As IDbCommand

        Try
            dsContabilidadAbonos = New DataSet

            cmdselect = Consultas.dbCmdSelectConfiguracionDelegacion(iIdDelegacion, -1, "CuentaContabilidadAbonosTransferencia")
            Database.item("DBCentral").GetDataSetFromQuery(cmdselect, dsContabilidadAbonos, "CuentaContabilidadAbonosTransferencia")
            cmdselect = Consultas.dbCmdSelectConfiguracionDelegacion(iIdDelegacion, -1, "CuentaContabilidadAbonosTalon")
            Database.item("DBCentral").GetDataSetFromQuery(cmdselect, dsContabilidadAbonos, "CuentaContabilidadAbonosTalon")

            Return dsContabilidadAbonos
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdselect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the delegation's CSB credit account setting into a table named after its key.
    ''' </summary>
    Public Function DameCuentaCSBAbonos(ByVal iIdDelegacion As Integer) As DataSet
        Dim dsContabilidadAbonos As DataSet
        Dim cmdselect As IDbCommand

        Try
            dsContabilidadAbonos = New DataSet

            cmdselect = Consultas.dbCmdSelectConfiguracionDelegacion(iIdDelegacion, -1, "CuentaCSBAbonos")
            Database.item("DBCentral").GetDataSetFromQuery(cmdselect, dsContabilidadAbonos, "CuentaCSBAbonos")

            Return dsContabilidadAbonos
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            cmdselect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the empty collection-lines table that CobrarResumenesDocumentoDomiciliado fills. The
    ''' id columns are strings, so the -1 placeholders and the payment id InsertarCobroResumenes
    ''' writes back are held as text. Fecha is DateTime and Importe is Double, so the line amount
    ''' can be summed row by row.
    ''' </summary>
    Private Function CreaTablaLineasCobro() As DataTable
        Try
            Dim dTableLineasCobro As New DataTable

            dTableLineasCobro.TableName = "TablaLineasCobro"
            dTableLineasCobro.Columns.Add(ID_COBRO_PAGO, Type.GetType("System.String"))
            dTableLineasCobro.Columns.Add(ID_RESUMEN, Type.GetType("System.String"))
            dTableLineasCobro.Columns.Add(ID_COBRO_PAGO_LINEA, Type.GetType("System.String"))
            dTableLineasCobro.Columns.Add(CUENTA, Type.GetType("System.String"))
            dTableLineasCobro.Columns.Add(FECHA, Type.GetType("System.DateTime"))
            dTableLineasCobro.Columns.Add(IMPORTE, Type.GetType("System.Double"))

            Return dTableLineasCobro
        Catch ex As Generic.Log.LogSavedException
            Throw ex
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

End Class
