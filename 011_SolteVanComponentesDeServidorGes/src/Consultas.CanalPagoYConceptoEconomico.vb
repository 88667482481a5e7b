' Builds SQL commands against the DBCentral database for economic data: summaries that share a
' collection or payment, the channel and bank account an entity uses to pay or collect, the CSB
' status of a collection/payment, and economic concepts with their accounting and document links.
' Every function assembles the statement text in a StringBuilder, embeds each value as a literal
' through DBCentral's QueryLiteral helpers, and returns an IDbCommand that has not been run, so
' the caller executes and disposes it. On any failure the partial command is disposed, the error
' is written to the log file and a LogSavedException is thrown in its place. The shorter overloads
' forward to the fuller ones with -1, which the fuller versions treat as "no specific delegation
' or channel".
Imports System.Data.OleDb
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Imports SolteVan.ComponentesDeServicio.GestionEconomica

Partial Public Module Consultas

#Region " RESUMENES ECONOMICOS "

    ''' <summary>
    ''' Recupera los resumenes externos que se van a cobrar o pagar 
    ''' </summary>
    ''' <param name="iIdResumen">Identificador del resumen</param>
    ''' <returns>Consulta con los resumenes externos que se van a cobrar o pagar</returns>
    Public Function dbCmdSelectResumenesExternosEnCobroPago(ByVal iIdResumen As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbSelect As System.Text.StringBuilder

        Try

            ' The capacity is only an initial size hint. The builder grows when the text is
            ' longer, so editing the query needs no change to this number.
            sdbSelect = New System.Text.StringBuilder(822)

            sdbSelect.Append(" SELECT ")
            ' Num_Minuta joins the summary number and the external invoice's Num_Colexiado_IVA
            ' with a space. A summary linked to two invoices through
            ' resumenes_conceptos_economicos therefore gives two rows, one for each invoice
            ' number.
            sdbSelect.Append(" r.Id_resumen,id_Entidad_colegiado,Resumen_Num + ' ' + fe.Num_Colexiado_IVA as Num_Minuta,Id_colegiado,")
            ' For a person the name is built as "surname1 surname2, name". When p1 has no row the
            ' concatenation is NULL and coalesce falls back to the organism name. Under SQL
            ' Server's default NULL concatenation, a NULL name part also makes the whole person
            ' expression NULL.
            sdbSelect.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre, o1.nombre) as Nombre, ")
            ' Advances are summed in a correlated subquery for each summary, not from the joined
            ' an rows, so the total is not multiplied by the join. isnull turns "no advances" into
            ' 0.
            sdbSelect.Append(" r.Importe,isnull((select sum(ant.importe) from anticipos ant where ant.id_resumen = r.id_resumen),0) as anticipos,r.Fecha,Estatus_Resumen as Estatus,r.id_delegacion,id_Entidad_Encargante ")
            sdbSelect.Append(" FROM ")
            ' The tables are listed with the comma syntax, and every join condition sits in the
            ' WHERE clause below. Removing a condition turns that table into a cross join.
            sdbSelect.Append(" Resumenes_Economicos r, Resumenes_externos l, resumenes_cobros_pagos rp, arq_colegiados a, anticipos an,")
            sdbSelect.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1,")
            sdbSelect.Append(" resumenes_conceptos_economicos rc, facturas_externas fe")
            sdbSelect.Append(" Where ")

            sdbSelect.Append(" r.Id_Resumen = l.id_Resumen_externo ")
            sdbSelect.Append(" AND r.Id_Resumen = rp.id_Resumen ")
            sdbSelect.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
            sdbSelect.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")

            sdbSelect.Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
            ' *= is SQL Server's legacy left outer join. de1 rows are kept even without a matching
            ' person or organism row, which lets the coalesce above pick whichever row exists.
            sdbSelect.Append(" AND de1.id_entidad*=p1.id_entidad ")
            sdbSelect.Append(" AND de1.id_entidad*=o1.id_entidad ")
            ' The outer join to anticipos keeps summaries that have no advances, but it repeats a
            ' summary once for each advance. The GROUP BY at the end collapses those repeats to
            ' one row per summary and invoice number.
            sdbSelect.Append(" AND r.id_resumen*=an.id_resumen ")
            ' These two joins are inner, so only summaries linked to at least one concept that has
            ' an external invoice appear.
            sdbSelect.Append(" AND rc.id_resumen=r.id_resumen ")
            sdbSelect.Append(" AND rc.id_factura=fe.id_factura")

            ' The subquery finds every collection/payment that the given summary belongs to. The
            ' outer filter then returns all external summaries in those same collections/payments,
            ' including the given one. For example, if summary 7 sits in cobro_pago 3 with
            ' summaries 8 and 9, rows come back for 7, 8 and 9.
            sdbSelect.Append(" AND rp.id_cobro_pago in ")
            sdbSelect.Append(" ( ")
            sdbSelect.Append(" SELECT id_cobro_pago ")
            sdbSelect.Append(" FROM resumenes_cobros_pagos  ")
            ' The id is embedded as a number literal through QueryLiteral, the same way every
            ' value in this module enters the statement text.
            sdbSelect.Append(" WHERE id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            sdbSelect.Append(" )")
            ' The GROUP BY repeats each non-aggregated select expression exactly, including the
            ' concatenated Num_Minuta and the coalesced name. A column added to the SELECT needs a
            ' matching entry here, or the statement fails when it runs.
            sdbSelect.Append(" group by r.Id_resumen,id_Entidad_colegiado,Resumen_Num + ' ' + fe.Num_Colexiado_IVA,Id_colegiado, ")
            sdbSelect.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre, o1.nombre), ")
            sdbSelect.Append(" r.Importe,r.Fecha, Estatus_Resumen, r.id_delegacion, id_Entidad_Encargante ")

            ' This only builds the command. Nothing reaches the database until the caller executes
            ' it.
            dbCmd = Database.Item("DBCentral").NewCommand(sdbSelect.ToString)

        Catch ex As Exception
            ' Disposing here means the caller never receives a half-built command. The original
            ' exception is logged and then replaced by LogSavedException.
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Recupera los resumenes TORTAFEN que se van a cobrar o pagar 
    ''' </summary>
    ''' <param name="iIdResumen">Identificador del resumen</param>
    ''' <returns>Consulta con los resumenes TORTAFEN que se van a cobrar o pagar</returns>
    Public Function dbCmdSelectResumenesTortafenEnCobroPago(ByVal iIdResumen As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbSelect As System.Text.StringBuilder

        Try

            sdbSelect = New System.Text.StringBuilder(822)

            sdbSelect.Append(" SELECT ")
            ' The liquidation number is read as stored. It is set by
            ' dbCmdUpdateLiquidacionNumResumenEconomicoTortafen.
            sdbSelect.Append(" r.Id_resumen,id_Entidad_colegiado,Liquidacion_Num as Num_Liq,Id_colegiado,")
            sdbSelect.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre, o1.nombre) as Nombre, ")
            ' Unlike the external query, this one returns r.id_canal, has no advances column and
            ' no invoice-based number, and ends without a GROUP BY.
            sdbSelect.Append(" Importe,Fecha,Estatus_Resumen as Estatus,r.id_canal,r.id_delegacion ")
            sdbSelect.Append(" FROM ")
            ' Resumenes_Tortafen_liquidaciones takes the place of Resumenes_externos, so only
            ' summaries with a liquidation row appear.
            sdbSelect.Append(" Resumenes_Economicos r, Resumenes_Tortafen_liquidaciones l,resumenes_cobros_pagos rp,arq_colegiados a,")
            sdbSelect.Append(" datos_Entidades_personas p1, datos_entidades_organismos o1, datos_entidades_entidades de1")
            sdbSelect.Append(" Where ")

            sdbSelect.Append(" r.Id_Resumen = l.id_Resumen_TORTAFEN ")
            sdbSelect.Append(" AND r.Id_Resumen = rp.id_Resumen ")
            sdbSelect.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
            sdbSelect.Append(" AND l.Id_entidad_colegiado = a.id_entidad ")
            sdbSelect.Append(" AND l.id_entidad_colegiado = de1.id_entidad ")
            ' These are the same legacy outer joins as in the external query, so the name comes
            ' from the person row, or otherwise from the organism row.
            sdbSelect.Append(" AND de1.id_entidad*=p1.id_entidad ")
            sdbSelect.Append(" AND de1.id_entidad*=o1.id_entidad ")

            ' This is the same sibling lookup as in the external query. Every Tortafen summary
            ' that shares a collection/payment with iIdResumen is returned, including iIdResumen
            ' itself.
            sdbSelect.Append(" AND rp.id_cobro_pago in ")
            sdbSelect.Append(" ( ")
            sdbSelect.Append(" SELECT id_cobro_pago ")
            sdbSelect.Append(" FROM resumenes_cobros_pagos  ")
            sdbSelect.Append(" WHERE id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & " ")
            sdbSelect.Append(" )")

            dbCmd = Database.Item("DBCentral").NewCommand(sdbSelect.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try
        Return dbCmd

    End Function

#End Region

#Region "Datos Entidades - Operaciones - Canal"

    ''' <summary>
    '''  recupera la forma de pago de un colegiado 
    ''' </summary>
    ''' <param name="iIdEntidad">Identificador de la entidad</param>
    ''' <param name="iIdTipoPago">Codigo del tipo de pago</param>
    ''' <param name="sCobroPago">codigo de C ó P</param>
    ''' <param name="dtFecha">Fecha del día</param>
    Public Function dbCmdSelectCanalPagoCobroEntidad(ByVal iIdEntidad As Integer, ByVal iIdTipoPago As String, ByVal sCobroPago As String, ByVal dtFecha As Date, ByVal iIdDelegacion As Integer, ByVal iIdCanal As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbSelect As System.Text.StringBuilder

        Try

            sdbSelect = New System.Text.StringBuilder(332)

            ' Only the keys of the matching channel configuration rows are returned.
            ' dbCmdSelectEntidadBancariaColegiado returns the account and bank details for the
            ' same configuration.
            sdbSelect.Append("SELECT id_entidad,id_pago,Cobro_Pago,id_delegacion,id_Canal")
            sdbSelect.Append(" FROM DATOS_ENTIDADES_Operaciones_Canales_Economicos ")
            sdbSelect.Append(" WHERE ")
            sdbSelect.Append(" id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sdbSelect.Append(" AND id_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPago) & " ")
            ' An empty sCobroPago leaves the collect/pay side unfiltered, so rows of both kinds
            ' can come back.
            If sCobroPago <> "" Then sdbSelect.Append(" AND cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromString(sCobroPago) & " ")
            ' -1 means any delegation. The four-argument overload always passes it.
            If iIdDelegacion <> -1 Then sdbSelect.Append(" AND id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            ' A given channel matches only that channel. With -1, every channel except 4 matches,
            ' so here -1 does not mean "all channels" as it does in
            ' dbCmdSelectEntidadBancariaColegiado.
            If iIdCanal <> -1 Then sdbSelect.Append(" AND id_canal = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCanal) & " ") Else sdbSelect.Append(" AND id_canal <> " & Database.Item("DBCentral").QueryLiteral.FromNumber(4) & " ")
            ' A row is valid on dtFecha when it started on or before that moment and either has no
            ' end or ends on or after it. Both bounds are inclusive and are compared with the full
            ' date-time literal.
            sdbSelect.Append(" AND fecha_Inicial<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sdbSelect.Append(" AND (Fecha_Final is null or Fecha_Final>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha) & " )")
            ' Rows come back newest start first, so a caller that reads only the first row gets
            ' the most recently started configuration among those valid on dtFecha. For example,
            ' if one open row started earlier and another open row started later, both match and
            ' the later one comes first.
            sdbSelect.Append(" order by fecha_inicial desc ")

            dbCmd = Database.Item("DBCentral").NewCommand(sdbSelect.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' This overload forwards with -1 for both delegation and channel. The result covers every
    ''' delegation and every channel except 4, still limited to rows valid on dtFecha.
    ''' </summary>
    Public Function dbCmdSelectCanalPagoCobroEntidad(ByVal iIdEntidad As Integer, ByVal iIdTipoPago As String, ByVal sCobroPago As String, ByVal dtFecha As Date) As IDbCommand

        Try
            Return dbCmdSelectCanalPagoCobroEntidad(iIdEntidad, iIdTipoPago, sCobroPago, dtFecha, -1, -1)
        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the bank account behind an entity's payment channel configuration: the account
    ''' number parts, the full account, and the bank and branch names. Both names come from
    ''' datos_entidades_organismos through the separate aliases db and do.
    ''' </summary>
    Public Function dbCmdSelectEntidadBancariaColegiado(ByVal iIdEntidadColegiado As Integer,
                                         ByVal iIdTipoPago As String,
                                         ByVal iidCanal As Integer,
                                         ByVal sCobroPago As String,
                                         ByVal iIdDelegacion As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbSelect As System.Text.StringBuilder

        Try

            sdbSelect = New System.Text.StringBuilder(332)

            sdbSelect.Append("select d.id_pago,d.id_canal,d.cobro_pago,numero_entidad,numero_oficina,numero_dc,numero_cuenta,Cuenta_Completa,db.nombre as Banco,do.nombre as Oficina")
            ' Every join here is inner. A configuration whose account, branch, bank or their
            ' organism rows are missing is left out entirely, instead of appearing with empty bank
            ' data.
            sdbSelect.Append(" from   DATOS_ENTIDADES_Operaciones_Canales_Economicos d,datos_Entidades_cuentas_bancarias c, datos_entidades_Bancos b,")
            sdbSelect.Append(" datos_entidades_Bancos_oficinas o, datos_entidades_organismos do, datos_entidades_organismos db,arq_Colegiados a ")
            sdbSelect.Append(" WHERE ")
            ' The entity must also exist in arq_Colegiados, because the filter below is applied to
            ' a.id_entidad, not to d directly.
            sdbSelect.Append(" a.id_Entidad = d.id_entidad ")
            sdbSelect.Append(" AND d.id_cuenta=c.id_cuenta ")
            sdbSelect.Append(" AND c.id_entidad_oficina=o.id_entidad_oficina ")
            sdbSelect.Append(" AND o.id_entidad_banco=b.id_entidad_banco ")
            sdbSelect.Append(" AND o.id_entidad_oficina=do.id_entidad ")
            sdbSelect.Append(" AND b.id_entidad_banco=db.id_entidad ")

            sdbSelect.Append(" and a.id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado) & " ")
            sdbSelect.Append(" AND d.id_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoPago) & " ")
            ' An empty sCobroPago leaves the collect/pay side unfiltered, the same as in
            ' dbCmdSelectCanalPagoCobroEntidad.
            If sCobroPago <> "" Then sdbSelect.Append(" AND d.cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromString(sCobroPago) & " ")
            If iIdDelegacion <> -1 Then sdbSelect.Append(" AND d.id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " ")
            ' -1 leaves the channel unfiltered, and no channel is excluded by default.
            If iidCanal <> -1 Then sdbSelect.Append(" AND d.id_canal = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iidCanal) & " ")
            ' Only the end date is checked, against the current time when the command is built. No
            ' start-date condition or ordering is applied, so several valid rows can come back in
            ' any order.
            sdbSelect.Append(" AND (d.Fecha_Final is null or d.Fecha_final>= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " )")

            dbCmd = Database.Item("DBCentral").NewCommand(sdbSelect.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbSelect = Nothing
        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' This overload forwards with channel -1, so the accounts for every channel of the given
    ''' payment type, side and delegation are returned.
    ''' </summary>
    Public Function dbCmdSelectEntidadBancariaColegiado(ByVal iIdEntidadColegiado As Integer,
                             ByVal iIdTipoPago As String,
                             ByVal sCobroPago As String,
                             ByVal iIdDelegacion As Integer) As IDbCommand

        Try

            Return dbCmdSelectEntidadBancariaColegiado(iIdEntidadColegiado, iIdTipoPago, -1, sCobroPago, iIdDelegacion)

        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally

        End Try
    End Function

#End Region

    ''' <summary>
    ''' Sets the Estatus_CSB of one collection/payment and stamps the audit columns. The WHERE on
    ''' Id_cobro_pago limits the update to that row, and an id with no row updates nothing without
    ''' raising an error.
    ''' </summary>
    Public Function dbcmdUpdateCobrosPagosEstatusCSB(ByVal iIdCobroPago As Integer, ByVal iIdEstatusCSB As Integer, ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbUpdate As System.Text.StringBuilder

        Try

            sdbUpdate = New System.Text.StringBuilder(250)

            sdbUpdate.Append("update cobros_pagos ")
            sdbUpdate.Append(" set Estatus_CSB =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatusCSB))
            ' Now is read when the command is built, not when it runs. The stored time is the
            ' application server's clock at build time. The same holds for every audit timestamp
            ' in this module.
            sdbUpdate.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sdbUpdate.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sdbUpdate.Append(" WHERE Id_cobro_pago=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobroPago))

            dbCmd = Database.Item("DBCentral").NewCommand(sdbUpdate.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbUpdate = Nothing
        End Try
        Return dbCmd

    End Function

#Region " REALIZAR LIQUIDACION TORTAFEN "

    ''' <summary>
    ''' Adds an accounting row for a concept. The caller supplies id_concepto, so this insert
    ''' creates no id of its own. sDocumento, sCargoAbono and sDescripcion are stored as given, with
    ''' no check of their values.
    ''' </summary>
    Public Function dbCmdInsertConceptoEconomicoContabilidad(ByVal iIdConcepto As Integer, ByVal sDocumento As String, ByVal sCargoAbono As String, _
                                                             ByVal sDescripcion As String, ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbConceptoEconomicoContabilidad As System.Text.StringBuilder

        Try

            sdbConceptoEconomicoContabilidad = New System.Text.StringBuilder(391)
            sdbConceptoEconomicoContabilidad.Append("INSERT INTO conceptos_economicos_contabilidad  ")
            ' The column list and the VALUES below are matched by position, so the appends must
            ' stay in the same order as these names.
            sdbConceptoEconomicoContabilidad.Append(" (id_concepto, documento,cargo_Abono,descripcion,ultima_modificacion_fecha,ultima_modificacion_usuario)")
            sdbConceptoEconomicoContabilidad.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            sdbConceptoEconomicoContabilidad.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sDocumento))
            sdbConceptoEconomicoContabilidad.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sCargoAbono))
            sdbConceptoEconomicoContabilidad.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sdbConceptoEconomicoContabilidad.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sdbConceptoEconomicoContabilidad.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")
            dbCmd = Database.Item("DBCentral").NewCommand(sdbConceptoEconomicoContabilidad.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbConceptoEconomicoContabilidad = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Inserts a concept under an id the caller chooses. The stamp columns take Now and sUsuario.
    ''' id_delegacion_economica is not part of this column list; the longer overload writes it.
    ''' </summary>
    Public Function dbCmdInsertConceptoEconomico(ByVal iIdConcepto As Integer, ByVal iIdTipoConcepto As Integer, _
                                                 ByVal iIdEntidadEmisora As Integer, ByVal iIdEntidadDestino As Integer, _
                                                 ByVal sDescripcion As String, ByVal dImporte As Double, ByVal dImporteIRPF As Double, _
                                                 ByVal dIva As Double, ByVal sConceptoEstatus As String, _
                                                 ByVal dtFecha As Date, ByVal iIdConceptoRelacionado As Number, ByVal iIdDelegacion As Integer, ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbConceptoEconomico As System.Text.StringBuilder

        Try

            sdbConceptoEconomico = New System.Text.StringBuilder(991)
            sdbConceptoEconomico.Append("INSERT INTO conceptos_economicos ( id_concepto, id_tipo_concepto ")
            sdbConceptoEconomico.Append(", id_entidad_emisora , id_entidad_destino , descripcion , importe, importe_irpf")
            sdbConceptoEconomico.Append(", iva ,estatus_concepto , fecha ,id_Concepto_relacionado, id_Delegacion, ultima_modificacion_fecha , ")
            sdbConceptoEconomico.Append("ultima_modificacion_usuario ) ")
            sdbConceptoEconomico.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoConcepto))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadEmisora))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadDestino))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporteIRPF))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dIva))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sConceptoEstatus))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            ' iIdConceptoRelacionado is declared as Number, not Integer, and is handed to
            ' FromNumber unchanged.
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConceptoRelacionado))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")
            dbCmd = Database.Item("DBCentral").NewCommand(sdbConceptoEconomico.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbConceptoEconomico = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' This is the same insert with one more column, id_delegacion_economica, which is written
    ''' between id_Delegacion and the stamp columns.
    ''' </summary>
    Public Function dbCmdInsertConceptoEconomico(ByVal iIdConcepto As Integer, ByVal iIdTipoConcepto As Integer, _
                                                 ByVal iIdEntidadEmisora As Integer, ByVal iIdEntidadDestino As Integer, _
                                                 ByVal sDescripcion As String, ByVal dImporte As Double, ByVal dImporteIRPF As Double, _
                                                 ByVal dIva As Double, ByVal sConceptoEstatus As String, _
                                                 ByVal dtFecha As Date, ByVal iIdConceptoRelacionado As Number, ByVal iIdDelegacion As Integer,
                                                 ByVal iIdDelegacionEconomica As Number, ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbConceptoEconomico As System.Text.StringBuilder

        Try

            sdbConceptoEconomico = New System.Text.StringBuilder(991)
            sdbConceptoEconomico.Append("INSERT INTO conceptos_economicos ( id_concepto, id_tipo_concepto ")
            sdbConceptoEconomico.Append(", id_entidad_emisora , id_entidad_destino , descripcion , importe, importe_irpf")
            ' Adding or moving a column here needs the matching VALUES append at the same position
            ' below. The values are matched by position, not by name.
            sdbConceptoEconomico.Append(", iva ,estatus_concepto , fecha ,id_Concepto_relacionado, id_Delegacion, id_delegacion_economica, ultima_modificacion_fecha , ")
            sdbConceptoEconomico.Append("ultima_modificacion_usuario ) ")
            sdbConceptoEconomico.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoConcepto))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadEmisora))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadDestino))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporteIRPF))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dIva))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sConceptoEstatus))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConceptoRelacionado))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionEconomica))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sdbConceptoEconomico.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")
            dbCmd = Database.Item("DBCentral").NewCommand(sdbConceptoEconomico.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbConceptoEconomico = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Overwrites the concept's emitter, destination, description, amount, VAT, IRPF amount, status
    ''' and date, matched by Id_Concepto. Every listed column is set, so callers pass the full
    ''' current values, not only the changed ones. id_Concepto_relacionado and the delegation
    ''' columns keep their stored values.
    ''' </summary>
    Public Function dbCmdUpdateConceptoEconomico(ByVal iIdConcepto As Integer, ByVal iIdTipoConcepto As Integer, _
                                                 ByVal iIdEntidadEmisora As Integer, ByVal iIdEntidadDestino As Integer, _
                                                 ByVal sDescripcion As String, ByVal dImporte As Double, ByVal dImporteIrpf As Double, ByVal dIva As Double, _
                                                 ByVal sConceptoEstatus As String, _
                                                 ByVal dtFecha As Date, ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbUpdate As System.Text.StringBuilder

        Try

            sdbUpdate = New System.Text.StringBuilder(991)
            sdbUpdate.Append("UPDATE conceptos_economicos SET ")
            sdbUpdate.Append(" id_entidad_emisora = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadEmisora))
            sdbUpdate.Append(",id_entidad_destino = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadDestino))
            sdbUpdate.Append(", descripcion = " & Database.Item("DBCentral").QueryLiteral.FromString(sDescripcion))
            sdbUpdate.Append(",importe  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporte))
            sdbUpdate.Append(",iva  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dIva))
            sdbUpdate.Append(",importe_irpf  = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dImporteIrpf))
            sdbUpdate.Append(",estatus_concepto = " & Database.Item("DBCentral").QueryLiteral.FromString(sConceptoEstatus))
            sdbUpdate.Append(",fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            sdbUpdate.Append(",ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sdbUpdate.Append(",ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' If no concept has this id, the update affects no row and raises no error.
            sdbUpdate.Append("  WHERE Id_Concepto= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            dbCmd = Database.Item("DBCentral").NewCommand(sdbUpdate.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbUpdate = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Sets the liquidation number of a Tortafen summary. The row is matched by
    ''' Id_Resumen_tortafen, so the given id must be the summary's id.
    ''' </summary>
    Public Function dbCmdUpdateLiquidacionNumResumenEconomicoTortafen(ByVal iIdResumen As Integer, _
                                                              ByVal sNumLiquidacion As String, _
                                                              ByVal sUsuario As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sdbUpdate As System.Text.StringBuilder

        Try

            sdbUpdate = New System.Text.StringBuilder(221)
            ' Only liquidacion_num and the two stamp columns change. The rest of the liquidation
            ' row is untouched.
            sdbUpdate.Append("UPDATE resumenes_tortafen_liquidaciones SET ")
            ' The number is stored as text through FromString, in whatever form the caller passes.
            sdbUpdate.Append(" liquidacion_num = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumLiquidacion))
            sdbUpdate.Append(",ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sdbUpdate.Append(",ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sdbUpdate.Append("  WHERE Id_Resumen_tortafen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            dbCmd = Database.Item("DBCentral").NewCommand(sdbUpdate.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbUpdate = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Links a concept to an expediente and a document by inserting into
    ''' conceptos_economicos_visado. One call adds one link, so a concept tied to several documents
    ''' needs one call for each document.
    ''' </summary>
    Public Function dbCmdInsertConceptoEconomicoDocumento(ByVal iIdConcepto As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, _
                                                          ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sdbConceptoEconomicoDocumento As System.Text.StringBuilder

        Try

            sdbConceptoEconomicoDocumento = New System.Text.StringBuilder(234)
            sdbConceptoEconomicoDocumento.Append("INSERT INTO conceptos_economicos_visado ")
            ' The column list and the VALUES appends that follow are matched by position.
            sdbConceptoEconomicoDocumento.Append(" ( id_concepto, id_expediente , id_documento, ultima_modificacion_fecha, ultima_modificacion_usuario)  ")
            sdbConceptoEconomicoDocumento.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            sdbConceptoEconomicoDocumento.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sdbConceptoEconomicoDocumento.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sdbConceptoEconomicoDocumento.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sdbConceptoEconomicoDocumento.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")
            dbCmd = Database.Item("DBCentral").NewCommand(sdbConceptoEconomicoDocumento.ToString)

        Catch ex As Exception
            If dbCmd IsNot Nothing Then dbCmd.Dispose() : dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sdbConceptoEconomicoDocumento = Nothing
        End Try

        Return dbCmd

    End Function

#End Region

End Module
