' Writes double-entry accounting movements for settlement summaries, collections and transfers
' into a per-year movements ledger, and reads, re-states or deletes them afterwards. Each public
' Generar… method first reserves one entry (asiento) number, then posts several debit ("D") and
' credit ("H") lines under that number through InsertarMovimientoSinIVA or
' InsertarMovimientoConIVA. Each line also gets its own movement number from a separate counter.
' The ledger name is built the same way everywhere: "MOV000", then the company setting, then a
' year. Generation and deletion run on the caller's IDbTransaction, while the query and
' state-update methods run without one. Every method rethrows LogSavedException unchanged and logs
' any other exception before replacing it with LogSavedException, so each error is written to the
' log once.
Imports System
Imports System.Configuration
Imports System.Data
Imports System.Text
Imports SolteVan.ComponentesDeServicio.Core
Imports SolteVan.ComponentesDeServidor.Helpers
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.ServiceComponents

''' <summary>
''' Holds no instance fields. All shared values are the constants below, and every SQL command comes
''' from Consultas and runs against the "DBCentral" database entry.
''' </summary>
Public Class MovimientosContables

#Region "Constantes"
    ''' <summary>
    ''' Start of every movements-ledger name. The company number from configuration and a four-digit
    ''' year are appended to it.
    ''' </summary>
    Private Const PREFIJO_CUENTA_MOVIMIENTOS As String = "MOV000"
    ''' <summary>
    ''' Transfer state given to every newly inserted movement. It is also the filter for the
    ''' movements still waiting to be exported.
    ''' </summary>
    Private Const ESTADO_TRASPASO_PENDIENTE As String = "P"
    ''' <summary>
    ''' Transfer state used to select movements whose import still has to be checked.
    ''' </summary>
    Private Const ESTADO_TRASPASO_EN_FICHERO As String = "F"
    ''' <summary>
    ''' Account prefix used for a member's current account. It is the final credit of a settlement,
    ''' the debit of a transfer, and the pending account inserted by
    ''' AñadeCuentaCorrientePendienteDeCrearLogic.
    ''' </summary>
    Private Const PREFIJO_CUENTA_CORRIENTE_COLEGIADO As String = "557"
    ''' <summary>
    ''' Account prefix used for a member's transitory account. It is debited at the start of a
    ''' settlement and credited in a collection.
    ''' </summary>
    Private Const PREFIJO_CUENTA_TRANSITORIA_COLEGIADO As String = "556"
    ''' <summary>
    ''' Nine-character template for member accounts. Its length fixes the length of every account
    ''' built by GetCuentaColegiado.
    ''' </summary>
    Private Const CUENTA_CONTABLE_GENERAL As String = "000000000"
    Private Const TEXTO_CUENTA_CORRIENTE_COLEGIADO As String = "Ct.Cor.Col"
    ''' <summary>
    ''' Comments and customer names longer than this are cut to this many characters before
    ''' insertion.
    ''' </summary>
    Private Const ANCHO_MAXIMO_COMENTARIO_CLIENTE As Integer = 50
    Private Const ANCHO_MAXIMO_NIF_CLIENTE As Integer = 9 'Constante del ancho maximo del nif del cliente de contabilidad
    ''' <summary>
    ''' Replaces 1 as the first entry number when the ledger has no entries yet for the branch.
    ''' </summary>
    Private Const NUMERO_PRIMER_ASIENTO As Int32 = 20000
    ''' <summary>
    ''' Prefixed to the description of IVA lines in a settlement. For example, a description
    ''' "Gastos" becomes "IVA Gastos".
    ''' </summary>
    Private Const ENCABEZADO_ASIENTO_IVA As String = "IVA "
#End Region

#Region "Funciones privadas"
    ''' <summary>
    ''' Inserts one movement with empty IVA fields, on the given transaction, under the entry number
    ''' it is given.
    ''' </summary>
    Private Sub InsertarMovimientoSinIVA(ByVal id_delegacion As Integer, ByVal iAsiento As Integer, ByVal dtFecha As Date, ByVal lApunteContable As ApunteContable, ByVal sUsuario As String, ByRef dbTrans As IDbTransaction)
        Try
            Dim dbCmd As IDbCommand
            Dim sCuentaMovimientos As String
            Dim iNumeroApunte As Integer

            ' Example: if the company setting is "7", the name is "MOV0007" followed by the year
            ' of dtFecha. The movement is stored in the ledger of its own date's year, so lines of
            ' one entry with dates in different years go to different ledgers.
            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic.ToString & Year(dtFecha).ToString
            ' The truncation is applied to the object passed in, and the shortened text is then
            ' sent to the insert.
            If lApunteContable.sComentario.Length > ANCHO_MAXIMO_COMENTARIO_CLIENTE Then lApunteContable.sComentario = lApunteContable.sComentario.Substring(0, ANCHO_MAXIMO_COMENTARIO_CLIENTE)
            ' A new movement number is read for every single line, inside the same transaction, so
            ' each line must be inserted before the next number is requested.
            iNumeroApunte = GetNuevoNumeroContadorMov(id_delegacion, dtFecha, dbTrans)
            ' The movement number is sent twice: once as an integer and once as a five-digit
            ' zero-padded text (42 becomes "00042"). The parent reference is sent as DBNull.
            dbCmd = Consultas.dbCmdInsertInsercionMovimientoContable(sCuentaMovimientos, id_delegacion, iNumeroApunte, New Number(System.DBNull.Value), iAsiento, dtFecha, lApunteContable.sSigno, lApunteContable.sCuenta, lApunteContable.dImporte, lApunteContable.sComentario, "", "", "", 0.0, 0.0, 0.0, "", "", ESTADO_TRASPASO_PENDIENTE, iNumeroApunte.ToString("00000"), Now, sUsuario)
            ' Without the transaction the insert would run outside the caller's unit of work and
            ' would not be rolled back with it.
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Same as InsertarMovimientoSinIVA, but also fills the issued/received flag, the NIF, the
    ''' customer name, the series and the invoice number from the IVA record.
    ''' </summary>
    Private Sub InsertarMovimientoConIVA(ByVal id_delegacion As Integer, ByVal iAsiento As Integer, ByVal dtFecha As Date, ByVal tApunteContable As ApunteContable, ByVal tRegistroIva As RegistroIVA, ByVal sUsuario As String, ByRef dbTrans As IDbTransaction)
        Try
            Dim dbCmd As IDbCommand
            Dim sCuentaMovimientos As String
            Dim iNumeroApunte As Integer
            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic.ToString & Year(dtFecha).ToString
            ' The customer name has the same 50-character limit as the comment.
            If tRegistroIva.sNombreClienteProv.Length > ANCHO_MAXIMO_COMENTARIO_CLIENTE Then tRegistroIva.sNombreClienteProv = tRegistroIva.sNombreClienteProv.Substring(0, ANCHO_MAXIMO_COMENTARIO_CLIENTE)
            If tApunteContable.sComentario.Length > ANCHO_MAXIMO_COMENTARIO_CLIENTE Then tApunteContable.sComentario = tApunteContable.sComentario.Substring(0, ANCHO_MAXIMO_COMENTARIO_CLIENTE)

            iNumeroApunte = GetNuevoNumeroContadorMov(id_delegacion, dtFecha, dbTrans)
            ' The three numeric IVA arguments are sent as 0.0. Only the text fields of
            ' tRegistroIva reach the insert.
            dbCmd = Consultas.dbCmdInsertInsercionMovimientoContable(sCuentaMovimientos, id_delegacion, iNumeroApunte, New Number(System.DBNull.Value), iAsiento, dtFecha, tApunteContable.sSigno, tApunteContable.sCuenta, tApunteContable.dImporte, tApunteContable.sComentario, tRegistroIva.sEmitRecib, tRegistroIva.sNifClienteProv, tRegistroIva.sNombreClienteProv, 0.0, 0.0, 0.0, tRegistroIva.sSerie, tRegistroIva.sFacturaRegistro, ESTADO_TRASPASO_PENDIENTE, iNumeroApunte.ToString("00000"), Now, sUsuario)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub

    ''' <summary>
    ''' Returns the "EmpresaContabilidad" application setting. AppSettings returns Nothing when the
    ''' key is absent.
    ''' </summary>
    Private Function GetNumeroEmpresaLogic() As String
        Try
            Return ConfigurationSettings.AppSettings("EmpresaContabilidad")
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Reserves the next entry number for a branch in the ledger of dtfecha's year. It runs on the
    ''' transaction when one is given, or without one when it is Nothing.
    ''' </summary>
    Private Function GetNuevoNumeroAsiento(ByVal id_delegacion As Integer, ByVal dtfecha As Date, ByRef dbtrans As IDbTransaction) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim sCuentaMovimientos As String
            Dim iNumeroAsiento As Integer

            ' The ledger name must match the one used by the inserts, or the number would be read
            ' from a different ledger.
            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic & Year(dtfecha).ToString
            dbCmd = Consultas.dbCmdSelectNuevoAsiento(id_delegacion, sCuentaMovimientos)
            ' The two-argument overload passes Nothing, so this check lets the query run outside a
            ' transaction in that case.
            If Not IsNothing(dbtrans) Then
                dbCmd.Transaction = dbtrans
            End If
            ' The new number is one more than the value the query returns.
            iNumeroAsiento = 1 + Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            ' A result of 1 means the query returned 0, which is taken as an empty ledger.
            ' Example: 0 gives 20000, and 20005 gives 20006.
            If iNumeroAsiento = 1 Then
                iNumeroAsiento = NUMERO_PRIMER_ASIENTO
            End If

            GetNuevoNumeroAsiento = iNumeroAsiento
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Convenience overload for reading an entry number without a transaction. It delegates with
    ''' Nothing.
    ''' </summary>
    Private Function GetNuevoNumeroAsiento(ByVal id_delegacion As Integer, ByVal dtfecha As Date) As Integer
        Try
            Return GetNuevoNumeroAsiento(id_delegacion, dtfecha, Nothing)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Like GetNuevoNumeroAsiento, but reads the per-line movement counter, and it has no 20000
    ''' floor. A result of 0 from the query gives 1.
    ''' </summary>
    Private Function GetNuevoNumeroContadorMov(ByVal id_delegacion As Integer, ByVal dtfecha As Date, ByRef dbTrans As IDbTransaction) As Integer
        Try
            Dim dbCmd As IDbCommand
            Dim sCuentaMovimientos As String
            Dim iNumeroAsiento As Integer

            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic & Year(dtfecha).ToString
            dbCmd = Consultas.dbCmdSelectNuevoContadorMov(id_delegacion, sCuentaMovimientos)
            dbCmd.Transaction = dbTrans
            ' The transaction is always assigned here, so callers must pass an open one or
            ' Nothing.
            iNumeroAsiento = 1 + Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
            Return iNumeroAsiento
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Inserts a pending-to-create record for a member's current account, on the caller's
    ''' transaction, stamped with the current time and user.
    ''' </summary>
    Private Sub AñadeCuentaCorrientePendienteDeCrearLogic(ByVal iIdelegacion As Integer, ByVal id_colegiado As Integer, ByVal susuario As String, ByRef dbTrans As IDbTransaction)
        Try
            Dim dbCmd As IDbCommand
            Dim sCuenta As String
            Dim sTexto As String

            sCuenta = GetCuentaColegiado(id_colegiado, PREFIJO_CUENTA_CORRIENTE_COLEGIADO)
            ' Example: member 42 gets the text "Ct.Cor.Col42" and the account "557000042".
            sTexto = TEXTO_CUENTA_CORRIENTE_COLEGIADO & id_colegiado.ToString
            dbCmd = Consultas.dbCmdInsertInsercionCuentaPendienteLogic(iIdelegacion, sCuenta, sTexto, Now, susuario)
            dbCmd.Transaction = dbTrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
    ''' <summary>
    ''' Builds a nine-character account by putting the prefix on the left, the member id on the
    ''' right, and zeros in between.
    ''' </summary>
    Private Function GetCuentaColegiado(ByVal id_colegiado As Integer, ByVal sPrefijoCuenta As String) As String
        Try
            ' Takes the zeros left over after the prefix. For prefix "557" that is "000000", six
            ' characters.
            Dim NumeroCero As String = CUENTA_CONTABLE_GENERAL.Substring(sPrefijoCuenta.Length)
            Dim sCuenta As String = NumeroCero.Insert(0, sPrefijoCuenta)
            ' Keeps everything except the last n characters, where n is the number of digits in
            ' the id. Example: "557000000" with id 42 keeps "5570000".
            Dim parte_derecha As String = sCuenta.Substring(0, sCuenta.Length - id_colegiado.ToString.Length)
            ' Appends the id. Result for prefix 557 and id 42: "557000042". With a three-digit
            ' prefix, an id of up to six digits leaves the prefix intact. An id longer than nine
            ' digits makes Substring throw, and that error is logged as LogSavedException.
            sCuenta = parte_derecha.Insert(parte_derecha.Length, id_colegiado.ToString)
            Return sCuenta
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Posts the whole settlement of one summary row as one entry and returns its number. The order
    ''' is: debit the transitory account; credit invoice lines with IVA data; credit IVA lines;
    ''' credit positive suplidos; credit TORTAFEN non-billables; and last, credit the current
    ''' account. Every insert uses the caller's transaction.
    ''' </summary>
    Public Function GenerarMovimientosDeLiquidacion(ByVal drowResumen As DataRow, ByVal dtfecha As Date, ByVal iIddelegacion As Integer, ByVal sUsuario As String, ByRef dbTrans As IDbTransaction) As Integer
        Dim dbCmdHonorarios As IDbCommand
        Dim dbCmdFacturas As IDbCommand
        Dim dbCmdApuntes As IDbCommand
        Dim dbCmdNoFacturadosTORTAFEN As IDbCommand
        Dim dbCmdSuplidos As IDbCommand
        Dim dSet As DataSet
        Dim tApunteContable As ApunteContable
        Try
            Dim iNumeroAsiento As Integer
            Dim tRegistroIva As New RegistroIVA
            Dim iPos As Integer

            tApunteContable = New ApunteContable
            dSet = New DataSet
            ' One entry number is reserved up front. Every line below shares it, while each line
            ' gets its own movement number.
            iNumeroAsiento = GetNuevoNumeroAsiento(iIddelegacion, dtfecha, dbTrans)

            ' The summary row must have id_resumen, importe, id_colegiado, and resumen_num or
            ' num_liq. A missing column or a failed conversion ends the whole method with
            ' LogSavedException.
            Dim id_resumen As Integer = drowResumen.Item("id_resumen")

            ' Obtenemos las cuentas de honorarios (cuentas con el caracter=10 en ugcuencaps): cta transitoria de liquidacion colegiado
            dbCmdHonorarios = Consultas.dbCmdSelectConceptosResumen(id_resumen, 10)
            dbCmdHonorarios.Transaction = dbTrans
            ' All result sets are loaded into the same DataSet under different table names, so
            ' each stage reads its own table.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdHonorarios, dSet, "MovimientosHonorariosMinuta")

            ' By default the first debit carries the summary amount as it is.
            tApunteContable.dImporte = drowResumen.Item("importe")
            Dim bEsHonorarios As Boolean = False
            If dSet.Tables("MovimientosHonorariosMinuta").Rows.Count > 0 Then
                'Siempre que haya resumen de honorarios
                bEsHonorarios = True

                'El import debe correponder con el importe de ugcuencaps.importe de las cuentas de honorarios con el caracter 10
                If drowResumen.Item("importe") < 0 Then
                    ' For a negative summary that has fee accounts, the debit uses the negated
                    ' amount of the first fee row. Example: summary -100 with a first fee row of
                    ' 80 gives a debit of -80.
                    tApunteContable.dImporte = -1 * dSet.Tables("MovimientosHonorariosMinuta").Rows(0).Item("importe")
                End If
            End If

            ' Obtenemos el comentario:
            ' Num_liq del resumen
            Try
                ' Reading a missing column from a DataRow throws, so a row without resumen_num
                ' falls back to num_liq for the comment.
                tApunteContable.sComentario = "Liq. resumen:" & drowResumen.Item("resumen_num")
            Catch ex As Exception
                tApunteContable.sComentario = "Liq. resumen:" & drowResumen.Item("num_liq")
            End Try
            ' Debits the member's transitory account. Example: member 42 gives "556000042".
            tApunteContable.sCuenta = GetCuentaColegiado(drowResumen.Item("id_colegiado"), PREFIJO_CUENTA_TRANSITORIA_COLEGIADO)
            tApunteContable.sSigno = "D"

            ' Movimientos asociados a honorarios (no de facturas)
            Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, dtfecha, tApunteContable, sUsuario, dbTrans)

            ' Seleccionamos los movimientos de facturas asociadas y los insertamos
            dbCmdFacturas = Consultas.dbCmdSelectSeleccionarMovimientosDeFactura(id_resumen)
            dbCmdFacturas.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFacturas, dSet, "MovimientosDefacturaIVA")
            ' Reuses the same ApunteContable and RegistroIVA objects for every row. Each field is
            ' reassigned before each insert, so nothing from the previous row leaks into the
            ' values sent.
            For iPos = 0 To dSet.Tables("MovimientosDefacturaIVA").Rows.Count - 1
                With dSet.Tables("MovimientosDefacturaIVA")
                    ' Invoice rows with a zero amount are skipped and post nothing.
                    If .Rows(iPos).Item("importe") <> 0 Then
                        tRegistroIva.sNifClienteProv = .Rows(iPos).Item("NIF")
                        ' A NIF longer than nine characters loses its first character and is cut
                        ' to nine. Example: "ABCDEFGHIJK" becomes "BCDEFGHIJ".
                        If tRegistroIva.sNifClienteProv.Length > ANCHO_MAXIMO_NIF_CLIENTE Then tRegistroIva.sNifClienteProv = tRegistroIva.sNifClienteProv.ToString.Substring(1, ANCHO_MAXIMO_NIF_CLIENTE)
                        tRegistroIva.dBase = .Rows(iPos).Item("Neto") 'En los datos de detalle Gasto se rellena el campo base por un lado y el IVA por otro.

                        tRegistroIva.dCuota = .Rows(iPos).Item("ImporteIva")
                        tRegistroIva.sNombreClienteProv = .Rows(iPos).Item("Nombre")
                        tRegistroIva.sSerie = .Rows(iPos).Item("Serie")
                        tRegistroIva.dPorcenIva = .Rows(iPos).Item("tipoIVA")
                        ' Takes characters 3 to 9 of the invoice number, so Num_Factura must be at
                        ' least nine characters long or Substring throws.
                        tRegistroIva.sFacturaRegistro = CStr(.Rows(iPos).Item("Num_Factura")).Substring(2, 7)
                        tRegistroIva.sEmitRecib = "E"
                        tApunteContable.sComentario = .Rows(iPos).Item("Descripcion")
                        tApunteContable.dImporte = .Rows(iPos).Item("importe")
                        ' Replaces characters 6 and 7 of the account with the processing and
                        ' economic branch codes. Example: "700000001" with "1" and "2" gives
                        ' "70000" + "1" + "2" + "01" = "700001201". The account must have at least
                        ' seven characters.
                        tApunteContable.sCuenta = CStr(.Rows(iPos).Item("NumCuenta")).Substring(0, 5) & CStr(.Rows(iPos).Item("Delegacion_Tramite")) _
                                                & CStr(.Rows(iPos).Item("Delegacion_Economica")) & CStr(.Rows(iPos).Item("NumCuenta")).Substring(7)
                        tApunteContable.sSigno = "H"
                        ' Each credit is dated with its own row's Fecha, not dtfecha, which also
                        ' decides the ledger year it is stored in.
                        Me.InsertarMovimientoConIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos).Item("Fecha"), tApunteContable, tRegistroIva, sUsuario, dbTrans)
                    End If
                End With
            Next

            ' Seleccionamos loa movimientos (apuntes) asociados a las facturas
            dbCmdApuntes = Consultas.dbCmdSelectSeleccionarMovimientosApunte(id_resumen)
            dbCmdApuntes.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdApuntes, dSet, "MovimientosApuntesFacturaMovimientosIVA")
            For iPos = 0 To dSet.Tables("MovimientosApuntesFacturaMovimientosIVA").Rows.Count - 1
                With dSet.Tables("MovimientosApuntesFacturaMovimientosIVA")
                    ' Only rows with a non-zero Iva amount post a line. The amount posted is the
                    ' IVA itself.
                    If .Rows(iPos).Item("Iva") <> 0 Then
                        tApunteContable.dImporte = .Rows(iPos).Item("Iva")
                        tApunteContable.sComentario = ENCABEZADO_ASIENTO_IVA & .Rows(iPos).Item("Descripcion")
                        ' Same branch-code splice as the invoice lines, applied to NumCuentaIva.
                        tApunteContable.sCuenta = CStr(.Rows(iPos).Item("NumCuentaIva")).Substring(0, 5) & CStr(.Rows(iPos).Item("Delegacion_Tramite")) _
                                                & CStr(.Rows(iPos).Item("Delegacion_Economica")) & CStr(.Rows(iPos).Item("NumCuentaIva")).Substring(7)
                        tApunteContable.sSigno = "H"
                        Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos).Item("Fecha"), tApunteContable, sUsuario, dbTrans)
                    End If
                End With
            Next

            ' Suplidos
            ' Observaciones:
            '   - Solo se buscan suplidos en ugcuencaps (cuentas que estan asociadas a resumen auxiliar y por tanto a una factura (netGrup y terminal facturado)
            '   - Solo se buscan lineas de suplidos si existen lineas en el resumen de hono que tengan el campo mbase=0 y tengan facturas asociadas mediante golresp del tipo 'SUP'
            '     Dado que todos los importes de los resumenes de transporte+suplidos obligatoriamente estan asociados a suplidos (a excepcion de los 1.Anulos, que no se seleccionan
            '     por el filtro previo) es una condicion que se cumplira siempre. De esta formase recupera el suplido que se asoicio  a la factura

            dbCmdSuplidos = Consultas.dbCmdSelectSeleccionarMovimientosSuplidos(id_resumen)
            dbCmdSuplidos.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSuplidos, dSet, "MovimientosSuplidos")
            ' Only suplidos with a positive amount are posted. Zero and negative rows are skipped.
            For iPos = 0 To dSet.Tables("MovimientosSuplidos").Rows.Count - 1
                With dSet.Tables("MovimientosSuplidos")
                    ' The column is read here as "Importe" and below as "importe". DataRow column
                    ' lookup ignores case when the names are otherwise unique.
                    If .Rows(iPos).Item("Importe") > 0 Then
                        tApunteContable.dImporte = .Rows(iPos).Item("importe")
                        tApunteContable.sComentario = .Rows(iPos).Item("Descripcion")
                        tApunteContable.sCuenta = .Rows(iPos).Item("NumCuenta")
                        ' An account containing "*" is a prefix template. The stars are removed,
                        ' and the rest is used as the prefix for this member's account. Example:
                        ' "556*" for member 42 gives "556000042".
                        If InStr(.Rows(iPos).Item("NumCuenta"), "*") > 0 Then tApunteContable.sCuenta = GetCuentaColegiado(drowResumen.Item("Id_colegiado"), CStr(.Rows(iPos).Item("NumCuenta")).Replace("*", "").Trim())

                        tApunteContable.sSigno = "H"
                        Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos).Item("Fecha"), tApunteContable, sUsuario, dbTrans)
                    End If
                End With
            Next

            ' No facturables: Solo para TORTAFEN (Tambien solo estan ligadas a resumen auxiliar)
            dbCmdNoFacturadosTORTAFEN = Consultas.dbCmdSelectSeleccionarMovimientosNoFacturablesTORTAFEN(id_resumen)
            dbCmdNoFacturadosTORTAFEN.Transaction = dbTrans
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmdNoFacturadosTORTAFEN, dSet, "MovimientosApuntesNoFacturablesTORTAFEN")
            ' Unlike the other stages, every non-billable row is posted, with no check on the
            ' amount.
            For iPos = 0 To dSet.Tables("MovimientosApuntesNoFacturablesTORTAFEN").Rows.Count - 1
                With dSet.Tables("MovimientosApuntesNoFacturablesTORTAFEN")
                    tApunteContable.dImporte = .Rows(iPos).Item("Importe")
                    tApunteContable.sComentario = .Rows(iPos).Item("Descripcion")
                    tApunteContable.sCuenta = .Rows(iPos).Item("NumCuenta")
                    If InStr(.Rows(iPos).Item("NumCuenta"), "*") > 0 Then tApunteContable.sCuenta = GetCuentaColegiado(drowResumen.Item("Id_colegiado"), CStr(.Rows(iPos).Item("NumCuenta")).Replace("*", "").Trim())
                    tApunteContable.sSigno = "H"
                    Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos).Item("Fecha"), tApunteContable, sUsuario, dbTrans)
                End With
            Next

            ' The closing credit is 0 unless the summary has fee accounts and a negative amount.
            tApunteContable.dImporte = 0
            If bEsHonorarios Then
                'El import debe correponder con el importe de ugtipores.Importe de las cuentas de honorarios 
                If drowResumen.Item("importe") < 0 Then
                    ' Example: a summary amount of -100 with fee accounts gives a closing credit
                    ' of 100.
                    tApunteContable.dImporte = -1 * drowResumen.Item("importe")
                End If
            End If
            ' Obtenemos el comentario:
            ' Num_liq del resumen
            Try
                tApunteContable.sComentario = "Liq. resumen:" & drowResumen.Item("resumen_num")
            Catch ex As Exception
                tApunteContable.sComentario = "Liq. resumen:" & drowResumen.Item("num_liq")
            End Try
            ' Credits the member's current account. Example: member 42 gives "557000042".
            tApunteContable.sCuenta = GetCuentaColegiado(drowResumen.Item("Id_colegiado"), PREFIJO_CUENTA_CORRIENTE_COLEGIADO)
            tApunteContable.sSigno = "H"
            Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, dtfecha, tApunteContable, sUsuario, dbTrans)

            Return iNumeroAsiento
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet = Nothing
            tApunteContable = Nothing
            dbCmdHonorarios = Nothing
            dbCmdFacturas = Nothing
            dbCmdApuntes = Nothing
            dbCmdNoFacturadosTORTAFEN = Nothing
            dbCmdSuplidos = Nothing
            dSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same settlement sequence as the DataRow overload, repeated for every row of the table. All
    ''' summaries share the single entry number reserved before the loop, and the method returns it.
    ''' An empty table still reserves and returns a number without inserting anything.
    ''' </summary>
    Public Function GenerarMovimientosDeLiquidacion(ByVal dTableResumenes As DataTable, ByVal dtfecha As Date, ByVal iIddelegacion As Integer, ByVal sUsuario As String, ByRef dbTrans As IDbTransaction) As Integer
        Dim dbCmdHonorarios As IDbCommand
        Dim dbCmdFacturas As IDbCommand
        Dim dbCmdApuntes As IDbCommand
        Dim dbCmdNoFacturadosTORTAFEN As IDbCommand
        Dim dbCmdSuplidos As IDbCommand
        Dim dSet As DataSet
        Dim tApunteContable As ApunteContable
        Try
            Dim iNumeroAsiento As Integer
            Dim tRegistroIva As New RegistroIVA
            Dim iPos As Integer
            Dim iPos2 As Integer

            tApunteContable = New ApunteContable
            ' The entry number is reserved once for the whole batch, not per summary.
            iNumeroAsiento = GetNuevoNumeroAsiento(iIddelegacion, dtfecha, dbTrans)

            For iPos = 0 To dTableResumenes.Rows.Count - 1
                ' A new DataSet for each summary keeps rows loaded for the previous summary out of
                ' this one's tables.
                dSet = New DataSet
                Dim id_resumen As Integer = dTableResumenes.Rows(iPos).Item("id_resumen")

                ' Obtenemos las cuentas de honorarios (cuentas con el caracter=10 en ugcuencaps): cta transitoria de liquidacion colegiado
                dbCmdHonorarios = Consultas.dbCmdSelectConceptosResumen(id_resumen, 10)
                dbCmdHonorarios.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdHonorarios, dSet, "MovimientosHonorariosMinuta")

                tApunteContable.dImporte = dTableResumenes.Rows(iPos).Item("importe")
                Dim bEsHonorarios As Boolean = False
                If dSet.Tables("MovimientosHonorariosMinuta").Rows.Count > 0 Then
                    'Siempre que haya resumen de honorarios
                    bEsHonorarios = True

                    'El import debe correponder con el importe de ugcuencaps.importe de las cuentas de honorarios con el caracter 10
                    If dTableResumenes.Rows(iPos).Item("importe") < 0 Then
                        ' Same sign rule as the single-row overload: a negative summary with fee
                        ' accounts debits the negated first fee amount.
                        tApunteContable.dImporte = -1 * dSet.Tables("MovimientosHonorariosMinuta").Rows(0).Item("importe")
                    End If
                End If

                ' Obtenemos el comentario:
                ' Num_liq del resumen
                Try
                    tApunteContable.sComentario = "Liq. resumen:" & dTableResumenes.Rows(iPos).Item("resumen_num")
                Catch ex As Exception
                    tApunteContable.sComentario = "Liq. resumen:" & dTableResumenes.Rows(iPos).Item("num_liq")
                End Try
                tApunteContable.sCuenta = GetCuentaColegiado(dTableResumenes.Rows(iPos).Item("id_colegiado"), PREFIJO_CUENTA_TRANSITORIA_COLEGIADO)
                tApunteContable.sSigno = "D"

                ' Movimientos asociados a honorarios (no de facturas)
                Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, dtfecha, tApunteContable, sUsuario, dbTrans)

                ' Seleccionamos los movimientos de facturas asociadas y los insertamos
                dbCmdFacturas = Consultas.dbCmdSelectSeleccionarMovimientosDeFactura(id_resumen)
                dbCmdFacturas.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFacturas, dSet, "MovimientosDefacturaIVA")
                ' The inner index iPos2 walks the detail rows, while iPos still points to the
                ' current summary for the member id and amounts.
                For iPos2 = 0 To dSet.Tables("MovimientosDefacturaIVA").Rows.Count - 1
                    With dSet.Tables("MovimientosDefacturaIVA")
                        If .Rows(iPos2).Item("importe") <> 0 Then
                            tRegistroIva.sNifClienteProv = .Rows(iPos2).Item("NIF")
                            If tRegistroIva.sNifClienteProv.Length > ANCHO_MAXIMO_NIF_CLIENTE Then tRegistroIva.sNifClienteProv = tRegistroIva.sNifClienteProv.ToString.Substring(1, ANCHO_MAXIMO_NIF_CLIENTE)
                            tRegistroIva.dBase = .Rows(iPos2).Item("Neto") 'En los datos de detalle Gasto se rellena el campo base por un lado y el IVA por otro.
                            tRegistroIva.dCuota = .Rows(iPos2).Item("ImporteIva")
                            tRegistroIva.sNombreClienteProv = .Rows(iPos2).Item("Nombre")
                            tRegistroIva.sSerie = .Rows(iPos2).Item("Serie")
                            tRegistroIva.dPorcenIva = .Rows(iPos2).Item("tipoIVA")
                            tRegistroIva.sFacturaRegistro = CStr(.Rows(iPos2).Item("Num_Factura")).Substring(2, 7)
                            tRegistroIva.sEmitRecib = "E"
                            tApunteContable.sComentario = .Rows(iPos2).Item("Descripcion")
                            tApunteContable.dImporte = .Rows(iPos2).Item("importe")
                            tApunteContable.sCuenta = CStr(.Rows(iPos2).Item("NumCuenta")).Substring(0, 5) & CStr(.Rows(iPos2).Item("Delegacion_Tramite")) _
                                                    & CStr(.Rows(iPos2).Item("Delegacion_Economica")) & CStr(.Rows(iPos2).Item("NumCuenta")).Substring(7)
                            tApunteContable.sSigno = "H"
                            Me.InsertarMovimientoConIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos2).Item("Fecha"), tApunteContable, tRegistroIva, sUsuario, dbTrans)
                        End If
                    End With
                Next

                ' Seleccionamos loa movimientos (apuntes) asociados a las facturas
                dbCmdApuntes = Consultas.dbCmdSelectSeleccionarMovimientosApunte(id_resumen)
                dbCmdApuntes.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdApuntes, dSet, "MovimientosApuntesFacturaMovimientosIVA")
                For iPos2 = 0 To dSet.Tables("MovimientosApuntesFacturaMovimientosIVA").Rows.Count - 1
                    With dSet.Tables("MovimientosApuntesFacturaMovimientosIVA")
                        If .Rows(iPos2).Item("Iva") <> 0 Then
                            tApunteContable.dImporte = .Rows(iPos2).Item("Iva")
                            tApunteContable.sComentario = ENCABEZADO_ASIENTO_IVA & .Rows(iPos2).Item("Descripcion")
                            tApunteContable.sCuenta = CStr(.Rows(iPos2).Item("NumCuentaIva")).Substring(0, 5) & CStr(.Rows(iPos2).Item("Delegacion_Tramite")) _
                                                    & CStr(.Rows(iPos2).Item("Delegacion_Economica")) & CStr(.Rows(iPos2).Item("NumCuentaIva")).Substring(7)
                            tApunteContable.sSigno = "H"
                            Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos2).Item("Fecha"), tApunteContable, sUsuario, dbTrans)
                        End If
                    End With
                Next

                ' Suplidos
                ' Observaciones:
                '   - Solo se buscan suplidos en ugcuencaps (cuentas que estan asociadas a resumen auxiliar y por tanto a una factura (netGrup y terminal facturado)
                '   - Solo se buscan lineas de suplidos si existen lineas en el resumen de hono que tengan el campo mbase=0 y tengan facturas asociadas mediante golresp del tipo 'SUP'
                '     Dado que todos los importes de los resumenes de transporte+suplidos obligatoriamente estan asociados a suplidos (a excepcion de los 1.Anulos, que no se seleccionan
                '     por el filtro previo) es una condicion que se cumplira siempre. De esta formase recupera el suplido que se asoicio  a la factura

                dbCmdSuplidos = Consultas.dbCmdSelectSeleccionarMovimientosSuplidos(id_resumen)
                dbCmdSuplidos.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSuplidos, dSet, "MovimientosSuplidos")
                For iPos2 = 0 To dSet.Tables("MovimientosSuplidos").Rows.Count - 1
                    With dSet.Tables("MovimientosSuplidos")
                        If .Rows(iPos2).Item("Importe") > 0 Then
                            tApunteContable.dImporte = .Rows(iPos2).Item("importe")
                            tApunteContable.sComentario = .Rows(iPos2).Item("Descripcion")
                            tApunteContable.sCuenta = .Rows(iPos2).Item("NumCuenta")
                            ' The member id comes from the outer summary row, so a "*" template
                            ' resolves to that summary's member.
                            If InStr(.Rows(iPos2).Item("NumCuenta"), "*") > 0 Then tApunteContable.sCuenta = GetCuentaColegiado(dTableResumenes.Rows(iPos).Item("Id_colegiado"), CStr(.Rows(iPos2).Item("NumCuenta")).Replace("*", "").Trim())

                            tApunteContable.sSigno = "H"
                            Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos2).Item("Fecha"), tApunteContable, sUsuario, dbTrans)
                        End If
                    End With
                Next

                ' No facturables: Solo para TORTAFEN (Tambien solo estan ligadas a resumen auxiliar)
                dbCmdNoFacturadosTORTAFEN = Consultas.dbCmdSelectSeleccionarMovimientosNoFacturablesTORTAFEN(id_resumen)
                dbCmdNoFacturadosTORTAFEN.Transaction = dbTrans
                Database.Item("DBCentral").GetDataSetFromQuery(dbCmdNoFacturadosTORTAFEN, dSet, "MovimientosApuntesNoFacturablesTORTAFEN")
                For iPos2 = 0 To dSet.Tables("MovimientosApuntesNoFacturablesTORTAFEN").Rows.Count - 1
                    With dSet.Tables("MovimientosApuntesNoFacturablesTORTAFEN")
                        tApunteContable.dImporte = .Rows(iPos2).Item("Importe")
                        tApunteContable.sComentario = .Rows(iPos2).Item("Descripcion")
                        tApunteContable.sCuenta = .Rows(iPos2).Item("NumCuenta")
                        If InStr(.Rows(iPos2).Item("NumCuenta"), "*") > 0 Then tApunteContable.sCuenta = GetCuentaColegiado(dTableResumenes.Rows(iPos).Item("Id_colegiado"), CStr(.Rows(iPos2).Item("NumCuenta")).Replace("*", "").Trim())
                        tApunteContable.sSigno = "H"
                        Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, .Rows(iPos2).Item("Fecha"), tApunteContable, sUsuario, dbTrans)
                    End With
                Next

                ' The closing credit is reset for every summary, so each summary's rule applies
                ' only to its own line.
                tApunteContable.dImporte = 0
                If bEsHonorarios Then
                    'El import debe correponder con el importe de ugtipores.Importe de las cuentas de honorarios 
                    If dTableResumenes.Rows(iPos).Item("importe") < 0 Then
                        tApunteContable.dImporte = -1 * dTableResumenes.Rows(iPos).Item("importe")
                    End If
                End If
                ' Obtenemos el comentario:
                ' Num_liq del resumen
                Try
                    tApunteContable.sComentario = "Liq. resumen:" & dTableResumenes.Rows(iPos).Item("resumen_num")
                Catch ex As Exception
                    tApunteContable.sComentario = "Liq. resumen:" & dTableResumenes.Rows(iPos).Item("num_liq")
                End Try

                tApunteContable.sCuenta = GetCuentaColegiado(dTableResumenes.Rows(iPos).Item("Id_colegiado"), PREFIJO_CUENTA_CORRIENTE_COLEGIADO)
                tApunteContable.sSigno = "H"
                Me.InsertarMovimientoSinIVA(iIddelegacion, iNumeroAsiento, dtfecha, tApunteContable, sUsuario, dbTrans)
            Next

            Return iNumeroAsiento
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            dSet = Nothing
            tApunteContable = Nothing
            dbCmdHonorarios = Nothing
            dbCmdFacturas = Nothing
            dbCmdApuntes = Nothing
            dbCmdNoFacturadosTORTAFEN = Nothing
            dbCmdSuplidos = Nothing
            dSet = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts a collection as one entry and returns its number. Each collection row debits its own
    ''' Cuenta with its Importe, then each summary row credits the member's transitory account with
    ''' its Importe. The totals of the two tables are not compared.
    ''' </summary>
    Public Function GenerarMovimientosDeCobro(ByVal dTableCobros As DataTable, ByVal dTableResumenes As DataTable, ByVal dtFecha As Date, ByVal id_delegacion As Integer, ByVal susuario As String, ByRef dbTrans As IDbTransaction) As Integer
        Dim tApunteContable As ApunteContable
        Try
            Dim iPos As Integer
            Dim iNumeroAsiento As Integer

            ' The entry number is read on the caller's transaction, the same one the inserts use.
            iNumeroAsiento = GetNuevoNumeroAsiento(id_delegacion, dtFecha, dbTrans)
            tApunteContable = New ApunteContable
            ' Rows need Importe and Cuenta. The comment is the fixed text "Cobro: " with no
            ' reference added.
            For iPos = 0 To dTableCobros.Rows.Count - 1
                tApunteContable.dImporte = dTableCobros.Rows(iPos).Item("Importe")
                tApunteContable.sComentario = "Cobro: "
                tApunteContable.sSigno = "D"
                tApunteContable.sCuenta = dTableCobros.Rows(iPos).Item("Cuenta")

                Me.InsertarMovimientoSinIVA(id_delegacion, iNumeroAsiento, dtFecha, tApunteContable, susuario, dbTrans)
            Next

            ' Rows need Importe and Id_colegiado. The credit goes to the 556 account. Example:
            ' member 42 gives "556000042".
            For iPos = 0 To dTableResumenes.Rows.Count - 1
                tApunteContable.dImporte = dTableResumenes.Rows(iPos).Item("Importe")
                tApunteContable.sComentario = "Liq: "
                tApunteContable.sSigno = "H"
                tApunteContable.sCuenta = GetCuentaColegiado(dTableResumenes.Rows(iPos).Item("Id_colegiado"), PREFIJO_CUENTA_TRANSITORIA_COLEGIADO)
                Me.InsertarMovimientoSinIVA(id_delegacion, iNumeroAsiento, dtFecha, tApunteContable, susuario, dbTrans)
            Next

            Return iNumeroAsiento

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            tApunteContable = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Posts a two-line transfer entry for one summary: debit the member's current account and
    ''' credit the given sCuenta, both with the absolute summary amount. Returns the entry number.
    ''' </summary>
    Public Function GenerarMovimientosDeTransferencia(ByVal drowResumen As DataRow, ByVal sCuenta As String, ByVal dtFecha As Date, ByVal id_delegacion As Integer, ByVal susuario As String, ByRef dbTrans As IDbTransaction) As Integer
        Dim tApunteContable As ApunteContable
        Try
            Dim iNumeroAsiento As Integer

            iNumeroAsiento = GetNuevoNumeroAsiento(id_delegacion, dtFecha, dbTrans)
            tApunteContable = New ApunteContable

            ' The sign is dropped. Example: -250 and 250 both post 250, so the two lines always
            ' balance.
            If drowResumen.Item("Importe") < 0 Then
                tApunteContable.dImporte = -1 * drowResumen.Item("Importe")
            Else
                tApunteContable.dImporte = drowResumen.Item("Importe")
            End If

            tApunteContable.sComentario = "Transfer Liq: " & drowResumen.Item("Resumen_Num")
            tApunteContable.sSigno = "D"
            ' The row must have Resumen_Num. Unlike the settlement methods, there is no fallback
            ' to num_liq.
            tApunteContable.sCuenta = GetCuentaColegiado(drowResumen.Item("Id_colegiado"), PREFIJO_CUENTA_CORRIENTE_COLEGIADO)
            Me.InsertarMovimientoSinIVA(id_delegacion, iNumeroAsiento, dtFecha, tApunteContable, susuario, dbTrans)

            If drowResumen.Item("Importe") < 0 Then
                tApunteContable.dImporte = -1 * drowResumen.Item("Importe")
            Else
                tApunteContable.dImporte = drowResumen.Item("Importe")
            End If

            tApunteContable.sComentario = "Transfer Liq: " & drowResumen.Item("Resumen_Num")
            tApunteContable.sSigno = "H"
            ' The credit account is used exactly as passed, with no prefix or branch codes added.
            tApunteContable.sCuenta = sCuenta
            Me.InsertarMovimientoSinIVA(id_delegacion, iNumeroAsiento, dtFecha, tApunteContable, susuario, dbTrans)

            Return iNumeroAsiento
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            tApunteContable = Nothing
        End Try
    End Function
    Public Sub GenerarMovimientosDeCobroAnulado(ByVal dTableResumenes As DataTable, ByRef dbTrans As IDbTransaction)
        Try
            Dim iPos As Integer

            For iPos = 0 To dTableResumenes.Rows.Count - 1
            Next
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Sub
#End Region

#Region "Funciones de acceso para toda la aplicacion"
    ''' <summary>
    ''' Looks up the member id linked to an accounting entity with a scalar query. It runs without a
    ''' transaction.
    ''' </summary>
    Public Function GetIdColegiadoFromIdEntidadContable(ByVal iIdentidad As Integer) As Integer
        Try
            Dim dbCmd As IDbCommand

            dbCmd = Consultas.dbCmdSelectColegiadoFromEntidad(iIdentidad)
            GetIdColegiadoFromIdEntidadContable = Database.Item("DBCentral").GetScalarFromQuery(dbCmd)
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Loads the movements of one year and branch that are still in the pending state ("P") into
    ''' the table "MovimientosPendientes".
    ''' </summary>
    Public Function dSetGetMovimientosContablesPendientesExportar(ByVal iAno As Integer, ByVal idIdelegacion As Integer) As DataSet
        Try
            Dim dbCmd As IDbCommand
            Dim dSet As DataSet
            Dim sCuentaMovimientos As String

            ' Here the year comes from the iAno parameter, not from a date. It must match the year
            ' of the movement dates for the same ledger to be read.
            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic().ToString & iAno.ToString
            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectModeloMovimientosPendientesExportar(sCuentaMovimientos, ESTADO_TRASPASO_PENDIENTE, idIdelegacion)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "MovimientosPendientes")
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Loads the movements in the in-file state ("F") for one year and branch. It uses the same
    ''' table name, "MovimientosPendientes", as the pending query.
    ''' </summary>
    Public Function dSetGetMovimientosContablesVerificarImportacion(ByVal iAno As Integer, ByVal idIdelegacion As Integer) As DataSet
        Try
            Dim dbCmd As IDbCommand
            Dim dSet As DataSet
            Dim sCuentaMovimientos As String

            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic().ToString & iAno.ToString
            dSet = New DataSet
            dbCmd = Consultas.dbCmdSelectMovimientosAVerificarImportacion(sCuentaMovimientos, ESTADO_TRASPASO_EN_FICHERO, idIdelegacion)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "MovimientosPendientes")
            Return dSet
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Sets state sEstado on the documents listed in the first column of the first table. It passes
    ''' an empty previous state, runs without a transaction, and does nothing when the table has no
    ''' rows.
    ''' </summary>
    Public Function ActualizaEstadoDocumentos(ByVal dSetDocumentos As DataSet, ByVal sEstado As String, ByVal iano As Integer, ByVal iIdDelegacion As Integer)
        Try
            Dim dbCmd As IDbCommand
            Dim sCuentaMovimientos As String
            Dim sb As StringBuilder

            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic.ToString & iano.ToString


            'Cargar string sDocumentos
            If dSetDocumentos.Tables(0).Rows.Count > 0 Then
                Dim iPos As Integer

                sb = New StringBuilder
                ' Builds a quoted, comma-separated list and doubles any single quote. Example: the
                ' values "00001" and "O'X" become "('00001','O''X')".
                For iPos = 0 To dSetDocumentos.Tables(0).Rows.Count - 1
                    sb.Append("'")
                    sb.Append(Convert.ToString(dSetDocumentos.Tables(0).Rows(iPos)(0)).Replace("'", "''"))
                    sb.Append("'")
                    sb.Append(",")
                Next

                ' The parentheses are added after the loop, and the trailing comma is removed.
                ' This is safe because the row count was checked above, so there is at least one
                ' comma.
                sb.Insert(0, "(")
                sb.Remove(sb.Length - 1, 1)
                sb.Append(")")

                ' The list is passed as a ready-made text fragment, together with the ledger name,
                ' the new state and the branch.
                dbCmd = Consultas.dbCmdUpdateEstadoDocumentos(sCuentaMovimientos, sEstado, "", iIdDelegacion, sb.ToString)
                Database.Item("DBCentral").ExecuteQuery(dbCmd)
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Changes state sEstadoAnterior to sEstado in a year's ledger for a branch, with an empty
    ''' document list. It runs without a transaction.
    ''' </summary>
    Public Function ActualizaEstadoDocumentos(ByVal sEstado As String, ByVal sEstadoAnterior As String, ByVal iano As Integer, ByVal iIdDelegacion As Integer)
        Try
            Dim dbCmd As IDbCommand
            Dim sCuentaMovimientos As String

            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic.ToString & iano.ToString
            dbCmd = Consultas.dbCmdUpdateEstadoDocumentos(sCuentaMovimientos, sEstado, sEstadoAnterior, iIdDelegacion, "")
            Database.Item("DBCentral").ExecuteQuery(dbCmd)
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Collects everything about one summary's entries into a single DataSet: its type, the
    ''' generated collection summaries, and the collection ("C") and settlement ("L") entries.
    ''' </summary>
    Public Function dsetGetResumenAsientos(ByVal iIdResumen As Integer) As DataSet
        Try
            Dim dbCmd As IDbCommand

            Dim dSet As New DataSet
            Dim sCuentaMovimientos As String
            Dim dtFecha As Date
            dbCmd = Consultas.dbCmdSelectCaracterResumen(iIdResumen)
            ' Row 0 of "TIPO_RESUMEN" is read below, so the summary must exist or the lookup
            ' throws and is logged.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "TIPO_RESUMEN")
            ' A non-null ID_RESUMEN_TORTAFEN selects the TORTAFEN summary query; otherwise the
            ' external one is used.
            If Not IsDBNull(dSet.Tables("TIPO_RESUMEN").Rows(0).Item("ID_RESUMEN_TORTAFEN")) Then
                dbCmd = Consultas.dbCmdSelectResumenesTORTAFENGenerados(iIdResumen)
            Else
                dbCmd = Consultas.dbCmdSelectResumenesExternosGenerados(iIdResumen)
            End If
            ' The first row's FECHA decides which year's ledger is searched.
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "RESUMENES_COBRO")
            ' With no rows, dtFecha keeps the default Date value, whose year is 1, so the ledger
            ' name ends in "1".
            If dSet.Tables("RESUMENES_COBRO").Rows.Count > 0 Then
                dtFecha = dSet.Tables("RESUMENES_COBRO").Rows(0).Item("FECHA")
            End If
            'COBRO
            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic & Year(dtFecha).ToString
            ' The same ledger name is used for both queries. The result tables are "ASIENTO_COBRO"
            ' and "ASIENTO_LIQUIDACION".
            dbCmd = Consultas.dbCmdSelectResumenAsiento(iIdResumen, "C", sCuentaMovimientos)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "ASIENTO_COBRO")
            dbCmd = Consultas.dbCmdSelectResumenAsiento(iIdResumen, "L", sCuentaMovimientos)
            Database.Item("DBCentral").GetDataSetFromQuery(dbCmd, dSet, "ASIENTO_LIQUIDACION")
            Return dSet
        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
    ''' <summary>
    ''' Deletes a collection's movements for a branch on the given transaction. dtfecha must fall in
    ''' the same year as the movements, because only that year's ledger is searched.
    ''' </summary>
    Public Function EliminaMovimientosCobro(ByVal dbtrans As IDbTransaction, ByVal iIdCobro As Integer, ByVal iIdDelegacion As Integer, ByVal dtfecha As Date)
        Try
            Dim dbCmd As IDbCommand
            Dim sCuentaMovimientos As String

            sCuentaMovimientos = PREFIJO_CUENTA_MOVIMIENTOS & GetNumeroEmpresaLogic.ToString & Year(dtfecha).ToString


            ' The ledger name, collection id and branch are the only filters passed to the delete.
            dbCmd = Consultas.dbCmdDeleteMovimientosCobro(sCuentaMovimientos, iIdCobro, iIdDelegacion)
            dbCmd.Transaction = dbtrans
            Database.Item("DBCentral").ExecuteQuery(dbCmd)

        Catch exLogged As LogSavedException
            Throw exLogged
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function
#End Region

End Class
