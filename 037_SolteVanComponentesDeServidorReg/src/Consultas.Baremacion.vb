' Builds the IDbCommand objects that read and write fee and scaling data for one document of one
' expediente, all against the database registered as "DBCentral", without running them. Each
' builder assembles SQL text in a StringBuilder, turns its arguments into literals through the
' connection's QueryLiteral helpers, and hands the text to NewCommand. Executing and disposing the
' returned command is left to the caller. Three Friend dispatchers read CurrentDBProvider and pick
' a SQL Server or an OleDB form of the same query, so the dialects differ while the result column
' names stay shared. Every builder logs any failure and rethrows it as LogSavedException.
Imports Generic
Imports Generic.Databases
Imports Generic.ServiceComponents
Imports Generic.Log.Server.LogServer

Imports System.Text

Imports SolteVan.ComponentesDeServidor


Partial Public Module Consultas


    ''' <summary>
    ''' Builds an UPDATE of the honorarios row for one expediente and document. It overwrites all
    ''' eight fee, difficulty, price and reason columns plus the modification date and user in one
    ''' statement, so the caller must pass every value, not only the changed ones. The statement
    ''' never inserts: if no row matches the two keys, it affects zero rows when executed.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoHonorarios(ByVal idExpediente As Int32, _
                                                   ByVal IdDocumento As Int32, _
                                                   ByVal dHonorariosReferencia As Number, _
                                                   ByVal dHonorariosFinales As Number, _
                                                   ByVal dHonorariosReales As Number, _
                                                   ByVal dDificultad As Number, _
                                                   ByVal dPrecio As Number, _
                                                   ByVal dDificultadFinal As Number, _
                                                   ByVal dPrecioFinal As Number, _
                                                   ByVal IdMotivo As Number, _
                                                   ByVal sUsuario As String) As IDbCommand

        Try
            ' The number is only the builder's starting capacity; the StringBuilder grows on its
            ' own if the SQL text turns out longer.
            Dim sbSQL As New StringBuilder(248)
            sbSQL.Append("UPDATE honorarios SET honorarios_finales = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dHonorariosFinales) & ",")
            sbSQL.Append(" honorarios_reales=" & Database.Item("DBCentral").QueryLiteral.FromNumber(dHonorariosReales) & ",")
            sbSQL.Append(" honorarios_referencia=" & Database.Item("DBCentral").QueryLiteral.FromNumber(dHonorariosReferencia) & ",")
            sbSQL.Append(" dificultad=" & Database.Item("DBCentral").QueryLiteral.FromNumber(dDificultad) & ",")
            sbSQL.Append(" precio=" & Database.Item("DBCentral").QueryLiteral.FromNumber(dPrecio) & ",")
            sbSQL.Append(" dificultad_final=" & Database.Item("DBCentral").QueryLiteral.FromNumber(dDificultadFinal) & ",")
            sbSQL.Append(" precio_final=" & Database.Item("DBCentral").QueryLiteral.FromNumber(dPrecioFinal) & ",")
            sbSQL.Append(" id_motivo=" & Database.Item("DBCentral").QueryLiteral.FromNumber(IdMotivo) & ",")
            ' Now is read from the application server's clock when the command is built, not when
            ' it is executed, so a command run later still carries the build time.
            sbSQL.Append(" ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sbSQL.Append(" ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & "")
            ' Only these two keys filter the update, so every honorarios row of that expediente
            ' and document receives the same values.
            sbSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            dbCmdUpdateDocumentoHonorarios = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdUpdateDocumentoHonorarios Is Nothing Then
                dbCmdUpdateDocumentoHonorarios.Dispose()
                dbCmdUpdateDocumentoHonorarios = Nothing
            End If
            ' Callers never receive the original exception. It is written to the log here and
            ' replaced by LogSavedException, which tells the caller that the detail is already
            ' logged. Every builder in this module ends its Catch the same way.
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds an INSERT of one honorarios_OtrosTrabajos row, storing the work id, its fee and the
    ''' audit pair for a document. The column list and the VALUES list must stay in the same order,
    ''' with six entries each, so adding a column means appending to both. The fee arrives as Double
    ''' and is rendered by QueryLiteral.FromNumber, like the Int32 keys.
    ''' </summary>
    Public Function dbCmdInsertDocumentoHonorariosOtrosTrabajos(ByVal IdExpediente As Int32, ByVal IdDocumento As Int32, ByVal idTrabajo As Int32, ByVal dHonorarios As Double, ByVal sUsuario As String) As IDbCommand
        Try
            Dim sbSQL As New StringBuilder(323)

            sbSQL.Append("INSERT INTO honorarios_OtrosTrabajos ( id_expediente , id_documento , ")
            sbSQL.Append("Id_Trabajo , Honorarios,ultima_modificacion_fecha , ultima_modificacion_usuario) ")
            sbSQL.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(idTrabajo))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromNumber(dHonorarios))
            ' The timestamp is taken once, at build time, as in the other writers of this module.
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
            sbSQL.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & ")")

            dbCmdInsertDocumentoHonorariosOtrosTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdInsertDocumentoHonorariosOtrosTrabajos Is Nothing Then
                dbCmdInsertDocumentoHonorariosOtrosTrabajos.Dispose()
                dbCmdInsertDocumentoHonorariosOtrosTrabajos = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds an UPDATE of honorarios_otrostrabajos that sets the fee, the work id and the audit
    ''' pair. The WHERE clause keys only on expediente and document, not on id_trabajo. When a
    ''' document has several other-work rows, all of them therefore receive the same fee and work
    ''' id. IdTrabajo is a value written in SET and never selects the row.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoHonorariosOtrosTrabajos(ByVal idExpediente As Int32, _
                                                                ByVal IdDocumento As Int32, ByVal IdTrabajo As Int32, _
                                                                ByVal dHonorarios As Double, ByVal sUsuario As String) As IDbCommand
        Try
            Dim sbSQL As New StringBuilder(280)
            sbSQL.Append("UPDATE honorarios_otrostrabajos SET honorarios = " & Database.Item("DBCentral").QueryLiteral.FromNumber(dHonorarios) & ",")
            sbSQL.Append(" id_trabajo=" & Database.Item("DBCentral").QueryLiteral.FromNumber(IdTrabajo) & ",")
            sbSQL.Append(" ultima_modificacion_fecha=" & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & ",")
            sbSQL.Append(" ultima_modificacion_usuario=" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & "")

            sbSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            dbCmdUpdateDocumentoHonorariosOtrosTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdUpdateDocumentoHonorariosOtrosTrabajos Is Nothing Then
                dbCmdUpdateDocumentoHonorariosOtrosTrabajos.Dispose()
                dbCmdUpdateDocumentoHonorariosOtrosTrabajos = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds a DELETE that removes every honorarios_otrostrabajos row of the document in one
    ''' statement. With no matching rows it simply affects none. No per-work filter is applied, so
    ''' one single work cannot be removed through this command.
    ''' </summary>
    Public Function dbCmdDeleteDocumentoHonorariosOtrosTrabajos(ByVal IdExpediente As Int32, ByVal IdDocumento As Int32) As IDbCommand
        Try
            Dim sbSQL As New StringBuilder(217)
            sbSQL.Append("DELETE  from  honorarios_otrostrabajos")
            sbSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            dbCmdDeleteDocumentoHonorariosOtrosTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdDeleteDocumentoHonorariosOtrosTrabajos Is Nothing Then
                dbCmdDeleteDocumentoHonorariosOtrosTrabajos.Dispose()
                dbCmdDeleteDocumentoHonorariosOtrosTrabajos = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Builds a query for all other-work fee rows of one document, returning the two keys, the work
    ''' id and the fee. A document with no such rows gives an empty result, not an error.
    ''' </summary>
    Public Function dbCmdSelectDocumentoHonorariosOtrosTrabajos(ByVal idExpediente As Int32, _
                                                                ByVal IdDocumento As Int32) As IDbCommand
        Try
            Dim sbSQL As New StringBuilder(274)
            sbSQL.Append("SELECT id_expediente , id_documento , id_trabajo,Honorarios")
            sbSQL.Append(" FROM honorarios_otrostrabajos")
            sbSQL.Append(" WHERE id_expediente = " & _
                       Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSQL.Append(" AND id_documento = " & _
                         Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            dbCmdSelectDocumentoHonorariosOtrosTrabajos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectDocumentoHonorariosOtrosTrabajos Is Nothing Then
                dbCmdSelectDocumentoHonorariosOtrosTrabajos.Dispose()
                dbCmdSelectDocumentoHonorariosOtrosTrabajos = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Builds a query for the stored building fee rows of one document, with the phase id, Grupo, C
    ''' and Honorarios of each. This query reads honorarios_edificacion alone, unlike the phase
    ''' queries below, so a phase without a stored fee row does not appear at all.
    ''' </summary>
    Public Function dbCmdSelectBaremacionHonorariosEdificacion(ByVal idExpediente As Int32, ByVal IdDocumento As Int32) As IDbCommand
        Try
            Dim sbSQL As New StringBuilder(274)
            sbSQL.Append("SELECT Id_Expediente,Id_Documento,Id_Fase,Grupo,C,Honorarios")
            sbSQL.Append(" FROM honorarios_edificacion")
            sbSQL.Append(" WHERE id_expediente = " & _
                       Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            sbSQL.Append(" AND id_documento = " & _
                       Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            dbCmdSelectBaremacionHonorariosEdificacion = Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionHonorariosEdificacion Is Nothing Then
                dbCmdSelectBaremacionHonorariosEdificacion.Dispose()
                dbCmdSelectBaremacionHonorariosEdificacion = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Chooses the phase query for the active provider. SqlServer gets the SQL Server form, and
    ''' every other provider falls back to the OleDB form. A failure inside either builder has
    ''' already been logged and turned into LogSavedException there, so this handler logs that
    ''' exception as well before throwing a new one.
    ''' </summary>
    Friend Function dbCmdSelectBaremacionFases(ByVal Id_Expediente As Integer, ByVal Id_Documento As Integer) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectBaremacionFasesSqlServer(Id_Expediente, Id_Documento)
            Else
                Return dbCmdSelectBaremacionFasesOleDB(Id_Expediente, Id_Documento)
            End If
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Lists the building phases declared for a document, each joined to its phase type and, where
    ''' one exists, to its stored fee. The INNER JOIN to tipos_fases_edificacion drops any phase
    ''' whose id has no type row. The LEFT JOIN keeps phases without a fee, which then return null C
    ''' and honorarios. The nested parentheses group the joins the way this OleDB dialect expects.
    ''' </summary>
    Public Function dbCmdSelectBaremacionFasesOleDB(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(994)
            sbSQL.Append("SELECT documentos_fases_edificacion.id_expediente , " & _
                                "documentos_fases_edificacion.id_documento ")
            ' The aliases Fase_Edificacion and Porcen match those of the SQL Server form, so
            ' callers can read either result by the same column names.
            sbSQL.Append(", documentos_fases_edificacion.id_fase as Fase_Edificacion, " & _
                                "documentos_fases_edificacion.grupo ")
            sbSQL.Append(", documentos_fases_edificacion.instalacion , " & _
                                "documentos_fases_edificacion.porcentaje as Porcen,")
            sbSQL.Append("  honorarios_edificacion.C , honorarios_edificacion.honorarios ")
            sbSQL.Append("FROM tipos_fases_edificacion ")
            sbSQL.Append("INNER JOIN ( documentos_fases_edificacion ")
            ' A fee row attaches only when phase, document and expediente all match. Matching on
            ' the phase alone would pull in the fees of the same phase in other documents.
            sbSQL.Append("LEFT JOIN honorarios_edificacion ON ( documentos_fases_edificacion.id_fase ")
            sbSQL.Append("= honorarios_edificacion.id_fase ) AND ( documentos_fases_edificacion.id_documento ")
            sbSQL.Append("= honorarios_edificacion.id_documento ) AND ( documentos_fases_edificacion.id_expediente ")
            sbSQL.Append("= honorarios_edificacion.id_expediente ) ) ON tipos_fases_edificacion.id_fase ")
            sbSQL.Append("= documentos_fases_edificacion.id_fase ")
            sbSQL.Append("WHERE   ( documentos_fases_edificacion.id_expediente ) = ")
            ' The integer ids are appended directly with StringBuilder.Append instead of
            ' QueryLiteral, which writes their ordinary decimal text into the statement.
            sbSQL.Append(iIdExpediente)
            sbSQL.Append(" ")
            sbSQL.Append(" AND ( documentos_fases_edificacion.id_documento ) = ")
            sbSQL.Append(iIdDocumento)
            sbSQL.Append(" ")
            sbSQL.Append(" ")
            ' No ORDER BY is added here, unlike the SQL Server form, so the rows come back in
            ' whatever order the engine chooses.
            dbCmdSelectBaremacionFasesOleDB = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionFasesOleDB Is Nothing Then
                dbCmdSelectBaremacionFasesOleDB.Dispose()
                dbCmdSelectBaremacionFasesOleDB = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Returns the same columns and join rules as the OleDB form, written in SQL Server join
    ''' syntax. Instalacion, Porcentaje, C and Honorarios are left unqualified, so each of those
    ''' names must stay unique across the three joined tables for the query to compile. Rows are
    ''' sorted by document and then phase; for example, phases stored as 3, 1, 2 come back as 1, 2,
    ''' 3.
    ''' </summary>
    Public Function dbCmdSelectBaremacionFasesSqlServer(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer) As IDbCommand
        Try
            Dim sbSQL As New StringBuilder(366)

            sbSQL.Append("SELECT Documentos_Fases_Edificacion.id_expediente , " & _
                         "Documentos_Fases_Edificacion.id_documento , " & _
                         "Documentos_Fases_Edificacion.id_fase as Fase_Edificacion, " & _
                         "Documentos_Fases_Edificacion.Grupo, " & _
                         " Instalacion , " & _
                         "Porcentaje as Porcen, " & _
                         "C ,Honorarios ")
            sbSQL.Append("  From Documentos_Fases_Edificacion  " & _
                         "INNER Join ")
            sbSQL.Append("      TIPOS_Fases_Edificacion  On " & _
                         "Documentos_Fases_Edificacion.Id_Fase = TIPOS_Fases_Edificacion.Id_Fase " & _
                         "LEFT OUTER Join  ")
            ' The LEFT OUTER JOIN keeps a phase that has no stored fee; its C and Honorarios then
            ' come back null.
            sbSQL.Append(" Honorarios_Edificacion  On " & _
                         "Documentos_Fases_Edificacion.Id_Fase = " & _
                         "Honorarios_Edificacion.Id_Fase And Documentos_Fases_Edificacion.Id_Expediente " & _
                         "= Honorarios_Edificacion.Id_Expediente And  ")
            sbSQL.Append(" Documentos_Fases_Edificacion.Id_Documento = Honorarios_Edificacion.Id_Documento  ")
            sbSQL.Append(" where Documentos_Fases_Edificacion.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdExpediente))
            sbSQL.Append(" And Documentos_Fases_Edificacion.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))
            sbSQL.Append(" order by  Documentos_Fases_Edificacion.id_documento, Documentos_Fases_Edificacion.id_fase ")

            dbCmdSelectBaremacionFasesSqlServer = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionFasesSqlServer Is Nothing Then
                dbCmdSelectBaremacionFasesSqlServer.Dispose()
                dbCmdSelectBaremacionFasesSqlServer = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads the baremacion row of one document: its Mc_Positivo, Mc_Negativo and Mc_Anterior
    ''' values, Id_Modulo, the Ca and Pmb columns.
    ''' </summary>
    Public Function dbCmdSelectBaremacionPresupuestos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(290)
            sbSQL.Append("Select id_expediente , id_documento, Mc_Positivo, Mc_Negativo, Mc_Anterior, Id_Modulo, Ca, Ca_anual, Pmb, Pmb_Entrada, Pmb_aplicacion ")
            sbSQL.Append("FROM baremacion ")
            sbSQL.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            ' Keeps only the rows in which the document names itself in id_documento_incluido.
            ' Rows in which it points to another document are left out.
            sbSQL.Append(" And id_documento=id_documento_incluido ")
            dbCmdSelectBaremacionPresupuestos = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionPresupuestos Is Nothing Then
                dbCmdSelectBaremacionPresupuestos.Dispose()
                dbCmdSelectBaremacionPresupuestos = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Reads the header data for scaling one document: its Mc values and id_tipo_baremacion from
    ''' baremacion, fecha_entrada, fecha_visado, the format, title and work type ids, enviocompleto,
    ''' sin_basico_visado and the municipality of the expediente's address. Because of the INNER
    ''' JOIN to the address tables, an expediente with no linked address returns no row at all.
    ''' DISTINCT merges duplicate rows when several address links point to the same municipality.
    ''' Links to different municipalities still give one row each.
    ''' </summary>
    Public Function dbCmdSelectBaremacionDocumentosOleDB(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(882)
            sbSQL.Append("Select distinct documentos.id_expediente , " & _
            "documentos.id_documento, baremacion.mc_positivo, baremacion.mc_negativo ")

            sbSQL.Append(", baremacion.mc_anterior, documentos.fecha_entrada, " & _
                        "documentos.fecha_visado")

            sbSQL.Append(", baremacion.id_tipo_baremacion, datos_domicilios.id_municipio, " & _
                         "documentos.id_tratamiento_formato, documentos.id_Tipo_documento_Titulo, " & _
                         "documentos.id_Tipo_Trabajo, documentos.enviocompleto, sin_basico_visado ")


            sbSQL.Append(" ")
            sbSQL.Append("FROM ( documentos ")
            ' This join matches baremacion on expediente, documento and id_documento_incluido, so
            ' only the row in which the document includes itself can join, as in the SQL Server
            ' form.
            sbSQL.Append("LEFT JOIN baremacion On ( documentos.id_documento = baremacion.id_documento ")
            sbSQL.Append(") And ( documentos.id_expediente = baremacion.id_expediente ) And ( documentos.id_documento = baremacion.id_documento_incluido ) ) ")
            sbSQL.Append("INNER JOIN ( datos_domicilios ")
            sbSQL.Append("INNER JOIN datos_objetos_domicilios On datos_domicilios.id_domicilio ")
            ' The address link is keyed by the expediente id, not the document id, so every
            ' document of one expediente shares the same municipality rows.
            sbSQL.Append("= datos_objetos_domicilios.id_domicilio ) On documentos.id_expediente ")
            sbSQL.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ")
            sbSQL.Append("WHERE ( ( ( documentos.id_expediente ) = ")
            sbSQL.Append(iIdExpediente)
            sbSQL.Append(" ) And ( ")
            sbSQL.Append("( documentos.id_documento ) = ")
            sbSQL.Append(iIdDocumento)
            sbSQL.Append(" )  ")
            ' The closing semicolon ends the statement for the OleDB engine; the SQL Server form
            ' has none.
            sbSQL.Append("  ) ; ")
            dbCmdSelectBaremacionDocumentosOleDB = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionDocumentosOleDB Is Nothing Then
                dbCmdSelectBaremacionDocumentosOleDB.Dispose()
                dbCmdSelectBaremacionDocumentosOleDB = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Provider switch for the document query, built the same way as dbCmdSelectBaremacionFases.
    ''' SqlServer uses the SQL Server form and any other provider the OleDB form, and a failure is
    ''' logged twice in the same way.
    ''' </summary>
    Friend Function dbCmdSelectBaremacionDocumentos(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectBaremacionDocumentosSqlServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdSelectBaremacionDocumentosOleDB(iIdExpediente, iIdDocumento)
            End If
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' SQL Server form of the document query, with the same columns, DISTINCT and join rules,
    ''' written with the aliases o, Do, d and b. The LEFT OUTER JOIN to baremacion keeps a document
    ''' that has no self-including baremacion row. Its Mc columns and id_tipo_baremacion then come
    ''' back null.
    ''' </summary>
    Public Function dbCmdSelectBaremacionDocumentosSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(448)

            sbSQL.Append(" Select distinct " & _
                     " d.id_expediente , d.id_documento , Mc_positivo , Mc_negativo , Mc_anterior ")
            sbSQL.Append(", Fecha_Entrada , Fecha_Visado,id_tipo_baremacion,Id_Municipio, " & _
                         "d.Id_Tratamiento_Formato, d.Id_Tipo_Documento_Titulo, " & _
                         "d.Id_Tipo_Trabajo,d.enviocompleto, sin_basico_visado ")
            sbSQL.Append("  From DATOS_Objetos_Domicilios As o INNER Join ")
            sbSQL.Append("  DATOS_Domicilios As Do On o.Id_Domicilio = Do.Id_Domicilio INNER Join ")
            ' As in the OleDB form, the address is linked through the expediente id, not the
            ' document id.
            sbSQL.Append("  Documentos As d On o.id_Objeto_Con_Domicilio = d.Id_Expediente LEFT OUTER Join ")
            sbSQL.Append("  Baremacion As b On d.Id_Documento = b.Id_Documento_Incluido And d.Id_Expediente = b.Id_Expediente And d.Id_Documento = b.Id_Documento ")
            sbSQL.Append(" where d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" And d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(" And o.id_objeto_con_domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            dbCmdSelectBaremacionDocumentosSqlServer = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionDocumentosSqlServer Is Nothing Then
                dbCmdSelectBaremacionDocumentosSqlServer.Dispose()
                dbCmdSelectBaremacionDocumentosSqlServer = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Chooses the positive-surface Mc sum for the active provider. The two forms return different
    ''' types: text from the OleDB form and decimal from the SQL Server form. A reader must
    ''' therefore convert the value to a number before doing arithmetic with it.
    ''' </summary>
    Friend Function dbCmdSelectBaremacionEdificacionMcPositivo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectBaremacionEdificacionMcPositivoSqlServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdSelectBaremacionEdificacionMcPositivoOleDB(iIdExpediente, iIdDocumento)
            End If
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sums ct*cu*numero_plantas*superficie over the document's surfaces that have superficie
    ''' greater than zero and no Fecha_Eliminacion. Zero, negative and deleted surfaces are left
    ''' out. The result is a single row of text in the '#,##0.00' pattern, and the iif chooses
    ''' between '0' and the formatted sum depending on the isnull test. For example, rows (1.2, 0.8,
    ''' 2, 100) and (0.5, 1, 1, 50) give 192 + 25 = 217.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMcPositivoOleDB(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(449)
            ' The square brackets quote column names in this dialect; [ct] and ct name the same
            ' column.
            sbSQL.Append("Select iif( format (isnull( sum ( [ct]*[cu]*[numero_plantas]*[superficie] ")
            sbSQL.Append(" )) , '#,##0.00' ),'0', format ( sum ( [ct]*[cu]*[numero_plantas]*[superficie]) ,'#,##0.00' ) ) AS mc_positivo ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            sbSQL.Append("WHERE ( ( ( documentos_superficies_baremar.superficie ) >0 ) AND ")
            sbSQL.Append("( ( documentos_superficies_baremar.id_expediente ) = ")
            sbSQL.Append(iIdExpediente)
            sbSQL.Append(" ")
            sbSQL.Append(") AND ( ( documentos_superficies_baremar.id_documento ) = ")
            sbSQL.Append(iIdDocumento)
            sbSQL.Append(" ")
            sbSQL.Append(") )  ")
            ' Rows that carry a Fecha_Eliminacion value are excluded from the sum.
            sbSQL.Append(" AND Fecha_Eliminacion is null ")
            dbCmdSelectBaremacionEdificacionMcPositivoOleDB = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionEdificacionMcPositivoOleDB Is Nothing Then
                dbCmdSelectBaremacionEdificacionMcPositivoOleDB.Dispose()
                dbCmdSelectBaremacionEdificacionMcPositivoOleDB = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Applies the same sum and filters as the OleDB form, but returns decimal(12,2). ISNULL turns
    ''' the case with no matching rows into 0 instead of null. decimal(12,2) holds values up to
    ''' 9,999,999,999.99 and rounds to two places, so 217.456 becomes 217.46. A larger sum makes the
    ''' conversion fail when the command runs, not when it is built.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMcPositivoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(293)

            sbSQL.Append("SELECT convert(decimal(12,2),ISNULL(sum( ct*cu*numero_plantas*superficie),0)) AS Mc_Positivo ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            sbSQL.Append("WHERE superficie>0")
            sbSQL.Append(" AND id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(" AND Fecha_Eliminacion is null")
            dbCmdSelectBaremacionEdificacionMcPositivoSqlServer = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionEdificacionMcPositivoSqlServer Is Nothing Then
                dbCmdSelectBaremacionEdificacionMcPositivoSqlServer.Dispose()
                dbCmdSelectBaremacionEdificacionMcPositivoSqlServer = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Provider switch for the negative-surface Mc, built like the positive one. A surface of
    ''' exactly zero is counted in neither sum.
    ''' </summary>
    Friend Function dbCmdSelectBaremacionEdificacionMcNegativo(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectBaremacionEdificacionMcNegativoSqlServer(iIdExpediente, iIdDocumento)
            Else
                Return dbCmdSelectBaremacionEdificacionMcNegativoOleDB(iIdExpediente, iIdDocumento)
            End If
        Catch ex As Exception
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Sums the same product over surfaces with superficie below zero. Each term is multiplied by
    ''' -1, so the result is a positive amount. For example, one row with ct 1, cu 1, numero_plantas
    ''' 2 and superficie -40 gives -1 * 1 * 1 * 2 * -40 = 80. As in the positive form, the value
    ''' comes back as text in the '#,##0.00' pattern.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMcNegativoOleDB(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(334)
            sbSQL.Append("SELECT iif(format(isnull ( sum ( -1*ct*cu*numero_plantas*superficie ))  ")
            sbSQL.Append(", '#,##0.00' ),'0', format(sum ( -1*ct*cu*numero_plantas*superficie ), " & _
                         "'#,##0.00' ) ) AS mc_negativo ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            sbSQL.Append("WHERE superficie<0 AND id_expediente = ")
            sbSQL.Append(iIdExpediente)
            sbSQL.Append(" AND id_documento ")
            sbSQL.Append("= ")
            sbSQL.Append(iIdDocumento)
            sbSQL.Append(" ")
            sbSQL.Append(" AND Fecha_Eliminacion is null")
            dbCmdSelectBaremacionEdificacionMcNegativoOleDB = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionEdificacionMcNegativoOleDB Is Nothing Then
                dbCmdSelectBaremacionEdificacionMcNegativoOleDB.Dispose()
                dbCmdSelectBaremacionEdificacionMcNegativoOleDB = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Applies the -1 outside the decimal(12,2) conversion instead of inside the sum, which gives
    ''' the same value: the -80 sum from the example becomes 80. ISNULL yields 0 when no negative
    ''' surface exists, and -1*0 stays 0. The same decimal(12,2) range and two-place rounding hold
    ''' as in the positive form.
    ''' </summary>
    Public Function dbCmdSelectBaremacionEdificacionMcNegativoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Try
            Dim sbSQL As New StringBuilder(293)

            sbSQL.Append("SELECT -1*convert(decimal(12,2),ISNULL(sum( ct*cu*numero_plantas*superficie),0))  AS Mc_Negativo ")
            sbSQL.Append("FROM documentos_superficies_baremar ")
            sbSQL.Append("WHERE superficie<0")
            sbSQL.Append(" AND id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sbSQL.Append(" AND id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sbSQL.Append(" AND Fecha_Eliminacion is null")
            dbCmdSelectBaremacionEdificacionMcNegativoSqlServer = Database.Item("DBCentral").NewCommand(sbSQL.ToString)
        Catch ex As Exception
            ' -----------------------------------------------------
            '       Control de errores con Log
            ' -----------------------------------------------------
            If Not dbCmdSelectBaremacionEdificacionMcNegativoSqlServer Is Nothing Then
                dbCmdSelectBaremacionEdificacionMcNegativoSqlServer.Dispose()
                dbCmdSelectBaremacionEdificacionMcNegativoSqlServer = Nothing
            End If
            SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function


End Module
