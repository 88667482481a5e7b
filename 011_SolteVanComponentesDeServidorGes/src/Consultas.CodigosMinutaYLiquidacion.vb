' Builds, without running them, IDbCommand objects on the "DBCentral" database for economic
' summaries, minute and settlement numbering, and the removal of collection/payment data. Every
' function puts its SQL together in a StringBuilder and passes values through the database's
' QueryLiteral formatters (FromString, FromNumber, FromDateTime), then wraps the text with
' NewCommand and returns it for the caller to execute and dispose. Each update also writes the
' modification date and user columns. Several deletes find their rows through
' resumenes_cobros_pagos or resumenes_cobros_asientos, so those link rows must still exist when
' they run. Any failure is logged through LogServer and surfaces as LogSavedException.
#Region "Option Strict"

Option Strict On

#End Region

#Region "Imports"

Imports System.Text

Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log
Imports SolteVan.ComponentesDeServicio.Constantes
Imports SolteVan.ComponentesDeServicio.Constantes.Documentacion

#End Region

Partial Public Module Consultas

#Region "Construccion"


    'CREa la consulta para el update de Fecha Liquidado en la Tabla Resumenes_Economicos
    Public Function dbCmdUpdateResumenEconomicoFecha(ByVal iIdResumen As Integer, _
                                                      ByVal dtFecha As Date, _
                                                      ByVal sUsuario As String) As IDbCommand
        ' dbCmd has no initializer, so it stays Nothing until NewCommand returns. The Catch block
        ' therefore disposes only a command that was actually created.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            ' The number is only the starting buffer size. StringBuilder grows past it when the
            ' text is longer, so a wrong estimate costs an extra allocation and nothing more.
            sql = New StringBuilder(221)
            sql.Append("UPDATE resumenes_economicos SET ")
            ' The date is sent through FromDateTime, the same as the audit stamp.
            sql.Append(" fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            ' Now is read from this process's clock when the command is built, not when the caller
            ' executes it. A command built and run later carries the build time.
            sql.Append(",ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(",ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))

            ' Only the summary with this Id_Resumen is updated. If no row matches, the statement
            ' affects zero rows and raises no error.
            sql.Append("  WHERE Id_Resumen= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))

            ' NewCommand only creates the command object; nothing is sent to the database here.
            ' The returned IDbCommand belongs to the caller, who executes and disposes it.
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            ' If the failure happened after the command was created, it is disposed here so that
            ' no half-built command escapes the function.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' The exception is written to the log file before the new exception is thrown.
            ' LogSavedException is created without the original exception, so callers get only the
            ' signal that the error has been logged.
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            ' Finally runs on both the success and the failure path, releasing the builder whether
            ' the command was returned or not.
            sql = Nothing
        End Try
    End Function

    'Crea la consulta para el update de los codigos de minutas
    Public Function dbCmdUpdateCodigoMinuta(ByVal iIdConcepto As Integer, ByVal sCodigoMinuta As String, ByVal sUsuario As String) As IDbCommand
        ' Writes a minute number onto the minutas rows of one economic concept and stamps the
        ' modification user and time. Every minutas row with that Id_Concepto gets the same
        ' minuta_num.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(200)
            sql.Append("update minutas ")
            ' The code goes through FromString, so minuta_num is stored as whatever text the
            ' caller passes, leading zeros included.
            sql.Append(" set minuta_num =" & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoMinuta))
            sql.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" WHERE Id_Concepto=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function
    'Crea la consulta para el update del contador de las minutas
    Public Function dbCmdUpdateContadorMinuta(ByVal iAno As Integer, _
                                              ByVal iIdDelegacion As String, _
                                              ByVal bEsObraOficial As Boolean, _
                                              ByVal Incremento As Integer, _
                                              ByVal sUsuario As String) As IDbCommand

        ' Advances the per-year, per-delegation minute counter held in gestion_economica_acum. It
        ' pairs with dbCmdSelectUltimoCodigoMinuta, which reads the same column for the same year
        ' and delegation.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(200)
            sql.Append("update gestion_economica_acum ")
            ' The flag chooses the counter: minuta_num for ordinary work, minuta_num_OO when
            ' bEsObraOficial is True. dbCmdSelectUltimoCodigoMinuta makes the same choice, so both
            ' must be given the same flag.
            If bEsObraOficial = False Then
                ' The database adds the increment to the value it holds at execution time, not to
                ' a value read earlier. For example, 41 with Incremento 1 becomes 42, and a
                ' negative Incremento lowers the counter.
                sql.Append(" set minuta_num =minuta_num + " & Database.Item("DBCentral").QueryLiteral.FromNumber(Incremento))
            Else
                sql.Append(" set minuta_num_OO =minuta_num_OO + " & Database.Item("DBCentral").QueryLiteral.FromNumber(Incremento))
            End If
            sql.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' If there is no row for this year and delegation, nothing is updated and no counter
            ' row is created.
            sql.Append(" WHERE Id_Ano=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iAno))
            ' The delegation id arrives as a String and is converted with CDbl. For example, "7"
            ' becomes 7, while "abc" throws InvalidCastException, which the Catch logs and turns
            ' into LogSavedException.
            sql.Append(" AND Id_Delegacion=" & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdDelegacion)))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Sets the status text of a single economic concept by its Id_Concepto and stamps the
    ''' modification user and time.
    ''' </summary>
    Public Function dbCmdUpdateConceptosEconomicosEstatus(ByVal iIdConcepto As Integer, _
                                                          ByVal sConceptoEstatus As String, _
                                                          ByVal sUsuario As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(200)
            sql.Append("update Conceptos_economicos ")
            sql.Append(" set estatus_concepto =" & Database.Item("DBCentral").QueryLiteral.FromString(sConceptoEstatus))
            sql.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sql.Append(" WHERE Id_Concepto=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdConcepto))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets the same status on every economic concept linked to one summary, instead of on one
    ''' concept as dbCmdUpdateConceptosEconomicosEstatus does.
    ''' </summary>
    Public Function dbCmdUpdateConceptosEconomicosResumenEstatus(ByVal iIdResumen As Integer, _
                                                        ByVal sEstatusFinal As String, _
                                                        ByVal sUsuario As String) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(200)
            sql.Append("update Conceptos_economicos ")
            sql.Append(" set estatus_concepto =" & Database.Item("DBCentral").QueryLiteral.FromString(sEstatusFinal))
            sql.Append(",ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sql.Append(",ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' The UPDATE ... FROM join limits the update to concepts with a row in
            ' Resumenes_Conceptos_Economicos for the given summary. Concepts not linked to it are
            ' left unchanged.
            sql.Append(" FROM Conceptos_economicos c, Resumenes_Conceptos_Economicos r ")
            sql.Append(" WHERE c.id_Concepto=r.id_concepto")
            sql.Append(" AND  Id_Resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function


    'crea la consulta para obtner el ultimo codigo de minuta
    Public Function dbCmdSelectUltimoCodigoMinuta(ByVal iAno As Integer, _
                                                  ByVal iIdDelegacion As Integer, _
                                                  ByVal bObraOficial As Boolean) As IDbCommand

        ' Reads the highest value of the chosen minute counter for one year and delegation. MAX
        ' returns a single row, whose value is NULL (DBNull to the caller) when no row matches.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(222)
            ' The column choice mirrors dbCmdUpdateContadorMinuta: minuta_num when bObraOficial is
            ' False, minuta_num_OO otherwise.
            If bObraOficial = False Then
                sql.Append("SELECT max(Minuta_Num) ")
            Else
                sql.Append("SELECT max(Minuta_Num_OO) ")
            End If
            sql.Append(" FROM gestion_economica_acum ")
            sql.Append(" WHERE id_ano = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAno))
            sql.Append(" AND id_Delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing

        End Try

    End Function


    Public Function dbCmdSelectUltimaFechaConfirmacionLiquidacion(ByVal iAno As Integer, _
                                                                  ByVal iIdDelegacion As Integer) As IDbCommand
        ' Finds the latest fecha among a delegation's summaries in one year. It counts only
        ' summaries that have a settlement row, matched through l.id_resumen_tortafen. The fecha
        ' it reads is the one written by dbCmdUpdateResumenEconomicoFecha.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(222)
            sql.Append("SELECT max(fecha) ")
            sql.Append(" FROM resumenes_Economicos  r,resumenes_Tortafen_liquidaciones l")
            sql.Append(" WHERE  r.id_resumen=l.id_resumen_tortafen ")
            ' DatePart(yyyy, fecha) compares the calendar year of the date with iAno. A date of 31
            ' December 2023 counts for iAno 2023, not 2024.
            sql.Append(" AND DatePart(yyyy, fecha) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iAno))
            sql.Append(" AND id_Delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            ' Summaries whose estatus_resumen is 'P' are excluded. Rows with a NULL status are
            ' excluded too, because a comparison with NULL is never true.
            sql.Append(" AND estatus_resumen <> 'P'")
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    Public Function dbCmdSelectUltimoNumLiquidacion(ByVal scabecera As String, _
                                                    ByVal iNumCaracteresCabecera As Integer, _
                                                    ByVal lmin As Long, _
                                                    ByVal lmax As Long) As IDbCommand

        ' liquidacion_num is treated as a fixed-length header followed by a numeric tail. The
        ' query returns the largest tail within the inclusive range lmin..lmax among numbers that
        ' start with scabecera. The result is NULL when nothing qualifies.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(222)
            ' SQL substring is 1-based, so iNumCaracteresCabecera + 1 is the first character after
            ' the header, and the length of 15 takes the rest of the code. For example, with a
            ' 3-character header, "24L00057" gives "00057", which converts to 57.
            sql.Append(" SELECT MAX(convert(int,substring(liquidacion_num," & (iNumCaracteresCabecera + 1).ToString & ",15))) ")
            sql.Append(" FROM  resumenes_tortafen_liquidaciones ")
            ' The header length is written as a plain integer literal. The header text goes
            ' through FromString, so only codes whose first iNumCaracteresCabecera characters
            ' equal scabecera are considered.
            sql.Append(" WHERE  substring(liquidacion_num,1," & iNumCaracteresCabecera.ToString & ")= " & Database.Item("DBCentral").QueryLiteral.FromString(scabecera) & " ")
            ' Codes whose third character is 'A' are left out, whatever header is requested.
            sql.Append(" AND  substring(liquidacion_num,3,1)<> 'A'  ")
            ' The bounds are compared with the converted integer, not the text. For example, with
            ' lmin 1 and lmax 999, a tail of 57 counts and a tail of 1000 does not.
            sql.Append(" AND convert(int,substring(liquidacion_num," & (iNumCaracteresCabecera + 1).ToString & ",15)) >= " & Database.Item("DBCentral").QueryLiteral.FromNumber(lmin))
            sql.Append(" AND convert(int,substring(liquidacion_num," & (iNumCaracteresCabecera + 1).ToString & ",15)) <=  " & Database.Item("DBCentral").QueryLiteral.FromNumber(lmax))

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally
            sql = Nothing
        End Try
    End Function


    Public Function dbCmdSelectUltimoCodigoLiquidacionProvisional(ByVal iAno As String) As IDbCommand
        ' Returns the highest whole settlement code whose first two characters equal the text
        ' passed in iAno. The parameter is a String and is compared as text.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(106)
            ' MAX compares liquidacion_num as text, so the highest code is chosen by character
            ' order. This matches numeric order only when the codes have the same length. For
            ' example, "249" ranks above "2410".
            sql.Append("SELECT max(liquidacion_num) ")
            sql.Append("FROM resumenes_tortafen_liquidaciones ")
            sql.Append(" WHERE substring(liquidacion_num,1,2)= " & Database.Item("DBCentral").QueryLiteral.FromString(iAno))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    Public Function dbCmdSelectResumenConceptosEconomicosFacturables(ByVal iId_Resumen As Integer) As IDbCommand
        ' Lists the concepts of a summary whose type has facturable_tortafen = 1, with their
        ' amounts, tax fields, destination entity, account number and invoice series. The inner
        ' joins drop any concept without a visado row, an expediente or a type.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(1802)
            ' The Expediente column joins the file code, a comma and space, and the document id.
            ' For example, code "E-12" with document 3 gives "E-12, 3".
            sql.Append("SELECT v.id_expediente,v.id_documento, e.Expediente_Codigo+', '+convert(varchar,v.id_documento) as Expediente, c.importe,c.importe_irpf,c.iva,c.Id_Entidad_destino, c.descripcion,c.fecha,c.estatus_concepto,t.numcuenta,t.factura_serie  ")
            sql.Append(" FROM resumenes_conceptos_economicos r, conceptos_Economicos c, conceptos_economicos_visado v, expedientes e, tipos_Conceptos_economicos t")
            sql.Append(" WHERE r.id_concepto=c.id_concepto ")
            sql.Append(" AND c.id_tipo_concepto=t.id_tipo_concepto ")
            sql.Append(" AND c.id_concepto=v.id_concepto ")
            sql.Append(" AND v.id_Expediente=e.id_Expediente ")
            sql.Append(" AND t.facturable_tortafen = 1")
            sql.Append(" AND r.id_resumen = ")
            ' Append(Integer) writes the decimal digits of the id straight into the SQL text
            ' instead of going through QueryLiteral.
            sql.Append(iId_Resumen)

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    Public Function dbCmdSelectResumenConceptosEconomicosSuplidos(ByVal iId_Resumen As Integer) As IDbCommand
        ' Returns the same columns and joins as dbCmdSelectResumenConceptosEconomicosFacturables,
        ' but filters on factura_essuplido. A type flagged both facturable_tortafen and
        ' factura_essuplido appears in both results.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(1802)
            sql.Append("SELECT v.id_expediente,v.id_documento, e.Expediente_Codigo+', '+convert(varchar,v.id_documento) as Expediente,c.importe,c.importe_irpf,c.iva,c.Id_Entidad_destino, c.descripcion,c.fecha,c.estatus_concepto,t.numcuenta,t.factura_serie  ")
            sql.Append(" FROM resumenes_conceptos_economicos r, conceptos_Economicos c,tipos_Conceptos_economicos t, conceptos_Economicos_visado v, expedientes e")
            sql.Append(" WHERE r.id_concepto=c.id_concepto ")
            sql.Append(" AND c.id_tipo_concepto=t.id_tipo_concepto ")
            sql.Append(" AND c.id_concepto=v.id_concepto ")
            sql.Append(" AND v.id_Expediente=e.id_Expediente ")
            sql.Append(" AND t.factura_essuplido=1")
            sql.Append(" AND r.id_resumen = ")
            sql.Append(iId_Resumen)

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    Public Function dbCmdSelectResumenConceptosEconomicosNoFacturablesTortafen(ByVal iId_Resumen As Integer) As IDbCommand
        ' Lists the concepts of a summary that go to outside billing rather than to
        ' facturable_tortafen.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(1802)
            ' The column list begins at importe, with no id_expediente, id_documento or
            ' Expediente. Code that reads the facturable or suplidos results by position cannot
            ' read these rows the same way.
            sql.Append("SELECT c.importe,c.importe_irpf,c.iva,c.Id_Entidad_destino, c.descripcion,c.fecha,c.estatus_concepto,t.numcuenta,t.factura_serie  ")
            sql.Append(" FROM resumenes_conceptos_economicos r, conceptos_Economicos c,tipos_Conceptos_economicos t")
            sql.Append(" WHERE r.id_concepto=c.id_concepto ")
            sql.Append(" AND c.id_tipo_concepto=t.id_tipo_concepto ")
            ' Only types not flagged facturable_tortafen but flagged facturable_Externo are returned.
            ' There are no file columns, because visado is not joined.
            sql.Append(" AND  t.facturable_tortafen = 0")
            sql.Append(" AND t.facturable_Externo=1")
            sql.Append(" AND r.id_resumen = ")
            sql.Append(iId_Resumen)

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function


#End Region

#Region " resumenes TORTAFEN "

    Public Function dbCmdSelectMinutasOriginalesResumenTORTAFEN(ByVal iIdResumen As Integer) As IDbCommand

        ' For one summary given by iIdResumen, follows each of its concepts (c1) through
        ' id_concepto_relacionado to the original concept (c2). It returns c2's file, the external
        ' summary and its minute number, amounts and VAT, the advances summed, and the client's
        ' tax id, VAT number and name.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(1110)


            ' Advances are added up with SUM, and Isnull turns a NULL advance into 0. A summary
            ' with no advances therefore shows 0 rather than NULL.
            sql.Append("SELECT v.id_expediente,v.id_documento, e.Expediente_Codigo+','+convert(varchar,v.id_documento) as Expediente,r2.id_resumen , re.resumen_num as minuta , c2.importe , c2.importe_irpf , sum(Isnull(an.importe,0)) as Anticipos,")
            sql.Append("c2.IVA , rtrim(isnull(de.nif,'')) as NifCliente, Isnull(fe.num_colexiado_iva,'') as NumIva, ")
            ' A person's name is built as "apellido1 apellido2, nombre", and isnull keeps a
            ' missing second surname from blanking it. When the person fields are NULL the
            ' concatenation is NULL, and coalesce falls back to the organisation's name.
            sql.Append("coalesce(P.apellido1 + ' ' + isnull(p.apellido2,'') + ', '+p.nombre, o.nombre) as cliente ")
            sql.Append("FROM conceptos_economicos c1 , conceptos_economicos c2 , tipos_conceptos_economicos t, conceptos_Economicos_visado v, expedientes e,")
            sql.Append("resumenes_conceptos_economicos r1 , resumenes_conceptos_economicos r2, resumenes_externos re, anticipos an, ")
            sql.Append("facturas f , facturas_externas fe, ")
            sql.Append("datos_entidades_entidades de , datos_entidades_organismos o, datos_entidades_personas p ")
            ' The rows are limited to identificador equal to a fixed value, sent as a Double
            ' literal through FromNumber.
            sql.Append("WHERE identificador =" & Database.Item("DBCentral").QueryLiteral.FromNumber(10.0))
            sql.Append(" AND t.id_tipo_concepto = c1.id_tipo_concepto ")
            sql.Append(" AND c2.id_concepto=v.id_concepto ")
            sql.Append(" AND v.id_Expediente=e.id_Expediente ")
            sql.Append(" AND c1.id_concepto_relacionado = c2.id_concepto ")
            sql.Append(" AND c1.id_concepto = r1.id_concepto ")
            sql.Append(" AND c2.id_concepto= r2.id_concepto ")
            ' *= is the old outer-join operator: r2 rows are kept even without a matching invoice
            ' in facturas or facturas_externas. In that case, num_colexiado_iva comes out as ''
            ' through the Isnull above.
            sql.Append(" AND r2.id_factura*= f.id_factura")
            sql.Append(" AND r2.id_resumen = re.id_resumen_externo ")
            sql.Append(" AND r2.id_factura*= fe.id_factura ")
            ' This is an inner join, so an original concept whose destination entity has no
            ' datos_entidades_entidades row is left out of the result.
            sql.Append(" AND c2.id_entidad_destino= de.id_entidad")
            sql.Append(" AND de.id_entidad*= o.id_entidad")
            sql.Append(" AND de.id_entidad*= p.id_entidad  ")
            ' Advances are outer-joined, so a summary with several advances yields several joined
            ' rows. The GROUP BY below folds them back into one line, with the SUM as the total.
            sql.Append(" AND r2.id_Resumen*=an.id_Resumen ")
            sql.Append(" AND r1.id_resumen =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            ' The GROUP BY repeats every non-aggregated SELECT expression exactly. A column added
            ' to the SELECT must be added here too, or the query fails.
            sql.Append(" group by v.id_expediente,v.id_documento, e.Expediente_Codigo+','+convert(varchar,v.id_documento) ,r2.id_resumen , ")
            sql.Append(" re.resumen_num, c2.importe , c2.importe_irpf , c2.IVA , rtrim(isnull(de.nif,'')), Isnull(fe.num_colexiado_iva,''), ")
            sql.Append(" coalesce(P.APELLIDO1 + ' ' + isnull(p.apellido2,'') + ', '+p.nombre, o.nombre) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

#End Region



#Region " Borrado COBROS PAGOS"

    Public Function dbCmdDeleteMovimientosCobro(ByVal sTabla As String, _
                                                ByVal iIdCobro As Integer, _
                                                ByVal iIdDelegacion As Integer) As IDbCommand
        ' Deletes movement rows of a collection/payment from the table named by sTabla, keeping
        ' only rows of the given delegation. The target table needs asiento and id_delegacion
        ' columns.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(408)
            ' The table name is put into the SQL text as it is, without QueryLiteral, so sTabla
            ' must be a bare table name.
            sql.Append("DELETE " & sTabla)
            ' The asiento ids come from resumenes_cobros_asientos through resumenes_cobros_pagos.
            ' This command must therefore run before dbCmdDeleteCobroAsientos removes those rows,
            ' or it matches nothing.
            sql.Append(" WHERE asiento IN ( ")
            sql.Append("SELECT id_asiento ")
            sql.Append("FROM resumenes_cobros_pagos r ,  resumenes_cobros_asientos a")
            sql.Append(" ")
            sql.Append("WHERE a.id_resumen = r.id_resumen ")
            sql.Append(" AND r.id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobro))
            sql.Append(" )")
            sql.Append(" AND id_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    Public Function dbCmdDeleteCobroAsientos(ByVal iIdCobro As Integer) As IDbCommand
        ' Removes the asiento links of every summary tied to the collection/payment. Because it
        ' finds them through resumenes_cobros_pagos, those link rows must still exist when it
        ' runs.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(295)
            sql.Append("DELETE resumenes_cobros_asientos ")
            sql.Append(" FROM resumenes_cobros_pagos r ,  resumenes_cobros_asientos a ")
            sql.Append("WHERE a.id_resumen = r.id_resumen ")
            sql.Append("AND r.id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobro))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    Public Function dbCmdDeleteResumenesCobrosPagos(ByVal iIdResumen As Integer) As IDbCommand
        ' Removes the links between a summary and its collections/payments. The join keeps only
        ' links whose cobros_pagos row still exists, so links to a collection that has already
        ' been deleted are not removed.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(286)
            sql.Append("DELETE resumenes_cobros_pagos ")
            sql.Append("FROM resumenes_cobros_pagos r ,  cobros_pagos C ")
            sql.Append("WHERE c.id_cobro_pago = r.id_cobro_pago ")
            sql.Append("AND id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the collection/payment ids linked to a summary that also has settlement rows. The
    ''' ids are resumenes_cobros_pagos.id_cobro_pago values, the same ones the cobro-based deletes
    ''' match as iIdCobro.
    ''' </summary>
    Public Function dbCmdSelectCobrosPagosLiquidacion(ByVal iIdResumen As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(284)
            sql.Append("SELECT r.id_cobro_pago ")
            sql.Append("FROM resumenes_cobros_pagos r , resumenes_tortafen_liquidaciones l , cobros_pagos ")
            sql.Append("C ")
            ' There is no DISTINCT, so an id repeats once for each matching settlement row of the
            ' summary.
            sql.Append("WHERE r.id_resumen = l.id_resumen_tortafen AND c.id_cobro_pago = r.id_cobro_pago ")
            ' Only summaries that also have a row in resumenes_tortafen_liquidaciones are
            ' returned.
            sql.Append("AND id_resumen_tortafen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function


    Public Function dbCmdDeleteCobrosPagosResumenes(ByVal iIdResumen As Integer) As IDbCommand
        ' Deletes the cobros_pagos rows reached from the summary through resumenes_cobros_pagos. A
        ' collection also linked to other summaries is deleted as well. The subquery needs the
        ' link rows to still exist when it runs.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(340)
            sql.Append("DELETE cobros_pagos ")
            sql.Append("WHERE id_cobro_pago IN ( ")
            sql.Append("SELECT r.id_cobro_pago ")
            sql.Append("FROM resumenes_cobros_pagos r ,  cobros_pagos ")
            sql.Append("C ")
            sql.Append("WHERE  c.id_cobro_pago = r.id_cobro_pago ")
            sql.Append(" AND id_resumen = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdResumen) & ")")
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function

    Public Function dbCmdDeleteFacturasTortafenCobro(ByVal iIdCobro As Integer) As IDbCommand
        ' Deletes the facturas_tortafen invoices referenced by the economic concepts of every
        ' summary tied to the collection/payment. The summaries are found through
        ' resumenes_cobros_pagos, so those links must still exist when it runs.
        Dim dbCmd As IDbCommand
        Dim sql As StringBuilder

        Try
            sql = New StringBuilder(311)
            sql.Append("DELETE facturas_tortafen ")
            sql.Append("FROM facturas_tortafen ")
            sql.Append("WHERE id_factura IN ( ")
            ' DISTINCT does not change which rows IN matches; an id listed twice deletes the same
            ' invoice once.
            sql.Append("SELECT DISTINCT id_factura ")
            sql.Append(" FROM resumenes_conceptos_economicos r,resumenes_cobros_pagos c ")
            sql.Append(" WHERE  r.id_resumen=c.id_resumen ")
            sql.Append(" AND id_cobro_pago = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCobro) & ")")
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
            Return dbCmd

        Catch oEx As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(oEx)

            Throw New LogSavedException
        Finally

            sql = Nothing
        End Try
    End Function


#End Region

End Module
