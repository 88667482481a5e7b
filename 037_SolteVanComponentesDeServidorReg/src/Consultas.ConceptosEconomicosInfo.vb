' Builds, but does not run, SELECT commands on the "DBCentral" database that read data about one
' document of an expediente: the history of its colegiados, its colegiados and professionals with
' display names, personal discounts, encargantes, the document header and its economic concepts.
' Each builder writes its SQL into a StringBuilder, puts the ids into the text as literals, and
' passes the string to NewCommand. The caller receives the IDbCommand and is responsible for
' running and disposing it. Where SQL Server and other providers need different syntax, a
' dispatcher reads CurrentDBProvider and calls either the SqlServer or the OleDb variant.
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor.Arquitectos
Partial Public Module Consultas

    ''' <summary>
    ''' Builds the SQL Server form of an expediente's colegiado history. It returns one distinct row
    ''' per period, with the name, titulo, nif, start and end dates and the leave reason.
    ''' </summary>
    Public Function dbCmdSelectHist_Colegiados_ExpedienteSqlServer(ByVal iIdExpediente As Int32) As IDbCommand
        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try


            ' The capacity only sets the starting size of the buffer; if the SQL is longer, the
            ' buffer grows.
            sSQL = New System.Text.StringBuilder(976)
            sSQL.Append("SELECT distinct ARQ_Colegiados.Id_Colegiado")

            ' With SQL Server's default null handling, '+' returns NULL when any name part is
            ' NULL, and COALESCE then falls back to the organismo name. So a person with apellido2
            ' NULL gets the organismo name, or NULL if the entity has no organismo row.
            sSQL.Append(",COALESCE(DATOS_ENTIDADES_Personas.nombre + ' ' + apellido1 + ' ' + apellido2,DATOS_ENTIDADES_Organismos.nombre) AS Nombre")

            sSQL.Append(",titulo as titulo,  nif")

            ' Motivo comes from a LEFT JOIN, so a period whose Id_Tipo_Baja has no matching type
            ' still appears, with Motivo NULL.
            sSQL.Append(", Histo_Colegiados_Expediente.fecha_inicial , Histo_Colegiados_Expediente.fecha_final ,  TIPOS_Documentos_Colegiados_Baja.Descripcion as Motivo  ")

            ' The inner joins keep only history rows that have a colegiado, a document (matched on
            ' both the expediente id and the document id) and an entity. Organismo and persona
            ' data are optional because those tables are left-joined.
            sSQL.Append(" FROM (((DATOS_ENTIDADES_Entidades INNER JOIN ((Histo_Colegiados_Expediente INNER JOIN ARQ_Colegiados ON Histo_Colegiados_Expediente.Id_Colegiado = ARQ_Colegiados.Id_Colegiado) ")
            sSQL.Append(" INNER JOIN Documentos ON (Histo_Colegiados_Expediente.Id_Expediente = Documentos.Id_Expediente) ")
            sSQL.Append(" AND (Histo_Colegiados_Expediente.Id_Documento = Documentos.Id_Documento)) ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN TIPOS_Documentos_Colegiados_Baja ON Histo_Colegiados_Expediente.Id_Tipo_Baja = TIPOS_Documentos_Colegiados_Baja.id_Tipo_Baja ")


            sSQL.Append(" WHERE histo_colegiados_expediente.id_expediente  = ")
            ' The Int32 is appended as its decimal text, so 4521 produces "id_expediente  = 4521"
            ' directly in the SQL.
            sSQL.Append(iIdExpediente)
            sSQL.Append(" AND histo_colegiados_expediente.id_expediente ")
            sSQL.Append("= documentos.id_expediente " & " AND " & " histo_colegiados_expediente.id_documento ")
            sSQL.Append("= documentos.id_documento  ")


            ' Sorting by fecha_inicial lists the periods in order, earliest first.
            sSQL.Append(" order by  Histo_Colegiados_Expediente.fecha_inicial")


            ' This only creates the command; nothing reaches the database until the caller runs
            ' it.
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            ' Any exception is written to the server log. The caller then receives a new
            ' LogSavedException in place of ex.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Builds the OleDb form of the history query. It uses the same joins, filter and ordering, but
    ''' builds the name with iif/isnull instead of COALESCE.
    ''' </summary>
    Public Function dbCmdSelectHist_Colegiados_ExpedienteOleDB(ByVal iIdExpediente As Int32, ByVal iIdIdioma As Int32) As IDbCommand
        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sSQL = New System.Text.StringBuilder(1561)
            sSQL.Append("SELECT Distinct arq_colegiados.id_colegiado ")

            ' Colegiados of type 1 are named from the persona row, with each NULL part replaced by
            ' a space. For example, nombre "N", apellido1 NULL and apellido2 "S" give "N" + ' ' +
            ' ' ' + ' ' + "S", which is "N   S". Every other type takes the organismo name.
            sSQL.Append(", iif " & "( [arq_colegiados].[id_tipo_colegiado] = 1 " _
                & ", iif " & "( isnull " & "( [datos_entidades_personas].[nombre] ")
            sSQL.Append(") , ' ' , [datos_entidades_personas].[nombre] ) +' '+" _
                & "IIF " & "( isnull " & "( [datos_entidades_personas].[apellido1] ")
            sSQL.Append(") " & ", ' ' , [datos_entidades_personas].[apellido1] ) +' '+IIF " _
                & "( isnull ")
            sSQL.Append("( [datos_entidades_personas].[apellido2] ) " _
                & ", ' ' " & ", [datos_entidades_personas].[apellido2] ")
            sSQL.Append(")" & " , ( " _
                & "[datos_entidades_organismos].[nombre] ) ) AS nombre ")

            ' Unlike the SQL Server form, titulo and nif are qualified here with their table
            ' names.
            sSQL.Append(", documentos.titulo " & ", datos_entidades_entidades.nif" _
                & ", histo_colegiados_expediente.fecha_inicial ")

            sSQL.Append(", histo_colegiados_expediente.fecha_final , TIPOS_Documentos_Colegiados_Baja.Descripcion as Motivo  ")

            ' The tables and join conditions are the same as in the SQL Server variant, written
            ' with each join nested in parentheses.
            sSQL.Append(" FROM (((DATOS_ENTIDADES_Entidades INNER JOIN ((Histo_Colegiados_Expediente INNER JOIN ARQ_Colegiados ON Histo_Colegiados_Expediente.Id_Colegiado = ARQ_Colegiados.Id_Colegiado) ")
            sSQL.Append(" INNER JOIN Documentos ON (Histo_Colegiados_Expediente.Id_Expediente = Documentos.Id_Expediente) ")
            sSQL.Append(" AND (Histo_Colegiados_Expediente.Id_Documento = Documentos.Id_Documento)) ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN TIPOS_Documentos_Colegiados_Baja ON Histo_Colegiados_Expediente.Id_Tipo_Baja = TIPOS_Documentos_Colegiados_Baja.id_Tipo_Baja ")


            sSQL.Append(" WHERE histo_colegiados_expediente.id_expediente  = ")
            ' The expediente id is appended as plain integer text, as in the SQL Server variant.
            sSQL.Append(iIdExpediente)
            sSQL.Append(" AND histo_colegiados_expediente.id_expediente ")
            sSQL.Append("= documentos.id_expediente " & " AND " & " histo_colegiados_expediente.id_documento ")
            sSQL.Append("= documentos.id_documento  ")


            sSQL.Append(" order by  Histo_Colegiados_Expediente.fecha_inicial")


            ' As in every builder in this module, the command is created but not run.
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd
    End Function

    ''' <summary>
    ''' Picks the colegiados-with-names query by provider: SqlServer goes to the SqlServer builder,
    ''' and any other provider goes to the OleDb builder.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoColegiadosNombre(ByVal iIdExpediente As Int32, ByVal IdDocumento As Int32) As IDbCommand

        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                ' The Int32 arguments are converted to String to fit this builder's parameters,
                ' and the builder turns them back into numbers with CDbl.
                Return dbCmdSelectConceptosEconomicosInfoColegiadosNombreSqlServer(iIdExpediente, IdDocumento)
            Else
                Return dbCmdSelectConceptosEconomicosInfoColegiadosNombreOleDb(iIdExpediente, IdDocumento)
            End If
        Catch ex As Exception
            ' The builders already log their exceptions and throw LogSavedException. This catch
            ' logs that exception as well and throws a new LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Lists the colegiados assigned to one document with their share, collection type, IRPF type
    ''' and rate, channel and resena. It uses the iif/isnull expressions of the OleDb branch.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoColegiadosNombreOleDb(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try

            sSQL = New System.Text.StringBuilder(1770)


            sSQL.Append("SELECT documentos_colegiados.id_expediente " _
      & ", documentos_colegiados.id_documento " _
      & ", arq_colegiados.id_entidad " _
      & ", arq_colegiados.id_tipo_colegiado " _
      & ", ")
            sSQL.Append("documentos_colegiados.id_colegiado " _
      & " ")

            ' When the concatenation is Null, iif picks the organismo name; otherwise the name
            ' reads "apellido1 apellido2, nombre". For example, "A", "B" and "C" give "A B, C".
            sSQL.Append(", iif ( isnull ( datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre ) ")
            sSQL.Append(", " & " datos_entidades_organismos.nombre , datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre ) as Nombre")

            ' Two porcentaje columns are read: the colegiado's share from documentos_colegiados
            ' and the rate of the IRPF type, which is renamed Irpf.
            sSQL.Append(", documentos_colegiados.porcentaje,documentos_colegiados.id_gestion_cobro as Tipo_Gestion_Cobro,documentos_colegiados.id_irpf , tipos_conceptos_economicos_irpf.porcentaje ")
            sSQL.Append("AS Irpf, id_Canal,resena ")

            sSQL.Append(" FROM (((ARQ_Colegiados INNER JOIN Documentos_Colegiados ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            ' This join is inner, so a documentos_colegiados row whose Id_Irpf has no IRPF type
            ' row is left out.
            sSQL.Append(" INNER JOIN TIPOS_Conceptos_Economicos_Irpf ON Documentos_Colegiados.Id_Irpf = TIPOS_Conceptos_Economicos_Irpf.Id_Irpf ")

            sSQL.Append("WHERE  ( documentos_colegiados.id_expediente ) = ")
            ' Both ids are appended as plain integer text.
            sSQL.Append(iIdExpediente)
            sSQL.Append("  AND ")
            sSQL.Append("(  documentos_colegiados.id_documento ) = ")
            sSQL.Append(iIdDocumento)
            sSQL.Append("  ")


            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Builds the SQL Server form of the same query. It returns the same columns in the same order
    ''' as the OleDb builder: ids, entity, colegiado type, colegiado, Nombre, share, collection
    ''' type, IRPF id and rate, channel and resena.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoColegiadosNombreSqlServer(ByVal IdExpediente As String, ByVal IdDocumento As String) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try

            sSQL = New System.Text.StringBuilder(1100)
            sSQL.Append("SELECT  d.id_Expediente,d.id_documento,c.Id_Entidad, c.Id_Tipo_Colegiado, d.Id_Colegiado, ")
            ' COALESCE falls back to o.nombre when the concatenation is NULL. Under default
            ' settings that happens when any persona name part is NULL or there is no persona row.
            sSQL.Append(" coalesce(e.apellido1+' '+e.apellido2+', '+e.Nombre,o.nombre) as Nombre,")
            sSQL.Append("  d.Porcentaje, d.id_gestion_cobro as Tipo_Gestion_Cobro, d.Id_Irpf, ti.porcentaje as Irpf,  Id_Canal,Resena ")
            sSQL.Append(" FROM         Documentos_Colegiados AS d INNER JOIN ")
            sSQL.Append(" ARQ_Colegiados AS c ON d.Id_Colegiado = c.Id_Colegiado INNER JOIN ")
            ' The IRPF join is inner, as in the OleDb form, so only rows with a known IRPF type
            ' are returned.
            sSQL.Append(" TIPOS_Conceptos_Economicos_Irpf AS ti ON d.Id_Irpf = ti.Id_Irpf LEFT OUTER JOIN ")
            sSQL.Append(" DATOS_ENTIDADES_Personas AS e ON c.Id_Entidad = e.Id_Entidad LEFT OUTER JOIN ")
            sSQL.Append(" DATOS_ENTIDADES_Organismos AS o ON c.Id_Entidad = o.Id_Entidad ")
            ' IdExpediente arrives as text, and CDbl turns "4521" into 4521.0 before FromNumber
            ' writes it as a literal. Text that is not a number throws, and the catch logs it and
            ' throws LogSavedException instead.
            sSQL.Append(" WHERE d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sSQL.Append(" AND d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns the professionals on a document in the same column layout as the colegiados name
    ''' queries. The colegiado-only columns get constants: Tipo_Gestion_Cobro 1, Id_Irpf 0, Irpf 0,
    ''' Id_Canal 1 and an empty Resena. There is no provider branch for this query.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoProfesionalesNombre(ByVal IdExpediente As String, ByVal IdDocumento As String) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try

            sSQL = New System.Text.StringBuilder(1100)

            ' The third column holds c.Id_profesional and the fourth holds the entity type, where
            ' the colegiados queries put Id_Entidad and Id_Tipo_Colegiado.
            sSQL.Append(" SELECT     d.Id_Expediente, d.Id_Documento, c.Id_profesional , DATOS_ENTIDADES_Entidades.Id_Tipo_entidad, c.Id_colegiado, COALESCE (e.Apellido1 + ' ' + e.Apellido2 + ', ' + e.Nombre,  o.Nombre) AS Nombre")
            sSQL.Append(" , d.Porcentaje, 1 AS Tipo_Gestion_Cobro, 0 AS Id_Irpf, 0 AS Irpf, 1 AS Id_Canal, '' as Resena ")
            sSQL.Append(" FROM         Documentos_profesionales AS d INNER JOIN ")
            sSQL.Append(" profesionales AS c ON d.Id_profesional = c.Id_profesional INNER JOIN ")
            ' The professional's id is matched directly against the entity id, so a professional
            ' with no entity row is not returned.
            sSQL.Append(" DATOS_ENTIDADES_Entidades ON c.Id_profesional = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            sSQL.Append(" DATOS_ENTIDADES_Organismos AS o ON DATOS_ENTIDADES_Entidades.Id_Entidad = o.Id_Entidad LEFT OUTER JOIN ")
            sSQL.Append(" DATOS_ENTIDADES_Personas AS e ON DATOS_ENTIDADES_Entidades.Id_Entidad = e.Id_Entidad ")
            sSQL.Append(" WHERE  ")
            ' The same CDbl conversion applies here: text that is not a number ends in
            ' LogSavedException.
            sSQL.Append(" d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sSQL.Append(" AND d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Finds the personal discounts in force on dtFechaEntradaDoc for each colegiado on the
    ''' document.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoDescuentosPersonales(ByVal IdExpediente As String, ByVal IdDocumento As String, ByVal dtFechaEntradaDoc As DateTime) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try

            sSQL = New System.Text.StringBuilder(494)
            sSQL.Append("SELECT c.id_entidad , p.identificador_descuento, d.id_colegiado ,c.id_tipo_colegiado,  d.porcentaje,  p.Porcentaje_Descuento, d.id_gestion_cobro as Tipo_Gestion_Cobro  ")
            ' The comma-separated FROM list, with equality conditions in WHERE, works like inner
            ' joins. A colegiado with no discount row therefore produces no rows.
            sSQL.Append(" FROM documentos_colegiados d , arq_colegiados c , arq_descuentos_personales p   ")
            sSQL.Append(" WHERE d.id_colegiado = c.id_colegiado ")
            sSQL.Append(" AND c.id_colegiado = p.id_colegiado ")
            sSQL.Append(" AND d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sSQL.Append(" AND d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))
            ' Both bounds are inclusive, and a NULL fecha_final means the discount has no end. A
            ' discount that ends on the entry date still applies; one that starts the day after
            ' does not.
            sSQL.Append(" AND p.fecha_inicial<= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaDoc))
            sSQL.Append(" AND ( p.fecha_final Is null OR p.fecha_Final >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaDoc) & ")")
            ' A colegiado with several valid discounts yields several rows, and this ordering
            ' keeps each colegiado's rows next to each other.
            sSQL.Append(" ORDER BY d.Id_Colegiado ")

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns each encargante of the document with its share and IRPF, without names or nif.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoEncargantes(ByVal IdExpediente As String, ByVal IdDocumento As String) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try


            sSQL = New System.Text.StringBuilder(349)

            sSQL.Append("SELECT id_expediente , id_documento , id_encargante , porcentaje,IRPF ")
            sSQL.Append("FROM documentos_encargantes ")
            sSQL.Append(" WHERE ")
            ' Both ids go through CDbl and FromNumber, the same as in the other text-parameter
            ' builders.
            sSQL.Append(" id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)))

            'Incorporación de la presencia de representantes como encargantes de expedientes de LF
            sSQL.Append(" AND id_encargante NOT IN ( ")
            ' The subquery collects the encargantes registered in encargantes_representantes, and
            ' NOT IN drops them from the main list. An id listed there is not returned even though
            ' it appears in documentos_encargantes.
            sSQL.Append("  SELECT id_encargante" & vbTab & "from encargantes_representantes ")
            ' The subquery filters on the same expediente and document literals as the outer
            ' query, so the exclusion applies only to this document.
            sSQL.Append("  WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)))
            sSQL.Append("  AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Picks the named-encargantes query by provider: SqlServer uses the SqlServer builder, and any
    ''' other provider uses the OleDB builder.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoEncargantesNombre(ByVal iIdExpediente As Int32, ByVal IdDocumento As Int32) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                ' The Int32 arguments are converted to String to fit the builders' String
                ' parameters.
                Return dbCmdSelectConceptosEconomicosInfoEncargantesNombreSqlServer(iIdExpediente, IdDocumento)
            Else
                Return dbCmdSelectConceptosEconomicosInfoEncargantesNombreOleDB(iIdExpediente, IdDocumento)
            End If
        Catch ex As Exception
            ' Any failure in a builder is logged there, logged again here, and reaches the caller
            ' as a new LogSavedException.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds the OleDb form of the named-encargantes query. It takes the nif from the entity and
    ''' the name from the persona as "apellido1 apellido2, nombre", or from the organismo if the
    ''' persona expression is Null.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoEncargantesNombreOleDB(ByVal IdExpediente As String, ByVal IdDocumento As String) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try

            sSQL = New System.Text.StringBuilder(790)


            sSQL.Append("SELECT d.id_expediente , d.id_documento , d.id_encargante , e.nif ")
            sSQL.Append(", iif ( isnull ( p.apellido1 + ' ' + p.apellido2 + ', ' + p.nombre ) ")
            sSQL.Append(", o.nombre , p.apellido1 + ' ' + p.apellido2 + ', ' + p.nombre ) ")
            sSQL.Append("AS nombre , d.porcentaje , d.irpf ")

            sSQL.Append("FROM ( ( ( documentos_encargantes d ")
            ' The inner join on entidades drops encargantes that have no entity row. The organismo
            ' and persona rows are optional.
            sSQL.Append("INNER JOIN datos_entidades_entidades e ON d.id_encargante ")
            sSQL.Append("= e.id_entidad ) ")
            sSQL.Append("LEFT OUTER JOIN datos_entidades_organismos o ON ")
            sSQL.Append("D.ID_ENCARGANTE = o.id_entidad ) ")
            sSQL.Append("LEFT OUTER JOIN datos_entidades_personas p ON d.id_encargante ")
            sSQL.Append("= p.id_entidad ) ")

            sSQL.Append("WHERE ( d.id_expediente = ")
            ' Val behaves differently from the CDbl used elsewhere: Val("12abc") gives 12 and
            ' Val("abc") gives 0. Text that is not a number therefore queries id 0 instead of
            ' raising an exception.
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Val(IdExpediente)))
            sSQL.Append(" ) AND ( d.id_documento ")
            sSQL.Append("= ")
            sSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(Val(IdDocumento)))
            sSQL.Append(" ) ")

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Builds the SQL Server form of the named-encargantes query. It returns the same seven columns
    ''' in the same order as the OleDB builder.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoEncargantesNombreSqlServer(ByVal IdExpediente As String, ByVal IdDocumento As String) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try

            sSQL = New System.Text.StringBuilder(470)

            ' When any persona part is NULL or there is no persona row, COALESCE falls back to the
            ' organismo name under default settings.
            sSQL.Append(" SELECT     d.Id_Expediente, d.Id_Documento, d.Id_Encargante, e.Nif, COALESCE (p.Apellido1 + ' ' + p.Apellido2 + ', ' + p.Nombre, o.Nombre) AS Nombre,  ")
            sSQL.Append("  d.Porcentaje, d.Irpf ")
            sSQL.Append(" FROM         Documentos_Encargantes d INNER JOIN ")
            sSQL.Append("  DATOS_ENTIDADES_Entidades e ON d.id_Encargante = e.Id_Entidad LEFT OUTER JOIN ")
            sSQL.Append(" DATOS_ENTIDADES_Organismos o ON d.id_Encargante = o.Id_Entidad LEFT OUTER JOIN ")
            sSQL.Append(" DATOS_ENTIDADES_Personas p ON d.id_Encargante = p.Id_Entidad AND d.id_Encargante = p.Id_Entidad ")
            ' CDbl here throws on text that is not a number, whereas Val in the OleDB builder
            ' returns 0. The two variants therefore react differently to bad input.
            sSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdExpediente)) & "")
            sSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(IdDocumento)) & "")

            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Reads a document's header fields: entry and visado dates, economic and processing
    ''' delegations, format, title-document type, work type and enviocompleto.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoDocumento(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sSQL = New System.Text.StringBuilder(253)

            sSQL.Append("SELECT Id_Expediente , Id_Documento , fecha_entrada, fecha_visado, id_Delegacion_Economica, id_delegacion_tramite,id_tratamiento_formato, id_Tipo_documento_Titulo, id_Tipo_Trabajo, enviocompleto ")
            sSQL.Append(" FROM documentos ")
            sSQL.Append(" WHERE  ")
            ' CDbl only widens the Int32 to Double; no rounding happens, because every Int32 fits
            ' exactly in a Double.
            sSQL.Append(" id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)))
            sSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdDocumento)))


            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

    ''' <summary>
    ''' Lists the economic concepts linked to the document through conceptos_economicos_visado, with
    ''' amounts, IRPF, IVA, status and description.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoMinutasOleDB(ByVal iIdExpediente As Int32, ByVal iIdDocumento As Int32) As IDbCommand

        Dim sSQL As System.Text.StringBuilder
        Dim dbCmd As IDbCommand
        Try


            sSQL = New System.Text.StringBuilder(1286)

            sSQL.Append("SELECT conceptos_economicos.id_entidad_emisora " _
        & ", conceptos_economicos.id_entidad_destino ")

            sSQL.Append(", conceptos_economicos.importe " _
          & ", conceptos_economicos.estatus_concepto as Estatus ")

            sSQL.Append(", conceptos_economicos.id_concepto " _
            & ", conceptos_economicos.importe_irpf as Irpf")

            sSQL.Append(", conceptos_economicos.iva " _
          & ", conceptos_economicos.descripcion " _
          & ", conceptos_economicos.id_tipo_concepto ")

            sSQL.Append(", documentos.id_expediente " _
        & ", documentos.id_documento ")

            sSQL.Append("FROM ( ( ( conceptos_economicos ")

            ' The concept types are left-joined, so a concept with no matching type keeps its row.
            sSQL.Append("LEFT JOIN ( tipos_conceptos_economicos ")
            sSQL.Append("LEFT JOIN tipos_conceptos_economicos_identificadores ON tipos_conceptos_economicos.identificador ")
            sSQL.Append("= tipos_conceptos_economicos_identificadores.identificador ) ON conceptos_economicos.id_concepto ")
            sSQL.Append("= tipos_conceptos_economicos.id_tipo_concepto ) ")

            sSQL.Append("LEFT JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sSQL.Append("= conceptos_economicos_visado.id_concepto ) ")

            ' This inner join keeps only concepts whose issuing entity belongs to a colegiado.
            sSQL.Append("INNER JOIN arq_colegiados ON conceptos_economicos.id_entidad_emisora ")
            sSQL.Append("= arq_colegiados.id_entidad ) ")

            ' documentos is left-joined, but the WHERE equalities on its columns reject rows where
            ' those columns are NULL. Concepts with no visado link to this document are therefore
            ' excluded, just as with an inner join.
            sSQL.Append("LEFT JOIN documentos ON ( conceptos_economicos_visado.id_documento = ")
            sSQL.Append("documentos.id_documento ) AND ( conceptos_economicos_visado.id_expediente ")
            sSQL.Append("= documentos.id_expediente ) ")

            sSQL.Append("WHERE ( ( ( documentos.id_expediente ) = ")
            ' The expediente and document ids are appended as plain integer text, for example 4521
            ' and 3.
            sSQL.Append(iIdExpediente)
            sSQL.Append(" ) AND ( ")
            sSQL.Append("( documentos.id_documento ) = ")
            sSQL.Append(iIdDocumento)
            sSQL.Append(" ) ) ; ")

            ' The SQL text ends with a semicolon, which closes the statement before NewCommand
            ' receives it.
            dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            sSQL = Nothing
        End Try
        Return dbCmd

    End Function

End Module
