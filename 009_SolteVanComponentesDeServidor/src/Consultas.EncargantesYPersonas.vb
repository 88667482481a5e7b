' Builds ADO.NET commands against the "DBCentral" database without running them. The commands
' cover a language-filtered list of wizard documents, a list of actions, inserts and updates for
' organisms, encargantes and personas, deletion of domicile links, and counts and lookups in
' entidades_propietarios. Every function follows the same path: it assembles SQL text in a
' StringBuilder, passes it to NewCommand on the DBCentral entry of the Database registry, and
' returns the command to the caller, who executes and disposes it. Any exception raised inside a
' builder is written with LogServer.SaveErrorInLogFile and replaced by a new LogSavedException, so
' callers only ever receive that type.
Imports System.Text
Imports System.Data.SqlClient
Imports Generic
Imports Generic.Databases
Imports Generic.Log.Server
Imports Generic.Log

Partial Public Module Consultas

    ''' <summary>
    ''' Returns a command listing the documents for one thematic group and one municipal
    ''' authorization type, ordered by phase and then by document order. Names come from the
    ''' *_Idiomas tables in language iIdIdioma. All joins are INNER, so a document appears only when
    ''' the title, phase, root group, thematic group and authorization translations all exist in
    ''' that language.
    ''' </summary>
    Friend Function sQueryTiposAutorizacionMunicipalGruposTematicosDocumentos(ByVal iIdGrupoTematico As Integer, ByVal iIdAutorizacionMunicipal As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim oSelect As System.Text.StringBuilder
        Dim cmdSelect As IDbCommand
        Try
            ' 800 is only the starting capacity; the StringBuilder grows if the text gets longer.
            oSelect = New StringBuilder(800)

            ' Id_Tipo_Documento_Titulo is returned under the alias Id_Tipo_Trabajo, so readers of
            ' the result must use that name.
            oSelect.Append(" Select  Tipos_Wizard_Grupos_Raiz_Idiomas.Id_Tipo_Grupo_Raiz , " _
                           & "Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico," _
                           & " Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Autorizacion_Municipal," _
                           & " Tipos_Wizard_Fases.Id_Tipo_Fase, TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo As Id_Tipo_Trabajo, ")

            oSelect.Append("   Tipos_Wizard_Grupos_Raiz_Idiomas.Nombre As Grupo_Raiz," _
                           & " Tipos_Wizard_Grupos_Tematicos_Idiomas.Nombre As Grupo_Tematico," _
                           & " Tipos_Autorizacion_Municipal_Idiomas.Nombre As Tipo_Autorizacion_Municipal," _
                           & " Tipos_Wizard_Fases_Idiomas.Nombre As Fase, TIPOS_Documentos_Titulos_Idiomas.Nombre As Trabajo_Titulo, ")
            ' Uses the T-SQL "alias = expression" form. CASE takes the first matching branch, so a
            ' row with both visado_obrigatorio=1 and rexistro_obrigatorio=1 yields 'visado'. A row
            ' with neither flag set yields NULL, because there is no ELSE.
            oSelect.Append("   Obligatorio = ")
            oSelect.Append("   Case When visado_obrigatorio=1 Then 'visado' ")
            ' Only the literal in the registration branch depends on language: iIdIdioma 2 gives
            ' 'rexistro', and any other value gives 'registro'.
            If iIdIdioma = 2 Then
                oSelect.Append("   When rexistro_obrigatorio=1 then 'rexistro' end , ")
            Else
                oSelect.Append("   When rexistro_obrigatorio=1 then 'registro' end , ")
            End If

            ' The raw visado and rexistro values are returned as comvisado and comrexistro, next
            ' to the two obligation flags that also feed the Obligatorio column above.
            oSelect.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.visado As comvisado, Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro As comrexistro ")
            oSelect.Append(" , Tipos_Wizard_Documentos_Grupos_Tematicos.visado_obrigatorio, Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro_obrigatorio, TIPOS_Documentos_Titulos.Url_Tramite_Web ")
            oSelect.Append(" ,TIPOS_Documentos_Titulos.Solo_Modificados ")


            ' Id_Tipo_Calculo_Visado is NULL when the document has no visado value. Otherwise it
            ' is Id_Metodo_Calculo, with a NULL method replaced by 0. For example, visado=5 with
            ' no method gives 0, and visado NULL gives NULL whatever the method. The vbTab
            ' characters are only whitespace inside the SQL.
            oSelect.Append(", Id_Tipo_Calculo_Visado =        " _
                           & "Case  when Tipos_Wizard_Documentos_Grupos_Tematicos.visado Is Not null then Isnull(Id_Metodo_Calculo,0) " & vbTab & vbTab _
                           & "Else null End ")

            ' Same rule as Id_Tipo_Calculo_Visado, but keyed on the rexistro column. Both outputs
            ' read the same Id_Metodo_Calculo, so they differ only in which column decides NULL.
            oSelect.Append(", Id_Tipo_Calculo_Rexistro =         " _
                 & "Case  when Tipos_Wizard_Documentos_Grupos_Tematicos.rexistro Is Not null then Isnull(Id_Metodo_Calculo,0) " & vbTab _
                 & vbTab & "Else null End" & vbTab)

            ' The root group is reached through Tipos_Wizard_Grupos_Raiz_Tematicos. A thematic
            ' group linked to several root groups therefore returns each document once per root
            ' group.
            oSelect.Append(" From Tipos_Wizard_Documentos_Grupos_Tematicos INNER Join ")
            oSelect.Append(" TIPOS_Documentos_Titulos On Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_documento_titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo INNER Join ")
            oSelect.Append(" TIPOS_Documentos_Titulos_Idiomas On TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos_Idiomas.Id_Tipo_Documento_Titulo INNER Join ")
            oSelect.Append(" Tipos_Wizard_Fases On Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Fase = Tipos_Wizard_Fases.Id_Tipo_Fase INNER Join ")
            oSelect.Append(" Tipos_Wizard_Fases_Idiomas On Tipos_Wizard_Fases.Id_Tipo_Fase = Tipos_Wizard_Fases_Idiomas.Id_Tipo_Fase INNER Join ")
            oSelect.Append(" Tipos_Wizard_Grupos_Raiz_Tematicos On Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico = Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Tematico INNER Join ")
            oSelect.Append(" Tipos_Wizard_Grupos_Tematicos On Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico = Tipos_Wizard_Grupos_Tematicos.Id_Tipo_Grupo_Tematico INNER Join ")
            oSelect.Append(" Tipos_Wizard_Grupos_Tematicos_Idiomas On Tipos_Wizard_Grupos_Tematicos.Id_Tipo_Grupo_Tematico = Tipos_Wizard_Grupos_Tematicos_Idiomas.Id_Tipo_Grupo_Tematico INNER Join ")
            oSelect.Append(" Tipos_Wizard_Grupos_Raiz_Idiomas On Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Raiz = Tipos_Wizard_Grupos_Raiz_Idiomas.Id_Tipo_Grupo_Raiz INNER Join  ")
            oSelect.Append(" Tipos_Autorizacion_Municipal_Idiomas On Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal = Tipos_Autorizacion_Municipal_Idiomas.Id_Tipo_Autorizacion_Municipal  ")
            oSelect.Append(" WHERE  ")

            ' The language id is inserted with Integer.ToString as plain digits, for example 1
            ' becomes "id_idioma = 1". Five separate language predicates, one per translated
            ' table, keep all names in the same language.
            oSelect.Append(" Tipos_documentos_titulos_idiomas.id_idioma = " & iIdIdioma.ToString & "  And " & " Tipos_Wizard_Fases_Idiomas.id_idioma= " & iIdIdioma.ToString & "  ")

            oSelect.Append(" And Tipos_Wizard_Grupos_Raiz_Idiomas.id_idioma = " & iIdIdioma.ToString & "  And " & " Tipos_Autorizacion_Municipal_Idiomas.id_idioma= " & iIdIdioma.ToString & "  ")

            oSelect.Append(" And Tipos_Wizard_Grupos_Tematicos_Idiomas.id_idioma = " & iIdIdioma.ToString & "  ")
            ' The group and authorization ids are concatenated the same way. Each ends without a
            ' trailing space, so every following fragment starts with a space to keep the SQL
            ' tokens apart.
            oSelect.Append(" And Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_Grupo_tematico= " & iIdGrupoTematico.ToString)
            oSelect.Append(" And Tipos_Wizard_Documentos_Grupos_Tematicos.Id_tipo_autorizacion_municipal = " & iIdAutorizacionMunicipal.ToString)
            ' Document title 219 is excluded from the result whatever the other filters match.
            oSelect.Append("  And TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo<> " & 219)
            ' Only titles with no fecha_final are listed.
            oSelect.Append(" And Tipos_documentos_titulos.fecha_final Is Null ")
            ' Results are sorted by the phase's own orden first, so documents are grouped by phase
            ' and then ordered within each phase.
            oSelect.Append(" order by Tipos_Wizard_Fases.orden, Tipos_Wizard_Documentos_Grupos_Tematicos.orden ")

            ' NewCommand only creates the command from the finished text; nothing is sent to the
            ' database here.
            cmdSelect = [Database].Item("DBCentral").NewCommand(oSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            ' The original exception goes only to the log file. The LogSavedException thrown next
            ' is built without arguments, so callers must read the log for details.
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            ' Finally runs on both the success and the failure path and drops the builder
            ' reference.
            oSelect = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Returns Id_Accion and Nombre for every row of tipos_webce_acciones with
    ''' mostrar_en_acciones_pendientes=1, ordered by Id_Accion. The SQL text is fixed, so every call
    ''' yields the same query.
    ''' </summary>
    Friend Function sQuerySelectTiposAcciones(ByVal iIdiomaActual As Integer) As IDbCommand
        Dim sbSelect As System.Text.StringBuilder
        Dim cmdSelect As IDbCommand
        Try

            sbSelect = New StringBuilder(168)

            sbSelect.Append(" SELECT    Id_Accion,Nombre from tipos_webce_acciones ")
            sbSelect.Append("  where mostrar_en_acciones_pendientes=1 order by id_accion ")
            cmdSelect = [Database].Item("DBCentral").NewCommand(sbSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSelect = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Builds an INSERT of one organism row for entity iIdEntidad, with name, organism type and
    ''' audit columns. Each value is formatted by the DBCentral QueryLiteral helper matching its
    ''' type (FromNumber, FromString, FromDateTime).
    ''' </summary>
    Friend Function dbCmdInsertOrganismos(ByVal iIdEntidad As Integer, ByVal sNombre As String, _
                 ByVal iIdTipoOrganismo As Integer, ByVal sUsuario As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder
        Dim cmdInsert As IDbCommand
        Try
            sbQuery = New StringBuilder(194)
            sbQuery.Append("INSERT INTO datos_entidades_organismos ( id_entidad , nombre, id_tipo_organismo ")
            sbQuery.Append(", ultima_modificacion_fecha, ultima_modificacion_usuario) VALUES ")
            sbQuery.Append("( " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & [Database].Item("DBCentral").QueryLiteral.FromString(sNombre) _
                & " , " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdTipoOrganismo) & " ")

            ' Now is read when the command is built, not when it runs. A command executed later
            ' still records the build time in ultima_modificacion_fecha.
            sbQuery.Append(", " & [Database].Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , " _
                & [Database].Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sbQuery.Append(") ")
            cmdInsert = [Database].Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch ex As Exception
            If Not cmdInsert Is Nothing Then
                cmdInsert.Dispose()
                cmdInsert = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbQuery = Nothing
        End Try

        Return cmdInsert

    End Function

    ''' <summary>
    ''' Counterpart of dbCmdInsertOrganismos for an existing row: it rewrites name, type and audit
    ''' columns for every row whose id_entidad equals iIdEntidad. If no row matches, the statement
    ''' changes nothing; the affected row count is only visible to whoever executes the command.
    ''' </summary>
    Friend Function dbCmdUpdateOrganismos(ByVal iIdEntidad As Integer, ByVal sNombre As String, _
                 ByVal iIdTipoOrganismo As Integer, ByVal sUsuario As String) As IDbCommand

        Dim sbQuery As System.Text.StringBuilder
        Dim cmdUpdate As IDbCommand
        Try
            sbQuery = New StringBuilder(194)
            sbQuery.Append("UPDATE datos_entidades_organismos Set nombre = " & [Database].Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")
            sbQuery.Append(", id_tipo_organismo = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdTipoOrganismo) & " , ultima_modificacion_fecha ")
            sbQuery.Append("= " & [Database].Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , ultima_modificacion_usuario ")
            sbQuery.Append("= " & [Database].Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sbQuery.Append("WHERE id_entidad = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            cmdUpdate = [Database].Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch ex As Exception
            If Not cmdUpdate Is Nothing Then
                cmdUpdate.Dispose()
                cmdUpdate = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbQuery = Nothing
        End Try

        Return cmdUpdate

    End Function

    ''' <summary>
    ''' Inserts an encargantes row whose id_encargante is the entity id passed in, so an encargante
    ''' shares its id with its entity. The row also records a type and the audit date and user.
    ''' </summary>
    Friend Function dbCmdInsertEncargantes(ByVal iIdEntidad As Integer, _
                                          ByVal iIdTipo As Integer, _
                                          ByVal sUsuario As String) As IDbCommand
        Dim sbInsert As StringBuilder
        Dim cmdInsert As IDbCommand

        Try
            sbInsert = New StringBuilder(165)
            sbInsert.Append("INSERT INTO encargantes ( id_encargante , id_tipo , ultima_modificacion_fecha ")
            sbInsert.Append(", ultima_modificacion_usuario ) VALUES ( " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            sbInsert.Append(", " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdTipo) _
                & " , " & [Database].Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbInsert.Append(", " & [Database].Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ) ")
            ' The built text has the form "INSERT INTO encargantes (id_encargante, id_tipo,
            ' ultima_modificacion_fecha, ultima_modificacion_usuario) VALUES (id, tipo, date,
            ' user)". The literal formats come from QueryLiteral.
            cmdInsert = [Database].Item("DBCentral").NewCommand(sbInsert.ToString)

        Catch ex As Exception
            If Not cmdInsert Is Nothing Then
                cmdInsert.Dispose()
                cmdInsert = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbInsert = Nothing
        End Try

        Return cmdInsert

    End Function

    ''' <summary>
    ''' Changes only id_tipo and the audit columns of the encargante whose id_encargante equals
    ''' iIdEntidad. The local variables are named sbInsert and cmdInsert but hold this UPDATE.
    ''' </summary>
    Friend Function dbCmdUpdateEncargantes(ByVal iIdEntidad As Integer, _
                                          ByVal iIdTipo As Integer, _
                                          ByVal sUsuario As String) As IDbCommand
        Dim sbInsert As StringBuilder
        Dim cmdInsert As IDbCommand

        Try
            sbInsert = New StringBuilder(161)
            sbInsert.Append("UPDATE encargantes Set id_tipo = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdTipo) & " ")
            sbInsert.Append(", ultima_modificacion_fecha = " & [Database].Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            sbInsert.Append(", ultima_modificacion_usuario = " & [Database].Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sbInsert.Append("WHERE id_encargante = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            cmdInsert = [Database].Item("DBCentral").NewCommand(sbInsert.ToString)

        Catch ex As Exception
            If Not cmdInsert Is Nothing Then
                cmdInsert.Dispose()
                cmdInsert = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbInsert = Nothing
        End Try

        Return cmdInsert

    End Function

    ''' <summary>
    ''' Counts encargantes rows with the given id. A result of 0 or more tells the executing caller
    ''' whether dbCmdInsertEncargantes or dbCmdUpdateEncargantes matches the row's current state.
    ''' </summary>
    Friend Function dbCmdSelectCountEncargante(ByVal iIdEncargante As Integer) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim cmdSelect As IDbCommand

        Try
            sbSelect = New StringBuilder(130)
            sbSelect.Append("Select Count(*) ")
            sbSelect.Append("FROM encargantes ")
            sbSelect.Append("WHERE id_encargante= " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEncargante) & " ")
            cmdSelect = [Database].Item("DBCentral").NewCommand(sbSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSelect = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Rewrites every descriptive column of the persona with id_entidad iIdEntidad, plus the audit
    ''' columns. The birth date is typed Object so that a DBNull can be passed to clear it.
    ''' </summary>
    Friend Function dbCmdUpdatePersonas(ByVal iIdEntidad As Integer, ByVal sNombre As String, ByVal sApellido1 As String, _
               ByVal sApellido2 As String, ByVal dtFechaNacimiento As Object, ByVal sSexo As String, _
               ByVal bEsEmpleado As Boolean, ByVal bEsArquitecto As Boolean, _
               ByVal bEsEncargante As Boolean, ByVal sUsuario As String) As IDbCommand

        Dim sbQuery As StringBuilder
        Dim cmd As IDbCommand
        Try
            sbQuery = New StringBuilder(313)
            sbQuery.Append("UPDATE datos_entidades_personas SET nombre = " & [Database].Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")
            sbQuery.Append(", apellido1 = " & [Database].Item("DBCentral").QueryLiteral.FromString(sApellido1) & " , apellido2 = " & [Database].Item("DBCentral").QueryLiteral.FromString(sApellido2) & " ")
            ' DBNull.Value writes SQL null. Any other value goes through CDate: Nothing becomes
            ' Date.MinValue, a string is parsed with the current culture's rules, and a value that
            ' cannot be converted throws. That exception is logged and surfaces as
            ' LogSavedException.
            If IsDBNull(dtFechaNacimiento) Then
                sbQuery.Append(", fecha_nacimiento = null ")
            Else
                sbQuery.Append(", fecha_nacimiento = " & [Database].Item("DBCentral").QueryLiteral.FromDateTime(CDate(dtFechaNacimiento)) & " ")
            End If
            sbQuery.Append(", sexo = " & [Database].Item("DBCentral").QueryLiteral.FromString(sSexo) & " ")
            ' The three flags are formatted by QueryLiteral.FromBoolean into whatever boolean
            ' literal the DBCentral helper produces.
            sbQuery.Append(" , esempleado = " & [Database].Item("DBCentral").QueryLiteral.FromBoolean(bEsEmpleado) & " ")
            sbQuery.Append(", esarquitecto = " & [Database].Item("DBCentral").QueryLiteral.FromBoolean(bEsArquitecto) & " , esencargante ")
            sbQuery.Append("= " & [Database].Item("DBCentral").QueryLiteral.FromBoolean(bEsEncargante) & " , ultima_modificacion_fecha ")
            sbQuery.Append("= " & [Database].Item("DBCentral").QueryLiteral.FromDateTime(Now) & " , ultima_modificacion_usuario ")
            sbQuery.Append("= " & [Database].Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
            sbQuery.Append("WHERE id_entidad = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            cmd = [Database].Item("DBCentral").NewCommand(sbQuery.ToString)

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbQuery = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Inserts a persona row. Unlike dbCmdUpdatePersonas, the birth date is a Date, so there is no
    ''' null path here. The audit columns are not fixed; they come from the two caller-built
    ''' fragments.
    ''' </summary>
    Friend Function dbCmdInsertPersonas(ByVal iIdEntidad As Integer, ByVal sNombre As String, _
             ByVal sApellido1 As String, ByVal sApellido2 As String, _
             ByVal dtFechaNacimiento As Date, ByVal sSexo As String, _
             ByVal bEsEmpleado As Boolean, ByVal bEsArquitecto As Boolean, _
             ByVal bEsEncargante As Boolean, ByVal sAuditInsertInto As String, _
             ByVal sAuditInsertValues As String) As IDbCommand

        Dim sbInsert As StringBuilder
        Dim cmdInsert As IDbCommand
        Try
            sbInsert = New StringBuilder(312)
            sbInsert.Append("INSERT INTO datos_entidades_personas ( id_entidad , nombre , apellido1 ")
            sbInsert.Append(", apellido2 , fecha_nacimiento , sexo , esempleado , esarquitecto , esencargante ")
            ' sAuditInsertInto is appended verbatim right after the esencargante column name, and
            ' sAuditInsertValues right after the esencargante value. Each must therefore be empty
            ' or begin with a comma, and both must list the same number of items in the same
            ' order. If both are empty, exactly nine columns are inserted.
            sbInsert.Append(sAuditInsertInto & " ) VALUES ")
            ' The first three values, entity id, nombre and apellido1, are formatted separately.
            ' The remaining values follow the column order of the INSERT list above.
            sbInsert.Append("(" & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) _
                & " , " & [Database].Item("DBCentral").QueryLiteral.FromString(sNombre) & " , " & [Database].Item("DBCentral").QueryLiteral.FromString(sApellido1) & " ")
            sbInsert.Append(", " & [Database].Item("DBCentral").QueryLiteral.FromString(sApellido2) & " , " _
                & [Database].Item("DBCentral").QueryLiteral.FromDateTime(dtFechaNacimiento) & " ")
            sbInsert.Append(", " & [Database].Item("DBCentral").QueryLiteral.FromString(sSexo) & " , " _
                & [Database].Item("DBCentral").QueryLiteral.FromBoolean(bEsEmpleado) & " ,")
            sbInsert.Append(" " & [Database].Item("DBCentral").QueryLiteral.FromBoolean(bEsArquitecto) & " , " _
                & [Database].Item("DBCentral").QueryLiteral.FromBoolean(bEsEncargante) & " ")
            sbInsert.Append(sAuditInsertValues & " ) ")
            cmdInsert = [Database].Item("DBCentral").NewCommand(sbInsert.ToString)

        Catch ex As Exception
            If Not cmdInsert Is Nothing Then
                cmdInsert.Dispose()
                cmdInsert = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbInsert = Nothing
        End Try

        Return cmdInsert

    End Function

    ''' <summary>
    ''' Deletes domicile links of object iIdEntidad. When iIdDomicilio is -1, the id_Domicilio
    ''' condition is left out and every link of that object is deleted. For example, (15, -1)
    ''' deletes all links of object 15, while (15, 3) deletes only domicile 3.
    ''' </summary>
    Friend Function dbCmdDeleteDomicilioDeEntidad(ByVal iIdEntidad As Integer, ByVal iIdDomicilio As Integer) As IDbCommand
        Dim sbDelete As StringBuilder
        Dim cmdDelete As IDbCommand

        Try
            sbDelete = New StringBuilder
            sbDelete.Append("DELETE datos_Objetos_Domicilios  ")
            sbDelete.Append("WHERE id_objeto_con_domicilio = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            If iIdDomicilio <> -1 Then
                sbDelete.Append(" AND  id_Domicilio = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & " ")
            End If
            cmdDelete = [Database].Item("DBCentral").NewCommand(sbDelete.ToString)
        Catch ex As Exception
            If Not cmdDelete Is Nothing Then
                cmdDelete.Dispose()
                cmdDelete = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbDelete = Nothing
        End Try
        Return cmdDelete
    End Function

    ''' <summary>
    ''' Counts active ownership rows, meaning those with fecha_final null, linking entity iIdentidad
    ''' to owner iIdEntidadPropietario. When bSolosinConsolidar is True, rows that already have a
    ''' fecha_consolidacion are also excluded.
    ''' </summary>
    Friend Function dbCmdSelectCountEntidadesPropietario(ByVal iIdentidad As Integer, ByVal iIdEntidadPropietario As Integer, ByVal bSolosinConsolidar As Boolean) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim cmdSelect As IDbCommand

        Try
            sbSelect = New StringBuilder(130)
            sbSelect.Append("SELECT Count(*) ")
            sbSelect.Append("FROM entidades_propietarios ")
            sbSelect.Append("WHERE id_entidad= " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdentidad) & " ")
            sbSelect.Append(" And id_entidad_propietario= " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            sbSelect.Append(" and fecha_final Is null ")
            If bSolosinConsolidar Then
                sbSelect.Append(" and fecha_consolidacion Is null ")
            End If
            cmdSelect = [Database].Item("DBCentral").NewCommand(sbSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSelect = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Overload that identifies the entity by NIF instead of by id. The join to
    ''' datos_entidades_entidades supplies the nif column, and every active row of any entity
    ''' carrying that NIF under the owner is counted. There is no consolidation filter here.
    ''' </summary>
    Friend Function dbCmdSelectCountEntidadesPropietario(ByVal sNif As String, ByVal iIdEntidadPropietario As Integer) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim cmdSelect As IDbCommand

        Try
            sbSelect = New StringBuilder(130)
            sbSelect.Append("SELECT count(*) ")
            sbSelect.Append("FROM entidades_propietarios inner join datos_entidades_entidades on entidades_propietarios.id_entidad =datos_entidades_entidades.id_entidad ")
            sbSelect.Append("WHERE nif= " & [Database].Item("DBCentral").QueryLiteral.FromString(sNif) & " ")
            sbSelect.Append(" And id_entidad_propietario= " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            sbSelect.Append(" and fecha_final Is null ")

            cmdSelect = [Database].Item("DBCentral").NewCommand(sbSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSelect = Nothing
        End Try

        Return cmdSelect

    End Function


    ''' <summary>
    ''' Returns id_entidad_actual from active ownership rows. Each filter is optional: -1 for either
    ''' id, or an empty sNif, leaves that condition out. For example, (-1, 7, "") filters by owner 7
    ''' only, and (-1, -1, "") returns every active row. Because VB compares Nothing equal to "", a
    ''' Nothing NIF also skips the NIF filter.
    ''' </summary>
    Friend Function dbCmdSelectIdEntidadActualDeEntidadEnPropietario(ByVal iIdEntidad As Integer, _
                                                       ByVal iIdEntidadPropietario As Integer, ByVal sNif As String) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim cmdSelect As IDbCommand

        Try
            sbSelect = New StringBuilder(130)
            sbSelect.Append("SELECT entidades_propietarios.id_entidad_actual ")

            sbSelect.Append("FROM entidades_propietarios inner join datos_entidades_entidades on entidades_propietarios.id_entidad =datos_entidades_entidades.id_entidad ")
            sbSelect.Append("WHERE fecha_final is null ")

            If iIdEntidadPropietario <> -1 Then
                sbSelect.Append(" and id_entidad_propietario = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            End If
            If iIdEntidad <> -1 Then
                ' The id_entidad column is qualified with the table name because both joined
                ' tables have an id_entidad column.
                sbSelect.Append(" and entidades_propietarios.id_entidad= " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            End If
            If sNif <> "" Then
                sbSelect.Append(" And nif= " & [Database].Item("DBCentral").QueryLiteral.FromString(sNif) & " ")
            End If

            cmdSelect = [Database].Item("DBCentral").NewCommand(sbSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSelect = Nothing
        End Try

        Return cmdSelect

    End Function


    ''' <summary>
    ''' Same optional id and NIF filters as dbCmdSelectIdEntidadActualDeEntidadEnPropietario, plus
    ''' the bSoloSinConsolidar filter. It returns entity, current entity, owner and consolidation
    ''' date for each matching active row.
    ''' </summary>
    Friend Function dbCmdSelectInfoEntidadesPropietariosDeEntidad(ByVal iIdEntidad As Integer, _
                 ByVal iIdEntidadPropietario As Integer, ByVal bSoloSinConsolidar As Boolean, ByVal sNif As String) As IDbCommand

        Dim sbSelect As StringBuilder
        Dim cmdSelect As IDbCommand

        Try
            sbSelect = New StringBuilder(130)
            sbSelect.Append("SELECT entidades_propietarios.id_entidad,entidades_propietarios.id_entidad_actual,entidades_propietarios.id_entidad_propietario,fecha_consolidacion ")
            sbSelect.Append("FROM entidades_propietarios inner join datos_entidades_entidades on entidades_propietarios.id_entidad =datos_entidades_entidades.id_entidad ")
            sbSelect.Append("WHERE fecha_final is null ")

            ' When bSoloSinConsolidar is True, only rows without a consolidation date are
            ' returned. When it is False, consolidated and unconsolidated rows both come back, and
            ' the caller can tell them apart by fecha_consolidacion.
            If bSoloSinConsolidar Then
                sbSelect.Append(" and fecha_consolidacion is null ")
            End If
            If iIdEntidadPropietario <> -1 Then
                sbSelect.Append(" and id_entidad_propietario = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            End If
            If iIdEntidad <> -1 Then
                sbSelect.Append(" and entidades_propietarios.id_entidad= " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            End If
            If sNif <> "" Then
                sbSelect.Append(" And nif= " & [Database].Item("DBCentral").QueryLiteral.FromString(sNif) & " ")
            End If

            cmdSelect = [Database].Item("DBCentral").NewCommand(sbSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSelect = Nothing
        End Try

        Return cmdSelect

    End Function

    ''' <summary>
    ''' Like dbCmdSelectInfoEntidadesPropietariosDeEntidad, but it matches on id_entidad_actual
    ''' instead of id_entidad, and the owner filter applies only when no current entity is given.
    ''' </summary>
    Friend Function dbCmdSelectInfoEntidadesPropietariosDeEntidadActual(ByVal iIdEntidadActual As Integer, _
                                                        ByVal iIdEntidadPropietario As Integer, ByVal bSoloSinConsolidar As Boolean, ByVal sNif As String) As IDbCommand

        Dim sbSelect As StringBuilder
        Dim cmdSelect As IDbCommand

        Try
            sbSelect = New StringBuilder(130)
            sbSelect.Append("SELECT entidades_propietarios.id_entidad,entidades_propietarios.id_entidad_actual,entidades_propietarios.id_entidad_propietario,fecha_consolidacion ")
            sbSelect.Append("FROM entidades_propietarios inner join datos_entidades_entidades on entidades_propietarios.id_entidad =datos_entidades_entidades.id_entidad ")

            sbSelect.Append("WHERE fecha_final is null ")

            If bSoloSinConsolidar Then
                sbSelect.Append(" and fecha_consolidacion is null ")
            End If
            ' The owner condition is added only when iIdEntidadActual is -1. For example, (12, 7,
            ' False, "") filters on id_entidad_actual=12 alone and ignores owner 7, while (-1, 7,
            ' False, "") filters on owner 7. VB's non-short-circuit And evaluates both integer
            ' comparisons, which has no side effects here.
            If (iIdEntidadActual = -1) And iIdEntidadPropietario <> -1 Then
                sbSelect.Append(" and id_entidad_propietario = " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " ")
            End If
            If iIdEntidadActual <> -1 Then
                sbSelect.Append(" and id_entidad_actual= " & [Database].Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadActual) & " ")
            End If
            ' An empty or Nothing sNif leaves the NIF condition out. Any other value is matched
            ' exactly through the nif column of the joined entity table.
            If sNif <> "" Then
                sbSelect.Append(" And nif= " & [Database].Item("DBCentral").QueryLiteral.FromString(sNif) & " ")
            End If

            cmdSelect = [Database].Item("DBCentral").NewCommand(sbSelect.ToString)

        Catch ex As Exception
            If Not cmdSelect Is Nothing Then
                cmdSelect.Dispose()
                cmdSelect = Nothing
            End If
            Call LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException()
        Finally
            sbSelect = Nothing
        End Try

        Return cmdSelect

    End Function

End Module
