' Builds database commands against the "DBCentral" connection for several tasks: searching
' economic summaries linked to liquidations, listing the bank account data needed for direct-debit
' files, reading the highest CSB counter of a year, deleting a summary and its related rows, and
' finding an entity by NIF. Every function follows the same path. It assembles SQL text in a
' StringBuilder, turns filter values into literals through QueryLiteral, creates the command with
' NewCommand, and returns it without running it. Running and disposing the command is left to the
' caller. On any failure the partly built command is disposed, the exception is written to the
' log, and a LogSavedException is thrown in its place. Each delete function targets a single table
' by id and removes nothing else.
Option Strict Off
Option Explicit On

Imports System.Text

Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

#Region " Resumenes TORTAFEN "
#Region " resumenes Transferidos"
    ''' <summary>
    ''' Buscar resumenes transferidos por Liquidaciones
    ''' </summary>
    ''' <param name="sNumLiquidacion"></param>
    ''' <param name="dtFechaInicial"></param>
    ''' <param name="dtFechaFinal"></param>
    ''' <param name="iCanal"></param>
    ''' <param name="iIdDelegacion"></param>
    ''' <param name="iCsb"></param>
    ''' <param name="bFiltrarFechas"></param>
    ''' <returns></returns>
    Public Function dbCmdSelectResumenesTransferidosBusquedaGeneral(ByVal sNumLiquidacion As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iCanal As Integer, ByVal iIdDelegacion As Integer, ByVal iCsb As Integer, ByVal bFiltrarFechas As Boolean) As IDbCommand
        ' Finds transferred summaries (status 'T') of one delegation, with their payment, channel
        ' and holder name, optionally narrowed by liquidation number, date range, channel and CSB
        ' status. The table joins in the WHERE clause mean a summary appears once per linked
        ' payment row in resumenes_cobros_pagos.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Dim bNumLiq As Boolean
        Try
            ' The number is only the starting capacity; the builder grows if the SQL text is
            ' longer.
            sbSql = New StringBuilder(455)
            With sbSql
                .Append(" SELECT ")
                .Append(" rc.id_cobro_pago,r.Id_resumen,id_Entidad_colegiado,Liquidacion_Num as Num_Liq,Id_colegiado,")
                ' The name depends on the entity type. Type 1 gives "apellido1 apellido2, Nombre"
                ' from the person row, and type 2 gives the organism name. Any other type has no
                ' matching When branch, so Nombre is NULL.
                .Append(" Nombre=Case de1.id_tipo_entidad When  1 then p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre ")
                .Append("                                  When  2 then o1.nombre")
                .Append("        End, ")
                .Append(" r.Importe,c.Fecha as Fecha,Estatus_Resumen as Estatus,t.descripcion as id_Canal, c.Cuenta,c.Estatus_Csb ")
                .Append(" FROM ")
                .Append(" Resumenes_Economicos r, Resumenes_Tortafen_liquidaciones l, arq_colegiados a, resumenes_cobros_pagos rc,cobros_pagos c,")
                .Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1,tipos_canales_operaciones t")

                .Append(" Where ")
                .Append(" r.Id_Resumen = l.id_Resumen_TORTAFEN ")
                .Append(" AND r.Id_Resumen = rc.id_Resumen ")
                .Append(" AND rc.Id_cobro_pago = c.id_cobro_pago ")
                .Append(" AND c.Id_canal = t.id_Canal ")
                .Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
                .Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
                ' The *= operator keeps de1 rows that have no matching person or organism row.
                ' That lets one query serve both entity types, with the missing side's columns
                ' coming back NULL.
                .Append(" AND de1.id_entidad*=p1.id_entidad ")
                .Append(" AND de1.id_entidad*=o1.id_entidad ")
                ' The status is fixed here, unlike the other searches, where it is an optional
                ' parameter.
                .Append(" AND estatus_resumen= 'T'")

                .Append(" AND id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))

                ' An empty liquidation number means no liquidation filter. Any non-empty value
                ' switches the search to exact-number mode.
                bNumLiq = sNumLiquidacion <> ""
                If bNumLiq Then
                    .Append(" AND liquidacion_num= " & Database.Item("DBCentral").QueryLiteral.FromString(sNumLiquidacion))
                    ' Searching by liquidation number drops the channel and date filters but keeps
                    ' the delegation and CSB filters. Because the parameters are ByVal, the reset
                    ' only affects this call. For example, a number given with iCanal 4 and
                    ' bFiltrarFechas True still yields SQL with no c.id_Canal and no c.Fecha
                    ' conditions.
                    iCanal = -1
                    bFiltrarFechas = False
                End If

                ' Both bounds are inclusive and compare against the payment date c.Fecha, not the
                ' summary date.
                If bFiltrarFechas Then
                    .Append(" AND c.Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    .Append(" AND c.Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                End If
                ' -1 is the "any channel" value. Every other number, including 0, adds a filter.
                If iCanal <> -1 Then
                    .Append(" AND c.id_Canal= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCanal))
                End If
                ' -1 means any CSB status. This filter survives the liquidation-number override
                ' above.
                If iCsb <> -1 Then
                    .Append(" AND c.Estatus_CSB = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCsb))
                End If

                ' Ordering by liquidation number keeps all rows of one liquidation next to each
                ' other for the caller.
                .Append(" ORDER BY l.liquidacion_num ")
            End With

            ' The command is created only after the SQL text is complete. If anything earlier
            ' throws, dbCmd is still Nothing and the Catch block has nothing to dispose.
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            ' Only a command that was actually created is disposed, so a failure inside NewCommand
            ' itself does not cause a second error here.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            ' The original exception is not rethrown. Callers receive LogSavedException as the
            ' signal that the error has already been written to the log file.
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function

#End Region

#Region " Resumenes Ingresos "

    ''' <summary>
    ''' Crea un delatect command que nos dice el fichero que tenemos que crear para domicilaciones.
    ''' Es un fichero BAnkinter por lo cual solo devuelve cuentas bancarias
    ''' </summary>
    ''' <param name="sNumLiquidacion"></param>
    ''' <param name="dtFechaInicial"></param>
    ''' <param name="dtFechaFinal"></param>
    ''' <param name="iCanal"></param>
    ''' <param name="iIdDelegacion"></param>
    ''' <param name="iCsb"></param>
    ''' <param name="bFiltrarFechas"></param>
    ''' <returns></returns>
    Public Function dbCmdSelectResumenesBusquedaGeneralCuentasBancarias(ByVal sNumLiquidacion As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sEstatus As String, ByVal iCanal As Integer, ByVal iIdDelegacion As Integer, ByVal iCsb As Integer, ByVal bFiltrarFechas As Boolean) As IDbCommand
        ' Runs the same liquidation search as the function above and adds each holder's NIF and
        ' bank details. The extra details come from a join through the entity's economic channel
        ' row d to its account, the bank office, the bank, and the organism names of bank and
        ' office. Only holders with an active d row (fecha_Final null) for id_pago 1 in the same
        ' delegation appear. Holders without one drop out of the result entirely.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Dim bNumLiq As Boolean
        Try
            sbSql = New StringBuilder(1255)
            With sbSql
                .Append(" SELECT ")
                .Append(" rc.id_cobro_pago,r.Id_resumen,id_Entidad_colegiado,Liquidacion_Num as Num_Liq,Id_colegiado,")
                ' If the person row is missing, the concatenation is NULL and COALESCE falls back
                ' to the organism name. A person with a NULL surname part also ends up with the
                ' organism name or NULL.
                .Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Nombre,")
                .Append(" r.Importe,c.Fecha as Fecha,Estatus_Resumen as Estatus,t.descripcion as id_Canal, c.Cuenta,c.Estatus_Csb,de1.nif, ")
                ' Splits the stored account code by position. For a 20-character code such as
                ' 11112222334444444444, the result is Numero_entidad 1111, Numero_Oficina 2222,
                ' numero_dc 33 and numero_cuenta 4444444444. The last SUBSTRING takes up to 20
                ' characters from position 11, so any longer tail is kept too.
                .Append(" substring(cuenta_completa,1,4) as Numero_entidad,substring(cuenta_completa,5,4) as Numero_Oficina,substring(cuenta_completa,9,2) as numero_dc,substring(cuenta_completa,11,20) as numero_cuenta,db.nombre as banco,do.nombre as oficina  ")
                .Append(" FROM ")
                .Append(" Resumenes_Economicos r, Resumenes_Tortafen_liquidaciones l, arq_colegiados a, resumenes_cobros_pagos rc,cobros_pagos c,")
                .Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1,tipos_canales_operaciones t,")
                .Append(" DATOS_ENTIDADES_Operaciones_Canales_Economicos d, datos_Entidades_cuentas_bancarias cu, datos_entidades_Bancos b,datos_entidades_Bancos_oficinas bo, ")
                .Append(" datos_entidades_organismos do, datos_entidades_organismos db ")


                .Append(" Where ")
                .Append(" r.Id_Resumen = l.id_Resumen_TORTAFEN ")
                .Append(" AND r.Id_Resumen = rc.id_Resumen ")
                .Append(" AND rc.Id_cobro_pago = c.id_cobro_pago ")
                .Append(" AND c.Id_canal = t.id_Canal ")
                .Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
                .Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
                .Append(" AND de1.id_entidad*=p1.id_entidad ")
                .Append(" AND de1.id_entidad*=o1.id_entidad ")

                ' An empty sEstatus returns summaries in every status. A non-empty value must
                ' match exactly.
                If sEstatus <> "" Then
                    .Append(" AND estatus_resumen= " & Database.Item("DBCentral").QueryLiteral.FromString(sEstatus))
                End If

                .Append(" AND r.id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))

                ' Same rule as in the first search: a liquidation number disables the channel and
                ' date filters for the rest of this call.
                bNumLiq = sNumLiquidacion <> ""
                If bNumLiq Then
                    .Append(" AND liquidacion_num= " & Database.Item("DBCentral").QueryLiteral.FromString(sNumLiquidacion))
                    iCanal = -1
                    bFiltrarFechas = False
                End If

                If bFiltrarFechas Then
                    .Append(" AND c.Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    .Append(" AND c.Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                End If
                ' With a channel given, the payment channel and the account row d must both match
                ' it. With -1, every active d row for id_pago 1 qualifies, so a holder with
                ' several such rows appears once per account.
                If iCanal <> -1 Then
                    .Append(" AND c.id_Canal= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCanal))
                End If
                If iCsb <> -1 Then
                    .Append(" AND c.Estatus_CSB = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCsb))
                End If
                ' These joins chain holder, channel row, account, office and bank. A break
                ' anywhere in the chain removes the summary from the result instead of leaving
                ' blank bank columns.
                .Append(" AND a.id_Entidad = d.id_entidad  ")
                .Append(" AND d.id_cuenta=cu.id_cuenta  ")
                .Append(" AND cu.id_entidad_oficina=bo.id_entidad_oficina ")
                .Append(" AND bo.id_entidad_banco=b.id_entidad_banco  ")
                .Append(" AND bo.id_entidad_oficina=do.id_entidad  ")
                .Append(" AND b.id_entidad_banco=db.id_entidad  ")
                ' The id_pago value is fixed at 1 for every call, while the channel filter on d
                ' depends on iCanal below.
                .Append(" AND d.id_pago= " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
                If iCanal <> -1 Then
                    .Append(" AND d.id_canal = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCanal))
                End If
                .Append(" AND d.id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
                ' Only the account row still in force, with no end date, is used. This keeps
                ' closed accounts out of the result.
                .Append(" And d.fecha_Final is null ")
                .Append(" ORDER BY l.liquidacion_num ")

            End With

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Crea un delatect command que nos dice el fichero que tenemos que crear para domicilaciones.
    ''' Es un fichero BAnkinter por lo cual solo devuelve cuentas bancarias
    ''' </summary>
    ''' <param name="sNumLiquidacion"></param>
    ''' <param name="dtFechaInicial"></param>
    ''' <param name="dtFechaFinal"></param>
    ''' <param name="iCanal"></param>
    ''' <param name="iIdDelegacion"></param>
    ''' <param name="iCsb"></param>
    ''' <param name="bFiltrarFechas"></param>
    ''' <returns></returns>
    Public Function dbCmdSelectResumenesBusquedaGeneralCuentasBancariasParaDomiciliacion(ByVal sNumLiquidacion As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal sEstatus As String, ByVal iCanal As Integer, ByVal iIdDelegacion As Integer, ByVal iCsb As Integer, ByVal bFiltrarFechas As Boolean) As IDbCommand
        ' Returns the same bank-account columns as the previous function, written with explicit
        ' JOIN syntax. It adds a document code and the invoice number, reached through the
        ' summary's economic concepts. DISTINCT collapses rows that are identical in every
        ' selected column. A summary tied to several invoices or documents still yields one row
        ' per distinct combination.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Dim bNumLiq As Boolean
        Try
            sbSql = New StringBuilder(1255)
            With sbSql
                .Append(" Select  DISTINCT ")
                .Append(" rc.Id_Cobro_Pago, r.Id_Resumen, l.Id_Entidad_Colegiado, l.Liquidacion_Num AS Num_Liq, a.Id_Colegiado, ")
                .Append(" COALESCE (p1.Apellido1 + ' ' + p1.Apellido2 + ', ' + p1.Nombre, o1.Nombre) AS Nombre, r.Importe, c.Fecha AS Fecha, r.Estatus_Resumen AS Estatus, ")
                .Append(" t.Descripcion AS id_Canal, c.Cuenta, c.Estatus_Csb, de1.NIF, SUBSTRING(cu.Cuenta_Completa, 1, 4) AS Numero_entidad, ")
                ' Documento_codigo joins the expediente code and the document id with a comma. For
                ' example, code A with document 25 gives "A,25".
                .Append(" SUBSTRING(cu.Cuenta_Completa, 5, 4) AS Numero_Oficina, SUBSTRING(cu.Cuenta_Completa, 9, 2) AS numero_dc, SUBSTRING(cu.Cuenta_Completa,11, 20) AS numero_cuenta, db.Nombre AS banco, do.Nombre AS oficina, Expediente_Codigo+','+convert(varchar,documentos.id_documento) as Documento_codigo, Facturas_Tortafen.Num_factura ")
                ' The join from Expedientes and Documentos wraps the whole block that starts at
                ' Resumenes_Economicos. Its ON condition only appears after
                ' Conceptos_Economicos_Visado is joined.
                .Append(" FROM         Expedientes INNER JOIN ")

                .Append(" Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente INNER JOIN ")
                .Append(" Resumenes_Economicos r INNER JOIN ")
                .Append(" Resumenes_Tortafen_Liquidaciones l ON r.Id_Resumen = l.Id_Resumen_Tortafen INNER JOIN ")
                .Append(" Resumenes_Cobros_Pagos rc ON r.Id_Resumen = rc.Id_Resumen INNER JOIN ")
                .Append(" Cobros_Pagos c ON rc.Id_Cobro_Pago = c.Id_Cobro_Pago INNER JOIN ")
                .Append(" TIPOS_Canales_Operaciones t ON c.Id_Canal = t.id_Canal INNER JOIN ")
                .Append(" ARQ_Colegiados a ON l.Id_Entidad_Colegiado = a.Id_Entidad INNER JOIN ")
                .Append(" DATOS_ENTIDADES_Entidades de1 ON l.Id_Entidad_Colegiado = de1.Id_Entidad INNER JOIN ")
                .Append(" DATOS_ENTIDADES_Operaciones_Canales_Economicos d ON a.Id_Entidad = d.Id_Entidad INNER JOIN ")
                .Append(" DATOS_ENTIDADES_Cuentas_Bancarias cu ON d.Id_Cuenta = cu.Id_Cuenta INNER JOIN ")
                .Append(" DATOS_ENTIDADES_Bancos_Oficinas bo ON cu.Id_Entidad_Oficina = bo.id_Entidad_Oficina INNER JOIN ")
                .Append(" DATOS_ENTIDADES_Bancos b ON bo.Id_Entidad_Banco = b.Id_Entidad_Banco INNER JOIN ")
                .Append(" DATOS_ENTIDADES_Organismos do ON bo.id_Entidad_Oficina = do.Id_Entidad INNER JOIN ")
                .Append(" DATOS_ENTIDADES_Organismos db ON b.Id_Entidad_Banco = db.Id_Entidad INNER JOIN ")
                .Append(" Resumenes_Conceptos_Economicos ON r.Id_Resumen = Resumenes_Conceptos_Economicos.Id_Resumen LEFT OUTER JOIN ")
                .Append(" Facturas ON Resumenes_Conceptos_Economicos.Id_Factura = Facturas.Id_Factura INNER JOIN ")
                .Append(" Facturas_Tortafen ON Facturas.Id_Factura = Facturas_Tortafen.Id_Factura INNER JOIN ")
                ' This ON closes the Documentos join. A row survives only when the visado
                ' concept's expediente and document are the same pair as the Documentos row.
                .Append(" Conceptos_Economicos_Visado ON Resumenes_Conceptos_Economicos.Id_Concepto = Conceptos_Economicos_Visado.Id_Concepto ON ")
                .Append(" Documentos.Id_Expediente = Conceptos_Economicos_Visado.Id_Expediente AND ")
                .Append(" Documentos.Id_Documento = Conceptos_Economicos_Visado.Id_Documento LEFT OUTER JOIN ")
                ' Person and organism are outer joins, so the holder name can come from either
                ' one, as in the COALESCE above.
                .Append(" DATOS_ENTIDADES_Personas p1 ON de1.Id_Entidad = p1.Id_Entidad LEFT OUTER JOIN ")
                .Append(" DATOS_ENTIDADES_Organismos o1 ON de1.Id_Entidad = o1.Id_Entidad ")
                ' Putting the delegation condition first in the WHERE clause lets every optional
                ' filter that follows start with AND.
                .Append(" WHERE r.id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
                If sEstatus <> "" Then
                    .Append(" AND estatus_resumen= " & Database.Item("DBCentral").QueryLiteral.FromString(sEstatus))
                End If

                ' A liquidation number again cancels the channel and date filters for this call
                ' only.
                bNumLiq = sNumLiquidacion <> ""
                If bNumLiq Then
                    .Append(" AND liquidacion_num= " & Database.Item("DBCentral").QueryLiteral.FromString(sNumLiquidacion))
                    iCanal = -1
                    bFiltrarFechas = False
                End If


                If bFiltrarFechas Then
                    .Append(" AND c.Fecha>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    .Append(" AND c.Fecha<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                End If
                ' The channel filter is applied to both the payment and the account row d, just as
                ' in the non-JOIN version.
                If iCanal <> -1 Then
                    .Append(" AND c.id_Canal= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCanal))
                End If
                If iCsb <> -1 Then
                    .Append(" AND c.Estatus_CSB = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCsb))
                End If
                ' The fixed id_pago, delegation and open-ended fecha_Final conditions select the
                ' active account row, as in the previous query.
                .Append(" AND d.id_pago= " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))
                If iCanal <> -1 Then
                    .Append(" AND d.id_canal = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCanal))
                End If
                .Append(" AND d.id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
                .Append(" And d.fecha_Final is null ")
                .Append(" ORDER BY l.liquidacion_num ")

            End With

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function

    Public Function dbCmdSelectResumenesCuentasBancarias(ByVal dTableResumenes As DataTable, ByVal iCanal As Integer, ByVal iCsb As Integer, ByVal iIdDelegacion As Integer, ByVal sEstatusResumen As String) As IDbCommand
        ' Builds the bank-account query of dbCmdSelectResumenesBusquedaGeneralCuentasBancarias,
        ' but picks summaries from an explicit list of ids instead of by liquidation number or
        ' dates. dTableResumenes must have an "id_resumen" column. The channel, CSB and status
        ' filters work as in the searches above.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Dim i As Integer
        Try
            sbSql = New StringBuilder(1255)
            With sbSql
                .Append(" SELECT ")
                .Append(" rc.id_cobro_pago,r.Id_resumen,id_Entidad_colegiado,Liquidacion_Num as Num_Liq,Id_colegiado,")
                .Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Nombre,")
                .Append(" r.Importe,c.Fecha as Fecha,Estatus_Resumen as Estatus,t.descripcion as id_Canal, c.Cuenta,c.Estatus_Csb,de1.nif, ")
                .Append(" substring(cuenta_completa,1,4) as Numero_entidad,substring(cuenta_completa,5,4) as Numero_Oficina,substring(cuenta_completa,9,2) as numero_dc,substring(cuenta_completa,11,20) as numero_cuenta,db.nombre as banco,do.nombre as oficina  ")
                .Append(" FROM ")
                .Append(" Resumenes_Economicos r, Resumenes_Tortafen_liquidaciones l, arq_colegiados a, resumenes_cobros_pagos rc,cobros_pagos c,")
                .Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1,tipos_canales_operaciones t,")
                .Append(" DATOS_ENTIDADES_Operaciones_Canales_Economicos d, datos_Entidades_cuentas_bancarias cu, datos_entidades_Bancos b,datos_entidades_Bancos_oficinas bo, ")
                .Append(" datos_entidades_organismos do, datos_entidades_organismos db ")

                .Append(" Where ")
                .Append(" r.Id_Resumen = l.id_Resumen_TORTAFEN ")
                .Append(" AND r.Id_Resumen = rc.id_Resumen ")
                .Append(" AND rc.Id_cobro_pago = c.id_cobro_pago ")
                .Append(" AND c.Id_canal = t.id_Canal ")
                .Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
                .Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
                .Append(" AND de1.id_entidad*=p1.id_entidad ")
                .Append(" AND de1.id_entidad*=o1.id_entidad ")

                .Append(" AND r.id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))

                ' An empty sEstatusResumen leaves the status unrestricted.
                If sEstatusResumen <> "" Then
                    .Append(" AND estatus_resumen= " & Database.Item("DBCentral").QueryLiteral.FromString(sEstatusResumen))
                End If

                ' The id list is written straight into an IN clause. For three rows with ids 10,
                ' 11 and 15, the appended text is " AND r.id_resumen in (10,11,15 )". A comma goes
                ' after every id except the last one.
                If dTableResumenes.Rows.Count > 0 Then
                    .Append(" AND r.id_resumen in (")
                    For i = 0 To dTableResumenes.Rows.Count - 1
                        ' Append receives the cell value as an Object and writes its string form
                        ' without going through QueryLiteral.
                        .Append(dTableResumenes.Rows(i).Item("id_resumen"))
                        If i < dTableResumenes.Rows.Count - 1 Then
                            .Append(",")
                        End If
                    Next i
                    .Append(" )")
                Else
                    ' With no rows, the clause becomes r.id_resumen=0, so only a summary with id 0
                    ' could match. This also avoids the invalid empty list "in ( )".
                    .Append(" AND r.id_resumen=0 ")
                End If

                'Filtramos cuando sea necesario
                If iCanal <> -1 Then
                    .Append(" AND c.id_Canal= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCanal))
                End If
                If iCsb <> -1 Then
                    .Append(" AND c.Estatus_CSB = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCsb))
                End If

                ' These joins only add bank details when the whole chain from holder to bank
                ' exists. Summaries without an active account row are dropped.
                .Append(" AND a.id_Entidad = d.id_entidad  ")
                .Append(" AND d.id_cuenta=cu.id_cuenta  ")
                .Append(" AND cu.id_entidad_oficina=bo.id_entidad_oficina ")
                .Append(" AND bo.id_entidad_banco=b.id_entidad_banco  ")
                .Append(" AND bo.id_entidad_oficina=do.id_entidad  ")
                .Append(" AND b.id_entidad_banco=db.id_entidad  ")

                .Append(" AND d.id_pago= " & Database.Item("DBCentral").QueryLiteral.FromNumber(1))

                If iCanal <> -1 Then
                    .Append(" AND d.id_canal = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iCanal))
                End If

                .Append(" AND d.id_delegacion= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))

                ' Only account rows with no end date take part, so each summary is paired with its
                ' current account or accounts.
                .Append(" And d.fecha_Final is null ")

                .Append(" ORDER BY l.liquidacion_num ")
            End With
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function


#End Region

#End Region

#Region " Proceso de creación de CSB "


    ''' <summary>
    ''' Devuelve el maximo de número de csb por cada año.
    ''' </summary>
    ''' <param name="iano">Año del cual necesitamos el máximo número de estatus csb</param>
    ''' <returns>DBCommand</returns>
    Public Function dbCmdSelectContadorCsbAnual(ByVal iano As Integer) As IDbCommand
        ' Returns a single value: the highest Estatus_CSB among payments dated in year iano with
        ' channel 4. If no payment matches, MAX yields NULL, which the caller has to handle before
        ' using it as a counter.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Try
            sbSql = New StringBuilder(222)
            With sbSql
                .Append(" select max(Estatus_CSB) ")
                .Append(" FROM cobros_pagos")
                ' datepart(yy, ...) takes the year of each payment date, so every payment in that
                ' calendar year is considered.
                .Append(" WHERE datepart(yy,fecha)= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iano) & " ")
                ' The channel is inserted as the text "4" through CStr rather than through
                ' QueryLiteral, and it cannot be changed by the caller.
                .Append(" AND id_canal=" & CStr(4) & "")
            End With
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
            Return dbCmd
        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        Finally
            sbSql = Nothing
        End Try
    End Function

#End Region

#Region " Supresión de resúmenes particulares "

#Region " Supresión de resúmenes TORTAFEN"


    ''' <summary>
    ''' Borrar un resumen TORTAFEN
    ''' </summary>
    ''' <param name="iIdResumen">identificador del resumen</param>
    ''' <returns>DBCommand</returns>
    Public Function dbCmdDeleteResumenTORTAFEN(ByVal iIdResumen As Integer) As IDbCommand
        ' Removes every liquidation link row of the given summary, matched on id_resumen_tortafen.
        ' The Resumenes_Economicos row itself is left in place; dbCmdDeleteResumen removes that.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Try
            sbSql = New StringBuilder(222)
            With sbSql
                .Append(" DELETE ")
                .Append(" FROM Resumenes_Tortafen_liquidaciones")
                ' If no link row has this id, the command deletes nothing and does not raise an
                ' error.
                .Append(" WHERE id_resumen_tortafen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            End With

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function
#End Region

#Region " Supresión de resumenes"

    ''' <summary>
    ''' Borrar los conceptos de un resumen
    ''' </summary>
    ''' <param name="iIdResumen">identificador del resumen</param>
    ''' <returns>DBCommand</returns>
    Public Function dbCmdDeleteResumenConceptos(ByVal iIdResumen As Integer) As IDbCommand
        ' Deletes all concept rows of one summary at once, whatever their count. Zero matching
        ' rows is not an error.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Try
            sbSql = New StringBuilder(222)
            With sbSql
                .Append(" DELETE ")
                .Append(" FROM Resumenes_Conceptos_Economicos")
                .Append(" WHERE id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            End With

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Borrar los resumenes_externos
    ''' </summary>
    ''' <param name="iIdResumen">identificador del resumen</param>
    ''' <returns>DBCommand</returns>
    Public Function dbCmdDeleteResumenExterno(ByVal iIdResumen As Integer) As IDbCommand
        ' Matches the given id against id_resumen_Externo, so it removes the external-summary row
        ' that shares the summary's id.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Try
            sbSql = New StringBuilder(222)
            With sbSql
                .Append(" DELETE ")
                .Append(" FROM Resumenes_Externos")
                .Append(" WHERE id_resumen_Externo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            End With

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Borrar un resumen
    ''' </summary>
    ''' <param name="iIdResumen">identificador del resumen</param>
    ''' <returns>DBCommand</returns>
    Public Function dbCmdDeleteResumen(ByVal iIdResumen As Integer) As IDbCommand
        ' Deletes only the Resumenes_Economicos row. Its liquidation links, concepts and external
        ' row are removed by the separate delete functions above.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Try
            sbSql = New StringBuilder(222)
            With sbSql
                .Append(" DELETE ")
                .Append(" FROM Resumenes_Economicos")
                .Append(" WHERE id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            End With

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

            Return dbCmd

        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)

            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function
#End Region

#Region " Encargante de un resumen"

    ''' <summary>
    ''' Obtiene la entidad del encargante a partir de su NIF
    ''' </summary>
    ''' <param name="sIdEncargante">Nif del encargante del resumen de un TORTAFEN</param>
    ''' <returns>DBCommand</returns>
    Public Function dbCmdSelectEncarganteEntidad(ByVal sIdEncargante As String) As IDbCommand
        ' Looks up entity ids whose NIF equals the given text exactly. The result can be empty, or
        ' can hold several rows if more than one entity shares the NIF, and the caller must handle
        ' both cases.
        Dim dbCmd As IDbCommand = Nothing
        Dim sbSql As StringBuilder
        Try
            sbSql = New StringBuilder(120)
            With sbSql
                .Append(" SELECT ")
                .Append(" Id_Entidad ")
                .Append(" FROM ")
                .Append(" DATOS_ENTIDADES_entidades c ")
                .Append(" WHERE ")
                ' The NIF is turned into a string literal by FromString, so the comparison is an
                ' exact equality and not a pattern match.
                .Append(" c.NIF = " & Database.Item("DBCentral").QueryLiteral.FromString(sIdEncargante))
            End With
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
            Return dbCmd
        Catch exc As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException()
        Finally
            sbSql = Nothing
        End Try
    End Function

#End Region

#End Region

End Module
