' Builds, but never runs, the SQL commands that create and read expedientes and the colegiados,
' encargantes and documentos tied to them. Each builder concatenates SQL text, embeds every value
' as a literal produced by the DBCentral database's QueryLiteral helpers, and returns the command
' from NewCommand, so the caller executes and disposes it. Insert builders add audit columns and
' values only when the audit layer reports them present. Some readers branch on the DBCentral
' provider, sending SQL Server to one builder and any other provider to a builder written in the
' iif/isnull dialect. On a failure a builder logs the exception and throws LogSavedException
' instead of the original.
Imports System.Text

Imports Generic.Log.Server
Imports Generic.Databases
Imports Generic.Databases.Database
Imports Generic.ServiceComponents

Partial Public Module Consultas

#Region "EXPEDIENTES - creacion"

    ''' <summary>
    ''' Returns a one-row, one-column query for the greatest expediente_codigo containing sCodConYY
    ''' anywhere, because wildcards are added on both sides; with "24", both "A24" and "2401X"
    ''' match. MAX compares the codes as text under the column's collation, and when nothing matches
    ''' the single row holds NULL rather than the query returning no rows.
    ''' </summary>
    Public Function dbCmdSelectUltimoCodigo(ByVal sCodConYY As String) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(106)
            oSb.Append("SELECT max ( expediente_codigo ) ")
            oSb.Append("FROM expedientes ")
            oSb.Append("WHERE expediente_codigo LIKE " & _
                       Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards( _
                           Generic.Databases.QueryLiteral.WildCard.Both, _
                           sCodConYY, _
                           Generic.Databases.QueryLiteral.WildCard.Both) & _
                           " ")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception

            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            ' Callers receive a new LogSavedException with no inner exception, so the original
            ' error and its stack survive only in what SaveErrorInLogFile writes.
            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try
        Return Dbcmd

    End Function

    ''' <summary>
    ''' Builds one INSERT for a new expedientes row; the key iIdExpediente comes from the caller and
    ''' is not generated by this statement, and oAuditValues is only handed to the audit helper.
    ''' </summary>
    Public Function dbCmdInsertExpedientes(ByVal iIdExpediente As Integer, _
                                            ByVal sCodigoExpediente As String, _
                                            ByVal sCodigoExpedienteEstudio As String, _
                                            ByVal iIdClaseEncargo As Integer, _
                                            ByVal iIdTrabajo As Number, _
                                            ByVal iIdEstatus As Integer, _
                                            ByVal dtFechaEntrada As Date, _
                                            ByVal dtFechaCierre As Date, _
                                            ByVal sTitulo As String, _
                                            ByVal sObservaciones As String, _
                                            ByVal iIdTipoEncargante As Integer, _
                                            ByVal iIdObjetoUnicoAvisable As Integer, _
                                            ByVal iIdEntidadAlmacen As Integer, _
                                            ByVal sCodigoAntecedente As String, _
                                            ByVal sCodigoExpedienteArchivo As String, _
                                            ByVal oAuditValues() As Object) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(352)

            ' Both strings stay empty when the audit columns are absent, so the column and value
            ' lists then end at Id_Objeto_Unico_Avisable; when present they are glued on with no
            ' comma added here, so each audit string must begin with its own separator.
            Dim sDatosAuditoria As String = ""
            Dim sValoresAuditoria As String = ""
            'si resulta que la tabla es auditada 
            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sDatosAuditoria = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sValoresAuditoria = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If
            ' Values are appended in the column-list order, not the parameter order:
            ' sCodigoExpedienteArchivo goes fourth, iIdEntidadAlmacen fills id_delegacion_almacen,
            ' sCodigoAntecedente fills antecedente and iIdObjetoUnicoAvisable comes last before
            ' the audit values. Adding or moving a column means changing both the column text and
            ' the Append in the matching position.
            oSb.Append("INSERT INTO expedientes ( id_expediente , expediente_codigo , expediente_codigo_estudio,  expediente_codigo_archivo, id_clase_encargo ")
            oSb.Append(", id_trabajo , id_estatus , fecha_entrada , fecha_cierre , titulo , observaciones ")
            oSb.Append(", id_tipo_encargante, id_delegacion_almacen, antecedente,Id_Objeto_Unico_Avisable " & sDatosAuditoria)
            oSb.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoExpediente) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoExpedienteEstudio) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoExpedienteArchivo) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdClaseEncargo) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTrabajo) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatus) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & " ")
            ' dtFechaCierre is always written as a date literal; this method has no branch that
            ' writes NULL for it.
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaCierre) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sTitulo) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sObservaciones) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoEncargante) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadAlmacen) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoAntecedente) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable) & " ")
            oSb.Append(" " & sValoresAuditoria)
            oSb.Append(") ")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)


        Catch ex As Exception

            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try
        Return Dbcmd

    End Function

    ''' <summary>
    ''' Builds an INSERT linking one tarifa to an expediente in expedientes_tarifas, with the same
    ''' optional audit columns as the expedientes insert; each call adds one pair, so several
    ''' tarifas need several commands.
    ''' </summary>
    Public Function dbCmdInsertExpedientesTarifas(ByVal iIdExpediente As Integer, _
                                                   ByVal iIdTarifa As Integer, _
                                                   ByVal oAuditValues() As Object) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(167)

            Dim sDatosAuditoria As String = ""
            Dim sValoresAuditoria As String = ""

            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sDatosAuditoria = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sValoresAuditoria = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' sDatosAuditoria follows id_tarifa directly and sValoresAuditoria follows the tarifa
            ' literal after only a space, so each audit string has to carry its own leading comma
            ' here as well.
            oSb.Append("INSERT INTO expedientes_tarifas ( id_expediente , id_tarifa  " & sDatosAuditoria)
            oSb.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTarifa))
            oSb.Append(" " & sValoresAuditoria)
            oSb.Append(") ")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception

            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try
        Return Dbcmd

    End Function

    ''' <summary>
    ''' Builds an INSERT for one expedientes_tipologias row holding the expediente, the tipologia
    ''' and its tipo; dbCmdSelectExpedientes reads these rows back through its LEFT OUTER JOIN.
    ''' </summary>
    Public Function dbCmdInsertExpedientesTipologias(ByVal iIdExpediente As Integer, _
                                                      ByVal iIdTipologia As Integer, _
                                                      ByVal iIdTipoTipologia As Integer, _
                                                      ByVal oAuditValues() As Object) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(195)

            Dim sDatosAuditoria As String = ""
            Dim sValoresAuditoria As String = ""

            If Generic.Databases.Audit.IsAuditColumnsPresent Then
                sDatosAuditoria = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sValoresAuditoria = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            oSb.Append("INSERT INTO expedientes_tipologias ( id_expediente , id_tipologia , id_tipo_tipologia ")
            oSb.Append(" " & sDatosAuditoria & " ) VALUES ( ")
            oSb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " , " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipologia) & " ")
            ' The audit values follow the last number with an empty separator, so with audit on
            ' the text reads as the tipo literal immediately followed by the helper's output,
            ' which must start with a comma.
            oSb.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTipologia) & "" & sValoresAuditoria & ")")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception

            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try

        Return Dbcmd

    End Function

    ''' <summary>
    ''' Reads an expediente with its tipologias: the LEFT OUTER JOIN gives one row per matching
    ''' expedientes_tipologias row, each repeating the expediente columns, or one row with NULL
    ''' id_tipologia when there is none; an unknown id_expediente gives no rows.
    ''' </summary>
    Public Function dbCmdSelectExpedientes(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(384)
            ' Columns without the e. or etp. prefix must stay unique across both joined tables, or
            ' the database rejects them as ambiguous.
            oSb.Append("SELECT e.id_expediente , expediente_codigo , expediente_codigo_estudio, id_clase_encargo , id_trabajo ")
            oSb.Append(", id_estatus , fecha_entrada , fecha_cierre , titulo , observaciones ")
            ' id_tarifa is a constant in every row, not read from expedientes_tarifas, which this
            ' query does not join.
            oSb.Append(", id_tipo_encargante , 10 as id_tarifa , etp.id_tipologia, e.id_delegacion_almacen, e.antecedente ")
            oSb.Append(", expediente_codigo_Archivo ")
            oSb.Append(" FROM expedientes e LEFT OUTER JOIN expedientes_tipologias etp on e.id_expediente = etp.id_expediente ")
            oSb.Append(" WHERE e.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception

            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            oSb = Nothing
        End Try
        Return Dbcmd

    End Function

#End Region

#Region "EXPEDIENTES - lectura Colegiados"

    ''' <summary>
    ''' Picks the builder by DBCentral's provider: SQL Server gets the COALESCE and + concatenation
    ''' variant, every other provider the iif/isnull one. A LogSavedException thrown by either
    ''' builder is itself caught here, logged again and replaced by a new one.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeExpediente(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Try

            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectColegiadosDeExpedienteSqlServer(iIdExpediente)
            Else
                Return dbCmdSelectColegiadosDeExpedienteOleDb(iIdExpediente)
            End If

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Lists the colegiados on the expediente's documents, one row per distinct combination of the
    ''' selected columns, ordered by document entry date, then document, then colegiado.
    ''' </summary>
    Private Function dbCmdSelectColegiadosDeExpedienteSqlServer(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(596)

            ' COALESCE falls back to the organismo name when the person concatenation is NULL;
            ' under SQL Server's default null handling any NULL among apellido1, apellido2 or the
            ' person's nombre makes the whole concatenation NULL.
            oSb.Append("Select  distinct  Documentos_Colegiados.id_colegiado, coalesce(apellido1 + ' ' + apellido2 + ', ' + DATOS_ENTIDADES_Personas.nombre,DATOS_ENTIDADES_Organismos.nombre) AS nombre ")
            ' Funciones, funcion and id_funcion are constants here ('' and -1) under the same
            ' names the OleDb variant returns, so no function data is read by this query;
            ' id_entidad comes from whichever of the person or organismo rows joined.
            oSb.Append(", '' AS Funciones ,documentos_colegiados.id_documento,coalesce(DATOS_ENTIDADES_Personas.id_entidad,DATOS_ENTIDADES_Organismos.id_entidad) as id_entidad ")
            ' The last column is Documentos.fecha_entrada, where the OleDb variant returns
            ' Documentos_Colegiados.ultima_modificacion_fecha, so a caller reading that column by
            ' name gets a provider-dependent result.
            oSb.Append(" ,Documentos_Colegiados.Id_Expediente,   '' AS funcion,-1 as id_funcion , id_colegiado_actual,id_doc_encomenda,anulado,id_tipo_colegiado,Documentos.fecha_entrada ")

            ' Nested join: ARQ_Colegiados INNER JOIN Documentos_Colegiados is resolved first by
            ' its own ON, then tied to the entity by the next ON; a row missing from any
            ' inner-joined table drops out, while the person and organismo LEFT OUTER JOINs keep
            ' the row with NULLs.
            oSb.Append(" From DATOS_ENTIDADES_Entidades INNER Join ")
            oSb.Append(" ARQ_Colegiados INNER Join ")
            oSb.Append(" Documentos_Colegiados On ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad INNER Join  ")
            oSb.Append(" Documentos On Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados.Id_Documento = Documentos.Id_Documento LEFT OUTER Join ")
            oSb.Append(" DATOS_ENTIDADES_Personas On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER Join ")
            oSb.Append(" DATOS_ENTIDADES_Organismos On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")

            oSb.Append("WHERE Documentos_Colegiados.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Only rows with a NULL anulado are kept; the name is unqualified, so it has to be
            ' unique among the joined tables.
            oSb.Append(" And anulado is null ")
            oSb.Append("   ORDER BY Documentos.fecha_entrada,Documentos_Colegiados.id_documento, Documentos_Colegiados.id_colegiado ")
            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception
            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try

        Return Dbcmd

    End Function

    ''' <summary>
    ''' Returns the signing colegiados of an expediente with their function codes, expanding a
    ''' colegiado that is a sociedad into its member colegiados. It has no provider dispatch and
    ''' always uses the COALESCE and + concatenation syntax.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeExpedienteParaLibrosOrdenesIncidencias(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(596)

            oSb.Append(" Select DISTINCT  ")
            oSb.Append(" dc.Id_Colegiado, COALESCE(dep.Apellido1 + ' ' + dep.Apellido2 + ', ' + dep.Nombre, deo.Nombre) AS nombre, tdfc.Codigo AS funcion,   ")
            oSb.Append(" COALESCE (dep.Id_Entidad, deo.Id_Entidad) AS id_entidad, 1 AS Firma,   ")
            ' Unlike the id_entidad before it, which comes from dep or deo, this Id_Entidad is the
            ' member colegiado's entity and is NULL when there is no member row.
            oSb.Append(" ARQ_Colegiados.Id_Entidad AS Id_Entidad,   ")
            ' NombreColegiadoEnSociedad is the member's person name, or deo.Nombre, the sociedad's
            ' own organismo name, when that concatenation is NULL.
            oSb.Append(" COALESCE (DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre,   ")
            oSb.Append(" deo.Nombre) AS NombreColegiadoEnSociedad,dc.id_Expediente,  dcf.id_funcion ,Documentos_Colegiados_Sociedades.id_colegiado ")
            ' Read the joins inside-out: dc with its colegiado c, the name sources dep and deo,
            ' and the dcf and tdfc function rows form the core, whose INNER JOINs drop a document
            ' colegiado with no function row. That core is RIGHT OUTER JOINed from
            ' Documentos_Colegiados_Sociedades, so every core row survives and gains one row per
            ' member when dc.Id_Colegiado is a sociedad's Id_Colegiado_Sociedad; the unaliased
            ' ARQ_Colegiados and DATOS_ENTIDADES_Personas then describe that member.
            oSb.Append(" FROM         DATOS_ENTIDADES_Personas RIGHT OUTER JOIN  ")
            oSb.Append(" ARQ_Colegiados ON DATOS_ENTIDADES_Personas.Id_Entidad = ARQ_Colegiados.Id_Entidad RIGHT OUTER JOIN  ")
            oSb.Append(" Documentos_Colegiados_Sociedades RIGHT OUTER JOIN  ")
            oSb.Append(" Documentos_Colegiados AS dc INNER JOIN  ")
            oSb.Append(" ARQ_Colegiados AS c ON dc.Id_Colegiado = c.Id_Colegiado LEFT OUTER JOIN  ")
            oSb.Append(" DATOS_ENTIDADES_Personas AS dep ON c.Id_Entidad = dep.Id_Entidad LEFT OUTER JOIN  ")
            oSb.Append(" DATOS_ENTIDADES_Organismos AS deo ON c.Id_Entidad = deo.Id_Entidad INNER JOIN  ")
            oSb.Append(" Documentos_Colegiados_Funciones AS dcf ON dc.Id_Expediente = dcf.Id_Expediente AND dc.Id_Documento = dcf.Id_Documento AND   ")
            oSb.Append(" dc.Id_Colegiado = dcf.Id_Colegiado INNER JOIN  ")
            oSb.Append(" Tipos_Documentos_Funciones_Colegiados AS tdfc ON dcf.Id_Funcion = tdfc.id_Funcion ON   ")
            oSb.Append(" Documentos_Colegiados_Sociedades.Id_Expediente = dc.Id_Expediente AND   ")
            oSb.Append(" Documentos_Colegiados_Sociedades.Id_Documento = dc.Id_Documento AND   ")
            oSb.Append(" Documentos_Colegiados_Sociedades.Id_Colegiado_Sociedad = dc.Id_Colegiado ON  ")
            oSb.Append(" ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado ")
            oSb.Append(" WHERE dc.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' A member row's Firma decides when present, otherwise the document colegiado's own: a
            ' sociedad with dc.Firma 0 and one member with Firma 1 yields only that member's row,
            ' while a plain colegiado needs dc.Firma = 1, which is why the output Firma is the
            ' constant 1.
            oSb.Append(" and COALESCE (Documentos_Colegiados_Sociedades.Firma, dc.Firma)=1 ")
            oSb.Append(" ORDER BY dc.id_colegiado ")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception
            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try

        Return Dbcmd

    End Function

    ''' <summary>
    ''' Variant for providers other than SQL Server, in the iif/isnull dialect: the name is the
    ''' organismo's when present, otherwise 'nombre apellido1 apellido2', the reverse of the SQL
    ''' Server variant's 'apellido1 apellido2, nombre'.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeExpedienteOleDb(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(1309)

            oSb.Append("SELECT DISTINCT documentos_colegiados.id_colegiado , iif ( isnull ( ")
            oSb.Append("DATOS_ENTIDADES_ORGANISMOS.NOMBRE ) , datos_entidades_personas.nombre + ' '+datos_entidades_personas.apellido1 ")
            oSb.Append("+ ' ' ")
            oSb.Append("+ datos_entidades_personas.apellido2 ")
            oSb.Append("  , datos_entidades_organismos.nombre ")
            ' id_entidad here is arq_colegiados.id_entidad, while the SQL Server variant takes it
            ' from the person or organismo row.
            oSb.Append(") AS nombre , '' AS Funciones, documentos_colegiados.id_documento,arq_colegiados.id_entidad,'' AS funcion,-1 as id_funcion,documentos_colegiados.id_expediente, id_colegiado_actual ")
            oSb.Append(" ,id_doc_encomenda,anulado,id_tipo_colegiado,Documentos_Colegiados.ultima_modificacion_fecha ")
            ' The parentheses nest the joins so each ON applies to the pair built so far; the
            ' outermost ON links Documentos, so colegiados without a matching Documentos row drop
            ' out, as in the SQL Server variant.
            oSb.Append(" From Documentos INNER Join ((((DATOS_ENTIDADES_Entidades INNER Join ARQ_Colegiados On DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            oSb.Append(" Left Join DATOS_ENTIDADES_Organismos On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) INNER Join Documentos_Colegiados ")
            oSb.Append(" On ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) LEFT Join DATOS_ENTIDADES_Personas On DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            oSb.Append(" On (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) And (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente) ")

            oSb.Append("WHERE documentos_colegiados.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            oSb.Append(" And anulado is null ")

            ' Ordered by document and colegiado only, whereas the SQL Server variant sorts by
            ' document entry date first, so the two providers can return the same rows in
            ' different orders.
            oSb.Append("   ORDER BY documentos_colegiados.id_documento,Documentos_Colegiados.id_colegiado")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)


        Catch ex As Exception

            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try

        Return Dbcmd

    End Function

#End Region

#Region "EXPEDIENTES - lectura Encargantes"

    ''' <summary>
    ''' Returns the encargantes of the expediente's documents: the first SELECT takes persons, named
    ''' 'apellido1 apellido2, nombre' with TipoOrganismo -1, the second takes organismos with their
    ''' id_tipo_organismo. The comma-listed tables with equality conditions in WHERE act as inner
    ''' joins, so an encargante without a row in a branch's entity table is absent from that branch.
    ''' </summary>
    Public Function dbCmdSelectEncargantesDeExpediente(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(800)

            ' This concatenation is NULL if any part is NULL under SQL Server's default null
            ' handling, and the row is still returned with a NULL nombre.
            oSb.Append("SELECT distinct dee.nif, dep.apellido1 + ' ' + dep.apellido2 + ', ' + dep.nombre AS nombre ")
            oSb.Append(",  d.id_documento,dee.id_entidad, -1 as TipoOrganismo ")
            oSb.Append("FROM documentos AS d , documentos_encargantes AS de , datos_entidades_personas ")
            oSb.Append("AS dep , datos_entidades_entidades AS dee ")

            oSb.Append("WHERE d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND d.id_expediente ")
            oSb.Append("= de.id_expediente AND d.id_documento = de.id_documento AND de.id_encargante ")
            oSb.Append("= dep.id_entidad AND de.id_encargante = dee.id_entidad ")
            ' anulado is unqualified here too; only rows where it is NULL survive, and the second
            ' branch repeats the check because UNION applies no WHERE to the combined rows.
            oSb.Append(" and anulado is null ")

            ' OCULTAR EL ENCARGANTE SI PROCEDE PORQUE EL DOCUMENTO NO TIENE EXPEDIENTE ASOCIADO, O ESTA ANULADO/RECHAZADO...
            If Not Constantes.TORNERA Then oSb.Append(" And " & Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & "")

            ' FILTRO_EXCLUIR_BORRADORES_WEBCE is inserted as raw SQL after " And ". It must be
            ' a complete condition that is valid in both branches, and both branches skip it
            ' when TORNERA is true. Nothing is written between it and UNION, so its
            ' text must end where a keyword can follow.
            oSb.Append("UNION ")

            ' Output column names come from the first SELECT, so deo.nombre arrives as nombre;
            ' UNION, unlike UNION ALL, also removes rows repeated across both branches.
            oSb.Append("SELECT distinct dee.nif , deo.nombre,d.id_documento, ")
            oSb.Append(" dee.id_entidad,deo.id_tipo_organismo as TipoOrganismo ")
            oSb.Append("FROM documentos AS d , documentos_encargantes AS de , datos_entidades_organismos AS deo, ")
            oSb.Append("datos_entidades_entidades AS dee ")

            oSb.Append("WHERE d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND d.id_expediente ")
            oSb.Append("= de.id_expediente AND d.id_documento = de.id_documento AND de.id_encargante ")
            oSb.Append("= deo.id_entidad AND de.id_encargante = dee.id_entidad ")
            oSb.Append(" and anulado is null ")
            ' OCULTAR EL ENCARGANTE SI PROCEDE PORQUE EL DOCUMENTO NO TIENE EXPEDIENTE ASOCIADO, O ESTA ANULADO/RECHAZADO...
            If Not Constantes.TORNERA Then oSb.Append(" And " & Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & "")
            ' Sorts the whole UNION result by document; encargantes of the same document have no
            ' set order among themselves.
            oSb.Append(" order by d.id_documento ")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception
            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try

        Return Dbcmd

    End Function

    ''' <summary>
    ''' Unlike dbCmdSelectEncargantesDeExpediente, the drafts filter is always applied here,
    ''' whatever TORNERA says. Only documents with the given id_tipo_documento_titulo
    ''' are returned. There is no ORDER BY, so the database decides the row order.
    ''' </summary>
    Public Function dbCmdSelectEncargantesDeExpedientePorDocumento(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Dim oSb As StringBuilder
        Dim Dbcmd As System.Data.IDbCommand = Nothing

        Try

            oSb = New StringBuilder(800)

            ' Each branch inner-joins Documentos to its titulo type, the encargante links and the
            ' entity, then to persons in the first branch and organismos in the second, so an
            ' encargante appears only through the table it has a row in; the
            ' TIPOS_Documentos_Titulos join also drops documents whose type has no row there.
            oSb.Append("SELECT Documentos.Id_Expediente, Documentos.Id_Documento, Documentos.Id_Tipo_Documento_Titulo, Documentos.Fecha_Visado, ")
            oSb.Append("TIPOS_Documentos_Titulos.Ordinal_Fase, DATOS_ENTIDADES_Entidades.Id_Entidad, DATOS_ENTIDADES_Entidades.Id_Tipo_Entidad, ")
            oSb.Append("DATOS_ENTIDADES_Entidades.NIF, - 1 AS TipoOrganismo, ")
            oSb.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre AS Nombre, Documentos.Titulo_complementario ")
            oSb.Append("FROM Documentos INNER JOIN ")
            oSb.Append("TIPOS_Documentos_Titulos ON Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo INNER JOIN ")
            oSb.Append("Documentos_Encargantes ON Documentos.Id_Expediente = Documentos_Encargantes.Id_Expediente AND ")
            oSb.Append("Documentos.Id_Documento = Documentos_Encargantes.Id_Documento INNER JOIN ")
            oSb.Append("DATOS_ENTIDADES_Entidades ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad INNER JOIN ")
            oSb.Append("DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            ' Constantes.ENTRADO_VISADO_ACTUACIONES_CON_CONDICIONES_DE_ARCHIVO is appended as raw
            ' text after the anulado check, so its string form must be a valid SQL literal for
            ' id_tipo_documento_titulo.
            oSb.Append("WHERE Documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSb.Append(" AND Documentos.Anulado is null  ")
            'va a dar igual, modificacion de cara a que no salgan los titulos PERO ENTRO A VISADO Actuaciones con condiciones de archivo (cod 219)
            oSb.Append(" AND documentos.id_tipo_documento_titulo = " & Constantes.ENTRADO_VISADO_ACTUACIONES_CON_CONDICIONES_DE_ARCHIVO)

            ' OCULTAR EL ENCARGANTE SI PROCEDE PORQUE EL DOCUMENTO NO TIENE EXPEDIENTE ASOCIADO, O ESTA ANULADO/RECHAZADO...
            oSb.Append(" And " & Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & "")

            ' Both branches carry the same filters; the combined Nombre column holds the persons'
            ' concatenated name or the organismos' Nombre, and TipoOrganismo is -1 on every person
            ' row and the organismo's Id_Tipo_Organismo otherwise.
            oSb.Append("UNION ")

            oSb.Append("SELECT Documentos.Id_Expediente, Documentos.Id_Documento, Documentos.Id_Tipo_Documento_Titulo, Documentos.Fecha_Visado, ")
            oSb.Append("TIPOS_Documentos_Titulos.Ordinal_Fase, DATOS_ENTIDADES_Entidades.Id_Entidad, DATOS_ENTIDADES_Entidades.Id_Tipo_Entidad, ")
            oSb.Append("DATOS_ENTIDADES_Entidades.NIF, DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo AS TipoOrganismo, DATOS_ENTIDADES_Organismos.Nombre, Documentos.Titulo_complementario ")
            oSb.Append("FROM Documentos INNER JOIN ")
            oSb.Append("TIPOS_Documentos_Titulos ON Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo INNER JOIN ")
            oSb.Append("Documentos_Encargantes ON Documentos.Id_Expediente = Documentos_Encargantes.Id_Expediente AND ")
            oSb.Append("Documentos.Id_Documento = Documentos_Encargantes.Id_Documento INNER JOIN ")
            oSb.Append("DATOS_ENTIDADES_Entidades ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad INNER JOIN ")
            oSb.Append("DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            oSb.Append("WHERE Documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSb.Append(" AND Documentos.Anulado is null  ")
            'va a dar igual, modificacion de cara a que no salgan los titulos PERO ENTRO A VISADO Actuaciones con condiciones de archivo (cod 219)
            oSb.Append(" AND documentos.id_tipo_documento_titulo = " & Constantes.ENTRADO_VISADO_ACTUACIONES_CON_CONDICIONES_DE_ARCHIVO)

            ' OCULTAR EL ENCARGANTE SI PROCEDE PORQUE EL DOCUMENTO NO TIENE EXPEDIENTE ASOCIADO, O ESTA ANULADO/RECHAZADO...
            oSb.Append(" And " & Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & "")

            Dbcmd = Database.Item("DBCentral").NewCommand(oSb.ToString)

        Catch ex As Exception

            If Not (Dbcmd Is Nothing) Then
                Dbcmd.Dispose() : Dbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        Finally
            oSb = Nothing
        End Try

        Return Dbcmd

    End Function

#End Region

#Region "EXPEDIENTES - lectura Documentos"

    ''' <summary>
    ''' Same dispatch as the colegiados reader: SQL Server to one builder, any other provider to the
    ''' other, with a builder's LogSavedException caught, logged and rethrown as a new one.
    ''' </summary>
    Public Function dbCmdSelectDocumentosDeExpediente(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Try

            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectDocumentosDeExpedienteSqlServer(iIdExpediente)
            Else
                Return dbCmdSelectDocumentosDeExpedienteOleDb(iIdExpediente)
            End If

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' dtFechaModificacion is passed unchanged to whichever builder the provider selects; this
    ''' dispatcher does no date handling of its own.
    ''' </summary>
    Public Function dbCmdSelectDocumentosDeExpedienteRecientes(ByVal iIdExpediente As Integer, _
                                                               ByVal dtFechaModificacion As Date) As System.Data.IDbCommand

        Try

            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectDocumentosDeExpedienteRecientesSqlServer(iIdExpediente, dtFechaModificacion)
            Else
                Return dbCmdSelectDocumentosDeExpedienteRecientesOleDb(iIdExpediente, dtFechaModificacion)
            End If

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Chooses the builder for document numbers and titles by provider in the same way; only the
    ''' provider check and the error wrapping happen here.
    ''' </summary>
    Public Function dbCmdSelectNumeroYTituloDeDocumentosEnExpediente(ByVal iIdExpediente As Integer) As System.Data.IDbCommand

        Try

            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectNumeroYTituloDeDocumentosEnExpedienteSqlServer(iIdExpediente)
            Else
                Return dbCmdSelectNumeroYTituloDeDocumentosEnExpedienteOleDb(iIdExpediente)
            End If

        Catch ex As Exception

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException

        End Try

    End Function

#End Region

End Module
