' Builds the SQL statements this server component sends to the "DBCentral" database and returns
' each one as an IDbCommand, which the caller then runs and disposes. Each function appends fixed
' SQL fragments to a StringBuilder and turns each argument into literal text with
' Database("DBCentral").QueryLiteral (FromNumber, FromString, FromDate or FromDateTime) before
' passing the finished string to NewCommand. The functions cover predefined texts and their links
' to text types, entities looked up by NIF and their delegation parents, inserts of entities,
' persons and organisms, and active addresses, where dbCmdSelectDomicilios picks a
' provider-specific builder. Each function catches any exception, writes it with
' LogServer.SaveErrorInLogFile and throws a new Generic.Log.LogSavedException, so callers never
' see the original exception type. Apart from the named database, the functions share no state and
' need no particular call order.
Imports Generic.Databases
Imports Generic.Log.Server
Imports System.Text

Partial Public Module Consultas

    ''' <summary>
    ''' Lists id_texto, descripcion (as nombre) and id_formato for the predefined texts linked to
    ''' one text type. The comma join plus the equality in WHERE works as an inner join, so a text
    ''' with no textos_tipos_textos row for iTipoTexto is left out.
    ''' </summary>
    Friend Function dbCmdSelectNombresDeTextosPredefinidos(ByVal iTipoTexto As Integer) As IDbCommand
		Dim vSql As StringBuilder

		Try
			' The number given to StringBuilder is only an initial capacity. The buffer grows if
			' the statement is longer, so these sizes need not match the final text.
			vSql = New StringBuilder(169)

			vSql.Append("SELECT tp.id_texto , descripcion as nombre, tp.id_formato ")
			vSql.Append("FROM textos_predefinidos AS tp , textos_tipos_textos AS ttt ")
			' Each fragment ends in a space so the next Append starts a new token. FromNumber
			' renders the integer as literal text for whatever provider DBCentral uses.
			vSql.Append("WHERE tp.id_texto = ttt.id_texto AND ttt.id_tipo_texto = " & Database("DBCentral").QueryLiteral.FromNumber(iTipoTexto) & " ")

			dbCmdSelectNombresDeTextosPredefinidos = Database("DBCentral").NewCommand(vSql.ToString)

		Catch err As Exception
			' If the exception came before NewCommand returned, the return variable is still
			' Nothing and the Dispose is skipped. Resetting it means a half-built command is never
			' handed back.
			If Not dbCmdSelectNombresDeTextosPredefinidos Is Nothing Then dbCmdSelectNombresDeTextosPredefinidos.Dispose()
			dbCmdSelectNombresDeTextosPredefinidos = Nothing
			LogServer.SaveErrorInLogFile(err)

			' The original exception survives only in the log file. The LogSavedException thrown
			' here carries no reference to it, so callers must read the log to see the cause.
			Throw New Generic.Log.LogSavedException()
		Finally
			' Clearing the builder in Finally runs on success and failure alike and does not touch
			' the returned command.
			vSql = Nothing
		End Try
	End Function

	''' <summary>
	''' Fetches the texto column of the predefined text with this id. An unknown id gives an empty
	''' result rather than an error.
	''' </summary>
	Friend Function dbCmdSelectTextoPredefinido(ByVal iId_texto As Integer) As IDbCommand
		Dim vSql As StringBuilder

		Try
			vSql = New StringBuilder(79)

			vSql.Append("SELECT texto ")
			vSql.Append("FROM textos_predefinidos ")
			vSql.Append("WHERE id_texto = " & Database("DBCentral").QueryLiteral.FromNumber(iId_texto) & " ")

			dbCmdSelectTextoPredefinido = Database("DBCentral").NewCommand(vSql.ToString)
		Catch err As Exception
			If Not dbCmdSelectTextoPredefinido Is Nothing Then dbCmdSelectTextoPredefinido.Dispose()
			dbCmdSelectTextoPredefinido = Nothing
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			vSql = Nothing
		End Try
	End Function

	''' <summary>
	''' Overwrites texto, descripcion and id_formato of the row matched by id_texto. If no row has
	''' that id, nothing changes, and this command does not report it; the caller must check the
	''' affected-row count to notice.
	''' </summary>
	Friend Function dbCmdUpdateTextosPredefinidos(ByVal iId_Texto As Integer, ByVal sNombreTexto As String, ByVal sNuevoTexto As String, ByVal iFormatoTexto As Integer) As IDbCommand
		Dim vSql As StringBuilder

		Try
			vSql = New StringBuilder(84)

			vSql.Append("UPDATE textos_predefinidos SET texto = " & Database("DBCentral").QueryLiteral.FromString(sNuevoTexto) & ", ")
			vSql.Append(" descripcion = " & Database("DBCentral").QueryLiteral.FromString(sNombreTexto) & ", ")
			vSql.Append("id_formato = " & Database("DBCentral").QueryLiteral.FromNumber(iFormatoTexto) & " ")
			vSql.Append("WHERE id_texto = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Texto) & " ")

			dbCmdUpdateTextosPredefinidos = Database("DBCentral").NewCommand(vSql.ToString)
		Catch err As Exception
			If Not dbCmdUpdateTextosPredefinidos Is Nothing Then dbCmdUpdateTextosPredefinidos.Dispose()
			dbCmdUpdateTextosPredefinidos = Nothing
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			vSql = Nothing
		End Try
	End Function

	''' <summary>
	''' Deletes only the link row that matches both the text id and the type id. The text itself
	''' stays in textos_predefinidos and can remain linked to other types.
	''' </summary>
	Friend Function dbCmdDeleteTipoTextos(ByVal iId_Texto As Integer, ByVal iIdTipoTexto As String) As IDbCommand
		Dim vSql As StringBuilder

		Try
			vSql = New StringBuilder(84)

			vSql.Append("DELETE FROM textos_tipos_textos ")
			vSql.Append("WHERE id_texto = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Texto) & " ")
			vSql.Append("AND id_tipo_texto = " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoTexto) & " ")

			dbCmdDeleteTipoTextos = Database("DBCentral").NewCommand(vSql.ToString)
		Catch err As Exception
			' Here the reset to Nothing sits inside the If. Since it only runs when the variable
			' is not Nothing, the result is the same as the two-line form used elsewhere.
			If Not dbCmdDeleteTipoTextos Is Nothing Then
				dbCmdDeleteTipoTextos.Dispose()
				dbCmdDeleteTipoTextos = Nothing
			End If
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			vSql = Nothing
		End Try
	End Function
    ''' <summary>
    ''' Builds a DELETE on textos_tipos_textos with the same two filter columns as
    ''' dbCmdDeleteTipoTextos, taking the type id as an Integer.
    ''' </summary>
    Friend Function dbCmdDeleteTextosTiposTextos(ByVal iId_Texto As Integer, ByVal iId_Tipo_Texto As Integer) As IDbCommand
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(94)

			lstrSql.Append("DELETE ")
			lstrSql.Append("FROM textos_tipos_textos ")
			' The condition is split across two Appends ("AND id_tipo_texto " then "= value"). The
			' trailing space at the end of this fragment keeps the tokens apart.
			lstrSql.Append("WHERE id_texto = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Texto) & " AND id_tipo_texto ")
			lstrSql.Append("= " & Database("DBCentral").QueryLiteral.FromNumber(iId_Tipo_Texto) & " ")

			dbCmdDeleteTextosTiposTextos = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdDeleteTextosTiposTextos Is Nothing Then dbCmdDeleteTextosTiposTextos.Dispose()
			dbCmdDeleteTextosTiposTextos = Nothing
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function
    ''' <summary>
    ''' Counts link rows of type iTipoTexto whose text has the given descripcion, which tells the
    ''' caller whether that name is already used under that type. Example: texts 4 and 9 are both
    ''' named "Aviso", and only 9 is linked to type 3; then ("Aviso", 3) counts 1 and ("Aviso", 5)
    ''' counts 0.
    ''' </summary>
    Friend Function dbCmdSelectTextoPredefinidos(ByVal sNombreTexto As String, ByVal iTipoTexto As Integer) As IDbCommand
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(181)

			lstrSql.Append("SELECT count ( * ) ")
			lstrSql.Append("FROM textos_tipos_textos ")
			lstrSql.Append("WHERE id_texto IN ( ")
			lstrSql.Append("SELECT id_texto ")
			lstrSql.Append("FROM textos_predefinidos ")
			lstrSql.Append("WHERE descripcion = " & Database("DBCentral").QueryLiteral.FromString(sNombreTexto) & " ) AND ")
			lstrSql.Append("ID_TIPO_TEXTO = " & Database("DBCentral").QueryLiteral.FromNumber(iTipoTexto) & " ")

			dbCmdSelectTextoPredefinidos = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdSelectTextoPredefinidos Is Nothing Then dbCmdSelectTextoPredefinidos.Dispose()
			dbCmdSelectTextoPredefinidos = Nothing
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function


	''' <summary>
	''' Positional INSERT with no column list. The values go in the order id, name, text, format,
	''' timestamp, user and must match the table's column order. The id comes from the caller and is
	''' not generated here.
	''' </summary>
	Friend Function dbCmdInsertTextosPredefinidos(ByVal iId_Texto As Integer, ByVal sNombre As String, ByVal sTexto As String, ByVal iId_Formato As Integer, ByVal sUsuario As String) As IDbCommand
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(108)

			lstrSql.Append("INSERT INTO textos_predefinidos VALUES (" & Database("DBCentral").QueryLiteral.FromNumber(iId_Texto) & " , " & Database("DBCentral").QueryLiteral.FromString(sNombre) & " ")
			' Now is read when the statement text is built. The stored timestamp is the build time
			' on this server, not the moment the command runs.
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromString(sTexto) & " , " & Database("DBCentral").QueryLiteral.FromNumber(iId_Formato) & " , " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " , " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ) ")

			dbCmdInsertTextosPredefinidos = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdInsertTextosPredefinidos Is Nothing Then dbCmdInsertTextosPredefinidos.Dispose()
			dbCmdInsertTextosPredefinidos = Nothing
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function
	''' <summary>
	''' Adds the positional link row (text id, type id, timestamp, user) that makes a text show up
	''' in dbCmdSelectNombresDeTextosPredefinidos and dbCmdSelectTextoPredefinidos for that type.
	''' </summary>
	Friend Function dbCmdInsertTextosTiposTexto(ByVal iId_Texto As Integer, ByVal iId_Tipo_Texto As Integer, ByVal sUsuario As String) As IDbCommand
		Dim vSql As StringBuilder

		Try
			vSql = New StringBuilder(83)

			vSql.Append("INSERT INTO textos_tipos_textos VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iId_Texto) & " ")
			vSql.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iId_Tipo_Texto) & " , " & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
			vSql.Append(", " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ) ")

			dbCmdInsertTextosTiposTexto = Database("DBCentral").NewCommand(vSql.ToString)
		Catch err As Exception
			If Not dbCmdInsertTextosTiposTexto Is Nothing Then dbCmdInsertTextosTiposTexto.Dispose()
			dbCmdInsertTextosTiposTexto = Nothing
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			vSql = Nothing
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' OBTENER LAS ENTIDADES QUE CORRESPONDEN A UN NIF Y NO TIENEN UNA ENTIDAD PADRE
	''' </summary>
	''' <param name="sNif">identificador de la entidad</param>
	''' -----------------------------------------------------------------------------
	Public Function dbCmdSelectEntidadesNifSinPadre(ByVal sNif As String) As IDbCommand
		' Returns id, NIF and organism name for entities with this NIF that have an organism row
		' and do not appear as id_entidad in datos_entidades_delegadas, sorted by name. Example:
		' entities 10 and 11 share a NIF and 11 is delegated, so only 10 comes back.
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(346)

			lstrSql.Append("SELECT de.id_entidad , de.nif,do.nombre ")
			lstrSql.Append("FROM datos_entidades_entidades de, datos_entidades_organismos do ")
			lstrSql.Append(" WHERE ")
			lstrSql.Append(" de.nif = " & Database("DBCentral").QueryLiteral.FromString(sNif))
			lstrSql.Append(" and de.id_entidad=do.id_entidad ")
			lstrSql.Append(" and de.id_entidad not in ")
			lstrSql.Append(" (select id_entidad from datos_entidades_delegadas)")
			lstrSql.Append(" order by do.nombre ")

			dbCmdSelectEntidadesNifSinPadre = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdSelectEntidadesNifSinPadre Is Nothing Then
				dbCmdSelectEntidadesNifSinPadre.Dispose()
				dbCmdSelectEntidadesNifSinPadre = Nothing
			End If
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' OBTENER LA ENTIDAD QUE OSTENTA LA DELEGACION
	''' </summary>
	''' <param name="iIdEntidad">El identificador del sistema de la entidad</param>
	''' -----------------------------------------------------------------------------
	Friend Function dbCmdSelectEntidadPadre(ByVal iIdEntidad As Integer) As IDbCommand
		' Reads the delegation row for one entity, giving its id_entidad_padre. An empty result
		' means the entity is not delegated, which is exactly the set
		' dbCmdSelectEntidadesNifSinPadre keeps.
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(246)

			lstrSql.Append("SELECT id_entidad , id_entidad_padre")
			lstrSql.Append(" FROM datos_entidades_delegadas ")
			lstrSql.Append(" WHERE ")
			lstrSql.Append(" id_entidad= " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

			dbCmdSelectEntidadPadre = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdSelectEntidadPadre Is Nothing Then
				dbCmdSelectEntidadPadre.Dispose()
				dbCmdSelectEntidadPadre = Nothing
			End If
			LogServer.SaveErrorInLogFile(err)

			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function
	''' -----------------------------------------------------------------------------
	''' <summary>
	''' OBTENER LAS ENTIDADES QUE CORRESPONDEN A UN NIF
	''' </summary>
	''' <param name="sNif">identificador de la entidad</param>
	''' -----------------------------------------------------------------------------
	Public Function dbCmdSelectEntidadesNif(ByVal sNif As String) As IDbCommand
		' Unlike dbCmdSelectEntidadesNifSinPadre, there is no join and no delegation filter. Every
		' entity row with the NIF is returned, including ones without an organism row, in no set
		' order.
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(246)
			lstrSql.Append("SELECT de.id_entidad ")
			lstrSql.Append(",  de.nif ")

			lstrSql.Append("FROM datos_entidades_entidades de  ")
			lstrSql.Append("WHERE de.nif =" & Database("DBCentral").QueryLiteral.FromString(sNif))

			dbCmdSelectEntidadesNif = Database("DBCentral").NewCommand(lstrSql.ToString)

		Catch err As Exception
			If Not dbCmdSelectEntidadesNif Is Nothing Then
				dbCmdSelectEntidadesNif.Dispose()
				dbCmdSelectEntidadesNif = Nothing
			End If
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function
#Region " INSERTS "

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' DEVUEVE EL COMANDO PARA INSERTAR UNA ENTIDAD EN LA BD CENTRAL
	''' </summary>
	''' <returns>El comando para insertar una entidad.</returns>
	''' -----------------------------------------------------------------------------
	Public Function dbCmdInsertEntidades(ByVal iIdEntidad As Integer, ByVal iIdTipoEntidad As Integer, ByVal sNIF As String, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String, Optional ByVal sObservaciones As String = "") As IDbCommand
		' sAuditInsertInto and sAuditInsertValues are appended verbatim after the four fixed
		' columns and values. Because the fixed parts end without a comma, a non-empty fragment
		' must start with its own comma, and both fragments must add the same number of items.
		' Example: ", col_a" needs ", 'x'". With both empty, four columns meet four values.
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(112)
			lstrSql.Append("INSERT INTO datos_entidades_entidades (")
			lstrSql.Append("id_entidad, id_tipo_entidad, nif, observaciones ")
			lstrSql.Append(sAuditInsertInto)
			lstrSql.Append(" ) VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoEntidad) & " , " & Database("DBCentral").QueryLiteral.FromString(sNIF) & " ")
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
			lstrSql.Append(sAuditInsertValues & " ) ")
			dbCmdInsertEntidades = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdInsertEntidades Is Nothing Then dbCmdInsertEntidades.Dispose()
			dbCmdInsertEntidades = Nothing
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' DEVUEVE EL COMANDO PARA INSERTAR UNA PERSONA EN LA BD CENTRAL
	''' </summary>
	''' <returns>El comando para insertar una persona.</returns>
	''' -----------------------------------------------------------------------------
	Public Function dbCmdInsertPersonas(ByVal iIdPersona As Integer, ByVal iIdTipoPersona As Integer, ByVal sNombre As String, ByVal sPApellido As String, ByVal sSApellido As String, ByVal dtNacimiento As Date, ByVal sSexo As String, ByVal sAuditInsertInto As String, ByVal sAuditInsertValues As String) As IDbCommand
		' Uses the same audit-fragment contract as dbCmdInsertEntidades, here after seven fixed
		' columns. The birth date goes through FromDate, while the names and sexo go through
		' FromString.
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(272)
			lstrSql.Append("INSERT INTO datos_entidades_personas ( id_entidad , id_tipo_persona , ")
			lstrSql.Append("NOMBRE , apellido1 , apellido2 , fecha_nacimiento , sexo ")
			lstrSql.Append(sAuditInsertInto)
			lstrSql.Append(" ) VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdPersona) & " ")
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoPersona) & " , " & Database("DBCentral").QueryLiteral.FromString(sNombre) & " ")
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromString(sPApellido) & " , " & Database("DBCentral").QueryLiteral.FromString(sSApellido) & " ")
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromDate(dtNacimiento) & " , " & Database("DBCentral").QueryLiteral.FromString(sSexo) & " ")
			lstrSql.Append(sAuditInsertValues)
			' The closing parenthesis is appended separately so that the audit values, if any,
			' stay the last items in the VALUES list.
			lstrSql.Append(") ")
			dbCmdInsertPersonas = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdInsertPersonas Is Nothing Then dbCmdInsertPersonas.Dispose()
			dbCmdInsertPersonas = Nothing
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' DEVUEVE EL COMANDO PARA INSERTAR UN ORGANISMO EN LA BD CENTRAL
	''' </summary>
	''' <returns>El comando para insertar un organismo.</returns>
	''' -----------------------------------------------------------------------------
	Public Function dbCmdInsertOrganismos(ByVal iIdEntidad As Integer, ByVal sNombre As String, ByVal iTipoOrganismo As String, ByVal dtFechaInicial As String, ByVal dtFechaFinal As String, ByVal sUsuario As String) As IDbCommand
		' Uses an explicit seven-column list. fecha_final is written as a NULL literal, and
		' ultima_modificacion_fecha is taken from Now at build time.
		Dim lstrSql As StringBuilder

		Try
			lstrSql = New StringBuilder(250)
			lstrSql.Append("INSERT INTO datos_entidades_organismos ( id_entidad , nombre , id_tipo_organismo ")
			lstrSql.Append(", fecha_inicial , fecha_final , ultima_modificacion_fecha , ultima_modificacion_usuario ")
			lstrSql.Append(") VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & Database("DBCentral").QueryLiteral.FromString(sNombre) & " ")
			' CDate parses the start-date string with the current culture's rules. A string it
			' cannot parse throws here, lands in the catch and reaches the caller as
			' LogSavedException.
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iTipoOrganismo) & " , " & Database("DBCentral").QueryLiteral.FromDate(CDate(dtFechaInicial)) & " ")
			lstrSql.Append(", null , " & Database("DBCentral").QueryLiteral.FromDate(Now) & " ")
			lstrSql.Append(", " & Database("DBCentral").QueryLiteral.FromString(sUsuario) & " ) ")

			dbCmdInsertOrganismos = Database("DBCentral").NewCommand(lstrSql.ToString)
		Catch err As Exception
			If Not dbCmdInsertOrganismos Is Nothing Then
				dbCmdInsertOrganismos.Dispose()
				dbCmdInsertOrganismos = Nothing
			End If
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		Finally
			lstrSql = Nothing
		End Try
	End Function
#End Region

#Region "Domicilios"

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' DEVUELVE EL COMANDO PARA OBTENER LOS DOMICILIOS 
	''' DE UNA ENTIDAD
	''' </summary>
	''' <param name="iIdEntidad">Identificador de la entidad</param>
	''' <param name="iIdioma">Identificador del idioma</param>
	''' <returns>Devuelvo un IDbCommand</returns>
	''' -----------------------------------------------------------------------------
	Public Function dbCmdSelectDomicilios(ByVal iIdEntidad As Integer, ByVal iIdioma As Integer) As IDbCommand
		' SqlServer gets the T-SQL form using isnull, CASE and explicit joins; every other
		' provider gets the form using iif and comma joins. Both return the columns Calle, Cp,
		' Municipio, TD, Localidad, id_municipio and Id_Domicilio, so the caller can read either
		' result the same way.
		Try
			If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
				dbCmdSelectDomicilios = dbCmdSelectDomiciliosSqlServer(iIdEntidad, iIdioma)
			Else
				dbCmdSelectDomicilios = dbCmdSelectDomiciliosOleDB(iIdEntidad, iIdioma)
			End If

		Catch err As Exception
			' A failure inside either helper arrives here as a LogSavedException. That exception
			' is passed to SaveErrorInLogFile too, before a new LogSavedException is thrown.
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Obtener los organismos de acuerdo al tipo de organismos que se especifique.
	''' </summary>
	''' <param name="iIdTipoOrganismo">Tipo de organismo</param>
	''' <returns>Comando a ejecutar</returns>
	''' -----------------------------------------------------------------------------
	Public Function dbCmdSelectOrganismosSegunTipo(ByVal iIdTipoOrganismo As Constantes.TiposOrganismos) As IDbCommand
		' SELECT * returns every organism column, and FromNumber renders the enum as its numeric
		' value. With no ORDER BY, row order is up to the database. No command exists before
		' NewCommand returns, so there is nothing to dispose in the catch.
		Dim strSql As StringBuilder

		Try
			strSql = New StringBuilder(128)

			strSql.Append(" SELECT * ")
			strSql.Append(" FROM DATOS_ENTIDADES_Organismos ")
			strSql.Append(" WHERE id_tipo_organismo=" & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoOrganismo))

			dbCmdSelectOrganismosSegunTipo = Database("DBCentral").NewCommand(strSql.ToString)
		Catch err As Exception
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' DEVUELVE EL COMANDO PARA OBTENER LOS DOMICILIOS 
	''' DE UNA ENTIDAD
	''' </summary>
	''' <param name="iIdEntidad">Identificador de la entidad</param>
	''' <param name="iIdIdioma">Identificador del idioma</param>
	''' <returns>Devuelvo un IDbCommand</returns>
	''' -----------------------------------------------------------------------------
	Friend Function dbCmdSelectDomiciliosSqlServer(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer) As IDbCommand
		' Returns the addresses whose link row has Fecha_Final NULL for the given object id, with
		' municipality, locality and address-type names in language iIdIdioma. The inner joins
		' drop an address if any of those three names lacks a row in that language.
		Dim strSql As StringBuilder

		Try
			strSql = New StringBuilder(728)
			' In SQL Server, ', ' + NULL is NULL, so isnull turns a missing numero into '' and no
			' comma appears; the CASE also drops the comma when numero is blank. Example: calle
			' 'Mayor', numero '5', piso '2A' gives 'Mayor, 5 2A '; with piso NULL it gives 'Mayor,
			' 5 '. A trailing space is always added.
			strSql.Append("SELECT rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,''))+' ' AS Calle ")

			strSql.Append(", ded.codigo_postal AS Cp , tagi_mun.nombre AS Municipio ,tdi.nombre AS TD , ")
			strSql.Append(" tagi_loc.nombre AS Localidad,ded.id_municipio as id_municipio,deed.Id_Domicilio  ")
			strSql.Append("FROM DATOS_Domicilios AS ded INNER JOIN DATOS_Objetos_Domicilios AS deed ON ded.Id_Domicilio = deed.Id_Domicilio INNER JOIN ")
			strSql.Append("TIPOS_Areas_Geograficas_Idiomas AS tagi_mun ON ded.Id_Municipio = tagi_mun.Id_Area INNER JOIN ")
			strSql.Append("TIPOS_Areas_Geograficas_Idiomas AS tagi_loc ON ded.Id_Localidad = tagi_loc.Id_Area INNER JOIN ")
			strSql.Append("TIPOS_Domicilios_Idiomas AS tdi ON deed.Id_Tipo_Domicilio = tdi.Id_Tipo_Domicilio ")
			strSql.Append("WHERE deed.Fecha_Final IS NULL ")
			strSql.Append("AND deed.id_objeto_con_domicilio = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			strSql.Append("AND tagi_mun.id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
			strSql.Append("AND TAGI_LOC.ID_IDIOMA = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
			strSql.Append("AND tdi.id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")

			dbCmdSelectDomiciliosSqlServer = Database("DBCentral").NewCommand(strSql.ToString)

		Catch err As Exception
			If Not dbCmdSelectDomiciliosSqlServer Is Nothing Then dbCmdSelectDomiciliosSqlServer.Dispose()
			dbCmdSelectDomiciliosSqlServer = Nothing
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		Finally
			strSql = Nothing
		End Try
	End Function

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' DEVUELVE EL COMANDO PARA OBTENER LOS DOMICILIOS 
	''' DE UNA PERSONA / ENTIDAD
	''' </summary>
	''' <param name="iIdEntidad">Identificador de la entidad</param>
	''' <param name="iIdIdioma">Identificador del idioma</param>
	''' <returns>Devuelvo un IDbCommand</returns>
	''' -----------------------------------------------------------------------------
	Friend Function dbCmdSelectDomiciliosOleDB(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer) As IDbCommand
		Dim strSql As StringBuilder

		Try
			strSql = New StringBuilder(728)

			' Here the parts are joined by single spaces with no comma, and the separators stay
			' even when a part is missing. Example: 'Mayor', NULL, '2A' gives 'Mayor  2A' with two
			' spaces. The same row can therefore yield a different Calle text depending on the
			' provider.
			strSql.Append("SELECT  iif(isnull(ded.calle),'',ded.calle) + ' ' + iif(isnull(ded.numero),'', ded.numero) + ' ' + iif(isnull(ded.piso),'',ded.piso) AS Calle ")

			strSql.Append(", ded.codigo_postal AS Cp, tagi_mun.nombre AS Municipio,tdi.nombre AS TD , ")
			strSql.Append(" tagi_loc.nombre AS Localidad, ded.id_municipio as id_municipio, deed.Id_Domicilio ")
			' The comma-separated tables, with their join equalities in WHERE, give the same
			' inner-join filtering as the SqlServer version.
			strSql.Append("FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS ")
			strSql.Append("AS deed , tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")
			strSql.Append("AS tagi_loc , tipos_domicilios_idiomas AS tdi ")
			strSql.Append("WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS ")
			strSql.Append("NULL AND deed.id_objeto_con_domicilio = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			strSql.Append("AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
			strSql.Append("AND tagi_mun.id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " AND ")
			strSql.Append("TAGI_LOC.ID_IDIOMA = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " AND deed.id_tipo_domicilio ")
			strSql.Append("= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")

			dbCmdSelectDomiciliosOleDB = Database("DBCentral").NewCommand(strSql.ToString)
		Catch err As Exception
			If Not dbCmdSelectDomiciliosOleDB Is Nothing Then dbCmdSelectDomiciliosOleDB.Dispose()
			dbCmdSelectDomiciliosOleDB = Nothing
			LogServer.SaveErrorInLogFile(err)
			Throw New Generic.Log.LogSavedException()
		Finally
			strSql = Nothing
		End Try
	End Function

#End Region

End Module
