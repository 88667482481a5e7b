' Builds the SQL commands for reading and updating the economic concepts of a file document: the
' concepts themselves, the colegiados and encargantes on a document, their IRPF rates, sociedad
' discounts and title lookups. Each function assembles its statement in a StringBuilder, turns
' values into SQL text through the QueryLiteral helpers of the named connection, and returns an
' unexecuted IDbCommand from that connection's NewCommand, so the caller must execute and dispose
' it. Every function shares one error path: the exception is written to the server log and
' replaced by Log.LogSavedException. Comma-separated id lists all pass through
' sListaLiteralesEnteros.
Imports System.Data
Imports System.Text
Imports Generic
Imports Generic.Databases
Imports System.IO
Imports SolteVan.ComponentesDeServidor.Arquitectos

Partial Public Module Consultas

    ''' <summary>
    ''' Returns one NombreEntidad column for the entity: for id_tipo_entidad 1 it joins the person's
    ''' "apellido1 apellido2, nombre", for 2 the organismo name, and for any other type the CASE has
    ''' no ELSE, so the value is NULL. An unknown id yields no row.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosEntidadNombre(iIdEntidad As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand
        Try
            sbSql = New StringBuilder(510)
            sbSql.Append("SELECT  NombreEntidad = case de.id_tipo_entidad ")
            sbSql.Append("WHEN 1 THEN p.apellido1+' '+p.apellido2+', '+ p.nombre ")
            sbSql.Append("WHEN 2 THEN o.nombre end ")
            sbSql.Append("")
            sbSql.Append(" FROM ")
            sbSql.Append(" datos_entidades_entidades de  ")
            sbSql.Append(" Left outer join datos_Entidades_personas p on de.id_entidad=p.id_entidad  ")
            sbSql.Append(" Left outer join datos_Entidades_organismos o on de.id_entidad=o.id_entidad  ")
            ' The id is rendered by the DBCentral QueryLiteral helper, and NewCommand below is
            ' called on that same connection entry.
            sbSql.Append(" WHERE de.id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            ' Any failure while building ends here: the command is disposed if it was created, the
            ' original exception is logged, and callers only ever see LogSavedException, never the
            ' underlying error type.
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Selects the discounts of the colegiados in a sociedad that are in force on the document
    ''' entry date. Both tables contribute fecha_inicial and fecha_final, so readers must use
    ''' ordinals: 3 and 4 are the sociedad membership window and 7 and 8 are the discount window.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoSociedadesColegiadosDescuentos(iIdSociedad As Integer, dtFechaEntradaDoc As Date, _
    iIdTipoDescuento As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try

            sbSql = New StringBuilder(624)

            sbSql.Append("Select id_colegiado_sociedad , s.id_colegiado, porcentaje_participacion ")
            sbSql.Append(", s.fecha_inicial, s.fecha_final, d.identificador_descuento, d.porcentaje_descuento ")
            sbSql.Append(", d.fecha_inicial, d.fecha_final ")
            sbSql.Append(" FROM arq_sociedadescolegiados s right outer join arq_descuentos_personales d on s.id_colegiado=d.id_colegiado")
            sbSql.Append(" WHERE ")
            ' The rows are filtered on the sociedad id and the discount type, and then on the date
            ' window of both the membership and the discount.
            sbSql.Append(" s.id_colegiado_sociedad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdSociedad))
            sbSql.Append(" And d.identificador_descuento=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDescuento))
            ' Both windows include their end points, and a NULL fecha_final means open-ended. A
            ' membership that ends on the entry date still qualifies; one that ends the day before
            ' does not.
            sbSql.Append(" And s.fecha_inicial<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaDoc))
            sbSql.Append(" And ( s.fecha_final Is null Or s.fecha_Final >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaDoc) & ")")
            sbSql.Append(" And d.fecha_inicial<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaDoc))
            sbSql.Append(" And ( d.Fecha_Final Is null Or d.fecha_final >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaDoc) & ")")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Overwrites the economic data of one colegiado on one document. The WHERE clause keys on
    ''' expediente, documento and colegiado, so at most the matching rows of that triple change.
    ''' Executing the command against missing keys simply updates nothing.
    ''' </summary>
    Public Function dbCmdUpdateConceptoEconomicosInfoColegiados(iIdExpediente As Integer, iIdDocumento As Integer, iIdColegiado As Integer, fPorcentaje As Single, iIdGestionCobro As Integer, iIdIrpf As Integer, _
    iIdCanal As Integer, sResena As String, sUsuario As String) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(509)

            sbSql.Append("UPDATE documentos_colegiados Set ")
            ' fPorcentaje is a Single, so FromNumber receives the single-precision value. Very
            ' precise fractions may already be rounded before they reach SQL.
            sbSql.Append(" porcentaje= " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje))
            sbSql.Append(" ,id_gestion_cobro= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGestionCobro))
            sbSql.Append(" ,Id_Irpf= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIrpf))
            sbSql.Append(" ,resena= " & Database.Item("DBCentral").QueryLiteral.FromString(sResena))
            ' The canal id is turned into text with CStr and written as a string literal, not as a
            ' number. A canal of 3 becomes the literal for "3".
            sbSql.Append(" ,id_canal= " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(iIdCanal)))
            ' The timestamp comes from the server clock when the command is built, not when it
            ' runs. A command held for a while before execution records the earlier time.
            sbSql.Append(" ,ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSql.Append(" ,ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            ' The key integers are appended with StringBuilder's own integer formatting rather
            ' than QueryLiteral. Because they are Integer values, the text is digits only.
            sbSql.Append(" WHERE id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" And id_documento = ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" ")
            sbSql.Append(" And id_colegiado = ")
            sbSql.Append(iIdColegiado)
            sbSql.Append(" ")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then dbCmdCmd.Dispose()
            dbCmdCmd = Nothing

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Changes only the resena of one colegiado on a document. Unlike the full update, it leaves
    ''' the ultima_modificacion columns untouched.
    ''' </summary>
    Public Function dbCmdUpdateConceptoEconomicosInfoColegiadosResena(iIdExpediente As Integer, iIdDocumento As Integer, iIdColegiado As Integer, sResena As String) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(509)

            sbSql.Append("UPDATE documentos_colegiados Set ")
            sbSql.Append(" resena= " & Database.Item("DBCentral").QueryLiteral.FromString(sResena))
            sbSql.Append(" WHERE id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" And id_documento = ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" ")
            sbSql.Append(" And id_colegiado = ")
            sbSql.Append(iIdColegiado)
            sbSql.Append(" ")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then dbCmdCmd.Dispose()
            dbCmdCmd = Nothing

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Overwrites porcentaje and irpf for one encargante on one document and stamps the
    ''' modification date and user. Here irpf is the integer value stored directly in
    ''' documentos_encargantes, not an id resolved through the IRPF type table.
    ''' </summary>
    Public Function dbCmdUpdateConceptoEconomicosInfoEncargantes(iIdExpediente As Integer, iIdDocumento As Integer, iIdEncargante As Integer, fPorcentaje As Single, iIrpf As Integer, sUsuario As String) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(509)

            sbSql.Append("UPDATE documentos_encargantes Set ")
            sbSql.Append(" porcentaje= " & Database.Item("DBCentral").QueryLiteral.FromNumber(fPorcentaje))
            sbSql.Append(" ,irpf= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIrpf))
            sbSql.Append(" ,ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSql.Append(" ,ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
            sbSql.Append(" WHERE id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" And id_documento = ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" ")
            sbSql.Append(" And id_encargante = ")
            sbSql.Append(iIdEncargante)
            sbSql.Append(" ")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then dbCmdCmd.Dispose()
            dbCmdCmd = Nothing

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Returns the id_Delegacion_Economica of a single document. The reader gets no row when the
    ''' expediente and documento pair does not exist.
    ''' </summary>
    Public Function dbCmdSelectDocumentoDelegacionEconomica(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(148)

            sbSql.Append("Select id_Delegacion_Economica ")
            sbSql.Append("FROM documentos ")
            sbSql.Append(" WHERE ")
            sbSql.Append(" id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then dbCmdCmd.Dispose()
            dbCmdCmd = Nothing

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Returns one value: the net total, Importe minus Importe_Irpf plus Iva, summed over the
    ''' document's concepts whose type identificador is in the list. One concept with 1000, 150 and
    ''' 210 gives 1060. When no concept matches, SQL SUM returns NULL rather than 0.
    ''' </summary>
    Public Function dbCmdSelectDocumentoConceptosEconomicosAportaciones(iIdExpediente As Integer, iIdDocumento As Integer, sIdentificadores As String) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand
        Try
            sbSql = New StringBuilder(253)

            sbSql.Append("Select  sum(Importe-Importe_Irpf+Iva) ")
            sbSql.Append(" FROM conceptos_economicos c, conceptos_economicos_visado v, tipos_conceptos_Economicos t ")
            sbSql.Append(" WHERE  ")
            sbSql.Append(" c.id_concepto =v.id_concepto ")
            sbSql.Append(" And t.id_tipo_concepto =c.id_tipo_concepto ")
            sbSql.Append(" And id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' sIdentificadores is a comma-separated list such as "1, 4". Each entry is parsed and
            ' re-rendered by sListaLiteralesEnteros before it enters the IN clause.
            sbSql.Append(" And identificador In ( " & sListaLiteralesEnteros(sIdentificadores) & ")")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Lists every (id_grupo, id_fase) pair of the edificacion phase groups linked to a document
    ''' title. The join condition is in the WHERE clause, so a title with no linked groups returns
    ''' no rows.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTituloGruposFasesEdificacion(idTitulo As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(274)

            sbSql.Append("Select tipos_fases_edificacion_grupos.id_grupo,tipos_fases_edificacion_grupos.id_fase ")
            sbSql.Append("FROM tipos_Documentos_titulos_grupos_fases_Edificacion, tipos_fases_edificacion_grupos ")
            sbSql.Append("WHERE id_tipo_documento_titulo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idTitulo))
            sbSql.Append(" And tipos_fases_edificacion_grupos.id_grupo=tipos_Documentos_titulos_grupos_fases_Edificacion.id_grupo ")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Returns the id_metodo_Baremacion values configured for a document title, one row per method.
    ''' </summary>
    Public Function dbCmdSelectDocumentoTituloMetodosBaremacion(idTitulo As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(274)

            sbSql.Append("Select tipos_Documentos_titulos_baremacion.id_metodo_Baremacion ")
            sbSql.Append("FROM tipos_Documentos_titulos_baremacion ")
            sbSql.Append("WHERE id_tipo_documento_titulo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idTitulo))

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Looks up the percentage for an IRPF id in tipos_conceptos_economicos_irpf. The update
    ''' functions store this id in Id_Irpf, and the colegiado selects join on the same table to
    ''' expose the rate.
    ''' </summary>
    Public Function dbCmdSelectValorIrpfFromId(idIrpf As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(274)

            sbSql.Append("Select porcentaje ")
            sbSql.Append("FROM tipos_conceptos_economicos_irpf ")
            sbSql.Append("WHERE id_irpf = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idIrpf))

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Counts the documentos_encargantes rows for an encargante. count(Id_documento) skips NULL
    ''' ids, and an encargante with no documents gives 0, not an empty result.
    ''' </summary>
    Friend Function dbCmdCountDocumentosDeEncargante(idEncargante As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(274)

            sbSql.Append("Select count(Id_documento) ")
            sbSql.Append("FROM documentos_encargantes ")
            sbSql.Append("WHERE id_encargante= " & Database.Item("DBCentral").QueryLiteral.FromNumber(idEncargante))

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Reads the document's concepts from a view on a linked database through the DBCentralNavision
    ''' connection, not DBCentral. The columns are aliased to the same names the local recalc query
    ''' returns, so callers that read by name can handle either source. Entidad is an empty
    ''' placeholder and Id_Concepto_Relacionado is always NULL here.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosDocumentoSqlServerNav(iIdExpediente As Integer, iIdDocumento As Integer, bSoloAutomaticos As Boolean, bSoloEditables As Boolean) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(1182)

            sbSql.Append(" Select ")

            sbSql.Append("  [Id Expediente] as Id_Expediente, [Id Documento] as Id_Documento, [Id Concepto Económico] as Id_Concepto, [Id Entidad Emisora] as Id_entidad_emisora,[Id Entidad Destino] as id_entidad_destino,  '' as Entidad, ")

            ' When the concept identificador is 5, the colegiado emits and the encargante
            ' receives. For any other identificador, a fixed literal name emits and the colegiado
            ' receives.
            sbSql.Append("  Emite = case [Identificador Concepto] ")
            sbSql.Append("WHEN  " & CStr(5) & " THEN  [Nombre Colegiado]")
            sbSql.Append("ELSE  'TORTAFEN' end, ")

            sbSql.Append("  Recibe = case [Identificador Concepto] ")
            sbSql.Append("WHEN  " & CStr(5) & " THEN [Nombre Encargante] ")
            sbSql.Append("ELSE [Nombre Colegiado] end, ")

            sbSql.Append("  Descripción as Descripcion, Importe,[Importe IRPF] as Irpf, [Importe IVA] as iva, Importe-[Importe IRPF]+[Importe IVA] as Total,[Fecha Concepto] as Fecha, [Estatus Concepto] as Estatus, ")
            ' The tramitación and ingreso delegations are converted to int so that they match the
            ' integer id_delegacion and id_delegacion_economica of the local query.
            sbSql.Append(" [Identificador Concepto] as Identificador, Automatico, [Id Tipo Concepto] as Id_Tipo_Concepto,null as Id_Concepto_Relacionado,convert(int,[Delegación tramitación]) as id_delegacion, convert(int,[Delegación ingreso]) as id_delegacion_economica  ")

            sbSql.Append("  FROM ")
            sbSql.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")
            sbSql.Append(" WHERE ")
            sbSql.Append(" [Id Expediente] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" AND [Id Documento] = " & Database.Item("DBCentralNavision").QueryLiteral.FromNumber(iIdDocumento))

            ' The two flags add independent filters. Passing both False returns every concept of
            ' the document, and passing both True keeps only rows that are automatic and editable.
            If bSoloAutomaticos Then
                sbSql.Append(" AND Automatico = 1")
            End If
            If bSoloEditables Then
                sbSql.Append(" AND Editable = 1")
            End If

            ' The sort uses the computed Recibe alias, which groups the rows by receiving party
            ' and then by description.
            sbSql.Append(" order by Recibe, Descripción ")

            dbCmdCmd = Database.Item("DBCentralNavision").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function



    ''' <summary>
    ''' Lists the colegiados of a document who are the destination of at least one economic concept
    ''' in it. The joins start from Conceptos_Economicos, which yields one row per concept, and
    ''' DISTINCT collapses them back to one row per colegiado data set.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoColegiadosNombreConEfectos(ByVal IdExpediente As String, ByVal IdDocumento As String) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(1100)

            sbSql.Append(" Select DISTINCT ")
            ' Nombre prefers the person form "Apellido1 Apellido2, Nombre". With SQL Server's
            ' default NULL concatenation, a missing person row makes that expression NULL, and
            ' COALESCE falls back to the organismo name.
            sbSql.Append("  d.Id_Expediente, d.Id_Documento, c.Id_Entidad, c.Id_Tipo_Colegiado, c.Id_Colegiado, COALESCE (e.Apellido1 + ' ' + e.Apellido2 + ', ' + e.Nombre, o.Nombre) AS Nombre, d.Porcentaje, d.Id_Gestion_Cobro AS Tipo_Gestion_Cobro, d.Id_Irpf, ti.Porcentaje AS Irpf, d.Id_Canal, d.Resena ")
            sbSql.Append("  FROM  Conceptos_Economicos AS cf INNER JOIN ")
            sbSql.Append("   ARQ_Colegiados AS c ON cf.Id_Entidad_Destino = c.Id_Entidad INNER JOIN ")
            sbSql.Append("   Conceptos_Economicos_Visado ON cf.id_Concepto = Conceptos_Economicos_Visado.Id_Concepto INNER JOIN ")
            sbSql.Append("  Documentos_Colegiados AS d INNER JOIN ")
            ' This is an inner join on the IRPF type table, so a colegiado whose Id_Irpf has no
            ' row there is dropped from the result.
            sbSql.Append("  TIPOS_Conceptos_Economicos_Irpf AS ti ON d.Id_Irpf = ti.Id_Irpf ON Conceptos_Economicos_Visado.Id_Expediente = d.Id_Expediente AND  ")
            sbSql.Append("  Conceptos_Economicos_Visado.Id_Documento = d.Id_Documento AND d.Id_Colegiado = c.Id_Colegiado LEFT OUTER JOIN ")
            sbSql.Append("  DATOS_ENTIDADES_Personas AS e ON c.Id_Entidad = e.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append("  DATOS_ENTIDADES_Organismos AS o ON c.Id_Entidad = o.Id_Entidad ")

            ' The ids arrive as strings and are converted with CDbl under the current culture.
            ' "12" becomes 12. Non-numeric text throws and is reported through the shared error
            ' path.
            sbSql.Append(" WHERE  d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))

            sbSql.Append(" AND d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function


    ''' <summary>
    ''' Returns the same columns as the previous query, but it reads Documentos_Colegiados directly
    ''' and keeps only the colegiado ids in the comma-separated list. Those colegiados appear even
    ''' if no concept targets them.
    ''' </summary>
    Public Function dbCmdSelectInfoColegiadoNombreEnDocumentoDeColegiadosConEfectos(ByVal IdExpediente As String, ByVal IdDocumento As String, sColegiadosConEfectosIn As String) As IDbCommand


        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(1100)
            sbSql.Append(" Select  DISTINCT ")
            sbSql.Append(" d.Id_Expediente, d.Id_Documento, c.Id_Entidad, c.Id_Tipo_Colegiado, d.Id_Colegiado, COALESCE (e.Apellido1 + ' ' + e.Apellido2 + ', ' + e.Nombre, o.Nombre) AS Nombre, d.Porcentaje, d.Id_Gestion_Cobro AS Tipo_Gestion_Cobro, d.Id_Irpf, ti.Porcentaje AS Irpf, d.Id_Canal, d.Resena ")
            sbSql.Append(" FROM         Documentos_Colegiados AS d INNER JOIN ")
            sbSql.Append(" ARQ_Colegiados AS c ON d.Id_Colegiado = c.Id_Colegiado INNER JOIN ")
            sbSql.Append(" TIPOS_Conceptos_Economicos_Irpf AS ti ON d.Id_Irpf = ti.Id_Irpf LEFT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Personas AS e ON c.Id_Entidad = e.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Organismos AS o ON c.Id_Entidad = o.Id_Entidad ")

            sbSql.Append(" WHERE d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))

            sbSql.Append(" AND d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))
            ' An empty or non-numeric entry in the list makes sListaLiteralesEnteros throw. That
            ' exception is then logged and turned into LogSavedException like any other build
            ' failure.
            sbSql.Append(" AND d.id_colegiado in (" & sListaLiteralesEnteros(sColegiadosConEfectosIn) & ")")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function


    ''' <summary>
    ''' Reads the document's concepts from the local tables with the same column names as the
    ''' linked-database query, for use when recalculating. Emite and Recibe are built from the
    ''' emitting and destination entities, using the person name or else the organismo name.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosDocumentoExistentesParaRecalculo(iIdExpediente As Integer, iIdDocumento As Integer, bSoloAutomaticos As Boolean, bSoloEditables As Boolean) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmdCmd As IDbCommand

        Try
            sbSql = New StringBuilder(1182)

            sbSql.Append(" Select ")
            sbSql.Append(" v.Id_Expediente, v.Id_Documento, c.Id_Concepto, T.Id_Tipo_Concepto,Id_Entidad_Emisora,Id_Entidad_Destino,  '' as Entidad,")

            sbSql.Append(" coalesce(p1.apellido1+' '+p1.apellido2+', '+ p1.Nombre,o1.nombre) as Emite, ")
            sbSql.Append(" coalesce(p2.apellido1+' '+p2.apellido2+', '+ p2.Nombre,o2.nombre) as Recibe, ")

            sbSql.Append(" c.Descripcion,Importe,Importe_Irpf as Irpf, Iva, Importe-Importe_Irpf+Iva as Total,C.Estatus_Concepto as Estatus,Fecha, ")
            sbSql.Append("  c.id_Delegacion, c.id_concepto_relacionado,t.identificador,T.automatico,c.id_delegacion_Economica ")
            sbSql.Append(" From Conceptos_Economicos As c INNER Join")

            sbSql.Append("  Conceptos_Economicos_Visado As v On c.id_Concepto = v.Id_Concepto INNER Join")
            sbSql.Append(" Tipos_Conceptos_Economicos As T On c.Id_Tipo_Concepto = T.id_Tipo_Concepto INNER Join")

            ' These are inner joins, so a concept is left out when its emitting or destination
            ' entity has no row in DATOS_ENTIDADES_Entidades.
            sbSql.Append(" DATOS_ENTIDADES_Entidades As de1 On c.Id_Entidad_Emisora = de1.Id_Entidad LEFT OUTER Join")

            sbSql.Append(" DATOS_ENTIDADES_Personas As p1 On de1.Id_Entidad = p1.Id_Entidad LEFT OUTER Join")
            sbSql.Append(" DATOS_ENTIDADES_Organismos As o1 On de1.Id_Entidad = o1.Id_Entidad INNER Join")

            sbSql.Append(" DATOS_ENTIDADES_Entidades As de2 On c.Id_Entidad_Destino = de2.Id_Entidad LEFT OUTER Join")
            sbSql.Append(" ARQ_Colegiados As a On de2.Id_Entidad = a.Id_Entidad And c.Id_Entidad_Destino = a.Id_Entidad LEFT OUTER Join")

            sbSql.Append(" DATOS_ENTIDADES_Personas As p2 On de2.Id_Entidad = p2.Id_Entidad LEFT OUTER Join")
            sbSql.Append(" DATOS_ENTIDADES_Organismos As o2 On de2.Id_Entidad = o2.Id_Entidad ")

            sbSql.Append(" where ID_EXPEDIENTE = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSql.Append(" And ID_DOCUMENTO = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

            ' The filters read AUTOMATICO and EDITABLE from the concept type, not from the concept
            ' itself. Every concept of a given type is therefore kept or dropped together.
            If bSoloAutomaticos Then
                sbSql.Append(" And T.AUTOMATICO = 1")
            End If
            If bSoloEditables Then
                sbSql.Append(" And T.EDITABLE = 1")
            End If

            sbSql.Append(" order by Recibe, c.descripcion ")

            dbCmdCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            If Not dbCmdCmd Is Nothing Then
                dbCmdCmd.Dispose()
                dbCmdCmd = Nothing
            End If

            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmdCmd
    End Function

    ''' <summary>
    ''' Turns a comma-separated list into SQL integer literals. For "3, 7,12", Split gives "3", " 7"
    ''' and "12", each is trimmed, parsed with the invariant culture, rendered by FromNumber and
    ''' joined again with commas. An empty input splits into one empty entry, and Integer.Parse then
    ''' throws. Values outside the Integer range throw an overflow error.
    ''' </summary>
    Private Function sListaLiteralesEnteros(sValores As String) As String
        Dim asValores As String() = sValores.Split(","c)
        For i As Integer = 0 To asValores.Length - 1
            asValores(i) = Database.Item("DBCentral").QueryLiteral.FromNumber(Integer.Parse(asValores(i).Trim(), Global.System.Globalization.CultureInfo.InvariantCulture))
        Next
        Return String.Join(",", asValores)
    End Function


End Module
