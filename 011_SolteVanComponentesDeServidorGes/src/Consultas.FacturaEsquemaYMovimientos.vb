' Builds SQL command objects, without running them, against the database registered as
' "DBCentral". They cover invoice schemes, invoice text, per-entity counters, accounting entries
' and the economic movements of a summary. Each function assembles the statement in a
' StringBuilder, puts integers in directly and passes strings, dates and some numbers through that
' database's QueryLiteral helpers, then hands the text to NewCommand and returns the unopened
' IDbCommand for the caller to run and dispose. All of them share one failure path: the error is
' written with SaveErrorInLogFile and replaced by a new LogSavedException. The results line up:
' dbCmdSelectFacturaSinEsquema yields invoice ids and dates, dbCmdSelectIdEsquemaVigenteFacturas
' turns a date into a scheme id, and dbCmdInsertFacturaEsquema records the pair.
Imports Generic.Databases
Imports System.Text.RegularExpressions

Partial Public Module Consultas


    ''' <summary>
    ''' Links an invoice to a scheme in facturas_Esquemas and stamps the row with sUsuario, quoted
    ''' through FromString, and with Now. Now is taken when the command is built, not when it runs.
    ''' For example, idFactura 42 and idEsquema 3 produce "VALUES ( 42 , 3 , &lt;date literal&gt; ,
    ''' &lt;user literal&gt; )".
    ''' </summary>
    Public Function dbCmdInsertFacturaEsquema(ByVal idFactura As Integer,
                                            ByVal idEsquema As Integer,
                                            ByVal sUsuario As String) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            ' The number passed is only the starting capacity of the builder; longer text simply
            ' makes it grow, so these sizes need no upkeep when a query changes.
            query = New Text.StringBuilder(605)


            query.Append("INSERT INTO facturas_Esquemas ( ")
            query.Append("ID_factura , id_esquema ,  ultima_modificacion_fecha ")
            query.Append(", ultima_modificacion_usuario ) VALUES ( ")
            ' Integers are appended through StringBuilder.Append rather than QueryLiteral, so they
            ' appear as plain digits in the statement.
            query.Append(idFactura)
            query.Append(" , ")
            query.Append(idEsquema)
            query.Append(" , ")
            query.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            query.Append(" , ")
            query.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            query.Append(" ")
            query.Append(") ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            ' Any exception from building the text or from NewCommand is logged, and the caller
            ' sees only a LogSavedException; the original exception type is not rethrown.
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            ' Finally only drops the local reference; it runs on both the success and the failure
            ' path and does not touch the returned command.
            query = Nothing
        End Try

        Return cmd

    End Function


    ''' <summary>
    ''' Removes the counter row for one entity, delegation and year. It uses the DELETE ... FROM
    ''' form, which names the same table twice, and it deletes nothing when no row matches.
    ''' </summary>
    Public Function dbCmdDeleteContadorEcoEntidadExterna(ByVal iIdentidad As Integer,
                                                         ByVal iIddelegacion As Integer,
                                                         ByVal sAno As String,
                                                         ByVal dtUltimaModificacionFecha As Date,
                                                         ByVal sUltimaModificacionUsuario As String,
                                                         ByVal iIncremento As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(655)

            query.Append("Delete eco_contadores_entidades_externas  ")

            query.Append("FROM eco_contadores_entidades_externas ")
            query.Append("WHERE id_entidad = ")
            query.Append(iIdentidad)
            query.Append(" AND id_delegacion = ")
            query.Append(iIddelegacion)
            query.Append(" AND ")
            query.Append("ano = ")
            ' The year is compared as a quoted string, so it must match the stored text exactly; a
            ' leading zero or a space makes it a different key.
            query.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAno))
            query.Append(" ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function


    ''' <summary>
    ''' Moves ultimo_numero_iva of the counter row keyed by entity, delegation and year by
    ''' iIncremento, and records dtUltimaModificacionFecha and the user as the last change. The sign
    ''' of iIncremento becomes an SQL operator, so the number appended after it is never negative.
    ''' </summary>
    Public Function dbCmdUpdateContadorEcoEntidadExterna(ByVal iIdentidad As Integer,
                                                         ByVal iIddelegacion As Integer,
                                                         ByVal sAno As String,
                                                         ByVal dtUltimaModificacionFecha As Date,
                                                         ByVal sUltimaModificacionUsuario As String,
                                                         ByVal iIncremento As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(655)

            query.Append("UPDATE eco_contadores_entidades_externas SET ultimo_numero_iva = ultimo_numero_iva ")
            ' Values of 1 or more add. Zero and negatives take the subtract branch: iIncremento =
            ' -3 becomes 3 and the text reads "ultimo_numero_iva - 3", while 0 yields "- 0", which
            ' leaves the counter unchanged.
            If iIncremento >= 1 Then
                query.Append("+ ")
            Else
                ' Integer.MinValue has no positive counterpart, so under default overflow checking
                ' this multiplication throws; the Catch below then logs it and throws
                ' LogSavedException.
                iIncremento = iIncremento * -1
                query.Append("- ")
            End If
            query.Append(iIncremento)

            query.Append(" , ultima_modificacion_fecha = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaModificacionFecha))
            query.Append(" ")
            query.Append(", ultima_modificacion_usuario = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.FromString(sUltimaModificacionUsuario))
            query.Append(" ")
            ' The WHERE keys are the same as in dbCmdDeleteContadorEcoEntidadExterna, so both
            ' commands act on the same counter rows.
            query.Append("FROM eco_contadores_entidades_externas ")
            query.Append("WHERE id_entidad = ")
            query.Append(iIdentidad)
            query.Append(" AND id_delegacion = ")
            query.Append(iIddelegacion)
            query.Append(" AND ")
            query.Append("ano = ")
            query.Append(Database.Item("DBCentral").QueryLiteral.FromString(sAno))
            query.Append(" ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then
                cmd.Dispose
                cmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function


    ''' <summary>
    ''' Sets iIdFactura on the concept lines of summary iIdResumen whose concept type is billable in
    ''' at least one of three ways; lines of other types keep their current id_factura. Example: a
    ''' summary with one line of a type having facturable_tortafen = 1 and one line of a type with
    ''' all three flags at 0 updates only the first line.
    ''' </summary>
    Public Function dbCmdUpdateActualizarFacturaEnResumen(ByVal iIdResumen As Integer,
                                                          ByVal iIdFactura As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(237)

            query.Append("UPDATE resumenes_conceptos_economicos  ")
            query.Append(" SET id_factura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFactura))
            ' conceptos_Economicos and tipos_conceptos_Economicos are joined only to reach the
            ' type flags; the rows written are those of resumenes_conceptos_economicos.
            query.Append(" FROM resumenes_conceptos_economicos r, conceptos_Economicos c, tipos_conceptos_Economicos t")
            query.Append(" WHERE ")
            query.Append(" r.id_concepto=c.Id_concepto ")
            query.Append(" AND c.id_tipo_concepto=t.id_tipo_concepto ")
            query.Append(" AND (t.facturable_tortafen=1 or t.facturable_Externo=1 or t.factura_essuplido=1) ")
            query.Append(" AND  id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function


    ''' <summary>
    ''' Replaces the free text of one invoice and stamps it with Now and sUsuario; every value, the
    ''' id included, goes through QueryLiteral.
    ''' </summary>
    Public Function dbCmdUpdateTextoFactura(ByVal iIdFactura As Integer, _
                                            ByVal sTexto As String, _
                                            ByVal sUsuario As String) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(221)

            query.Append("UPDATE facturas SET ")
            query.Append(" texto = " & Database.Item("DBCentral").QueryLiteral.FromString(sTexto))
            query.Append(",ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            query.Append(",ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            query.Append("  WHERE Id_factura= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFactura))

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function


    ''' <summary>
    ''' Reads the NIF of one entity; an id with no row in datos_entidades_entidades gives an empty
    ''' result, not an error.
    ''' </summary>
    Public Function dbCmdSelectNIFEntidadFacturacion(ByVal iIdentidad As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(162)

            query.Append("SELECT nif ")
            query.Append("FROM datos_entidades_entidades ")
            query.Append("WHERE ( id_entidad = ")
            query.Append(iIdentidad)
            query.Append(" ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Finds the scheme whose validity range contains dtFecha: it starts on or before that date and
    ''' ends on or after it or has no end. The literal is built twice because both bounds compare
    ''' against it. If ranges overlap, more than one id_esquema comes back; if none covers the date,
    ''' none does.
    ''' </summary>
    Public Function dbCmdSelectIdEsquemaVigenteFacturas(ByVal dtFecha As Date) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(162)

            query.Append("SELECT id_esquema ")
            query.Append("FROM tipos_facturas_esquemas")
            query.Append(" WHERE  fecha_inicial <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            query.Append(" AND (fecha_final>=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha) & "  or Fecha_Final is null)")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function


    ''' <summary>
    ''' Reads the scheme text for one id, such as an id returned by
    ''' dbCmdSelectIdEsquemaVigenteFacturas or dbCmdSelectFacturaEsquema.
    ''' </summary>
    Public Function dbCmdSelectEsquemaVigenteFacturas(ByVal iIdEsquema As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(162)

            query.Append("SELECT esquema ")
            query.Append("FROM tipos_facturas_esquemas")
            query.Append(" WHERE  id_esquema= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEsquema))

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Reads back the texto column of one invoice, the same column that dbCmdUpdateTextoFactura
    ''' writes.
    ''' </summary>
    Public Function dbCmdSelectFacturasTexto(ByVal iIdFactura As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(162)


            query.Append("SELECT texto ")
            query.Append("FROM facturas")
            query.Append(" WHERE  id_factura= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFactura))

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Returns the scheme ids stored for an invoice by dbCmdInsertFacturaEsquema; nothing in this
    ''' statement limits the result to one row.
    ''' </summary>
    Public Function dbCmdSelectFacturaEsquema(ByVal iIdFactura As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(162)


            query.Append("SELECT id_esquema ")
            query.Append("FROM facturas_esquemas")
            query.Append(" WHERE  id_factura= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdFactura))

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Lists numbered, dated invoices that have no row in Facturas_Esquemas yet, each with the
    ''' delegation of the economic summary it is attached to.
    ''' </summary>
    Public Function dbCmdSelectFacturaSinEsquema() As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(162)

            ' DISTINCT is needed because an invoice joins to one row per concept line; without it
            ' the same invoice would repeat. An invoice whose lines lie in summaries of different
            ' delegations still appears once per delegation.
            query.Append(" SELECT DISTINCT Facturas_Tortafen.Id_Factura AS id_Factura, Facturas_Tortafen.Num_factura, Facturas.Fecha, Resumenes_Economicos.Id_Delegacion ")
            query.Append(" FROM         Facturas_Tortafen INNER JOIN ")
            query.Append(" Facturas ON Facturas_Tortafen.Id_Factura = Facturas.Id_Factura INNER JOIN ")
            query.Append(" Resumenes_Conceptos_Economicos ON Facturas.Id_Factura = Resumenes_Conceptos_Economicos.Id_Factura INNER JOIN ")
            query.Append(" Resumenes_Economicos ON Resumenes_Conceptos_Economicos.Id_Resumen = Resumenes_Economicos.Id_Resumen ")
            ' Num_factura is compared with the string '0', so a zero number counts as unnumbered
            ' and that invoice is skipped, as are invoices with no date.
            query.Append(" WHERE     (Facturas_Tortafen.Num_factura IS NOT NULL) AND (Facturas_Tortafen.Num_factura <> '0') AND (Facturas.Fecha IS NOT NULL) ")
            query.Append(" AND Facturas_Tortafen.Id_Factura NOT IN (Select Id_Factura FROM Facturas_Esquemas) ")
            ' Rows come grouped by delegation and, within each delegation, in ascending invoice
            ' id.
            query.Append(" order by id_Delegacion,facturas_Tortafen.id_factura ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Records that accounting entry iAsiento of type sTipoAsiento was generated for summary
    ''' iIdResumen, with Now and sUsuario as the last change.
    ''' </summary>
    Public Function dbcmdInsertResumenesAsiento(ByVal iIdResumen As Integer,
                                                ByVal iAsiento As Integer,
                                                ByVal sTipoAsiento As String,
                                                ByVal sUsuario As String) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(357)

            query.Append("INSERT INTO resumenes_cobros_asientos ")
            query.Append("( id_resumen , id_asiento, Tipo_Asiento,  ")
            query.Append(" ultima_modificacion_fecha ,ultima_modificacion_usuario )")
            ' Here the ids also go through FromNumber, while the type and the user are quoted with
            ' FromString.
            query.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            query.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(iAsiento))
            query.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sTipoAsiento))
            query.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            query.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Returns one row per concept line of the summary whose type is billable only externally, with
    ''' the concept amount and the account number of the type; no invoice table is joined, so lines
    ''' appear whether or not they carry an id_factura.
    ''' </summary>
    Public Function dbCmdSelectSeleccionarMovimientosNoFacturablesTORTAFEN(ByVal iIdResumen As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(899)

            query.Append("SELECT conceptos_economicos.descripcion , resumenes_economicos.fecha ")
            query.Append(", conceptos_economicos.importe , tipos_conceptos_economicos.numcuenta ")
            query.Append("FROM resumenes_conceptos_economicos ")
            query.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            query.Append("= conceptos_economicos.id_concepto ")
            query.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            query.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            query.Append("INNER JOIN resumenes_economicos ON resumenes_conceptos_economicos.id_resumen ")
            query.Append("= resumenes_economicos.id_resumen ")
            ' A row is returned only when facturable_tortafen is 0 and facturable_externo is
            ' 1 for the concept type. The date comes from the summary, not from any invoice.
            query.Append("WHERE ( tipos_conceptos_economicos.facturable_tortafen = 0 ) AND ")
            query.Append("( resumenes_conceptos_economicos.id_resumen = ")
            query.Append(iIdResumen)
            query.Append(" ) AND ")
            query.Append("( tipos_conceptos_economicos.facturable_externo ")
            query.Append("= 1 ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Covers concept types with facturable_tortafen = 1 that are not recharged expenses. Because
    ''' the query starts from facturas, only lines whose id_factura is already set appear, which is
    ''' what dbCmdUpdateActualizarFacturaEnResumen sets. facturas.importe_iva is the invoice's total
    ''' VAT and repeats on each of its lines.
    ''' </summary>
    Public Function dbCmdSelectSeleccionarMovimientosApunte(ByVal iIdResumen As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(763)

            query.Append("SELECT facturas.fecha AS fecha , conceptos_economicos.iva,conceptos_economicos.descripcion, tipos_conceptos_economicos.numcuentaiva, ")
            ' Two delegations come back under separate aliases, the one on the concept type and
            ' the one on the concept line, because the two can differ.
            query.Append("facturas.importe_iva, tipos_conceptos_economicos.id_delegacion as Delegacion_Economica,conceptos_economicos.id_delegacion  as Delegacion_Tramite ")
            query.Append(" FROM facturas ")
            query.Append("INNER JOIN resumenes_conceptos_economicos ON facturas.id_factura ")
            query.Append("= resumenes_conceptos_economicos.id_factura ")
            query.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            query.Append("= conceptos_economicos.id_concepto ")
            query.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            query.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            query.Append("WHERE ( tipos_conceptos_economicos.facturable_tortafen = 1 ) AND tipos_conceptos_economicos.factura_essuplido=0 AND ")
            query.Append("( resumenes_conceptos_economicos.id_resumen = ")
            query.Append(iIdResumen)
            query.Append(" ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function



    ''' <summary>
    ''' Same shape as dbCmdSelectSeleccionarMovimientosNoFacturablesTORTAFEN, but it filters on
    ''' factura_essuplido instead of facturable_externo. A type with facturable_tortafen = 0 and
    ''' both other flags set therefore shows up in both results.
    ''' </summary>
    Public Function dbCmdSelectSeleccionarMovimientosSuplidos(ByVal iIdResumen As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(763)

            query.Append("SELECT conceptos_economicos.descripcion , resumenes_economicos.fecha ")
            query.Append(", conceptos_economicos.importe , tipos_conceptos_economicos.numcuenta ")
            query.Append("FROM resumenes_conceptos_economicos ")
            query.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            query.Append("= conceptos_economicos.id_concepto ")
            query.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            query.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            query.Append("INNER JOIN resumenes_economicos ON resumenes_conceptos_economicos.id_resumen ")
            query.Append("= resumenes_economicos.id_resumen ")
            ' Recharged expenses are selected as concept types that are not billable
            ' (facturable_tortafen = 0) but are flagged factura_essuplido = 1.
            query.Append("WHERE ( tipos_conceptos_economicos.facturable_tortafen = 0 ) AND ")
            query.Append("( resumenes_conceptos_economicos.id_resumen = ")
            query.Append(iIdResumen)
            query.Append(" ) AND ")
            query.Append("( tipos_conceptos_economicos.factura_essuplido ")
            query.Append("= 1 ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Gets the current collegiate id of an entity. The inner join to datos_entidades_entidades
    ''' adds no column, but it drops the row when the entity is missing from that table.
    ''' </summary>
    Function dbCmdSelectColegiadoFromEntidad(ByVal iIdEntidad As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(330)

            query.Append("SELECT arq_colegiados.id_colegiado_actual ")
            query.Append("FROM arq_colegiados ")
            query.Append("INNER JOIN datos_entidades_entidades ON arq_colegiados.id_entidad ")
            query.Append("= datos_entidades_entidades.id_entidad ")
            query.Append("WHERE ( datos_entidades_entidades.id_entidad = ")
            query.Append(iIdEntidad)
            query.Append(" ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Finds the collegiate of a liquidation summary by joining arq_colegiados.id_entidad to
    ''' id_entidad_colegiado. Unlike dbCmdSelectColegiadoFromEntidad, it returns id_colegiado rather
    ''' than id_colegiado_actual.
    ''' </summary>
    Function dbCmdSelectColegiadoDeResumen(ByVal iIdResumen As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(330)

            query.Append("SELECT arq_colegiados.id_colegiado ")
            query.Append("FROM arq_colegiados ")
            query.Append("INNER JOIN resumenes_tortafen_liquidaciones ON arq_colegiados.id_entidad ")
            query.Append("= resumenes_tortafen_liquidaciones.id_entidad_colegiado ")
            query.Append("WHERE ( resumenes_tortafen_liquidaciones.id_resumen_tortafen = ")
            query.Append(iIdResumen)
            query.Append(" ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Returns one row per billable, non-recharged concept line of the summary. Each row carries
    ''' the line's amount and VAT rate along with its invoice's NIF, date, net, VAT, total, number,
    ''' series and VAT type, so invoice-level amounts repeat on every line of the same invoice.
    ''' </summary>
    Public Function dbCmdSelectSeleccionarMovimientosDeFactura(ByVal iIdResumen As Integer) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            query = New Text.StringBuilder(1802)

            query.Append("SELECT conceptos_economicos.importe, conceptos_economicos.iva, facturas.Id_Entidad, ")
            query.Append(" facturas.nif_entidad AS nif , facturas.fecha AS fecha , facturas.importe_total_neto as neto, facturas.importe_iva AS importeiva , ")
            query.Append(" facturas_tortafen.num_factura AS num_factura , conceptos_economicos.descripcion, tipos_conceptos_economicos.id_delegacion as Delegacion_Economica,conceptos_economicos.id_delegacion  as Delegacion_Tramite,")
            ' The name is apellido2, a space, apellido1, a comma and nombre, for example "A2 A1,
            ' N". If any part is NULL, or the entity has no person row, the + concatenation yields
            ' NULL under default null handling, and COALESCE then falls back to the organisation
            ' name.
            query.Append(" coalesce ( datos_entidades_personas.apellido2 +  ' ' ")
            query.Append("+ datos_entidades_personas.apellido1 +   ', ' ")
            query.Append("+ datos_entidades_personas.nombre , datos_entidades_organismos.nombre) as nombre,")
            query.Append(" tipos_conceptos_economicos.numcuenta, ")
            query.Append(" tipos_conceptos_economicos.factura_serie AS serie, ")
            query.Append(" facturas_tortafen.tipo_iva AS tipoiva , facturas.importe_total AS total ")
            query.Append("FROM facturas ")
            query.Append("INNER JOIN resumenes_conceptos_economicos ON facturas.id_factura ")
            query.Append("= resumenes_conceptos_economicos.id_factura ")
            query.Append("INNER JOIN conceptos_economicos ON resumenes_conceptos_economicos.id_concepto ")
            query.Append("= conceptos_economicos.id_concepto ")
            ' The inner joins to facturas_tortafen and datos_entidades_entidades drop invoices
            ' that lack a row in either; the two LEFT joins keep the row when only the person data
            ' or only the organisation data exists.
            query.Append("INNER JOIN facturas_tortafen ON facturas.id_factura ")
            query.Append("= facturas_tortafen.id_factura ")
            query.Append("INNER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            query.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            query.Append("INNER JOIN datos_entidades_entidades ON facturas.id_entidad ")
            query.Append("= datos_entidades_entidades.id_entidad ")
            query.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            query.Append("= datos_entidades_organismos.id_entidad ")
            query.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            query.Append("= datos_entidades_personas.id_entidad ")
            ' This filter matches dbCmdSelectSeleccionarMovimientosApunte, so both queries cover
            ' the same concept lines of a summary.
            query.Append("WHERE  tipos_conceptos_economicos.facturable_tortafen = 1 AND tipos_conceptos_economicos.factura_essuplido=0 AND ")
            query.Append("( resumenes_conceptos_economicos.id_resumen = ")
            query.Append(iIdResumen)
            query.Append(" ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Reads the highest asiento already used by a delegation in the table named by sTabla. When
    ''' the delegation has no rows there, MAX returns NULL rather than zero.
    ''' </summary>
    Function dbCmdSelectNuevoAsiento(ByVal iId_Delegacion As Integer, _
                                    ByVal sTabla As String) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            ' sTabla goes into the text as an identifier, not a quoted literal, so it is limited
            ' to word characters, dots and square brackets: "dbo.[Asientos]" passes and "Asientos;
            ' x" is rejected. The ArgumentException is raised inside the Try, so the caller
            ' receives a LogSavedException. An empty name or Nothing skips the check and leaves
            ' FROM with no table.
            If Not String.IsNullOrEmpty(sTabla) AndAlso Not Regex.IsMatch(sTabla, "^[\w\.\[\]]+$") Then
                Throw New ArgumentException("Nombre de tabla no valido.", "sTabla")
            End If

            query = New Text.StringBuilder(220)

            query.Append("SELECT max ( asiento ) AS maximo ")
            query.Append("FROM ")
            query.Append(sTabla)
            query.Append(" ")
            query.Append("WHERE ( id_delegacion = ")
            query.Append(iId_Delegacion)
            query.Append(" ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Works like dbCmdSelectNuevoAsiento but reads MAX of ContadorMov. The same identifier check
    ''' applies, and a delegation with no rows again yields NULL.
    ''' </summary>
    Function dbCmdSelectNuevoContadorMov(ByVal iIdDelegacion As Integer, _
                                         ByVal sTabla As String) As IDbCommand

        Dim cmd As IDbCommand
        Dim query As Text.StringBuilder

        Try

            If Not String.IsNullOrEmpty(sTabla) AndAlso Not Regex.IsMatch(sTabla, "^[\w\.\[\]]+$") Then
                Throw New ArgumentException("Nombre de tabla no valido.", "sTabla")
            End If

            query = New Text.StringBuilder(220)

            query.Append("SELECT max ( ContadorMov ) AS maximo ")
            query.Append("FROM ")
            query.Append(sTabla)
            query.Append(" ")
            query.Append("WHERE ( id_delegacion = ")
            query.Append(iIdDelegacion)
            query.Append(" ) ")

            cmd = Database.Item("DBCentral").NewCommand(query.ToString)

        Catch ex As Exception
            If cmd IsNot Nothing Then cmd.Dispose
            cmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            query = Nothing
        End Try

        Return cmd

    End Function
End Module
