' Builds unexecuted IDbCommand objects against the "DBCentral" database, each by assembling SQL
' text in a StringBuilder and passing it to NewCommand; on success the command goes to the caller
' to execute and dispose. Several builders share one filter chain: documents with enviocompleto =
' 1, a documentos_colegiados row, and an Actualizaciones_Expedientes row not waiting for import,
' plus, for the first four, a row modification date later than the document's last update. Other
' builders fetch entity data by id lists, rows changed since the ARQ_Autorizados sync date, rows
' with negative ids, and read or rewrite file paths. Every builder logs any exception and rethrows
' a LogSavedException.
Option Strict Off
Option Explicit On

Imports Generic.Log.Server
Imports Generic.Databases
Imports SolteVan.ComponentesDeServidor.Entidades
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Mensajes
Imports SolteVan.ComponentesDeServidor.Seguridad


Partial Module MejoraConsultas
	
	''' <summary>
	''' sWhere is inserted verbatim inside parentheses and ANDed with the fixed filters, so it must
	''' be a complete boolean SQL expression over the joined tables; unlike the id-list builders
	''' further down, there is no fallback when it is empty.
	''' </summary>
	Public Function m_dbCmdSelectArchivosDocumentoFechaModificacion(ByVal sWhere As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		' 425 is only the initial capacity; the StringBuilder grows as needed, so longer sWhere
		' text is not truncated.
		Dim sSQL As New System.Text.StringBuilder(425)
		Try
			' Columns that also exist in joined tables are qualified with archivos. to avoid
			' ambiguity, and DISTINCT collapses the repeats that arise when one file is reached
			' through several structure or update rows.
			sSQL.Append("SELECT distinct   archivos.Id_Archivo as Id_Archivo, Ruta, Id_Estado_Informatico, Id_Tipo_Archivo, Id_Estatus_Verificado, Id_Entrada_Archivo, Id_Formato, Usuario_Validacion, Fecha_Validacion, archivos.Id_Elemento_Firmado as Id_Elemento_Firmado, archivos.ULTIMA_MODIFICACION_FECHA as ULTIMA_MODIFICACION_FECHA, archivos.ULTIMA_MODIFICACION_USUARIO as ULTIMA_MODIFICACION_USUARIO ")
			' The five opening parentheses are each closed by one of the next five joins, nesting
			' them left to right; adding or removing a join means changing this count, and the
			' last join stays outside the parentheses.
			sSQL.Append("FROM (((((archivos INNER JOIN estructura_documental_archivos ON archivos.id_archivo = estructura_documental_archivos.id_archivo)")
			sSQL.Append("INNER JOIN estructura_documental ON estructura_documental_archivos.id_estructura = estructura_documental.id_estructura) ")
			sSQL.Append("INNER JOIN documentos ON estructura_documental.id_expediente ")
			sSQL.Append("= documentos.id_expediente AND estructura_documental.id_documento = documentos.id_documento) ")
			' Nothing is selected from dc; the inner join only restricts results to documents that
			' have a documentos_colegiados row.
			sSQL.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente ")
			sSQL.Append("= dc.id_expediente AND documentos.id_documento = dc.id_documento) ")
			sSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente)  ")
			sSQL.Append(" INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_Documentos.id_expediente AND documentos.id_documento = Actualizaciones_Documentos.id_documento  ")
			sSQL.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
			' A null last-update date matches every file of the document. Otherwise only newer
			' files pass: a file changed at 10:05 against a last update at 10:00 is returned, one
			' changed at 09:55 is not.
			sSQL.Append(" AND ( archivos.ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion  OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null )")
			' Rows with an id of zero or below are left out of this file query.
			sSQL.Append(" AND ( archivos.id_archivo > 0 )")
			' Structures with importada_version_procedencia set to any non-zero value are
			' excluded; null and 0 are treated alike.
			sSQL.Append(" AND ( estructura_documental.importada_version_procedencia is null or estructura_documental.importada_version_procedencia = 0 )")
			sSQL.Append(" ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			' dbCmd is Nothing unless the failure happened after NewCommand succeeded, so the
			' guard avoids disposing an unassigned variable.
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			' The original exception is written to the log only; callers receive a new
			' LogSavedException without it attached.
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			' Runs on both the success and failure paths and only drops the builder reference; the
			' returned command is unaffected.
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns tp_fases rows whose phase hangs from a structure of a qualifying document, reached
	''' through tp_fases_estructura_documental.id_estructura_padre; otherwise the joins and filters
	''' match the file query above.
	''' </summary>
	Public Function m_dbCmdSelectCarpetasFasesTemporalesDocumentoFechaModificacion(ByVal sWhere As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(425)
		Try
			sSQL.Append("SELECT distinct   tp_fases.* ")
			sSQL.Append("FROM (((((tp_fases INNER JOIN tp_fases_estructura_documental ON tp_fases.id_fase = tp_fases_estructura_documental.id_fase)")
			sSQL.Append("INNER JOIN estructura_documental ON tp_fases_estructura_documental.id_estructura_padre = estructura_documental.id_estructura) ")
			sSQL.Append("INNER JOIN documentos ON estructura_documental.id_expediente ")
			sSQL.Append("= documentos.id_expediente AND estructura_documental.id_documento = documentos.id_documento) ")
			sSQL.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente ")
			sSQL.Append("= dc.id_expediente AND documentos.id_documento = dc.id_documento) ")
			sSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente)  ")
			sSQL.Append(" INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_Documentos.id_expediente AND documentos.id_documento = Actualizaciones_Documentos.id_documento  ")
			sSQL.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
			' The extra id_fase < 0 branch returns negative-id phases regardless of dates, even
			' when the document was updated after the phase last changed.
			sSQL.Append(" AND ( tp_fases.ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion  OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null  OR  tp_fases.id_fase < 0 )")
			sSQL.Append(" ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Same joins and filters as the phase query, but returns the link rows from
	''' tp_fases_estructura_documental instead of the phases themselves.
	''' </summary>
	Public Function m_dbCmdSelectCarpetasFasesTemporalesEstructuraDocumentalDocumentoFechaModificacion(ByVal sWhere As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(425)
		Try
			sSQL.Append("SELECT distinct   tp_fases_estructura_documental.* ")
			sSQL.Append("FROM (((((tp_fases INNER JOIN tp_fases_estructura_documental ON tp_fases.id_fase = tp_fases_estructura_documental.id_fase)")
			sSQL.Append("INNER JOIN estructura_documental ON tp_fases_estructura_documental.id_estructura_padre = estructura_documental.id_estructura) ")
			sSQL.Append("INNER JOIN documentos ON estructura_documental.id_expediente ")
			sSQL.Append("= documentos.id_expediente AND estructura_documental.id_documento = documentos.id_documento) ")
			sSQL.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente ")
			sSQL.Append("= dc.id_expediente AND documentos.id_documento = dc.id_documento) ")
			sSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente)  ")
			sSQL.Append(" INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_Documentos.id_expediente AND documentos.id_documento = Actualizaciones_Documentos.id_documento  ")
			sSQL.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
			' The date test still uses the tp_fases modification date, while the negative-id test
			' reads the link table's id_fase, which equals tp_fases.id_fase because of the join.
			sSQL.Append(" AND ( tp_fases.ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion  OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null  or  tp_fases_estructura_documental.id_fase < 0 )")
			sSQL.Append(" ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Document states are matched to documents by id_objeto_unico_workflow rather than by
	''' expediente and document ids, so only three nested parentheses are needed here.
	''' </summary>
	Public Function m_dbCmdSelectEstadoDocumentoFechaModificacionCS(ByVal sWhere As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(425)
		Try
			sSQL.Append("SELECT distinct estados_documentos.* ")
			sSQL.Append("FROM (((estados_documentos ")
			sSQL.Append("INNER JOIN documentos ON estados_documentos.id_objeto_unico_workflow ")
			sSQL.Append("= documentos.id_objeto_unico_workflow) ")
			sSQL.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente ")
			sSQL.Append("= dc.id_expediente AND documentos.id_documento = dc.id_documento) ")
			sSQL.Append(" INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente)  ")
			sSQL.Append(" INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_Documentos.id_expediente AND documentos.id_documento = Actualizaciones_Documentos.id_documento ")
			sSQL.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
			' As with files, a document with no recorded last update returns all its states;
			' otherwise only states modified after that update.
			sSQL.Append(" AND ( estados_documentos.ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion  OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null )")
			sSQL.Append(" ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' When sTableName is empty, the query returns the columns of sTableNameJoin itself. Example:
	''' ("", "Datos_Objetos_Domicilios", x, "5,7") yields SELECT DISTINCT Datos_Objetos_Domicilios.*
	''' joined on Id_Objeto_Con_domicilio, filtered to encargantes 5 and 7, and x is unused.
	''' </summary>
	Public Function m_dbCmdSelectDatosEncargantesNuevos(ByVal sTableName As String, ByVal sTableNameJoin As String, ByVal sColumnJoin As String, ByVal sWhere As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(380)
		Try
			Dim sTablaFrom As String
			If sTableName = "" Then
				sTablaFrom = sTableNameJoin
			Else
				sTablaFrom = sTableName
			End If
			
			sSQL.Append("SELECT DISTINCT " & sTablaFrom & ".* ")
			sSQL.Append(" FROM (Documentos_Encargantes INNER JOIN " & sTableNameJoin & " ON Documentos_Encargantes.id_Encargante = ")
			' ToUpper makes the table-name check case-insensitive; only that table links through
			' Id_Objeto_Con_domicilio, and every other join table must have an Id_Entidad column.
			If sTableNameJoin.ToUpper = "DATOS_OBJETOS_DOMICILIOS" Then
				sSQL.Append(sTableNameJoin & ".Id_Objeto_Con_domicilio) ")
			Else
				sSQL.Append(sTableNameJoin & ".Id_Entidad) ")
			End If
			' sColumnJoin must exist in both sTableName and sTableNameJoin, because the second
			' join compares the two columns of that same name.
			If sTableName <> "" Then
				sSQL.Append(" INNER JOIN " & sTableName & " ON " & sTableName & "." & sColumnJoin & " = " & sTableNameJoin & "." & sColumnJoin & " ")
			End If
			' sWhere is a comma-separated id list for IN. When it is empty, WHERE 1 = 0 still
			' yields a runnable command that returns no rows but has the expected columns. A
			' Nothing sWhere throws on .Length, and that exception is logged like any other.
			If sWhere.Length > 0 Then
				sSQL.Append(" WHERE Documentos_encargantes.id_encargante IN ( " & sWhere & ") ")
			Else
				sSQL.Append(" WHERE 1 = 0")
			End If
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Mirrors the Encargantes builder above, but starts from Documentos_Profesionales and matches
	''' on id_Profesional.
	''' </summary>
	Public Function m_dbCmdSelectDatosProfesionalesNuevos(ByVal sTableName As String, ByVal sTableNameJoin As String, ByVal sColumnJoin As String, ByVal sWhere As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(380)
		Try
			
			Dim sTablaFrom As String
			If sTableName = "" Then
				sTablaFrom = sTableNameJoin
			Else
				sTablaFrom = sTableName
			End If
			
			sSQL.Append("SELECT DISTINCT " & sTablaFrom & ".* ")
			sSQL.Append(" FROM (Documentos_Profesionales INNER JOIN " & sTableNameJoin & " ON Documentos_Profesionales.id_Profesional = ")
			If sTableNameJoin.ToUpper = "DATOS_OBJETOS_DOMICILIOS" Then
				sSQL.Append(sTableNameJoin & ".Id_Objeto_Con_domicilio) ")
			Else
				sSQL.Append(sTableNameJoin & ".Id_Entidad) ")
			End If
			If sTableName <> "" Then
				sSQL.Append(" INNER JOIN " & sTableName & " ON " & sTableName & "." & sColumnJoin & " = " & sTableNameJoin & "." & sColumnJoin & " ")
			End If
			If sWhere.Length > 0 Then
				sSQL.Append(" WHERE Documentos_Profesionales.id_Profesional IN ( " & sWhere & ") ")
			Else
				sSQL.Append(" WHERE 1 = 0")
			End If
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns each Encargante modified after an ARQ_Autorizados synchronization date. The join
	''' condition is a date comparison rather than a key match, so it works as a filter against
	''' every ARQ_Autorizados row.
	''' </summary>
	Public Function m_dbCmdSelectEncargantesExistentes() As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(130)
		Try
			sSQL.Append("SELECT Encargantes.id_Encargante, Encargantes.Id_Tipo ")
			' If ARQ_Autorizados is empty, no rows come back. With several rows, an encargante
			' qualifies when it is newer than any of them: given sync times T1 < T2, a change made
			' between T1 and T2 still matches through T1.
			sSQL.Append(" FROM ARQ_Autorizados INNER JOIN Encargantes ON ARQ_Autorizados.Fecha_Ultima_Sincronizacion < Encargantes.Ultima_Modificacion_Fecha ")
			sSQL.Append(" WHERE Encargantes.id_Encargante > 0")
			' GROUP BY collapses the duplicate pairs produced when several ARQ_Autorizados rows
			' match the same encargante.
			sSQL.Append(" GROUP BY Encargantes.id_Encargante, Encargantes.Id_Tipo")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Same date-filter join as for Encargantes, applied to Profesionales and additionally
	''' returning id_colegiado, which is why it also appears in the GROUP BY.
	''' </summary>
	Public Function m_dbCmdSelectProfesionalesExistentes() As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(130)
		Try
			sSQL.Append("SELECT Profesionales.id_profesional, Profesionales.Id_Tipo_Profesional, profesionales.id_colegiado ")
			sSQL.Append(" FROM ARQ_Autorizados INNER JOIN Profesionales ON ARQ_Autorizados.Fecha_Ultima_Sincronizacion < Profesionales.Ultima_Modificacion_Fecha ")
			sSQL.Append(" WHERE Profesionales.id_profesional > 0")
			sSQL.Append(" GROUP BY Profesionales.id_Profesional, Profesionales.Id_Tipo_Profesional, profesionales.id_colegiado  ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	Public Function m_dbCmdSelectCodigoExpediente(ByVal iIdExpediente As Integer) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(218)
		Try
			sSQL.Append("SELECT Expediente_Codigo ")
			sSQL.Append("FROM Expedientes ")
			' QueryLiteral.FromNumber formats the id as a numeric literal for DBCentral; the
			' Integer is widened to Double only because that is the parameter type used.
			sSQL.Append("WHERE Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdExpediente)) & " ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns the ids of files whose Ruta matches the expediente code followed by a backslash,
	''' using wildcards on both sides of the pattern.
	''' </summary>
	Public Function m_dbCmdSelectIdArchivos(ByVal sCodExpediente As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(218)
		Try
			sSQL.Append("SELECT Id_Archivo ")
			sSQL.Append("FROM Archivos ")
			' The trailing backslash makes the code match as a whole path segment, so "E12\" does
			' not match a path under "E123\".
			sSQL.Append("WHERE Ruta LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(Generic.Databases.QueryLiteral.WildCard.Both, sCodExpediente & "\", Generic.Databases.QueryLiteral.WildCard.Both) & " ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns the stored Ruta of a single file; an id with no row yields an empty result rather
	''' than an error when the command is executed.
	''' </summary>
	Public Function m_dbCmdSelectRutaFromIdArchivo(ByVal iIdArchivo As Integer) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(218)
		Try
			sSQL.Append("SELECT Ruta ")
			sSQL.Append("FROM Archivos ")
			sSQL.Append("WHERE Id_Archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdArchivo)) & " ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	Public Function m_dbCmdUpdateRutaArchivo(ByVal iIdArchivo As Integer, ByVal sNuevaRuta As String) As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(218)
		Try
			sSQL.Append("UPDATE Archivos ")
			' FromString produces the quoted string literal for the new path, so backslashes and
			' quotes in sNuevaRuta are handled by QueryLiteral rather than by this code.
			sSQL.Append("SET Ruta = " & Database.Item("DBCentral").QueryLiteral.FromString(sNuevaRuta) & " ")
			sSQL.Append("WHERE Id_Archivo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iIdArchivo)) & " ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns Tp_Trabajos_Profesionales rows whose expediente link has a negative trabajo id,
	''' reached through branches and documents that pass the enviocompleto and import-waiting
	''' filters.
	''' </summary>
	Public Function m_dbCmdSelectNuevosTPTrabajosProfesionales() As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(130)
		Try
			sSQL.Append(" SELECT Tp_Trabajos_Profesionales.* ")
			' No DISTINCT is applied, so a work row appears once for each matching combination of
			' branch, expediente link and document row.
			sSQL.Append(" FROM ((((Tp_Ramas INNER JOIN Tp_Trabajos_Profesionales ON Tp_Ramas.Id_Trabajo_Profesional = Tp_Trabajos_Profesionales.Id_Trabajo_Profesional) ")
			sSQL.Append(" INNER JOIN Tp_Trabajos_Profesionales_Expedientes ON Tp_Trabajos_Profesionales.Id_Trabajo_Profesional = Tp_Trabajos_Profesionales_Expedientes.Id_Trabajo_Profesional) ")
			sSQL.Append(" INNER JOIN Tp_Ramas_Documentos ON Tp_Ramas.Id_Rama = Tp_Ramas_Documentos.Id_Rama) INNER JOIN Documentos ON (Tp_Ramas_Documentos.Id_Documento = Documentos.Id_Documento) ")
			sSQL.Append(" AND (Tp_Ramas_Documentos.Id_Expediente = Documentos.Id_Expediente)) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente ")
			' Unlike the first group of queries, these new-row queries use no date comparison and
			' no documentos_colegiados join; a negative id alone selects the row.
			sSQL.Append(" WHERE (  Tp_Trabajos_Profesionales_Expedientes.id_trabajo_profesional  < 0  AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0) ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns the expediente link rows rather than the works; a row qualifies when either its
	''' id_expediente or its id_trabajo_profesional is negative.
	''' </summary>
	Public Function m_dbCmdSelectNuevosTPTrabajosProfesionalesExpedientes() As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(130)
		Try
			sSQL.Append(" SELECT Tp_Trabajos_Profesionales_Expedientes.* ")
			sSQL.Append(" FROM ((((Tp_Ramas INNER JOIN Tp_Trabajos_Profesionales ON Tp_Ramas.Id_Trabajo_Profesional = Tp_Trabajos_Profesionales.Id_Trabajo_Profesional) ")
			sSQL.Append(" INNER JOIN Tp_Trabajos_Profesionales_Expedientes ON Tp_Trabajos_Profesionales.Id_Trabajo_Profesional = Tp_Trabajos_Profesionales_Expedientes.Id_Trabajo_Profesional) ")
			sSQL.Append(" INNER JOIN Tp_Ramas_Documentos ON Tp_Ramas.Id_Rama = Tp_Ramas_Documentos.Id_Rama) INNER JOIN Documentos ON (Tp_Ramas_Documentos.Id_Documento = Documentos.Id_Documento) ")
			sSQL.Append(" AND (Tp_Ramas_Documentos.Id_Expediente = Documentos.Id_Expediente)) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente ")
			sSQL.Append(" WHERE ( ( Tp_Trabajos_Profesionales_Expedientes.id_expediente  < 0  or  Tp_Trabajos_Profesionales_Expedientes.id_trabajo_profesional  < 0 )  AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0) ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns branch-document links with a negative id_rama whose document is complete and whose
	''' expediente is not waiting for import; no DISTINCT, so a link that joins several rows
	''' repeats.
	''' </summary>
	Public Function m_dbCmdSelectNuevosTpRamasDocumentos() As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(130)
		Try
			sSQL.Append(" SELECT Tp_Ramas_documentos.* ")
			sSQL.Append(" FROM (Tp_Ramas_Documentos INNER JOIN Documentos ON (Tp_Ramas_Documentos.Id_Documento = Documentos.Id_Documento) AND (Tp_Ramas_Documentos.Id_Expediente = Documentos.Id_Expediente)) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente ")
			sSQL.Append(" WHERE (  Tp_Ramas_documentos.id_rama  < 0  AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0) ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
	
	''' <summary>
	''' Returns branches with a negative id_rama; a branch linked to several qualifying documents is
	''' returned once per link, because no DISTINCT is applied.
	''' </summary>
	Public Function m_dbCmdSelectNuevosTpRamas() As System.Data.IDbCommand
		Dim dbCmd As System.Data.IDbCommand
		Dim sSQL As New System.Text.StringBuilder(130)
		Try
			sSQL.Append(" SELECT Tp_Ramas.* ")
			sSQL.Append(" FROM ((Tp_Ramas INNER JOIN Tp_Ramas_Documentos ON Tp_Ramas.Id_Rama = Tp_Ramas_Documentos.Id_Rama) INNER JOIN Documentos ON (Tp_Ramas_Documentos.Id_Documento = Documentos.Id_Documento) AND (Tp_Ramas_Documentos.Id_Expediente = Documentos.Id_Expediente)) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente ")
			sSQL.Append(" WHERE (  Tp_Ramas.id_rama  < 0  AND documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0) ")
			dbCmd = Database.Item("DBCentral").NewCommand(sSQL.ToString)
			Return dbCmd
		Catch objException As System.Exception
			If Not dbCmd Is Nothing Then
				dbCmd.Dispose()
				dbCmd = Nothing
			End If
			LogServer.SaveErrorInLogFile(objException)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
	End Function
End Module
