' Builds the SQL for lookups against the database registered as "DBCache": geographic areas by
' scope and language, delegation and college names, and XSL template types filtered by series,
' channel, format and language. The area function returns only the text, while the others wrap it
' in a new command from that database, which the caller runs. The multi-series variant is the one
' place where values are written by concatenation rather than through QueryLiteral.FromNumber.
' Every function logs unexpected exceptions remotely and then raises a LogSavedException, so
' callers see that type instead of the original error.
Imports Generic.Databases

''' <summary>
''' Each function builds SQL for the "DBCache" database, with numeric values passed through
''' QueryLiteral.FromNumber.
''' </summary>
Public Module Consultas

    ''' <summary>
    ''' Returns the SQL text, not a command: the areas of one scope with their names in one
    ''' language, sorted by that name.
    ''' </summary>
    Public Function sQuerySelectAreasGeograficas(ByVal iIdiomaActual As Integer, ByVal iAmbitoArea As Integer) As String

        ' An error that is already a LogSavedException is rethrown unchanged below, so it is not
        ' logged a second time; any other error is logged and then replaced.
        Try
            ' The 68 is only the starting capacity, and the builder grows to hold the full
            ' statement.
            Dim sbSQL As New System.Text.StringBuilder(68)

            sbSQL.Append("SELECT Tipos_Areas_Geograficas.Id_Area as Id_Area, ID_Padre_area, ")
            sbSQL.Append("Tipos_Areas_Geograficas_Idiomas.Nombre as Nombre ")
            sbSQL.Append(" FROM TIPOS_Areas_Geograficas ")
            ' Because this is an inner join, an area with no name row in the requested language is
            ' left out of the result rather than returned with a null name.
            sbSQL.Append(" INNER JOIN Tipos_Areas_Geograficas_Idiomas ON ")
            sbSQL.Append(" TIPOS_Areas_Geograficas.Id_Area = ")
            sbSQL.Append(" TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            sbSQL.Append(" WHERE Tipos_Areas_Geograficas.Id_Ambito_Area = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iAmbitoArea))
            sbSQL.Append(" AND TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCache").QueryLiteral.FromNumber(iIdiomaActual))
            sbSQL.Append(" Order By Tipos_Areas_Geograficas_Idiomas.Nombre")

            Return sbSQL.ToString
        Catch GenEx As Generic.Log.LogSavedException
            ' A bare Throw keeps the original stack trace of the already-logged exception.
            Throw
        Catch Ex As Exception
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            ' The new exception is built without the original, so the original details are kept
            ' only in the remote log.
            Throw New Generic.Log.LogSavedException()
        End Try

    End Function

    ''' <summary>
    ''' The caller owns the returned command and must dispose it. Only delegations with
    ''' Id_Entidad above 0 are listed, ordered by delegation id.
    ''' </summary>
    Public Function dbCmdSelectDelegacionesOrdenadas() As IDbCommand
        ' This stays Nothing until NewCommand returns, and the Catch disposes it only when it was
        ' set.
        Dim dbCmd As IDbCommand
        Try
            Dim sbSQL As New System.Text.StringBuilder(68)

            sbSQL.Append("SELECT DEO.nombre, DECO.id_entidad_delegacion ")
            sbSQL.Append(" FROM datos_entidades_Colegios_delegaciones  DECO, datos_entidades_organismos  DEO")
            ' The comma join with this WHERE condition behaves as an inner join, and the
            ' Id_Entidad>0 test drops rows whose entity id is zero or negative.
            sbSQL.Append(" where DEO.Id_Entidad=DECO.Id_Entidad_Delegacion And DEO.Id_Entidad>0 Order By DECO.Id_entidad_delegacion")

            ' The command is only created here, not executed, so any SQL error surfaces later when
            ' the caller runs it.
            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch Ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        ' This is reached only on success, because every failure leaves through the
        ' LogSavedException thrown in the Catch.
        Return dbCmd
    End Function

    ''' <summary>
    ''' Unlike the ordered list, this has no Id_Entidad &gt; 0 filter and no ordering.
    ''' </summary>
    Public Function dbCmdSelectNombreDelegacion(ByVal iIdDelegacion As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Try
            Dim sbSQL As New System.Text.StringBuilder(68)

            sbSQL.Append("SELECT DEO.nombre, DECO.id_entidad_delegacion ")
            sbSQL.Append(" FROM datos_entidades_Colegios_delegaciones  DECO, datos_entidades_organismos  DEO")
            sbSQL.Append(" where DEO.Id_Entidad=DECO.Id_Entidad_Delegacion")
            sbSQL.Append(" and DECO.Id_Entidad_Delegacion= ")
            ' An id with no matching organism row makes the command return no rows rather than
            ' raise an error.
            sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdDelegacion))

            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch Ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Colleges are not filtered on Id_Entidad &gt; 0, unlike the delegation list.
    ''' </summary>
    Public Function dbCmdSelectColegiosOrdenados() As IDbCommand
        Dim dbCmd As IDbCommand
        Try
            Dim sbSQL As New System.Text.StringBuilder(68)

            sbSQL.Append("SELECT DEO.nombre, DE.id_entidad_colegio ")
            sbSQL.Append(" FROM datos_entidades_Colegios  DE, datos_entidades_organismos  DEO")
            ' The result is ordered by college id, not by name.
            sbSQL.Append(" where DEO.Id_Entidad=DE.Id_Entidad_Colegio  Order By DE.Id_entidad_colegio")

            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch Ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' The four tables are joined through the template group id. Series, channel, format and
    ''' language filters are always applied.
    ''' </summary>
    Public Function dbCmdSelectTiposPlantillas(ByVal iIdIdioma As Integer, ByVal iIDTipoSerieAviso As Integer, ByVal iIdTipoCanal As Integer, ByVal iIdTipoFormato As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Try
            ' The larger starting capacity suits the longer four-table statement.
            Dim sbSQL As New System.Text.StringBuilder(845)
            sbSQL.Append("SELECT rutas.id_tipo_plantilla_xsl , rutas.nombre ")
            sbSQL.Append("FROM tipos_plantillas_xsl_idiomas AS rutas , tipos_plantillas_xsl ")
            sbSQL.Append("AS plantillas , canales_permitidos AS canales , tipos_plantillas_xsl_grupos ")
            sbSQL.Append("AS grupos ")
            ' The group id links the channel, template and group tables, so a template is listed
            ' only when its group has a permitted-channel row matching the filters that follow.
            sbSQL.Append("WHERE canales.id_tipo_grupo_plantilla_xsl = grupos.id_tipo_grupo_plantilla_xsl ")
            sbSQL.Append("AND canales.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            sbSQL.Append("AND grupos.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            sbSQL.Append("AND plantillas.id_tipo_plantilla_xsl = rutas.id_tipo_plantilla_xsl ")
            ' Series, channel, format and language are all required here; the In variant is the
            ' one that lets channel and format be skipped.
            sbSQL.Append("AND canales.id_tipo_serie = ")
            sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIDTipoSerieAviso))
            sbSQL.Append(" AND canales.id_tipo_canal ")
            sbSQL.Append("= ")
            sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdTipoCanal))
            sbSQL.Append(" AND canales.id_tipo_formato_aviso = ")
            sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdTipoFormato))
            sbSQL.Append(" AND rutas.id_idioma = ")
            sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdIdioma))
            ' The trailing space leaves the text safe to extend with further clauses.
            sbSQL.Append(" ")

            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch Ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Variant for several series at once; -1 for channel or format leaves that filter out.
    ''' </summary>
    Public Function dbCmdSelectTiposPlantillasIn(ByVal iIdIdioma As Integer, ByVal iIdTipoSeriesAviso() As ComponentesDeServidor.Constantes.ETipoSerie, ByVal iIdTipoCanal As Integer, ByVal iIdTipoFormato As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Try
            Dim sbSQL As New System.Text.StringBuilder(845)
            sbSQL.Append("SELECT rutas.id_tipo_plantilla_xsl , rutas.nombre ")
            sbSQL.Append("FROM tipos_plantillas_xsl_idiomas AS rutas , tipos_plantillas_xsl ")
            sbSQL.Append("AS plantillas , canales_permitidos AS canales , tipos_plantillas_xsl_grupos ")
            sbSQL.Append("AS grupos ")
            sbSQL.Append("WHERE canales.id_tipo_grupo_plantilla_xsl = grupos.id_tipo_grupo_plantilla_xsl ")
            sbSQL.Append("AND canales.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            sbSQL.Append("AND grupos.id_tipo_grupo_plantilla_xsl = plantillas.id_tipo_grupo_plantilla_xsl ")
            sbSQL.Append("AND plantillas.id_tipo_plantilla_xsl = rutas.id_tipo_plantilla_xsl ")

            ' The series conditions are kept in parentheses so their ORs do not mix with the
            ' surrounding ANDs. At least one series is required, or nothing is written between
            ' the parentheses.
            sbSQL.Append(" AND (")
            ' With series 3 and 5 the loop writes " canales.id_tipo_serie = 3  ", then " OR ",
            ' then " canales.id_tipo_serie = 5  ", and these sit inside the parentheses. A Nothing
            ' array fails on Length, and that failure is logged and rethrown as a
            ' LogSavedException.
            For i As Integer = 0 To iIdTipoSeriesAviso.Length - 1
                If i <> 0 Then
                    sbSQL.Append(" OR ")
                End If
                ' Each enum value is written as its integer, e.g. " canales.id_tipo_serie = 3
                ' ".
                sbSQL.Append(String.Concat(" canales.id_tipo_serie = ", CInt(iIdTipoSeriesAviso(i)), "  "))
            Next
            sbSQL.Append(" )")

            ' Only -1 skips the filter, so 0 or any other value still adds a condition on the
            ' channel.
            If iIdTipoCanal <> -1 Then
                sbSQL.Append(" AND canales.id_tipo_canal ")
                sbSQL.Append("= ")
                sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdTipoCanal))
            End If
            ' Format follows the same -1 rule, independently of the channel filter.
            If iIdTipoFormato <> -1 Then
                sbSQL.Append(" AND canales.id_tipo_formato_aviso = ")
                sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdTipoFormato))
            End If

            ' The language filter is applied whatever the other arguments are.
            sbSQL.Append(" AND rutas.id_idioma = ")
            sbSQL.Append(Database.Item("DBCache").QueryLiteral.FromNumber(iIdIdioma))
            sbSQL.Append(" ")

            ' The finished text goes to the same "DBCache" database used to format the literals,
            ' so its formatting matches the database that runs it.
            dbCmd = Database.Item("DBCache").NewCommand(sbSQL.ToString)

        Catch Ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Generic.Log.Client.LogClient.SaveErrorInRemoteLogFile(Ex)
            Throw New Generic.Log.LogSavedException()
        End Try

        Return dbCmd
    End Function


End Module
