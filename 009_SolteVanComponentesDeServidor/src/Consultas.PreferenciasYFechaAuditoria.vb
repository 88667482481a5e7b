' Builds SQL commands against the "DBCentral" database without running them. The commands cover
' attribute/value rows in preferencias, modification-date stamps on entity tables, periods in
' DATOS_ENTIDADES_ObraOficial, address links and server configuration values. Each builder
' assembles the SQL text in a StringBuilder, turns values into literals with the database's
' QueryLiteral helpers (or ToString for some integers), and passes the text to NewCommand; the
' caller executes the returned IDbCommand and owns it. When something inside the Try fails, the
' builder disposes any command it already holds, records the error with SaveErrorInLogFile and
' throws LogSavedException instead of the original exception. Dates taken from Now are fixed when
' the command is built, not when it runs.
Imports System.Text
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log.Server

Partial Public Module Consultas

#Region "Data Access"

	''' <summary>
	''' Produces "Select * From &lt;table&gt; where &lt;filter&gt;". The table name and filter are
	''' inserted verbatim, so the caller must pass a complete, already formatted SQL condition. For
	''' example, ("preferencias", "atributo = 'X'") gives "Select * From preferencias where atributo
	''' = 'X' ". The table name and filter are also written to the log on failure.
	''' </summary>
	Friend Function dbCmdSelectGenerico(ByVal sNombreTabla As String, ByVal sFiltro As String) As IDbCommand

		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(300)
			sqlQry.Append("Select * From " & sNombreTabla & " ")
			' VB string comparison treats Nothing as equal to "", so both an empty and a Nothing
			' filter drop the WHERE clause and select every row of the table.
			If sFiltro <> "" Then sqlQry.Append("where " & sFiltro & " ")
			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			' The command is disposed before the exception leaves, so a half-built command is not
			' returned. Callers only ever receive LogSavedException; the original exception and
			' its arguments are recorded by SaveErrorInLogFile first.
			If cmd IsNot Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex, sNombreTabla, sFiltro)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Takes a full SQL statement and passes it to NewCommand unchanged; the StringBuilder only
	''' copies it. On failure the statement itself is logged.
	''' </summary>
	Friend Function dbCmdSelectGenerico(ByVal sConsulta As String) As IDbCommand

		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(300)
			sqlQry.Append(sConsulta)
			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex, sConsulta)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Selects codigo_delegacion for one delegation id. The id is rendered through FromNumber, so
	''' the WHERE clause holds a numeric literal.
	''' </summary>
	Public Function dbCmdSelectCodigoDelegacion(ByVal iIdEntidadDelegacion As Integer) As IDbCommand
		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(192)
			sqlQry.Append("SELECT codigo_delegacion ")
			sqlQry.Append("FROM datos_entidades_colegios_delegaciones ")
			sqlQry.Append("WHERE id_entidad_delegacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadDelegacion) & " ")

			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Reads the valor column of the preferencias rows whose atributo matches. The select, update,
	''' delete and insert builders below all key preferencias rows by atributo in the same way.
	''' </summary>
	Friend Function dbCmdSelectValorPreferencias(ByVal sAtributo As String) As IDbCommand
		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder
		Try

			sqlQry = New StringBuilder(331)
			sqlQry.Append("SELECT valor ")
			sqlQry.Append("FROM preferencias ")
			sqlQry.Append("WHERE atributo = " & Database.Item("DBCentral").QueryLiteral.FromString(sAtributo) & " ")
			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Overwrites valor for an existing atributo only. If no row matches, the update affects zero
	''' rows and nothing is created, so a new attribute must go through
	''' dbCmdInsertAtributoPreferencias.
	''' </summary>
	Friend Function dbCmdUpdateValorPreferencias(ByVal sAtributo As String, ByVal sValor As String) As IDbCommand
		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(331)
			sqlQry.Append("Update preferencias ")
			' No space is appended after the value literal; the next fragment starts with "
			' WHERE", which keeps the two clauses apart.
			sqlQry.Append("SET valor =" & Database.Item("DBCentral").QueryLiteral.FromString(sValor) & "")
			sqlQry.Append(" WHERE atributo = " & Database.Item("DBCentral").QueryLiteral.FromString(sAtributo) & " ")

			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Removes every preferencias row whose atributo matches, so duplicated attributes are all
	''' deleted together.
	''' </summary>
	Friend Function dbCmdDeleteAtributoPreferencias(ByVal sAtributo As String) As IDbCommand
		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder
			sqlQry.Append("DELETE FROM preferencias ")
			sqlQry.Append("WHERE atributo = " & Database.Item("DBCentral").QueryLiteral.FromString(sAtributo) & " ")
			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Returns id_entidad and nif for persons flagged as architect or employee (either flag = 1).
	''' The INNER JOIN drops entities that have no datos_entidades_personas row.
	''' </summary>
	Friend Function dbCmdSelectEntidadesPersonasOEmpleados() As IDbCommand
		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(333)
			sqlQry.Append("SELECT datos_entidades_entidades.id_entidad , datos_entidades_entidades.nif ")
			sqlQry.Append("FROM datos_entidades_entidades ")
			sqlQry.Append("INNER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
			sqlQry.Append("= datos_entidades_personas.id_entidad ")
			sqlQry.Append("WHERE ( ( datos_entidades_personas.esarquitecto = 1 ) OR ( datos_entidades_personas.esempleado ")
			sqlQry.Append("= 1 ) ) ")
			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Counts rows with the "DatosPropietarioCompletos" attribute. A result of 0 means the marker
	''' written by dbCmdInsertDatosInicialesPropietario is absent. COUNT(Valor) ignores rows whose
	''' Valor is NULL.
	''' </summary>
	Public Function dbCmdSelectDatosInicialesPropietario() As IDbCommand

		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(218)
			sSql.Append("SELECT Count(Valor) ")
			sSql.Append("FROM Preferencias ")
			sSql.Append("WHERE Atributo= " & Database.Item("DBCentral").QueryLiteral.FromString("DatosPropietarioCompletos"))
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Inserts the "DatosPropietarioCompletos" marker with Valor written as the bare number 1, not
	''' through FromString. Running it again inserts another row; checking
	''' dbCmdSelectDatosInicialesPropietario first avoids that.
	''' </summary>
	Friend Function dbCmdInsertDatosInicialesPropietario() As IDbCommand
		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(218)
			sSql.Append("INSERT INTO Preferencias(Atributo,Valor")
			sSql.Append(") VALUES (")
			sSql.Append(Database.Item("DBCentral").QueryLiteral.FromString("DatosPropietarioCompletos") & ",1)")
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Generic insert into preferencias. Both the name and the value go through FromString, so the
	''' value is stored from a string literal even if it looks numeric.
	''' </summary>
	Public Function dbCmdInsertAtributoPreferencias(ByVal sNombreAtributo As String, ByVal sValue As String) As IDbCommand
		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(218)
			sSql.Append("INSERT INTO Preferencias(Atributo,Valor")
			sSql.Append(") VALUES (")
			sSql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sNombreAtributo) & "," &
						Database.Item("DBCentral").QueryLiteral.FromString(sValue) & " ) ")
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Stamps ultima_modificacion_fecha on one datos_entidades_entidades row. The three builders
	''' below repeat this shape for organisms, persons and encargantes.
	''' </summary>
	Friend Function dbCmdUpdateEntidadFechaAuditoria(ByVal iIdEntidad As Integer) As IDbCommand

		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(187)
			sqlQry.Append("UPDATE datos_entidades_entidades SET  ")
			' Now is read while the SQL is built, so a command kept and executed later records the
			' build time.
			sqlQry.Append(" ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
			sqlQry.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Same stamp as dbCmdUpdateEntidadFechaAuditoria, applied to datos_entidades_organismos by
	''' id_entidad.
	''' </summary>
	Friend Function dbCmdUpdateEntidadOrganismoFechaAuditoria(ByVal iIdEntidad As Integer) As IDbCommand

		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(187)
			sqlQry.Append("UPDATE datos_entidades_organismos SET  ")
			sqlQry.Append(" ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
			sqlQry.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Same stamp, applied to datos_entidades_personas by id_entidad.
	''' </summary>
	Friend Function dbCmdUpdateEntidadPersonaFechaAuditoria(ByVal iIdEntidad As Integer) As IDbCommand

		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(187)
			sqlQry.Append("UPDATE datos_entidades_personas SET  ")
			sqlQry.Append(" ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
			sqlQry.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' The parameter is matched against id_encargante, not id_entidad, so callers must pass the
	''' encargante key here.
	''' </summary>
	Friend Function dbCmdUpdateEncarganteFechaAuditoria(ByVal iIdEntidad As Integer) As IDbCommand

		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder

		Try
			sqlQry = New StringBuilder(187)
			sqlQry.Append("UPDATE encargantes SET  ")
			sqlQry.Append(" ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
			sqlQry.Append("WHERE id_encargante = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Maps an area id to the id_entidad_ayuntamiento of the matching town-hall rows. The Integer
	''' is appended with ToString, which renders digits with an optional leading minus sign.
	''' </summary>
	Public Function dbCmdSelectIdEntidadFromIdAreaDeMunicipio(ByVal iIdArea As Integer) As IDbCommand
		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(218)
			sSql.Append("SELECT id_entidad_ayuntamiento ")
			sSql.Append("FROM DATOS_ENTIDADES_Ayuntamientos ")
			sSql.Append("WHERE id_area= " & iIdArea.ToString)
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Lists ObraOficial entries with the entity's NIF, a display name, the period dates and the
	''' organism type description. bVigente chooses open or closed periods. iIdEntidad = -1 means
	''' all entities; any other value restricts the list to that entity.
	''' </summary>
	Public Function dbCmdSelectEntidadesObraOficial(ByVal bVigente As Boolean, ByVal iIdEntidad As Integer) As IDbCommand
		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(218)
			' The COALESCE gives the organism's name when the organism side of the join supplies
			' one; otherwise it gives the person's Nombre, Apellido1 and Apellido2 joined with
			' single spaces.
			sSql.Append(" SELECT     DATOS_ENTIDADES_ObraOficial.Id_Entidad, DATOS_ENTIDADES_Entidades.NIF, COALESCE (DATOS_ENTIDADES_Organismos.Nombre,  ")
			sSql.Append(" DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2) AS Entidad,  ")
			sSql.Append(" DATOS_ENTIDADES_ObraOficial.Fecha_Inicial , DATOS_ENTIDADES_ObraOficial.Fecha_Final,  ")
			sSql.Append(" TIPOS_Organismos.descripcion ")
			sSql.Append(" FROM TIPOS_Organismos INNER JOIN ")
			sSql.Append(" DATOS_ENTIDADES_Organismos ON  ")
			' The core is Entidades INNER JOIN ObraOficial. The RIGHT OUTER JOIN keeps every core
			' row even without an organism, and the LEFT OUTER JOIN to Personas keeps rows without
			' a person. Because TIPOS_Organismos is INNER-joined to Organismos, an organism
			' without a matching type contributes nothing, and its name and description come out
			' NULL.
			sSql.Append(" TIPOS_Organismos.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo RIGHT OUTER JOIN ")
			sSql.Append(" DATOS_ENTIDADES_Entidades INNER JOIN ")
			sSql.Append(" DATOS_ENTIDADES_ObraOficial ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_ObraOficial.Id_Entidad ON  ")
			sSql.Append(" DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
			sSql.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
			' True selects current periods (Fecha_Final IS NULL); False selects finished ones.
			If bVigente Then
				sSql.Append(" WHERE DATOS_ENTIDADES_ObraOficial.Fecha_FINAL IS  NULL  ")
			Else
				sSql.Append(" WHERE DATOS_ENTIDADES_ObraOficial.Fecha_FINAL IS NOT NULL  ")
			End If

			' Example: bVigente True and iIdEntidad 25 end the query with "WHERE ... Fecha_FINAL
			' IS NULL AND DATOS_ENTIDADES_ObraOficial.id_entidad = 25"; with -1 the AND part is
			' omitted.
			If Not iIdEntidad = -1 Then
				sSql.Append(" AND DATOS_ENTIDADES_ObraOficial.id_entidad =  " & iIdEntidad.ToString & "")
			End If

			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Sets Fecha_Final on every ObraOficial row of the entity. The WHERE clause filters only on
	''' id_entidad, so rows already closed get the new date too.
	''' </summary>
	Friend Function dbCmdUpdateEntidadesObraOficial(ByVal iIdEntidad As Integer, ByVal dtFechaFin As Date) As IDbCommand
		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(218)
			sSql.Append(" UPDATE DATOS_ENTIDADES_ObraOficial SET Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFin) & " ")
			sSql.Append(" WHERE DATOS_ENTIDADES_ObraOficial.id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Opens a period with Fecha_Inicial and audit values, stamping the modification date with Now
	''' at build time. Fecha_Final is not listed, so the row takes the column's default value.
	''' </summary>
	Friend Function dbCmdInsertEntidadesObraOficial(ByVal iIdEntidad As Integer, ByVal dtFechaInicial As Date, ByVal sUsuario As String) As IDbCommand
		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(218)
			sSql.Append(" INSERT INTO DATOS_ENTIDADES_ObraOficial ")
			sSql.Append(" (id_entidad, Fecha_Inicial,  ultima_modificacion_fecha, ultima_modificacion_usuario) ")
			sSql.Append(" values (")
			' The id is appended with ToString rather than FromNumber; the empty strings on either
			' side add nothing.
			sSql.Append("" & iIdEntidad.ToString & "")
			sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
			sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now))
			sSql.Append("," & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario))
			sSql.Append(")")
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Soft-closes or reopens the link between an object and an address in
	''' Datos_Objetos_Domicilios; the row itself is never deleted. The ids arrive as strings and are
	''' converted with Val.
	''' </summary>
	Friend Function dbCmdUpdateFechaFinalDomicilio(ByVal iIdDomicilio As String, ByVal iIdObjetoDomicilio As String, ByVal oAuditValues() As Object, ByVal bEliminar As Boolean) As IDbCommand
		Dim cmd As IDbCommand
		Dim sqlQry As StringBuilder
		Dim sUpdateAuditFields As String = ""

		Try
			' The audit fragment is only built when audit columns exist; otherwise an empty string
			' is appended. It follows the SET list directly, so it must begin with its own
			' separator.
			If IsAuditColumnsPresent() Then
				sUpdateAuditFields = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
			End If

			sqlQry = New StringBuilder(250)
			sqlQry.Append("UPDATE Datos_Objetos_Domicilios SET ")
			' bEliminar True closes the link with the current time. False clears Fecha_Final and
			' also resets mandarfactura to 0, so a reopened address is not marked for invoices.
			If bEliminar Then
				sqlQry.Append("Fecha_Final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
			Else
				sqlQry.Append("Fecha_Final = null ")
				sqlQry.Append(", mandarfactura=0 ")
			End If

			sqlQry.Append(sUpdateAuditFields)
			' Val reads the leading numeric part of the string, so "12abc" becomes 12, and "" or
			' non-numeric text becomes 0. An id of 0 then matches only a row whose id is 0.
			sqlQry.Append(" WHERE Id_Objeto_Con_Domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(Val(iIdObjetoDomicilio)))
			sqlQry.Append(" AND Id_Domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(Val(iIdDomicilio)))
			cmd = Database.Item("DBCentral").NewCommand(sqlQry.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sqlQry = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Partial update of one datos_domicilios row. id_localidad is always set first so that every
	''' optional column can start with a comma. Each string column is written only when its argument
	''' is not Nothing. id_municipio is written only when it is greater than 0.
	''' </summary>
	Friend Function dbCmdUpdateDatosDomicilios(ByVal iIdDomicilio As Integer, ByVal sCalle As String, ByVal sNumero As String,
											   ByVal sPiso As String, ByVal iIdMunicipio As Integer,
											   ByVal iIdLocalidad As Number, ByVal sCodigoPostal As String, ByVal sAlias As String, ByVal sAuditUpdateString As String) As IDbCommand

		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(662)
			sSql.Append("UPDATE datos_domicilios SET   " &
						"id_localidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdLocalidad) & " ")

			' IsNot Nothing is a reference test, so "" still passes and clears the column, while
			' Nothing leaves the column untouched.
			If sCalle IsNot Nothing Then
				sSql.Append(",calle = " & Database.Item("DBCentral").QueryLiteral.FromString(sCalle) & " ")
			End If
			If sNumero IsNot Nothing Then
				sSql.Append(", numero = " & Database.Item("DBCentral").QueryLiteral.FromString(sNumero) & " ")
			End If
			If sPiso IsNot Nothing Then
				sSql.Append(", piso = " & Database.Item("DBCentral").QueryLiteral.FromString(sPiso) & " ")
			End If
			If iIdMunicipio > 0 Then sSql.Append(", id_municipio = " & iIdMunicipio.ToString & " ")
			If sCodigoPostal IsNot Nothing Then
				sSql.Append(", codigo_postal = " & Database.Item("DBCentral").QueryLiteral.FromString(sCodigoPostal) & " ")
			End If

			If sAlias IsNot Nothing Then
				sSql.Append(", Alias = " & Database.Item("DBCentral").QueryLiteral.FromString(sAlias) & " ")
			End If

			' sAuditUpdateString is inserted verbatim right before "WHERE". It must start with a
			' comma when non-empty and end with whitespace. Example: only sCalle set, empty audit
			' string → "UPDATE datos_domicilios SET id_localidad = <n> ,calle = <lit> WHERE (
			' id_domicilio = <id> ) ".
			sSql.Append(sAuditUpdateString)
			sSql.Append("WHERE ( id_domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & " ")
			sSql.Append(") ")
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Overload without an alias. It passes Nothing for sAlias, so the Alias column is never
	''' changed through this path.
	''' </summary>
	Friend Function dbCmdUpdateDatosDomicilios(ByVal iIdDomicilio As Integer, ByVal sCalle As String, ByVal sNumero As String,
											   ByVal sPiso As String, ByVal iIdMunicipio As Integer,
											   ByVal iIdLocalidad As Number, ByVal sCodigoPostal As String, ByVal sAuditUpdateString As String) As IDbCommand
		Try
			Return dbCmdUpdateDatosDomicilios(iIdDomicilio, sCalle, sNumero, sPiso, iIdMunicipio, iIdLocalidad, sCodigoPostal, Nothing, sAuditUpdateString)
		Catch ex As Exception
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally

		End Try
	End Function

	''' <summary>
	''' Changes the address type and the invoice flag only on links that are still active
	''' (fecha_final IS NULL). Links closed by dbCmdUpdateFechaFinalDomicilio are left as they are.
	''' </summary>
	Friend Function dbCmdUpdateDatosObjetosDomicilios(ByVal iIdEntidad As Integer, ByVal iIdDomicilio As Integer,
													  ByVal iIdTipoDomicilio As Integer, ByVal iMandarFactura As Integer, ByVal sAuditUpdateString As String) As IDbCommand

		Dim cmd As IDbCommand
		Dim sSql As StringBuilder

		Try
			sSql = New StringBuilder(518)
			sSql.Append("UPDATE datos_objetos_domicilios " &
						"Set Id_Tipo_Domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDomicilio) &
						" , mandarfactura = ")
			' mandarfactura is written as a string literal: the Integer is turned into text with
			' CStr and then quoted by FromString, so 1 is sent as the literal for "1".
			sSql.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(iMandarFactura)) & " ")

			sSql.Append(sAuditUpdateString)
			sSql.Append("WHERE ( id_objeto_con_domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			sSql.Append(") And ( id_domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDomicilio) & " ")
			sSql.Append(") And ( fecha_final Is NULL ) ")
			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)

		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

	''' <summary>
	''' Updates the valor of one configuracion_servidor row. The Byte key limits id_clave to 0–255,
	''' and the value is always written as a string literal.
	''' </summary>
	Friend Function dbCmdUpdateValorConfiguracionServidor(ByVal iIdClave As Byte, ByVal sValor As String, ByVal oAuditValues() As Object) As IDbCommand
		Dim cmd As IDbCommand
		Dim sSql As StringBuilder
		Dim sUpdateAuditFields As String = ""


		Try
			If IsAuditColumnsPresent() Then
				sUpdateAuditFields = GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
			End If

			sSql = New StringBuilder(251)
			sSql.Append("UPDATE configuracion_servidor Set Valor = ")
			sSql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sValor))
			' Unlike dbCmdUpdateFechaFinalDomicilio, a space is placed before the audit fragment,
			' and another is appended before WHERE; the fragment still needs its own leading
			' comma.
			sSql.Append(" " & sUpdateAuditFields)
			sSql.Append(" ")
			sSql.Append("WHERE id_clave = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdClave))

			cmd = Database.Item("DBCentral").NewCommand(sSql.ToString)
		Catch ex As Exception
			If Not cmd Is Nothing Then
				cmd.Dispose()
				cmd = Nothing
			End If
			SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSql = Nothing
		End Try
		Return cmd
	End Function

#End Region

End Module
