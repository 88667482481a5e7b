' Builds, without running them, the SQL commands for the central database that read and update
' documents and their related data: tables tied to a document, work and title types by language,
' the person who signed off a document, acceptance flags, download and assignment fields,
' incidence texts and update dates. Each function assembles the statement in a StringBuilder and
' turns numbers and dates into SQL text with QueryLiteral or plain integer formatting. It then
' hands the text to Database.Item("DBCentral").NewCommand and returns the command; executing and
' disposing it is left to the caller. On any exception the error is written with LogServer and
' replaced by a Generic.Log.LogSavedException, so callers receive that marker exception instead of
' the original. Insert and update builders that accept oAuditValues add audit columns only when
' Audit.IsAuditColumnsPresent is true.
#Region "Imports"

Imports System.Text
Imports System.Text.RegularExpressions

Imports Generic.Databases

Imports Generic.Log.Server

#End Region


Partial Public Module Consultas

#Region "Methods"

#Region "Select"
#Region "Documentos"
    ''' <summary>
    ''' Reads every column of the rows in a table chosen at run time that belong to one document of
    ''' one file, matched on id_expediente and id_documento. The table name cannot be passed as a
    ''' literal value, so it goes into the SQL text as an identifier.
    ''' </summary>
    Public Function dbCmdSelectTablasDocumentos(ByVal sTableName As String, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder(1118)
            ' The pattern accepts only letters, digits, underscores, dots and square brackets. For
            ' example, "dbo.[Planos]" passes, but "Planos x" throws because of the space. A null
            ' or empty name skips the check and leaves nothing after FROM.
            If Not String.IsNullOrEmpty(sTableName) AndAlso Not Regex.IsMatch(sTableName, "^[A-Za-z0-9_\.\[\]]+$") Then
                Throw New ArgumentException("Nombre de tabla no válido.", "sTableName")
            End If
            sb.Append("Select * ")
            sb.Append("FROM " & sTableName)
            sb.Append(" WHERE ")
            ' FromNumber writes the integer as a literal for the central database. Both conditions
            ' must hold, so the result is limited to that exact file and document pair.
            sb.Append(" id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sb.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())

        Catch ex As Exception
            ' oDbcmd is only assigned as the last statement of the Try, so this branch covers the
            ' case where a command exists when the failure happens.
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            ' The original exception has already been logged, so callers catch LogSavedException
            ' and need not log it again.
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return oDbcmd
    End Function 'dbCmdSelectTablasDocumentos

    ''' <summary>
    ''' Returns the language-specific rows of the work-type group that the document's work type
    ''' belongs to, joined with the work type and the document itself.
    ''' </summary>
    Public Function dbCmdSelectTipoTrabajoDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As IDbCommand
        Dim sb As StringBuilder = New StringBuilder()
        Dim oDbcmd As IDbCommand

        Try
            sb.Append("Select * ")
            ' The parentheses nest the first join, so the group-language rows are matched to work
            ' types first and the result is then matched to Documentos through Id_Tipo_Trabajo.
            sb.Append("FROM (Tipos_Documentos_Trabajos_Grupos_Idiomas dtp ")
            sb.Append("INNER JOIN Tipos_Documentos_Trabajos dt On dt.Id_Tipo_Trabajo_Grupo = dtp.Id_Tipo_Trabajo_Grupo ) ")
            sb.Append("INNER JOIN Documentos d On d.Id_Tipo_Trabajo = dt.Id_Tipo_Trabajo ")
            sb.Append("WHERE d.Id_Documento = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sb.Append("And d.Id_Expediente = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' Only rows in the requested language are kept. A document whose group has no text in
            ' that language returns no rows.
            sb.Append("And dtp.Id_Idioma = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma) + "")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())

        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    ''' <summary>
    ''' Returns the language row of the document's title type together with the document's own
    ''' columns, joined through Id_Tipo_Documento_Titulo.
    ''' </summary>
    Public Function dbCmdSelectTipoTituloDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdioma As Integer) As IDbCommand
        Dim sb As StringBuilder = New StringBuilder()
        Dim oDbcmd As IDbCommand

        Try
            sb.Append("Select * ")
            sb.Append("FROM Tipos_Documentos_Titulos_Idiomas dt ")
            sb.Append("INNER JOIN Documentos d On d.Id_Tipo_Documento_Titulo = dt.Id_Tipo_Documento_Titulo ")
            sb.Append("WHERE d.Id_Documento = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            sb.Append("And d.Id_Expediente = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' The language filter narrows the result to at most the title-type rows stored for
            ' that language.
            sb.Append("And dt.Id_Idioma = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma) + "")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())

        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function
    ''' <summary>
    ''' Seleccion documentos en tramite con titulo obsoleto tras cambiar de un año otro.
    ''' </summary>
    ''' <param name="dtFechaEntradaNuevoCalculo">Fecha de entrada para el nuevo calculo de titulos.</param>
    Public Function dbCmdSelectDocumentosEnvioCompletoConTituloObsoletoEnTramite(ByVal dtFechaEntradaNuevoCalculo As Date) As IDbCommand
        ' Lists documents entered on or after the given date that still need sign-off.
        Dim sb As New StringBuilder()
        Dim oDbcmd As IDbCommand
        Try
            ' Selects the file code, the ids, the current title and the entry date, so each listed
            ' document can be identified and its title recalculated.
            sb.Append("Select Expediente_Codigo, documentos.Id_Expediente,Id_Documento,Documentos.Titulo, Documentos.Fecha_Entrada ")
            sb.Append(" FROM  (Expedientes INNER JOIN Documentos On Expedientes.Id_Expediente = Documentos.Id_Expediente) ")
            ' The inner join drops documents whose title type has no row in
            ' TIPOS_Documentos_Titulos.
            sb.Append(" INNER JOIN TIPOS_Documentos_Titulos On Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo ")
            sb.Append("WHERE Documentos.Fecha_Entrada >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaNuevoCalculo) & " ")
            ' A document is listed only when it was sent complete, has a positive workflow object
            ' id and still has no sign-off date (Fecha_Visado is null).
            sb.Append("And enviocompleto=1 ")
            sb.Append("And id_objeto_unico_workflow>0 ")
            sb.Append("And Fecha_Visado Is null")
            ' Fecha_Final must be set and not later than the current time on this machine (Now).
            ' Documents whose final date is still ahead are left out.
            sb.Append(" And( Fecha_Final Is Not NULL ")
            sb.Append(" And Fecha_Final <= " & Database.Item("DBCache").QueryLiteral.FromDateTime(Now) & " )")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function
    ''' <summary>
    ''' Returns the display name of the person who signed off one document, the id of the organism
    ''' entity linked to it, and whether the user's delegation is active.
    ''' </summary>
    Public Function dbCmdDatosVisadorDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder
            ' If any of the three name parts is null, the concatenation is null under SQL Server's
            ' default null handling. COALESCE then returns the fixed text 'XUNTA DIRECTIVA' in its
            ' place.
            sb.Append("Select COALESCE (DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2, 'XUNTA DIRECTIVA') AS nombre_visador, ")
            ' The delegation organism of the person's user account is used first. When there is
            ' none, the organism row of the signer entity itself is used, which covers signers
            ' that are organisms rather than people.
            sb.Append("COALESCE (DATOS_ENTIDADES_Organismos_2.Id_Entidad, DATOS_ENTIDADES_Organismos_1.Id_Entidad) AS ID_Entidad, ")
            sb.Append("SEG_Usuarios_Delegaciones.Activa ")
            sb.Append("FROM Documentos INNER JOIN ")
            sb.Append("DATOS_ENTIDADES_Entidades ON Documentos.Id_Visador = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            sb.Append("DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_1 ON ")
            sb.Append("DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos_1.Id_Entidad LEFT OUTER JOIN ")
            ' This block is nested: users, their delegations, the delegation organisms and the
            ' person record are inner-joined together first, and the trailing ON joins the whole
            ' group to the signer entity as one outer join. A signer without a complete
            ' user-delegation-person chain still gives a row, with all of that group's columns
            ' null.
            sb.Append("SEG_Usuarios INNER JOIN ")
            sb.Append("SEG_Usuarios_Delegaciones ON SEG_Usuarios.Id_Nombre_Usuario = SEG_Usuarios_Delegaciones.Id_Nombre_Usuario INNER JOIN ")
            sb.Append("DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_2 INNER JOIN ")
            sb.Append("DATOS_ENTIDADES_Colegios_Delegaciones ON ")
            sb.Append("DATOS_ENTIDADES_Organismos_2.Id_Entidad = DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion ON ")
            sb.Append("SEG_Usuarios_Delegaciones.Id_Entidad_Delegacion = DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion INNER JOIN ")
            sb.Append("DATOS_ENTIDADES_Personas ON SEG_Usuarios.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ON ")
            sb.Append("DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            ' iIdExpediente is an Integer, so concatenation writes its decimal digits directly.
            ' For example, 1234 becomes "(Documentos.Id_Expediente = 1234" and is closed by the
            ' parenthesis appended on the next lines.
            sb.Append("WHERE (Documentos.Id_Expediente = " & iIdExpediente)
            sb.Append(") AND (Documentos.Id_Documento = " & iIdDocumento)
            sb.Append(")")

            ' A signer whose user has several delegations produces one row per delegation.
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function 'dbCmdDatosVisadorDocumento


    ''' <summary>
    ''' Same signer lookup as dbCmdDatosVisadorDocumento, but it starts from an entity id instead of
    ''' reaching the signer through a document.
    ''' </summary>
    Public Function dbCmdDatosVisador(ByVal iIdVisador As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder
            sb.Append("SELECT COALESCE (DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2, 'XUNTA DIRECTIVA') AS nombre_visador, ")
            sb.Append("COALESCE (DATOS_ENTIDADES_Organismos_2.Id_Entidad, DATOS_ENTIDADES_Organismos_1.Id_Entidad) AS ID_Entidad, ")
            sb.Append("SEG_Usuarios_Delegaciones.Activa ")
            sb.Append("FROM  DATOS_ENTIDADES_Entidades LEFT OUTER JOIN ")
            sb.Append("DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_1 ON  ")
            sb.Append("DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos_1.Id_Entidad LEFT OUTER JOIN ")
            sb.Append("SEG_Usuarios INNER JOIN ")
            sb.Append("SEG_Usuarios_Delegaciones ON SEG_Usuarios.Id_Nombre_Usuario = SEG_Usuarios_Delegaciones.Id_Nombre_Usuario INNER JOIN ")
            sb.Append("DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_2 INNER JOIN ")
            sb.Append("DATOS_ENTIDADES_Colegios_Delegaciones ON ")
            sb.Append("DATOS_ENTIDADES_Organismos_2.Id_Entidad = DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion ON ")
            sb.Append("SEG_Usuarios_Delegaciones.Id_Entidad_Delegacion = DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion INNER JOIN ")
            sb.Append("DATOS_ENTIDADES_Personas ON SEG_Usuarios.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ON ")
            sb.Append("DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            ' Only the signer entity is filtered. The nested outer join still returns that entity
            ' when it has no user or person data, in which case nombre_visador falls back to the
            ' fixed text.
            sb.Append("WHERE DATOS_ENTIDADES_Entidades.Id_Entidad = " & iIdVisador)

            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function 'dbCmdDatosVisador

    ''' <summary>
    ''' Sets the Aceptado flag of an existing Documentos_Aceptados row for one document. If no row
    ''' exists, the statement changes nothing, and dbCmdInsertDocumentoAceptado is the builder that
    ''' creates it.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoAceptado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iAcepta As Byte) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder(149)
            sb.Append(" UPDATE Documentos_Aceptados ")
            ' Byte.ToString writes the plain number, so 1 becomes "Aceptado=1".
            sb.Append(" SET  Aceptado=" & iAcepta.ToString() & " ")
            sb.Append(" WHERE  Id_Expediente =" & iIdExpediente.ToString() & " And Id_Documento=  " & iIdDocumento.ToString() + "")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())

        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    ''' <summary>
    ''' Reads the Aceptado flag of one document. No rows comes back when the document has never been
    ''' accepted or rejected, which tells the caller to use the insert builder rather than the
    ''' update.
    ''' </summary>
    Public Function dbCmdSelectDocumentoAceptado(iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder(149)
            sb.Append(" SELECT Aceptado ")
            sb.Append(" FROM Documentos_Aceptados ")
            sb.Append(" WHERE  Id_Expediente =" & iIdExpediente.ToString() & " And Id_Documento=  " & iIdDocumento.ToString() + "")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())

        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    ''' <summary>
    ''' Creates the acceptance row for a document. When the table has audit columns, their names and
    ''' values from oAuditvalues are added to the same statement.
    ''' </summary>
    Public Function dbCmdInsertDocumentoAceptado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iAcepta As Byte, ByVal oAuditvalues() As Object) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            Dim sInsertTargetAudit As String = ""
            Dim sInsertSourceAudit As String = ""
            ' Both audit strings stay empty when audit columns are absent, so the statement then
            ' lists only the three base columns.
            If Audit.IsAuditColumnsPresent Then
                sInsertTargetAudit = Audit.GetSqlInsertIntoStringForAuditColumns
                sInsertSourceAudit = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditvalues)
            End If
            sb = New StringBuilder(835)
            sb.Append("INSERT INTO Documentos_Aceptados ( ")
            sb.Append("Id_Expediente, Id_Documento, Aceptado ")
            ' The audit column text follows Aceptado with only a space between them, so it has to
            ' carry its own leading comma. The same applies to the values text after the Aceptado
            ' literal.
            sb.Append(" " & sInsertTargetAudit & ")")
            sb.Append("VALUES ( ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sb.Append(" , ")
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sb.Append(" , ")
            ' iAcepta is a Byte and is passed to FromNumber like the two integer ids.
            sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iAcepta))
            sb.Append(" " & sInsertSourceAudit)
            sb.Append(") ")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    Friend Function dbCmdSelectDocumentosConcello(ByVal iIdConcello As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    ''' <summary>
    ''' Counts the documents of one file whose title type is 34, that are not annulled and that have
    ''' a sign-off date. A result above zero means such a signed-off document exists.
    ''' </summary>
    Public Function dbCmdSelectDocumentoBasicoPrevio(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder
            sb.Append("SELECT COUNT(*) ")
            sb.Append("FROM Documentos ")
            ' CShort(34).ToString() writes the text "34" into the condition.
            sb.Append("WHERE (Id_Expediente =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") And (Id_Tipo_Documento_Titulo = " & CShort(34).ToString() & ") ")
            sb.Append(" AND Documentos.Anulado is null  ")
            sb.Append("AND Fecha_Visado is not null ")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    ''' <summary>
    ''' Counts the documents of one file. COUNT(id_documento) skips null ids, and an unknown file
    ''' gives 0 rather than no rows.
    ''' </summary>
    Public Function dbCmdSelectCOUNTDocumentosEnExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder
            sb.Append("SELECT COUNT(id_documento) ")
            sb.Append("FROM Documentos ")
            sb.Append("WHERE Id_Expediente =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    ''' <summary>
    ''' Lists the signed-off documents of one file whose title type is in a comma-separated list,
    ''' newest document id first.
    ''' </summary>
    Public Function dbCmdSelectDocumentosPreviosVisados(ByVal iIdExpediente As Integer, ByVal sTiposDocumentos As String) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder
            ' The list may contain only digits, commas, whitespace and hyphens. For example, "34,
            ' 35" passes and "34;x" throws. An empty or null list skips the check and leaves
            ' nothing inside IN ( ), so callers pass at least one id.
            If Not String.IsNullOrEmpty(sTiposDocumentos) AndAlso Not Regex.IsMatch(sTiposDocumentos, "^[0-9,\s\-]*$") Then
                Throw New ArgumentException("Lista de tipos de documento no válida.", "sTiposDocumentos")
            End If
            ' Titulo is built as file code, comma, document id, space, title. For example, code
            ' "E1", id 5 and title "Plano" give "E1,5 Plano".
            sb.Append("Select id_documento, Expediente_Codigo +','+ convert(varchar,Id_documento) + ' '+ Documentos.titulo as Titulo,documentos.id_expediente, Documentos.id_objeto_unico_workflow ")
            sb.Append(" FROM Documentos inner join Expedientes on Documentos.id_Expediente=Expedientes.Id_Expediente ")
            sb.Append(" WHERE (Documentos.Id_Expediente =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") ")
            sb.Append(" AND (Id_Tipo_Documento_Titulo IN (" & sTiposDocumentos & ") )")
            ' Rows whose Titulo_Complementario contains "Anulado]" are excluded. Rows where that
            ' column is null are excluded too, because NOT LIKE on null is not true.
            sb.Append(" AND (Titulo_Complementario NOT LIKE '%Anulado]%') ")
            sb.Append(" AND Fecha_Visado IS NOT NULL ")
            sb.Append(" Order by Id_Documento Desc ")
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function

    ''' <summary>
    ''' Sets the Descargable value of one document and, when audit columns exist, their update
    ''' values in the same SET clause.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoDescargable(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDescargable As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder(293)
            Dim sAuditValues As String = ""
            If Audit.IsAuditColumnsPresent Then sAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            sb.Append("UPDATE documentos SET Descargable = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDescargable))
            ' The audit text goes between the new value and WHERE. It has to start with its own
            ' comma, and it has to end with whitespace because "WHERE" is appended right after it.
            sb.Append(" " & sAuditValues)
            sb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sb.Append("id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function
    ''' <summary>
    ''' Same pattern as dbCmdUpdateDocumentoDescargable, but writes id_doc_encomenda. The audit text
    ''' likewise needs its own leading comma and trailing whitespace.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoIdDocEncomenda(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocEncomenda As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder(293)
            Dim sAuditValues As String = ""
            If Audit.IsAuditColumnsPresent Then sAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            sb.Append("UPDATE documentos SET id_doc_encomenda = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocEncomenda))
            sb.Append(" " & sAuditValues)
            sb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sb.Append("id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function
    ''' <summary>
    ''' Sets id_delegacion_economica of one document. This builder takes no audit values, so no
    ''' audit columns are touched.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoDelegacionEconomica(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDelegacionEconomica As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder(293)
            sb.Append("UPDATE documentos SET id_delegacion_economica = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDelegacionEconomica))
            sb.Append(" WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sb.Append("id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function
    ''' <summary>
    ''' Sets the work group type and the municipal authorization type of one document in one
    ''' statement, plus audit columns when present.
    ''' </summary>
    Public Function dbCmdUpdateDocumentoTipoGrupoObraAutorizacionMunicipal(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdTipoGrupoObra As Integer, ByVal iIdTipoAutorizacionMunicipal As Integer, ByVal oAuditValues() As Object) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder(293)
            Dim sAuditValues As String = ""
            If Audit.IsAuditColumnsPresent Then sAuditValues = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            sb.Append("UPDATE documentos SET id_tipo_grupo_obra = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoGrupoObra))
            ' The second assignment starts with its own comma so both columns share one SET
            ' clause.
            sb.Append(" , id_tipo_autorizacion_municipal = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAutorizacionMunicipal))
            sb.Append(" " & sAuditValues)
            sb.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " AND ")
            sb.Append("id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")

            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oDbcmd
    End Function
    ''' <summary>
    ''' Reads the text of one incidence in the requested language. The result is empty when that
    ''' incidence has no text in that language.
    ''' </summary>
    Friend Function dbCmdSelectTextoIncidencia(iIdIncidencia As Integer, iIdIdioma As Integer) As IDbCommand
        Dim sb As StringBuilder
        Dim oDbcmd As IDbCommand

        Try
            sb = New StringBuilder
            sb.Append("Select TIPOS_Incidencias_Incidencias_Idiomas.Texto ")
            sb.Append("FROM TIPOS_Incidencias_Incidencias_Idiomas ")
            ' The language and incidence ids are both written through FromNumber, and both
            ' conditions must match.
            sb.Append("WHERE TIPOS_Incidencias_Incidencias_Idiomas.Id_Idioma = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            sb.Append(" And TIPOS_Incidencias_Incidencias_Idiomas.Id_incidencia = " + Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIncidencia))
            oDbcmd = Database.Item("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception
            If oDbcmd IsNot Nothing Then
                oDbcmd.Dispose()
                oDbcmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try

        Return oDbcmd
    End Function
    ''' <summary>
    ''' Reads the last update date recorded for one file in actualizaciones_expedientes. No row
    ''' comes back when the file has never been recorded there.
    ''' </summary>
    Public Function dbCmdSelectFechaActualizaciones(ByVal iIdExpediente As Integer) As IDbCommand
        Dim oCommand As IDbCommand
        Dim sb As StringBuilder

        Try
            sb = New StringBuilder(236)
            sb.Append("SELECT actualizaciones_expedientes.fecha_ultima_actualizacion ")
            sb.Append("FROM actualizaciones_expedientes ")
            sb.Append("WHERE actualizaciones_expedientes.id_expediente = ")
            ' StringBuilder.Append(Integer) writes the decimal digits of the id, so 1234 gives
            ' "id_expediente = 1234".
            sb.Append(iIdExpediente)
            sb.Append(" ")

            oCommand = Database.Item("DBCentral").NewCommand(sb.ToString())
        Catch ex As Exception
            If oCommand IsNot Nothing Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException()
        Finally
            sb = Nothing
        End Try
        Return oCommand
    End Function
#End Region 'Documentos
#End Region 'Select

#End Region 'Methods

End Module
