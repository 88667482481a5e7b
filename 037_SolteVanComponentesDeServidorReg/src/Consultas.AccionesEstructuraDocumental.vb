' Builds IDbCommand objects against the "DBCentral" database for three jobs: reading and deleting
' action rows of document structures, reading their temporal phases and versions, and loading a
' document's structure tree with its files. Each builder assembles SQL text in a StringBuilder and
' returns the command for the caller to run. Numeric parameters are embedded through the
' connection's QueryLiteral.FromNumber, and id lists go through ComprobarListaIds. On any failure
' a builder logs the exception with LogServer and throws LogSavedException instead, so callers see
' that type rather than the original error. The four delete-by-document entry points choose a
' SqlServer or OleDb builder from the current provider.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Psdc

Partial Public Module Consultas

	''' <summary>
	''' Builds a delete of the action rows of one structure and one action type whose Id_accion is
	''' negative; rows with zero or positive ids stay. Example: structure 40 and type 2 give "where
	''' Id_estructura = 40 and Id_tipo_accion = 2 and Id_accion&lt;0", with both integers formatted
	''' by DBCentral's QueryLiteral.FromNumber.
	''' </summary>
	Friend Function dbCmdDeleteAccionesNegativasEstructuraDocumental(ByVal iIdEstructura As Integer, ByVal iIdTipoAccion As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try
			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" delete from Tp_Acciones_Estructura_Documental  ")
			sbSql.Append(" where Id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
			sbSql.Append(" and Id_tipo_accion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAccion) & " ")
			sbSql.Append(" and Id_accion<0 ")
			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
		Catch ex As Exception
			' oCmd is only assigned by the last statement of the Try, so on failure it is normally
			' still Nothing; the check disposes it only if a command was actually created.
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If

			' The original exception goes to the log file and is replaced by LogSavedException, so
			' callers must catch that type and look in the log for the cause.
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function
	''' <summary>
	''' Same negative-id delete as dbCmdDeleteAccionesNegativasEstructuraDocumental, but keyed on
	''' Id_estructura_anterior, so it removes the negative-id actions in which the given structure
	''' is the previous one rather than the current one.
	''' </summary>
	Friend Function dbCmdDeleteAccionesNegativasEstructuraDocumentalAnterior(ByVal iIdEstructuraAnterior As Integer, ByVal iIdTipoAccion As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try
			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" delete from Tp_Acciones_Estructura_Documental  ")
			sbSql.Append(" where Id_estructura_anterior = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraAnterior) & " ")
			sbSql.Append(" and Id_tipo_accion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAccion) & " ")
			sbSql.Append(" and Id_accion <0 ")
			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function
	''' <summary>
	''' Selects every column of the action rows whose current structure is iIdEstructura.
	''' </summary>
	Friend Function dbCmdSelectAccionesEstructuraDocumental(ByVal iIdEstructura As Integer, ByVal iIdTipoAccion As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try
			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" select * from Tp_Acciones_Estructura_Documental  ")
			sbSql.Append(" where Id_estructura = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructura) & " ")
			' The action-type condition is appended only when iIdTipoAccion is -1, and then it
			' matches Id_tipo_accion = -1; for any other value the query returns actions of all
			' types for the structure.
			If iIdTipoAccion = -1 Then
				sbSql.Append(" and Id_tipo_accion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAccion) & " ")
			End If

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function

	''' <summary>
	''' Returns the distinct previous structures of the actions of any structure in sIdsEstructuras,
	''' with their Titulo renamed Titulo_Anterior. The inner join drops actions whose previous
	''' structure has no Estructura_Documental row.
	''' </summary>
	Friend Function dbCmdSelectEstructurasAnterioresDeEstructurasDocumentales(ByVal sIdsEstructuras As String, ByVal iIdTipoAccion As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try
			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" select distinct Tp_Acciones_Estructura_Documental.Id_Estructura_Anterior,Titulo as Titulo_Anterior from Tp_Acciones_Estructura_Documental  ")
			sbSql.Append(" INNER JOIN Estructura_Documental On  Tp_Acciones_Estructura_Documental.Id_Estructura_Anterior=Estructura_Documental.Id_Estructura ")
			' ComprobarListaIds only validates the text and returns it unchanged, and here it is
			' wrapped in parentheses, so the list is expected as bare comma-separated ids such as
			' "12,15,20". A validation failure reaches the caller as LogSavedException through the
			' Catch.
			sbSql.Append(" WHERE Tp_Acciones_Estructura_Documental.Id_estructura in (" & ComprobarListaIds(sIdsEstructuras).ToString() & ") ")
			' Same -1 rule for the action type as in dbCmdSelectAccionesEstructuraDocumental.
			If iIdTipoAccion = -1 Then
				sbSql.Append(" and Id_tipo_accion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAccion) & " ")
			End If

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function

	''' <summary>
	''' Counterpart of dbCmdSelectAccionesEstructuraDocumental filtered on Id_estructura_anterior,
	''' with the same -1 rule for the action type.
	''' </summary>
	Friend Function dbCmdSelectAccionesEstructuraDocumentalAnterior(ByVal iIdEstructuraAnterior As Integer, ByVal iIdTipoAccion As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try
			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" select * from Tp_Acciones_Estructura_Documental  ")
			sbSql.Append(" where Id_estructura_anterior = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstructuraAnterior) & " ")
			If iIdTipoAccion = -1 Then
				sbSql.Append(" and Id_tipo_accion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoAccion) & " ")
			End If

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function


	''' <summary>
	''' Lists the open actions (fecha_final null) of structures recorded in
	''' Tp_Estructura_Documental_Histo_Retenciones for the given new delivery. The join uses the
	''' action's current structure, and each row carries the id that structure takes in the new
	''' delivery; history rows where that id is null are excluded.
	''' </summary>
	Friend Function dbCmdSelectAccionesIdsEstructurasEnNuevaEntrega(ByVal iIdEstructuraEntrega As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try

			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" select Tp_Acciones_Estructura_Documental.id_accion, Tp_Acciones_Estructura_Documental.id_estructura,Tp_Acciones_Estructura_Documental.id_estructura_anterior, ")
			sbSql.Append(" Tp_Acciones_Estructura_Documental.id_tipo_accion, Tp_Estructura_Documental_Histo_Retenciones.id_estructura_en_nueva_entrega ")
			sbSql.Append(" from Tp_Acciones_Estructura_Documental INNER JOIN Tp_Estructura_Documental_Histo_Retenciones  ")
			sbSql.Append(" ON Tp_Acciones_Estructura_Documental.id_estructura=Tp_Estructura_Documental_Histo_Retenciones.Id_estructura  ")
			sbSql.Append(" where Tp_Estructura_Documental_Histo_Retenciones.Id_estructura_nueva_entrega=  " & iIdEstructuraEntrega.ToString() & "")
			sbSql.Append(" and Tp_Estructura_Documental_Histo_Retenciones.id_estructura_en_nueva_entrega is not null ")
			sbSql.Append(" and Tp_Acciones_Estructura_Documental.fecha_final is Null ")

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function

	''' <summary>
	''' Same listing keyed on the action's previous structure: open actions whose
	''' Id_estructura_anterior was kept in the given new delivery, with the id it takes there.
	''' DISTINCT collapses repeats from several history rows. Unlike the previous builder, rows with
	''' a null id_estructura_en_nueva_entrega are not filtered out.
	''' </summary>
	Friend Function dbCmdSelectAccionesIdsEstructurasAnterioresEnNuevaEntrega(ByVal iIdEstructuraEntrega As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try

			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" select distinct Tp_Acciones_Estructura_Documental.id_accion, Tp_Acciones_Estructura_Documental.id_estructura,Tp_Acciones_Estructura_Documental.id_estructura_anterior, ")
			sbSql.Append(" Tp_Acciones_Estructura_Documental.id_tipo_accion, Tp_Estructura_Documental_Histo_Retenciones.id_estructura_en_nueva_entrega ")
			sbSql.Append(" from Tp_Acciones_Estructura_Documental INNER JOIN Tp_Estructura_Documental_Histo_Retenciones  ")
			sbSql.Append(" ON Tp_Acciones_Estructura_Documental.id_estructura_anterior=Tp_Estructura_Documental_Histo_Retenciones.Id_estructura  ")
			sbSql.Append(" where Tp_Estructura_Documental_Histo_Retenciones.Id_estructura_nueva_entrega=  " & iIdEstructuraEntrega.ToString() & "")
			sbSql.Append(" and Tp_Acciones_Estructura_Documental.fecha_final is Null ")

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function

	''' <summary>
	''' Lists the open phases (fecha_final null) whose parent structure appears in the retention
	''' history of the given new delivery, with the parent's id in that delivery. DISTINCT removes
	''' repeats when a parent has several history rows.
	''' </summary>
	Friend Function dbCmdSelectFasesTemporalesIdsEstructurasEnNuevaEntrega(ByVal iIdEstructuraEntrega As Integer) As IDbCommand

		Dim oCmd As IDbCommand
		Dim sbSql As Text.stringBuilder

		Try

			sbSql = New Text.stringBuilder(300)

			sbSql.Append(" select distinct Tp_Fases_Estructura_Documental.id_fase,Tp_Fases_Estructura_Documental.id_estructura_padre, Tp_Estructura_Documental_Histo_Retenciones.id_estructura_en_nueva_entrega ")
			sbSql.Append(" from Tp_Fases_Estructura_Documental INNER JOIN Tp_Estructura_Documental_Histo_Retenciones  ")
			sbSql.Append(" ON Tp_Fases_Estructura_Documental.id_estructura_padre=Tp_Estructura_Documental_Histo_Retenciones.Id_estructura  ")
			sbSql.Append(" where Tp_Estructura_Documental_Histo_Retenciones.Id_estructura_nueva_entrega=  " & iIdEstructuraEntrega.ToString() & "")
			sbSql.Append(" and Tp_Fases_Estructura_Documental.fecha_final is null ")

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose() : oCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd
	End Function


	''' <summary>
	''' Loads every Estructura_Documental row of one document within one expediente, flattened with
	''' several related sets of data. These are its document and expediente, the document it was
	''' copied from (through Id_Estructura_Original), its group-and-documentation settings, its
	''' action types, and its files with their protection. The ORDER BY on Id_Estructura_Padre then
	''' Orden puts siblings together in their display order for callers that walk the tree.
	''' </summary>
	Friend Function dbCmdSelectArchivosParaCompendiar(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

		Dim sbSql As Text.StringBuilder
		Dim oCmd As IDbCommand

		Try
			sbSql = New Text.StringBuilder
			sbSql.Append("SELECT Expedientes.Id_Expediente, Expedientes.Expediente_Codigo, Estructura_Documental.Id_Documento, Documentos.Id_Tipo_Documento_Titulo, ")
			sbSql.Append("Documentos.Titulo, Documentos.Fecha_Entrada, Documentos.Fecha_Visado, Estructura_Documental.Id_Estructura, ")
			sbSql.Append("Estructura_Documental.Fecha_Final, Estructura_Documental.Id_Tipo_Estructura, Estructura_Documental.Id_Estructura_Padre, ")
			sbSql.Append("Estructura_Documental.Titulo AS Nombre_Carpeta, Estructura_Documental.Importada_Version_Procedencia, ")
			sbSql.Append("Estructura_Documental.Id_Estructura_Original, Archivos.Id_Archivo, Estructura_Documental.Titulo AS Nombre_Archivo, Estructura_Documental.Orden, ")
			sbSql.Append("Archivos.Ruta, Archivos.Id_Estatus_Verificado, Estructura_Documental.Id_Documentacion, Archivos_Proteccion.Proteccion, Archivos_Proteccion.CVE, ")
			sbSql.Append("Archivos_Proteccion.Fecha_CVE, TP_Acciones_Estructura_Documental.Id_Tipo_Accion, ")
			sbSql.Append("Expedientes_1.Expediente_Codigo AS Expediente_Codigo_Original, Documentos_1.Id_Documento AS Id_Documento_Original, ")
			sbSql.Append("Archivos_Proteccion.Fecha_CVE, TP_Acciones_Estructura_Documental.Id_Tipo_Accion, Documentos_1.Fecha_Visado AS Fecha_Visado_Original, ")
			sbSql.Append("Tipos_Grupos_Documentales_Documentacion.Id_Tipo_Sello, Estructura_Documental.Id_Grupo_Documental, TIPOS_Grupos_Documentales_Documentacion.Mostrar_En_Certificado ")
			' The outer joins keep structures that have no original, no group settings, no action
			' and no file; those columns come back as DBNull. Actions and file links are both
			' joined one-to-many, so a structure with two action rows and three file links yields
			' six rows.
			sbSql.Append("FROM Documentos AS Documentos_1 INNER JOIN ")
			sbSql.Append("Expedientes AS Expedientes_1 ON Documentos_1.Id_Expediente = Expedientes_1.Id_Expediente LEFT OUTER JOIN ")
			sbSql.Append("Estructura_Documental AS Estructura_Documental_1 ON Documentos_1.Id_Documento = Estructura_Documental_1.Id_Documento AND ")
			sbSql.Append("Documentos_1.Id_Expediente = Estructura_Documental_1.Id_Expediente RIGHT OUTER JOIN ")
			sbSql.Append("Estructura_Documental LEFT OUTER JOIN Estructura_Documental AS Estructura_Documental_Padre ON Estructura_Documental.Id_Estructura_Padre = Estructura_Documental_Padre.Id_Estructura ")
			sbSql.Append("INNER JOIN Expedientes INNER JOIN Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente ON Estructura_Documental.Id_Expediente = Documentos.Id_Expediente AND ")
			sbSql.Append(" Estructura_Documental.Id_Documento = Documentos.Id_Documento LEFT OUTER JOIN TIPOS_Grupos_Documentales_Documentacion ON ")
			sbSql.Append("Estructura_Documental.Id_Grupo_documental = TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental AND ")
			sbSql.Append("Estructura_Documental.Id_Documentacion = TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion ON ")
			sbSql.Append("Estructura_Documental_1.Id_Estructura = Estructura_Documental.Id_Estructura_Original LEFT OUTER JOIN ")
			sbSql.Append("TP_Acciones_Estructura_Documental ON Estructura_Documental.Id_Estructura = TP_Acciones_Estructura_Documental.Id_Estructura LEFT OUTER JOIN ")
			sbSql.Append("Estructura_Documental_Archivos INNER JOIN ")
			sbSql.Append("Archivos ON Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo ON ")
			sbSql.Append("Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura LEFT OUTER JOIN ")
			sbSql.Append("Archivos_Proteccion ON Archivos.Id_Archivo = Archivos_Proteccion.Id_Archivo ")
			' Both filters use DBCentral's QueryLiteral formatting. Id_Documento is tested on
			' Estructura_Documental, and Documentos is matched to it on both Id_Expediente and
			' Id_Documento.
			sbSql.Append("WHERE Expedientes.Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
			sbSql.Append(" AND Estructura_Documental.Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
			sbSql.Append(" ORDER BY Estructura_Documental.Id_Estructura_Padre")
			sbSql.Append(", Estructura_Documental.orden ")

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose()
			End If
			oCmd = Nothing
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd

	End Function

	''' <summary>
	''' Reads the language-specific row of one document group and documentation pair for language
	''' iIdIdioma. All three keys must match, so a pair with no row for that language returns an
	''' empty result.
	''' </summary>
	Friend Function dbCmdSelectDatosGrupoDocumentalDocumentacion(ByVal iIdGrupoDocumental As Integer, ByVal iIdDocumentacion As Integer, ByVal iIdIdioma As Integer) As IDbCommand

		Dim sbSql As Text.StringBuilder
		Dim oCmd As IDbCommand

		Try
			sbSql = New Text.StringBuilder

			sbSql.Append(" select * ")
			sbSql.Append(" from TIPOS_Grupos_Documentales_Documentacion_Idiomas ")
			sbSql.Append(" where Id_Grupo_Documental = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdGrupoDocumental))
			sbSql.Append(" and Id_Documentacion = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentacion))
			sbSql.Append(" and Id_Idioma = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdioma))

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose()
			End If
			oCmd = Nothing
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd

	End Function


	''' <summary>
	''' Overload of dbCmdSelectArchivosParaCompendiar that loads the children of several parent
	''' structures at once instead of one document. It returns the same columns minus the
	''' group-and-documentation fields and keeps the same parent-then-Orden ordering.
	''' </summary>
	Friend Function dbCmdSelectArchivosParaCompendiar(ByVal sIdsEstructurasPadre As String) As IDbCommand

		Dim sbSql As Text.StringBuilder
		Dim oCmd As IDbCommand

		Try
			sbSql = New Text.StringBuilder
			sbSql.Append("SELECT Expedientes.Id_Expediente, Expedientes.Expediente_Codigo, Estructura_Documental.Id_Documento, Documentos.Id_Tipo_Documento_Titulo, ")
			sbSql.Append("Documentos.Titulo, Documentos.Fecha_Entrada, Documentos.Fecha_Visado, Estructura_Documental.Id_Estructura, ")
			sbSql.Append("Estructura_Documental.Fecha_Final, Estructura_Documental.Id_Tipo_Estructura, Estructura_Documental.Id_Estructura_Padre, ")
			sbSql.Append("Estructura_Documental.Titulo AS Nombre_Carpeta, Estructura_Documental.Importada_Version_Procedencia, ")
			sbSql.Append("Estructura_Documental.Id_Estructura_Original, Archivos.Id_Archivo, Estructura_Documental.Titulo AS Nombre_Archivo, Estructura_Documental.Orden, ")
			sbSql.Append("Archivos.Ruta, Archivos.Id_Estatus_Verificado, Estructura_Documental.Id_Documentacion, Archivos_Proteccion.Proteccion, Archivos_Proteccion.CVE, ")
			sbSql.Append("Archivos_Proteccion.Fecha_CVE, TP_Acciones_Estructura_Documental.Id_Tipo_Accion, ")
			sbSql.Append("Expedientes_1.Expediente_Codigo AS Expediente_Codigo_Original, Documentos_1.Id_Documento AS Id_Documento_Original, ")
			sbSql.Append("Archivos_Proteccion.Fecha_CVE, TP_Acciones_Estructura_Documental.Id_Tipo_Accion, Documentos_1.Fecha_Visado AS Fecha_Visado_Original ")
			sbSql.Append("FROM Documentos AS Documentos_1 INNER JOIN ")
			sbSql.Append("Expedientes AS Expedientes_1 ON Documentos_1.Id_Expediente = Expedientes_1.Id_Expediente LEFT OUTER JOIN ")
			sbSql.Append("Estructura_Documental AS Estructura_Documental_1 ON Documentos_1.Id_Documento = Estructura_Documental_1.Id_Documento AND ")
			sbSql.Append("Documentos_1.Id_Expediente = Estructura_Documental_1.Id_Expediente RIGHT OUTER JOIN ")
			sbSql.Append("Estructura_Documental INNER JOIN Expedientes INNER JOIN ")
			sbSql.Append("Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente ON Estructura_Documental.Id_Expediente = Documentos.Id_Expediente AND ")
			sbSql.Append("Estructura_Documental.Id_Documento = Documentos.Id_Documento ON ")
			sbSql.Append("Estructura_Documental_1.Id_Estructura = Estructura_Documental.Id_Estructura_Original LEFT OUTER JOIN ")
			sbSql.Append("TP_Acciones_Estructura_Documental ON Estructura_Documental.Id_Estructura = TP_Acciones_Estructura_Documental.Id_Estructura LEFT OUTER JOIN ")
			sbSql.Append("Estructura_Documental_Archivos INNER JOIN Archivos ON Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo ON ")
			sbSql.Append("Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura LEFT OUTER JOIN ")
			sbSql.Append("Archivos_Proteccion ON Archivos.Id_Archivo = Archivos_Proteccion.Id_Archivo ")
			' The validated list is appended straight after IN with no parentheses added, so the
			' caller must supply them, as in "(31,32)". ComprobarListaIds accepts that form
			' because it strips the outer parentheses before checking.
			sbSql.Append("WHERE Estructura_Documental.Id_Estructura_Padre IN " & ComprobarListaIds(sIdsEstructurasPadre).ToString())
			sbSql.Append(" ORDER BY Estructura_Documental.Id_Estructura_Padre")
			sbSql.Append(", Estructura_Documental.Orden")

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose()
			End If
			oCmd = Nothing
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd

	End Function


	''' <summary>
	''' Reduced variant of dbCmdSelectArchivosParaCompendiar for one document, returning only
	''' expediente, document, structure and file columns, without originals, actions, group settings
	''' or protection. The joins are nested in parentheses, the form Jet needs when chaining more
	''' than two tables, and the LEFT JOINs keep folders with no linked file.
	''' </summary>
	Friend Function dbCmdSelectArchivosParaCompendiarCE(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

		Dim sbSql As Text.StringBuilder
		Dim oCmd As IDbCommand

		Try
			sbSql = New Text.StringBuilder
			sbSql.Append("SELECT Expedientes.Expediente_Codigo, Expedientes.Id_Expediente, Estructura_Documental.Id_Documento, Documentos.Fecha_Entrada, Documentos.Fecha_Visado, ")
			sbSql.Append("Documentos.Titulo, Documentos.Id_Tipo_Documento_Titulo, Estructura_Documental.Id_Estructura, Estructura_Documental.Id_Tipo_Estructura, ")
			sbSql.Append("Estructura_Documental.Titulo AS Nombre_carpeta, Estructura_Documental.Id_Estructura_Padre, Estructura_Documental.Fecha_Final, ")
			sbSql.Append("Estructura_Documental.Importada_Version_Procedencia, Estructura_Documental.Id_Estructura_Original, Estructura_Documental.Titulo AS Nombre_Archivo, ")
			sbSql.Append("Estructura_Documental.orden, Archivos.Id_Archivo, Archivos.Ruta, Estructura_Documental.Id_Documentacion ")
			sbSql.Append("FROM ((Expedientes INNER JOIN Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente) INNER JOIN ")
			sbSql.Append("(Estructura_Documental LEFT JOIN Estructura_Documental_Archivos ON Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura) ")
			sbSql.Append("ON (Documentos.Id_Documento = Estructura_Documental.Id_Documento) AND (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente)) ")
			sbSql.Append("LEFT JOIN Archivos ON Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo ")
			sbSql.Append("WHERE (((Expedientes.Id_Expediente)= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
			sbSql.Append(" ) AND ((Estructura_Documental.Id_Documento)= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
			sbSql.Append(")) ORDER BY Estructura_Documental.Id_Estructura_Padre")
			sbSql.Append(", Estructura_Documental.Orden")
			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose()
			End If
			oCmd = Nothing
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd

	End Function

	''' <summary>
	''' Chooses the builder for deleting a document's structure actions: SqlServer gets the
	''' SqlServer form, and every other provider falls to the OleDb form. Any exception while
	''' choosing or building, including a LogSavedException from the chosen builder, is logged here
	''' and rethrown as a new LogSavedException.
	''' </summary>
	Friend Function dbCmdDeleteAccionesEstructuraDocumentalDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

		Try
			If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
				Return dbCmdDeleteAccionesEstructuraDocumentalDeDocumentoSqlServer(iIdExpediente, iIdDocumento)
			Else
				Return dbCmdDeleteAccionesEstructuraDocumentalDeDocumentoOleDb(iIdExpediente, iIdDocumento)
			End If
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
		End Try

	End Function

	''' <summary>
	''' Same provider dispatch, here for deleting the temporal phases tied to a document's
	''' structures.
	''' </summary>
	Friend Function dbCmdDeleteFasesTemporalesEstructuraDocumentalDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

		Try
			If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
				Return dbCmdDeleteFasesTemporalesEstructuraDocumentalDeDocumentoSqlServer(iIdExpediente, iIdDocumento)
			Else
				Return dbCmdDeleteFasesTemporalesEstructuraDocumentalDeDocumentoOleDb(iIdExpediente, iIdDocumento)
			End If
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
		End Try

	End Function

	''' <summary>
	''' Same provider dispatch, here for deleting a document's temporal phases.
	''' </summary>
	Friend Function dbCmdDeleteFasesTemporalesDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

		Try
			If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
				Return dbCmdDeleteFasesTemporalesDeDocumentoSqlServer(iIdExpediente, iIdDocumento)
			Else
				Return dbCmdDeleteFasesTemporalesDeDocumentoOleDb(iIdExpediente, iIdDocumento)
			End If
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
		End Try

	End Function

	''' <summary>
	''' Same provider dispatch, here for deleting the structure versions of a document; its OleDb
	''' builder is the one in the Jet region below.
	''' </summary>
	Friend Function dbCmdDeleteVersionesEstructurasDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

		Try
			If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
				Return dbCmdDeleteVersionesEstructurasDeDocumentoSqlServer(iIdExpediente, iIdDocumento)
			Else
				Return dbCmdDeleteVersionesEstructurasDeDocumentoOleDb(iIdExpediente, iIdDocumento)
			End If
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex) : Throw New LogSavedException
		Finally
		End Try

	End Function

	''' <summary>
	''' Validates a comma-separated id list before it is pasted into SQL. After trimming, outer
	''' parentheses are ignored, blank entries are skipped, and every other entry must parse as a
	''' Long. Example: "(12, 7,)" passes, while "12;7" throws ArgumentException. The input is
	''' returned as given, not the cleaned text, so any parentheses the caller included stay in the
	''' result. A Nothing argument throws NullReferenceException at Trim.
	''' </summary>
	Private Function ComprobarListaIds(ByVal sIds As String) As String

		' TrimStart and TrimEnd remove every leading "(" and trailing ")", so "((5))" is checked
		' as "5". An empty string splits into one blank entry and passes.
		For Each sId As String In sIds.Trim().TrimStart("("c).TrimEnd(")"c).Split(","c)
			Dim lId As Long
			If sId.Trim() <> "" AndAlso Not Long.TryParse(sId.Trim(), lId) Then
				Throw New ArgumentException("Lista de identificadores no válida.")
			End If
		Next

		Return sIds

	End Function


#Region "IComand de Jet"

	''' <summary>
	''' Jet form of the document's version delete: it removes Tp_Versiones_Estructura_Documental
	''' rows whose structure, reached through the inner join, belongs to the given expediente and
	''' document.
	''' </summary>
	Friend Function dbCmdDeleteVersionesEstructurasDeDocumentoOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

		Dim sbSql As System.Text.StringBuilder
		Dim oCmd As IDbCommand

		Try
			sbSql = New System.Text.StringBuilder()
			' "delete Table.* FROM join" is the Access/Jet syntax for deleting from one table of a
			' join. Only the versions table named before FROM loses rows; estructura_documental is
			' left as it is.
			sbSql.Append(" delete Tp_Versiones_Estructura_Documental.* ")
			sbSql.Append("  FROM ( estructura_documental INNER JOIN Tp_Versiones_Estructura_Documental ON estructura_documental.id_estructura = Tp_Versiones_Estructura_Documental.id_estructura ) ")
			' Id_Expediente and Id_Documento are written unqualified, so each name must exist in
			' only one of the two joined tables for the query to resolve it.
			sbSql.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
			sbSql.Append(" AND Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))

			oCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
		Catch ex As Exception
			If Not oCmd Is Nothing Then
				oCmd.Dispose()
			End If
			oCmd = Nothing
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			sbSql = Nothing
		End Try

		Return oCmd

	End Function

#End Region 'IComand de Jet

End Module
