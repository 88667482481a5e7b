' Builds, without running them, the IDbCommand objects that read and update branch, version,
' document-structure and professional-work data on the connection named "DBCentral". Each function
' assembles SQL text in a StringBuilder, writes its integer or list arguments straight into that
' text as literals, and passes it to NewCommand. The returned command belongs to the caller, which
' executes and disposes it. All functions share one failure path: the exception is written to the
' server log file and replaced by a LogSavedException. The update builders can append audit-column
' assignments from Audit, and the list-taking selects check their list with EsListaDeIdsSegura
' before splicing it into an IN clause.
Imports SolteVan.ComponentesDeServidor

Imports System.Text
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

#Region " Update "

    ''' <summary>
    ''' Builds an UPDATE that sets Valor on the single Documentos_Elementos_Singulares row
    ''' identified by the three-part key of expediente, documento and elemento singular. Audit
    ''' assignments, when present, go between the Valor assignment and the WHERE clause. The command
    ''' is returned unexecuted.
    ''' </summary>
    Friend Function dbCmdUpdateDocumentosElementosSingulares(ByVal iIdExpediente As Integer, _
                                                       ByVal iIdDocumento As Integer, _
                                                       ByVal iIdElementoSingular As Integer, _
                                                       ByVal iValor As Integer, _
                                                       ByVal oAuditUpdate() As Object) As IDbCommand

        Dim ocmd As IDbCommand
        Dim eSqlBuilder As Text.StringBuilder

        Try

            eSqlBuilder = New Text.StringBuilder
            ' Starts empty so that, when the database has no audit columns, the SET list holds
            ' only the Valor assignment.
            Dim sSqlAuditUpdate As String = ""

            If Audit.IsAuditColumnsPresent Then
                ' The audit text is appended immediately after the last SET assignment with no
                ' separator added here, so it is placed exactly as Audit returns it.
                sSqlAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            eSqlBuilder.Append("UPDATE Documentos_Elementos_Singulares Set ")
            eSqlBuilder.Append("Valor = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iValor))
            eSqlBuilder.Append(sSqlAuditUpdate)

            ' All three key conditions are ANDed, so only a row matching expediente, documento and
            ' elemento singular together is updated. A non-matching key updates zero rows and
            ' raises no error here.
            eSqlBuilder.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            eSqlBuilder.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            eSqlBuilder.Append(" And id_elemento_singular = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdElementoSingular))

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            ' On failure the command, if one was created, is disposed here, because the caller
            ' never receives it.
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            ' The error is logged first. A LogSavedException built without arguments is then
            ' thrown, so callers see only that the failure has already been recorded, not the
            ' original exception.
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try

    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' Returns every column of Tipos_Reformas_Parciales, limited to rows whose fecha_Final is NULL,
    ''' meaning open-ended rows. No parameters, so the SQL text is always the same.
    ''' </summary>
    Friend Function dbCmdSelectTiposReformasParciales() As IDbCommand
        Dim ocmd As IDbCommand
        Dim eSqlBuilder As Text.StringBuilder
        Try
            eSqlBuilder = New Text.StringBuilder

            eSqlBuilder.Append("Select * ")
            eSqlBuilder.Append("FROM Tipos_Reformas_Parciales ")
            eSqlBuilder.Append("WHERE fecha_Final Is NULL ")

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists each open branch–grouping–section combination, with the branch short description and
    ''' the grouping and section names in the requested language. The Visible flag of the grouping
    ''' is also returned, so the caller can decide what to display.
    ''' </summary>
    Public Function dbCmdSelectRamasAgrupacionesSeccionesVigentes(ByVal iIdIdioma As Integer) As IDbCommand
        Dim eSqlBuilder As Text.StringBuilder
        Dim ocmd As IDbCommand
        Try
            eSqlBuilder = New Text.StringBuilder

            eSqlBuilder.Append(" Select     Tipos_Trazas_Ramas.Id_Tipo_Rama, Tipos_Trazas_Agrupaciones.Id_Tipo_Agrupacion, Tipos_Trazas_Agrupaciones_Secciones.Id_Tipo_Seccion, ")
            eSqlBuilder.Append(" Tipos_Trazas_Ramas.Descripcion_Corta As Traza, Tipos_Trazas_Agrupaciones_Idiomas.Nombre As Agrupacion,  ")
            eSqlBuilder.Append(" Tipos_Trazas_Secciones_Idiomas.Nombre As Seccion, Tipos_Trazas_Agrupaciones.Visible ")
            eSqlBuilder.Append(" FROM         Tipos_Trazas_Secciones_Idiomas INNER JOIN ")
            ' The join begun on the next line gets its ON condition only at the end of the FROM
            ' clause. In between, a nested chain links Ramas to Ramas_Agrupaciones, Agrupaciones
            ' and Agrupaciones_Idiomas. That closing ON ties each section to its grouping through
            ' Agrupaciones_Secciones.
            eSqlBuilder.Append(" Tipos_Trazas_Secciones On Tipos_Trazas_Secciones_Idiomas.Id_Tipo_Seccion = Tipos_Trazas_Secciones.Id_Tipo_Seccion INNER JOIN ")
            eSqlBuilder.Append(" Tipos_Trazas_Agrupaciones_Secciones On  ")
            eSqlBuilder.Append(" Tipos_Trazas_Secciones.Id_Tipo_Seccion = Tipos_Trazas_Agrupaciones_Secciones.Id_Tipo_Seccion INNER JOIN ")
            eSqlBuilder.Append(" Tipos_Trazas_Ramas INNER JOIN ")
            eSqlBuilder.Append(" Tipos_Trazas_Ramas_Agrupaciones On Tipos_Trazas_Ramas.Id_Tipo_Rama = Tipos_Trazas_Ramas_Agrupaciones.Id_Tipo_Rama INNER JOIN ")
            eSqlBuilder.Append(" Tipos_Trazas_Agrupaciones On  ")
            eSqlBuilder.Append(" Tipos_Trazas_Ramas_Agrupaciones.Id_Tipo_Agrupacion = Tipos_Trazas_Agrupaciones.Id_Tipo_Agrupacion INNER JOIN ")
            eSqlBuilder.Append(" Tipos_Trazas_Agrupaciones_Idiomas On  ")
            ' The first ON closes the join to Agrupaciones_Idiomas. The second ON closes the
            ' Agrupaciones_Secciones join opened earlier, so reordering these fragments would
            ' break the query.
            eSqlBuilder.Append(" Tipos_Trazas_Agrupaciones.Id_Tipo_Agrupacion = Tipos_Trazas_Agrupaciones_Idiomas.Id_Tipo_Agrupacion On  ")
            eSqlBuilder.Append(" Tipos_Trazas_Agrupaciones_Secciones.Id_Tipo_Agrupacion = Tipos_Trazas_Agrupaciones.Id_Tipo_Agrupacion ")

            ' The same language id filters both name tables. With iIdIdioma = 3, a grouping and a
            ' section appear only if both have a name row for language 3. A missing translation on
            ' either side drops the combination.
            eSqlBuilder.Append(" WHERE     (Tipos_Trazas_Agrupaciones_Idiomas.Id_Idioma = " & iIdIdioma.ToString & " ) And (Tipos_Trazas_Secciones_Idiomas.Id_Idioma =  " & iIdIdioma.ToString & ") And  ")
            ' Only link and definition rows whose Fecha_Final is NULL are kept, so closed
            ' sections, groupings and branch–grouping links are excluded.
            eSqlBuilder.Append(" (Tipos_Trazas_Ramas_Agrupaciones.Fecha_Final Is NULL) And (Tipos_Trazas_Secciones.Fecha_Final Is NULL) And  ")
            eSqlBuilder.Append(" (Tipos_Trazas_Agrupaciones_Secciones.Fecha_Final Is NULL) And (Tipos_Trazas_Agrupaciones.Fecha_Final Is NULL) ")

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds the open link between an expediente and its professional work. It joins to
    ''' TP_Trabajos_Profesionales to return the work code together with the link dates.
    ''' </summary>
    Public Function dbCmdSelectTrabajoProfesionalExpediente(ByVal iIdExpediente As Integer) As IDbCommand

        Dim eSqlBuilder As Text.StringBuilder
        Dim ocmd As IDbCommand

        Try

            eSqlBuilder = New Text.StringBuilder

            eSqlBuilder.Append(" Select tp.Id_Trabajo_Profesional, Id_Expediente, tpe.Fecha_Inicial, tpe.Fecha_Final, tp.Codigo_Trabajo_Profesional ")
            eSqlBuilder.Append(" FROM TP_Trabajos_Profesionales_Expedientes tpe ")
            eSqlBuilder.Append(" INNER JOIN TP_Trabajos_Profesionales tp On tp.Id_Trabajo_Profesional =tpe.Id_Trabajo_Profesional ")

            eSqlBuilder.Append(" WHERE Id_Expediente = " & iIdExpediente.ToString)
            ' Rows with a Fecha_Final are closed links and are skipped, so at most the currently
            ' open links are returned.
            eSqlBuilder.Append(" And tpe.Fecha_Final Is NULL")

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the same SQL as dbCmdSelectTrabajoProfesionalExpediente: the open professional-work
    ''' link of the expediente, with the work code.
    ''' </summary>
    Public Function dbCmdSelectDocumento(ByVal iIdExpediente As Integer) As IDbCommand
        Dim eSqlBuilder As Text.StringBuilder
        Dim ocmd As IDbCommand

        Try

            eSqlBuilder = New Text.StringBuilder

            eSqlBuilder.Append(" Select tp.Id_Trabajo_Profesional, Id_Expediente, tpe.Fecha_Inicial, tpe.Fecha_Final, tp.Codigo_Trabajo_Profesional ")
            eSqlBuilder.Append(" FROM TP_Trabajos_Profesionales_Expedientes tpe ")
            eSqlBuilder.Append(" INNER JOIN TP_Trabajos_Profesionales tp On tp.Id_Trabajo_Profesional =tpe.Id_Trabajo_Profesional ")

            eSqlBuilder.Append(" WHERE Id_Expediente = " & iIdExpediente.ToString)
            eSqlBuilder.Append(" And tpe.Fecha_Final Is NULL")

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the open professional-work links for several expedientes at once. sIdsExpedientes
    ''' must already be a parenthesised list, for example "(12, 15, 30)", because it is appended
    ''' directly after "In ".
    ''' </summary>
    Public Function dbCmdSelectTrabajosProfesionalesExpedientes(ByVal sIdsExpedientes As String) As IDbCommand

        Dim eSqlBuilder As Text.StringBuilder
        Dim ocmd As IDbCommand

        Try

            eSqlBuilder = New Text.StringBuilder

            eSqlBuilder.Append(" Select Id_Trabajo_Profesional, Id_Expediente, Fecha_Inicial, Fecha_Final ")
            eSqlBuilder.Append(" FROM tp_Trabajos_Profesionales_Expedientes ")

            ' The check runs inside Try, so a rejected list raises ArgumentException only for it
            ' to be caught below, logged, and replaced by LogSavedException. A Nothing argument
            ' fails at ToString and takes the same path.
            If Not EsListaDeIdsSegura(sIdsExpedientes.ToString) Then
                Throw New ArgumentException("Lista de identificadores no válida.", "sIdsExpedientes")
            End If
            eSqlBuilder.Append(" WHERE Id_Expediente In " & sIdsExpedientes.ToString)
            eSqlBuilder.Append(" And Fecha_Final Is NULL")

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns id and name of the listed document title types. sIds must be a parenthesised list
    ''' such as "(4, 9)" because it follows "In " directly.
    ''' </summary>
    Public Function dbCmdSelectTiposDocs(ByVal sIds As String) As IDbCommand

        Dim eSqlBuilder As Text.StringBuilder
        Dim ocmd As IDbCommand

        Try

            eSqlBuilder = New Text.StringBuilder

            eSqlBuilder.Append(" Select d.Id_Tipo_Documento_Titulo, di.Nombre ")
            eSqlBuilder.Append(" FROM Tipos_Documentos_Titulos d ")
            eSqlBuilder.Append(" INNER JOIN Tipos_Documentos_Titulos_Idiomas di On d.Id_Tipo_Documento_Titulo = di.Id_Tipo_Documento_Titulo ")
            ' A list that fails EsListaDeIdsSegura ends the same way as any other error here, as a
            ' logged LogSavedException, not as the ArgumentException built on the next line.
            If Not EsListaDeIdsSegura(sIds.ToString) Then
                Throw New ArgumentException("Lista de identificadores no válida.", "sIds")
            End If
            eSqlBuilder.Append(" WHERE d.Id_Tipo_Documento_Titulo In " & sIds.ToString)
            ' The language id for the names is the fixed literal 2, not a parameter.
            eSqlBuilder.Append(" And di.Id_Idioma = 2")

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the full Estructura_Documental rows that belong to the given version and hang
    ''' directly under the given parent structure. The version column comes from the
    ''' version–structure link table.
    ''' </summary>
    Public Function dbCmdSelectIdsEstructurasDeIdEstructuraPadreEnVersiondeProcedencia(ByVal iIdVersionProcedencia As Integer, _
                                                                                       ByVal iIdEstructuraPadre As Integer) As IDbCommand

        Dim eSqlBuilder As Text.StringBuilder
        Dim ocmd As IDbCommand

        Try

            eSqlBuilder = New Text.StringBuilder

            eSqlBuilder.Append(" Select TP_Versiones_Estructura_Documental.Id_Version, Estructura_Documental.Id_Estructura, Estructura_Documental.Id_Expediente, ")
            eSqlBuilder.Append(" Estructura_Documental.Id_Documento, Estructura_Documental.Id_Estructura_Padre, Estructura_Documental.Id_Documentacion,")
            eSqlBuilder.Append(" Estructura_Documental.Id_Tipo_Estructura, Estructura_Documental.Titulo, Estructura_Documental.envio_completo,")
            eSqlBuilder.Append(" Estructura_Documental.Fecha_Inicial, Estructura_Documental.Fecha_Final, Estructura_Documental.Ultima_Modificacion_Fecha,")
            eSqlBuilder.Append(" Estructura_Documental.Ultima_Modificacion_Usuario, Estructura_Documental.Orden, Estructura_Documental.Id_Estructura_Original,")
            eSqlBuilder.Append(" Estructura_Documental.Importada_Version_Procedencia ")
            eSqlBuilder.Append(" FROM         TP_Versiones_Estructura_Documental INNER JOIN ")
            ' The join through TP_Versiones_Estructura_Documental is what restricts structures to
            ' one version. A structure shared by several versions appears once per matching
            ' version row, but the Id_Version filter leaves at most one.
            eSqlBuilder.Append("        Estructura_Documental On TP_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura ")


            eSqlBuilder.Append(" WHERE     TP_Versiones_Estructura_Documental.Id_Version = " & iIdVersionProcedencia.ToString & "")
            eSqlBuilder.Append(" And Estructura_Documental.Id_estructura_padre = " & iIdEstructuraPadre.ToString & "")
            ' Ordering by Id_Estructura gives the children in ascending id order, so callers
            ' walking them get a repeatable sequence.
            eSqlBuilder.Append(" order by Estructura_Documental.id_Estructura ")

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Accepts a string only if it contains no "--" and every character is a digit, whitespace,
    ''' comma, parenthesis or hyphen. For example, "(3, 7, -1)" passes, "(3,7) OR 1=1" fails at the
    ''' letter O, and "(3--1)" fails on the double hyphen. Characters are checked one by one, so the
    ''' shape of the list is not checked. An empty string passes because the loop never runs. A
    ''' Nothing argument throws at Contains.
    ''' </summary>
    Private Function EsListaDeIdsSegura(ByVal sLista As String) As Boolean
        ' A lone hyphen is allowed for negative ids, so the pair "--" has to be rejected
        ' separately before the character loop.
        If sLista.Contains("--") Then
            Return False
        End If
        For Each c As Char In sLista
            If Not (Char.IsDigit(c) OrElse Char.IsWhiteSpace(c) OrElse c = ","c OrElse c = "("c OrElse c = ")"c OrElse c = "-"c) Then
                Return False
            End If
        Next
        Return True
    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Updates Orden, Id_Estructura_Original and Importada_Version_Procedencia of one
    ''' Estructura_Documental row. Any argument passed as -1 is left out of the SET list, so that
    ''' column keeps its current value.
    ''' </summary>
    Public Function dbCmdUpdateEstructuraDocumentalInformacionTraza(ByVal iIdEstructura As Integer, _
                                                              ByVal iImportadaVersionProcedencia As Integer, _
                                                              ByVal iIdEstructuraOriginal As Integer, _
                                                              ByVal iOrden As Integer, _
                                                              ByVal oAuditValues() As Object) As IDbCommand
        Dim eSqlBuilder As Text.StringBuilder
        Dim ocmd As IDbCommand
        Try
            Dim sSqlAuditUpdate As String = ""

            If Audit.IsAuditColumnsPresent Then
                sSqlAuditUpdate = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            eSqlBuilder = New Text.StringBuilder
            eSqlBuilder.Append("UPDATE Estructura_Documental Set")
            ' The first included column is written without a leading comma and each later one with
            ' a comma. For example, iOrden = -1, iIdEstructuraOriginal = 7 and
            ' iImportadaVersionProcedencia = 3 give " Id_Estructura_Original = 7
            ' ,Importada_Version_Procedencia = 3".
            If iOrden <> -1 Then
                eSqlBuilder.Append(" Orden = " & iOrden.ToString & "")
            End If

            If iIdEstructuraOriginal <> -1 Then
                If iOrden <> -1 Then
                    eSqlBuilder.Append(" ,Id_Estructura_Original = " & iIdEstructuraOriginal.ToString & "")
                Else
                    eSqlBuilder.Append(" Id_Estructura_Original = " & iIdEstructuraOriginal.ToString & "")
                End If
            End If

            If iImportadaVersionProcedencia <> -1 Then
                ' A comma is needed here only if at least one of the two earlier columns was
                ' already written.
                If iOrden <> -1 OrElse iIdEstructuraOriginal <> -1 Then
                    eSqlBuilder.Append(" ,Importada_Version_Procedencia = " & iImportadaVersionProcedencia.ToString & "")
                Else
                    eSqlBuilder.Append(" Importada_Version_Procedencia = " & iImportadaVersionProcedencia.ToString & "")
                End If
            End If

            ' Audit assignments follow the optional columns directly, exactly as Audit returns
            ' them.
            eSqlBuilder.Append(sSqlAuditUpdate)
            eSqlBuilder.Append(" WHERE Id_Estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura))

            ocmd = Database.Item("DBCentral").NewCommand(eSqlBuilder.ToString)

            Return ocmd

        Catch oExcept As Exception
            If Not ocmd Is Nothing Then
                ocmd.Dispose()
                ocmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(oExcept)
            Throw New LogSavedException
        Finally
            eSqlBuilder = Nothing
        End Try
    End Function

#End Region

#Region " Select "

    ''' <summary>
    ''' Returns the concurrency level and its description for a document title type within a branch
    ''' type, with names in the given language. The section's own level is used when it has one.
    ''' Otherwise the level and name of its grouping are used.
    ''' </summary>
    Friend Function dbCmdSelectNivelConcurrenciaTipoDocumento(iIdTipoDocumento As Integer, iIdTipoRama As Integer, iIdIdioma As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder

        Try
            SqlBuilder = New System.Text.StringBuilder


            ' Utilidades.esTorneRaClasico picks between iif(...) and CASE WHEN for the same
            ' choice. The FROM and WHERE clauses are shared by both branches. For example, a
            ' section with a NULL Nivel_Concurrencia inside a grouping at level 3 yields 3 with
            ' the grouping's name. A section at level 5 yields 5 with the section's name.
            If Utilidades.esTorneRaClasico Then
                SqlBuilder.Append("SELECT iif(Tipos_TP_Secciones.Nivel_Concurrencia IS NULL, Tipos_TP_Agrupaciones.Nivel_Concurrencia, Tipos_TP_Secciones.Nivel_Concurrencia) AS Nivel_Concurrencia ")
                SqlBuilder.Append(", iif(Tipos_TP_Secciones.Nivel_Concurrencia IS NULL, Tipos_TP_Agrupaciones_Idiomas.Nombre, Tipos_TP_Secciones_Idiomas.Nombre) AS Descripcion_Nivel_Concurrencia ")
            Else
                SqlBuilder.Append("SELECT CASE WHEN Tipos_TP_Secciones.Nivel_Concurrencia IS NULL THEN Tipos_TP_Agrupaciones.Nivel_Concurrencia ELSE Tipos_TP_Secciones.Nivel_Concurrencia END AS Nivel_Concurrencia ")
                SqlBuilder.Append(", CASE WHEN Tipos_TP_Secciones.Nivel_Concurrencia IS NULL THEN Tipos_TP_Agrupaciones_Idiomas.Nombre ELSE Tipos_TP_Secciones_Idiomas.Nombre END AS Descripcion_Nivel_Concurrencia ")
            End If
            ' Each join is wrapped in parentheses around the one before it, so the five opening
            ' parentheses must match the closing ones spread over the following fragments.
            SqlBuilder.Append("FROM (((((tipos_tp_agrupaciones INNER JOIN tipos_tp_agrupaciones_idiomas ON tipos_tp_agrupaciones.Id_Tipo_Agrupacion = tipos_tp_agrupaciones_idiomas.Id_Tipo_Agrupacion) ")

            SqlBuilder.Append("INNER JOIN tipos_tp_agrupaciones_secciones ON tipos_tp_agrupaciones.Id_Tipo_Agrupacion = tipos_tp_agrupaciones_secciones.Id_Tipo_Agrupacion) ")

            SqlBuilder.Append("INNER JOIN tipos_tp_secciones ON tipos_tp_agrupaciones_secciones.Id_Tipo_Seccion = tipos_tp_secciones.Id_Tipo_Seccion) ")

            SqlBuilder.Append("INNER JOIN Tipos_tp_Secciones_Documentos ON tipos_tp_secciones.Id_Tipo_Seccion = Tipos_tp_Secciones_Documentos.Id_Tipo_Seccion) INNER JOIN ")

            SqlBuilder.Append("tipos_tp_secciones_idiomas ON tipos_tp_secciones.Id_Tipo_Seccion = tipos_tp_secciones_idiomas.Id_Tipo_Seccion) INNER JOIN ")

            SqlBuilder.Append("Tipos_TP_Ramas_Agrupaciones ON Tipos_TP_Agrupaciones.Id_Tipo_Agrupacion = Tipos_TP_Ramas_Agrupaciones.Id_Tipo_Agrupacion ")

            ' The document type reaches a section through Tipos_tp_Secciones_Documentos. A type
            ' linked to several sections of the branch type can therefore produce several rows.
            SqlBuilder.Append("WHERE (((Tipos_tp_Secciones_Documentos.Id_Tipo_Documento_Titulo) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDocumento) & ") ")
            SqlBuilder.Append("AND ((tipos_tp_agrupaciones_idiomas.Id_Idioma) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") ")
            SqlBuilder.Append("AND ((Tipos_tp_Secciones_Idiomas.Id_Idioma) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & ") ")
            ' The closing "))" ends both the Id_Tipo_Rama comparison and the parenthesis opened
            ' right after WHERE.
            SqlBuilder.Append("AND ((Tipos_TP_Ramas_Agrupaciones.Id_Tipo_Rama) = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoRama) & "))")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)
            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Finds structures of the given documentación inside a source version, restricted to
    ''' Id_tipo_estructura equal to the fixed value 1. Results are sorted by Id_Estructura, so the
    ''' first row is the lowest id.
    ''' </summary>
    Friend Function dbCmdSelectIdEstructuraDocumentalDeIdDocumentacionEnVersionAnterior(iIdVersionProcedencia As Integer, iIdDocumentacion As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            ' 297 is only the builder's starting capacity; the builder grows past it if the text
            ' is longer.
            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select     Estructura_Documental.Id_Estructura ")
            SqlBuilder.Append(" FROM  TP_Versiones_Estructura_Documental INNER JOIN ")
            SqlBuilder.Append(" Estructura_Documental On TP_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura ")


            SqlBuilder.Append(" WHERE  TP_Versiones_Estructura_Documental.Id_Version = " & iIdVersionProcedencia.ToString & "")
            SqlBuilder.Append(" And Estructura_Documental.Id_documentacion = " & iIdDocumentacion.ToString & "")
            ' The integer literal 1 is concatenated into the text, giving "= 1".
            SqlBuilder.Append(" And Estructura_Documental.Id_tipo_estructura = " & 1 & "")
            SqlBuilder.Append(" order by Estructura_Documental.id_Estructura ")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns one scalar: the number of structures linked to the version. A version with no
    ''' structures yields 0, not an empty result.
    ''' </summary>
    Friend Function dbCmdSelectCountIdEstructurasDeVersion(iIdVersionProcedencia As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select     count(Estructura_Documental.Id_Estructura) ")
            SqlBuilder.Append(" FROM  TP_Versiones_Estructura_Documental INNER JOIN ")
            SqlBuilder.Append(" Estructura_Documental On TP_Versiones_Estructura_Documental.Id_Estructura = Estructura_Documental.Id_Estructura ")
            SqlBuilder.Append(" WHERE  TP_Versiones_Estructura_Documental.Id_Version = " & iIdVersionProcedencia.ToString & "")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns the professional-work id currently linked to the expediente, skipping closed links
    ''' that have a Fecha_Final.
    ''' </summary>
    Friend Function dbCmdSelectIdTrabajoProfesionaldeExpediente(iIdExpediente As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select   id_Trabajo_Profesional ")
            SqlBuilder.Append(" FROM TP_trabajos_profesionales_expedientes  ")

            SqlBuilder.Append(" WHERE     id_expediente = " & iIdExpediente.ToString & "")
            SqlBuilder.Append(" And     Fecha_Final Is null ")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the branch of a document through its open row in TP_Ramas_Documentos. Closed rows
    ''' are ignored.
    ''' </summary>
    Friend Function dbCmdSelectRamaDeDocumento(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select   id_Rama ")
            SqlBuilder.Append(" FROM TP_Ramas_Documentos  ")

            SqlBuilder.Append(" WHERE  id_expediente = " & iIdExpediente.ToString & "")
            SqlBuilder.Append(" And    id_documento = " & iIdDocumento.ToString & "")
            SqlBuilder.Append(" And    fecha_final Is null ")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the branch type straight from TP_Ramas by branch id, with no date filter.
    ''' </summary>
    Friend Function dbCmdSelectIdTipoRamaDeRama(iIdrama As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select   id_tipo_Rama ")
            SqlBuilder.Append(" FROM TP_Ramas  ")

            SqlBuilder.Append(" WHERE  id_rama = " & iIdrama.ToString & "")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists each open branch–document pair of the expediente with the document title. It also
    ''' returns the highest version id of that branch that is not marked sin_efecto and has no
    ''' fecha_final.
    ''' </summary>
    Friend Function dbCmdSelectRamasDocumentoDeExpediente(iIdExpediente As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select  distinct id_Rama,documentos.id_documento,Titulo ")
            ' The correlated subquery runs per row. For example, with versions 10 (sin_efecto 0),
            ' 11 (sin_efecto 0 but closed) and 12 (sin_efecto 1), it returns 10. A branch with no
            ' qualifying version gets NULL, because MAX over no rows is NULL.
            SqlBuilder.Append(" ,(Select max(id_version) from tp_versiones where id_rama=tp_ramas_documentos.id_rama And sin_efecto=0 And fecha_final Is null) As Id_Version ")
            SqlBuilder.Append(" FROM TP_Ramas_Documentos  ")
            ' Documents are matched on both expediente and documento id, since a documento id
            ' alone does not identify the row here.
            SqlBuilder.Append("  INNER JOIN documentos On TP_Ramas_Documentos.id_expediente=documentos.id_expediente  And   TP_Ramas_Documentos.id_documento=documentos.id_documento")
            SqlBuilder.Append(" WHERE  documentos.id_expediente = " & iIdExpediente.ToString & "")
            SqlBuilder.Append(" And    fecha_final Is null ")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads the branch type stored on the Documentos row itself, not through TP_Ramas_Documentos.
    ''' </summary>
    Friend Function dbCmdSelectIdTipoRamaDeDocumento(iIdExpediente As Integer, iIdDocumento As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select   id_Tipo_Rama ")
            SqlBuilder.Append(" FROM Documentos  ")

            SqlBuilder.Append(" WHERE  id_expediente = " & iIdExpediente.ToString & "")
            SqlBuilder.Append(" And    id_documento = " & iIdDocumento.ToString & "")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the subquery in dbCmdSelectRamasDocumentoDeExpediente: highest version id among
    ''' the branch's versions with sin_efecto = 0 and no fecha_final. It returns NULL when none
    ''' qualify.
    ''' </summary>
    Friend Function dbCmdSelectUltimoIdVersionDeRamaConEfecto(iIdRama As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(297)

            SqlBuilder.Append(" Select   max(id_Version) ")
            SqlBuilder.Append(" FROM TP_Versiones  ")

            SqlBuilder.Append(" WHERE  id_Rama = " & iIdRama.ToString & "")
            SqlBuilder.Append(" And    sin_efecto = 0 ")
            SqlBuilder.Append(" And    fecha_final Is null ")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the highest version number of the branch across all its versions, with no filter on
    ''' sin_efecto or fecha_final.
    ''' </summary>
    Friend Function dbCmdSelectUltimoNumeroVersionEnRama(iIdRama As Integer) As IDbCommand
        Dim Cmd As IDbCommand
        Dim SqlBuilder As System.Text.StringBuilder
        Try

            SqlBuilder = New System.Text.StringBuilder(197)

            ' Converting to int makes MAX compare numerically. For example, 10 beats 9, whereas as
            ' text "9" would sort higher. A numero_Version that cannot be converted makes the
            ' query fail when it runs, not when it is built here.
            SqlBuilder.Append(" Select   max(convert(int,numero_Version)) ")
            SqlBuilder.Append(" FROM TP_Versiones  ")

            SqlBuilder.Append(" WHERE  id_Rama = " & iIdRama.ToString & "")

            Cmd = Database.Item("DBCentral").NewCommand(SqlBuilder.ToString)

            Return Cmd

        Catch e As Exception
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
                Cmd = Nothing
            End If
            Server.LogServer.SaveErrorInLogFile(e)
            Throw New LogSavedException
        Finally
            SqlBuilder = Nothing
        End Try
    End Function

#End Region

End Module
