' Builds unexecuted IDbCommand objects against the DBCentral database for three areas:
' authenticated-copy documentation rows, duplicating a document with its colegiado and sociedad
' rows, and expediente rows with owner and address data. Each function writes SQL text into a
' StringBuilder, embeds values through the database's QueryLiteral helpers, and adds audit columns
' only when the Audit library reports them present. The command is returned without being run, so
' the caller executes it and owns its disposal. On any exception a function logs it through
' LogServer and throws LogSavedException in its place, so callers see only that type. The
' functions share no state, and nothing here forces the three document copy commands to run in any
' set order.
Imports Generic, Generic.Exceptions, Generic.Log.Server
Imports Generic.Log
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Data
Imports Generic.Databases
Imports Generic.WorkFlow
Imports Generic.Reports
Imports System.Web

Partial Public Module Consultas

#Region "dbCmdUdpateDocumentacionFechaProcesamientoExpediente"
	''' <summary>
	''' Stamps the processing date on the authenticated-copy rows of one expediente, but only on
	''' rows whose id_estado_copia is 2. Rows of that expediente in any other state are left
	''' untouched.
	''' </summary>
	Friend Function dbCmdUdpateDocumentacionFechaProcesamientoExpediente(ByVal iIdExpediente As Integer, ByVal dtFechaProcesado As Date, ByVal oAuditValues As Object()) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(352)

			Dim sAuditValues As String = ""
			' When the Audit library reports no audit columns, sAuditValues stays empty and only
			' Fecha_procesado is set. Otherwise the audit SET fragment is placed between the date
			' assignment and the WHERE clause.
			If Generic.Databases.Audit.IsAuditColumnsPresent Then
				sAuditValues = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
			End If

			oSB.Append("UPDATE Documentacion_Copia_Autenticada SET ")
			oSB.Append(" Fecha_procesado = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaProcesado) & " ")

			oSB.Append(" " & sAuditValues)

			oSB.Append(" where id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
			' Because of this state filter, the command updates zero rows if the expediente has no
			' copies in state 2. It does not fail in that case.
			oSB.Append(" and id_estado_copia = " & Database("DBCentral").QueryLiteral.FromNumber(2) & " ")

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut

	End Function
#End Region

#Region "dbCmdUdpateDocumentacionCopiaNombreArchivoPreProcesado"
	''' <summary>
	''' Renames a single authenticated copy, identified by its id_copia, and adds audit values when
	''' audit columns are present. The state of the copy is not checked.
	''' </summary>
	Friend Function dbCmdUdpateDocumentacionCopiaNombreArchivoPreProcesado(ByVal iIdCopia As Integer, ByVal sNombrenuevo As String, ByVal oAuditValues As Object()) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(352)

			Dim sAuditValues As String = ""
			If Generic.Databases.Audit.IsAuditColumnsPresent Then
				sAuditValues = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
			End If

			oSB.Append("UPDATE Documentacion_Copia_Autenticada SET ")
			' The new name passes through FromString, so the database layer turns it into an SQL
			' literal rather than pasting it in raw.
			oSB.Append(" nombre = " & Database("DBCentral").QueryLiteral.FromString(sNombrenuevo) & " ")

			oSB.Append(" " & sAuditValues)

			oSB.Append(" where id_copia = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCopia) & " ")

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut

	End Function
#End Region

#Region "dbCmdSelectDocumentacionCopiaAutenticada"

	''' <summary>
	''' Builds one of three select lists from the sentinel arguments, then narrows rows with a
	''' filter for each argument that is not at its sentinel value. The sentinels are -1 for ids, an
	''' empty string for text and Date.MinValue for dates. fecha_fin is always required to be null.
	''' </summary>
	Friend Function dbCmdSelectDocumentacionCopiaAutenticada(ByVal iIdCopia As Integer, ByVal iIdEstado As Integer, ByVal sHash As String, ByVal sCodExp As String, ByVal sCodCol As String, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdExpediente As Integer, ByVal sUsuariocentro As String)
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(352)
			' Choosing the select list is the first decision. With an expediente id, for example
			' 57, the query returns only fecha_procesado. Otherwise, when no copy id is given but
			' a hash is, it returns only id_copia. In every remaining case it returns the full
			' column list, including the type and state names from the joins.
			If iIdExpediente <> -1 Then
				oSB.Append("Select fecha_procesado ")
			Else
				' An example: iIdCopia = -1 with sHash = "x" returns id_copia values only.
				' iIdCopia = 5 with the same hash returns the full columns for copy 5, and only if
				' its hash matches.
				If iIdCopia = -1 And sHash <> "" Then
					oSB.Append("Select id_copia ")
				Else
					oSB.Append("Select  Id_Copia, Documentacion_Copia_Autenticada.Nombre, Hash, Id_Expediente, " &
								" Expediente_Codigo, Id_Documento, Cod_Col,Tipos_Copia_Autenticada.Nombre as Tipo, Id_Tipo_Tramitacion, Usuario_Centro, Tipos_Copia_Autenticada_Estados.Nombre as Estado, Fecha_Registro, Fecha_Procesado, " &
									 "   Motivo_Modificaciones, Expediente_Codigo_Registrado, Id_Tipo_Registrado, Id_Tipo_Tramitacion_Registrado, Cod_Col_Registrado, Verificado  ")
				End If

			End If
			oSB.Append(" From Documentacion_Copia_Autenticada inner join Tipos_Copia_Autenticada_Estados on Documentacion_Copia_Autenticada.id_estado_copia=Tipos_Copia_Autenticada_Estados.id_estado_copia  ")
			oSB.Append(" inner join Tipos_Copia_Autenticada on Documentacion_Copia_Autenticada.id_tipo=Tipos_Copia_Autenticada.id_tipo ")
			oSB.Append(" where fecha_fin is null ")

			' A positive iIdEstado keeps exactly that state. Zero or a negative value instead
			' keeps every state below 3. So iIdEstado = 0 returns copies in states 1 and 2 (and
			' any lower values), while iIdEstado = 3 returns only state 3.
			If iIdEstado > 0 Then
				oSB.Append(" And Documentacion_Copia_Autenticada.id_estado_copia = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEstado) & " ")
			Else
				oSB.Append(" And Documentacion_Copia_Autenticada.id_estado_copia < " & Database("DBCentral").QueryLiteral.FromNumber(3) & " ")
			End If


			If iIdCopia <> -1 Then
				oSB.Append(" And id_copia = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCopia) & " ")
			End If

			If sHash <> "" Then
				oSB.Append(" And hash = " & Database("DBCentral").QueryLiteral.FromString(sHash) & " ")
			End If
			If sCodExp <> "" Then
				oSB.Append(" And expediente_Codigo = " & Database("DBCentral").QueryLiteral.FromString(sCodExp) & " ")
			End If
			If sCodCol <> "" Then
				oSB.Append(" And Cod_col= " & Database("DBCentral").QueryLiteral.FromString(sCodCol) & " ")
			End If
			' Both date bounds are inclusive and each one can be used alone. If only
			' dtFechaInicial is set, the result is every processed date on or after it. Rows with
			' a null Fecha_procesado fail either comparison and drop out whenever any bound is
			' set.
			If dtFechaFinal <> Date.MinValue Then
				oSB.Append(" And Fecha_procesado <= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
			End If
			If dtFechaInicial <> Date.MinValue Then
				oSB.Append(" And Fecha_procesado >= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
			End If
			If iIdExpediente <> -1 Then
				oSB.Append(" And id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
			End If
			If sUsuariocentro <> "" Then
				oSB.Append(" And usuario_centro= " & Database("DBCentral").QueryLiteral.FromString(sUsuariocentro) & " ")
			End If
			' State 2 is ordered oldest first, with id_expediente as the tiebreak, so rows of the
			' same expediente that share a date stay together. Every other state, including the
			' default below 3, is ordered newest first.
			If iIdEstado = 2 Then
				oSB.Append(" order by  fecha_procesado,id_expediente ")
			Else
				oSB.Append(" order by fecha_procesado desc")
			End If

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function
	''' <summary>
	''' Filters only by copy id and state. Every other argument is passed at its sentinel, so the
	''' full column list is returned. For example, (-1, 0) lists all copies in states below 3,
	''' newest first.
	''' </summary>
	Friend Function dbCmdSelectDocumentacionCopiaAutenticada(ByVal iIdCopia As Integer, ByVal iIdEstado As Integer)
		Try
			Return dbCmdSelectDocumentacionCopiaAutenticada(iIdCopia, iIdEstado, "", "", "", Date.MinValue, Date.MinValue, -1, "")
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
		End Try
	End Function
	''' <summary>
	''' Same as the two-argument overload, plus an exact match on usuario_centro when sUsuarioCentro
	''' is not empty.
	''' </summary>
	Friend Function dbCmdSelectDocumentacionCopiaAutenticada(ByVal iIdCopia As Integer, ByVal iIdEstado As Integer, ByVal sUsuarioCentro As String)
		Try
			Return dbCmdSelectDocumentacionCopiaAutenticada(iIdCopia, iIdEstado, "", "", "", Date.MinValue, Date.MinValue, -1, sUsuarioCentro)
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
		End Try
	End Function
	''' <summary>
	''' Reads nombre_registrado by id_copia alone. Unlike the main select, it applies no fecha_fin
	''' or state filter, so it also finds copies that are closed or in later states.
	''' </summary>
	Friend Function dbCmdSelectDocumentacionCopiaAutenticadaNombreRegistrado(ByVal iIdCopia As Integer) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(352)

			oSB.Append("Select nombre_registrado ")

			oSB.Append(" From Documentacion_Copia_Autenticada ")

			oSB.Append(" where id_copia = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCopia) & " ")

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function

#End Region

#Region "Insertar documentos"
	''' <summary>
	''' Copies one documentos row into a new row of the same expediente with an INSERT ... SELECT.
	''' The new row takes the new document id, the two new unique-object ids and the given user.
	''' Every other listed column is copied unchanged, including ultima_modificacion_fecha.
	''' </summary>
	Public Function dbCmdInsertDocumentoIntoOtroDocumento(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer,
											  ByVal idDocumentoNuevo As Integer, ByVal iIdNuevoObjetoUnicoWorkflow As Integer,
											  ByVal iIdNuevoObjetoUnicoAvisable As Integer, ByVal sUsuario As String) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(183)

			oSB.Append("insert into documentos (   Id_Expediente, Id_Documento, Id_Carpeta, Id_Tratamiento_Formato, Id_Tipo_Documento_Titulo, " &
						  "Id_Tipo_Trabajo, EnvioCompleto, Id_Visado_Tramite, Fecha_Entrada, Fecha_Visado, Titulo, Titulo_Complementario, " &
						  "Numero_Viviendas_Afectadas, Id_Delegacion_Tramite, Id_Delegacion_Economica, Id_Objeto_Unico_WorkFlow, Id_Objeto_Unico_Avisable, " &
						  "Id_Elemento_Firmado,  envio_administracion, id_tipo_grupo_obra, id_tipo_autorizacion_municipal, id_doc_encomenda, id_tipo_fase," &
						  "ultima_modificacion_fecha, ultima_modificacion_usuario )")

			' The column order in this SELECT must match the INSERT list above position by
			' position. The three new ids are written with Integer.ToString instead of
			' QueryLiteral, and sUsuario fills the last slot, ultima_modificacion_usuario.
			oSB.Append("Select   Id_Expediente, " & idDocumentoNuevo.ToString & ", Id_Carpeta, Id_Tratamiento_Formato, " &
						  "Id_Tipo_Documento_Titulo, Id_Tipo_Trabajo, EnvioCompleto, Id_Visado_Tramite, Fecha_Entrada, Fecha_Visado, " &
						  "Titulo, Titulo_Complementario, Numero_Viviendas_Afectadas, Id_Delegacion_Tramite, Id_Delegacion_Economica, " &
						  iIdNuevoObjetoUnicoWorkflow.ToString & ", " & iIdNuevoObjetoUnicoAvisable.ToString & ",  Id_Elemento_Firmado,  " &
						  "envio_administracion, id_tipo_grupo_obra, id_tipo_autorizacion_municipal, id_doc_encomenda, id_tipo_fase, " &
						  "ultima_modificacion_fecha," & Database("DBCentral").QueryLiteral.FromString(sUsuario))
			oSB.Append("from documentos")

			' An example: IdExpediente 10, IdDocumento 3 and idDocumentoNuevo 4 insert a copy of
			' row (10, 3) as (10, 4). If no source row matches, the statement inserts nothing and
			' raises no error.
			oSB.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
			oSB.Append(" And id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))


			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function
	''' <summary>
	''' Copies every documentos_colegiados row of the source document to the new document id, one
	''' new row for each colegiado. Percentages, billing fields, the signature and the
	''' last-modification user and date are all carried over as they are.
	''' </summary>
	Public Function dbCmdInsertDocumentoColegiadosIntoOtroDocumento(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal idDocumentoNuevo As Integer) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(183)


			oSB.Append("insert into documentos_colegiados (   Id_expediente, Id_documento, id_colegiado, porcentaje, id_gestion_cobro, " &
					   "id_irpf, firma, ultima_modificacion_usuario, ultima_modificacion_fecha  )")

			' Only the document id is replaced. Id_Expediente is read back from the source row, so
			' the copies stay in the same expediente.
			oSB.Append("Select   Id_Expediente, " & idDocumentoNuevo.ToString & ",  id_colegiado, porcentaje, id_gestion_cobro, " &
						"id_irpf, firma, ultima_modificacion_usuario, ultima_modificacion_fecha ")

			oSB.Append(" from documentos_colegiados")
			oSB.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
			oSB.Append(" And id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function
	''' <summary>
	''' Copies every documentos_colegiados_sociedades row of the source document to the new document
	''' id. Each pairing of Id_Colegiado_Sociedad and Id_Colegiado is kept, along with its
	''' percentage, signature and audit fields.
	''' </summary>
	Public Function dbCmdInsertDocumentoColegiadosSociedadesIntoOtroDocumento(ByVal IdExpediente As Integer, ByVal IdDocumento As Integer, ByVal idDocumentoNuevo As Integer) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(183)
			oSB.Append("insert into documentos_colegiados_sociedades (  Id_Expediente, Id_Documento, Id_Colegiado_Sociedad ," &
						"Id_Colegiado, Porcentaje ,   Firma, Ultima_Modificacion_Fecha, Ultima_Modificacion_Usuario )")

			oSB.Append("Select   Id_Expediente, " & idDocumentoNuevo.ToString & ",  Id_Colegiado_Sociedad ,Id_Colegiado, Porcentaje ,   " &
						"Firma, Ultima_Modificacion_Fecha, Ultima_Modificacion_Usuario  ")

			oSB.Append(" from documentos_colegiados_sociedades")
			oSB.Append(" WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(IdExpediente))
			oSB.Append(" And id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(IdDocumento))

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function
#End Region

#Region "dbCmdInsertExpedientesCeWeb"

	''' <summary>
	''' Inserts a new expedientes row with a caller-supplied id. Each text and date value is passed
	''' through QueryLiteral.
	''' </summary>
	Friend Function dbCmdInsertExpedientesCeWeb(ByVal iIdExpediente As Integer, ByVal sCodigoExpedienteEstudio As String, ByVal dtFechaEntrada As Date, _
									   ByVal sTitulo As String, ByVal sObservaciones As String, ByVal iIdObjetoUnicoAvisable As Integer, ByVal sCodigoAntecedente As String, _
									   ByVal oAuditValues As Object()) As IDbCommand

		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(352)

			Dim sIntoColumns As String = ""
			Dim sIntoValues As String = ""

			' The audit column names go at the end of the column list and their values at the end
			' of the VALUES list. This keeps the two lists aligned position by position whether or
			' not audit columns are present.
			If Generic.Databases.Audit.IsAuditColumnsPresent Then
				sIntoColumns = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
				sIntoValues = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
			End If

			oSB.Append("INSERT INTO expedientes ( id_expediente , expediente_codigo_estudio   ")
			oSB.Append(", fecha_entrada, titulo, observaciones ")
			oSB.Append(", antecedente, Id_Objeto_Unico_Avisable, id_clase_encargo, id_tipo_encargante  " & sIntoColumns)
			oSB.Append(") VALUES ( " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
			oSB.Append(", " & Database("DBCentral").QueryLiteral.FromString(sCodigoExpedienteEstudio) & " ")
			oSB.Append(", " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & " ")
			oSB.Append(", " & Database("DBCentral").QueryLiteral.FromString(sTitulo) & " ")
			oSB.Append(", " & Database("DBCentral").QueryLiteral.FromString(sObservaciones) & "  ")
			oSB.Append(", " & Database("DBCentral").QueryLiteral.FromString(sCodigoAntecedente) & " ")
			oSB.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable) & " ")
			' These fixed values fill id_clase_encargo and id_tipo_encargante, in that order, as
			' listed in the column clause. They are not parameters, so every expediente inserted
			' here gets 1 and 3.
			oSB.Append(", 1,3  ")
			oSB.Append(" " & sIntoValues)
			oSB.Append(") ")

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If

			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function
#End Region

#Region "dbCmdUpdateExpedientesCeWeb"
	''' <summary>
	''' Always sets expediente_Codigo_estudio. Each of the other columns is set only when its
	''' argument is supplied, so the caller can update just some of the fields.
	''' </summary>
	Friend Function dbCmdUpdateExpedientesCeWeb(ByVal iIdExpediente As Integer, ByVal sCodigoExpedienteEstudio As String, _
											ByVal dtFechaEntrada As Date, ByVal sTitulo As String, ByVal sObservaciones As String, ByVal sCodigoAntecedente As String, ByVal oAuditValues As Object()) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			Dim sAuditValues As String = ""
			If Generic.Databases.Audit.IsAuditColumnsPresent Then
				sAuditValues = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
			End If


			oSB = New StringBuilder(352)
			oSB.Append("UPDATE expedientes Set expediente_Codigo_estudio= " & Database("DBCentral").QueryLiteral.FromString(sCodigoExpedienteEstudio) & " ")
			' Date.MinValue means "leave fecha_entrada as it is".
			If dtFechaEntrada <> Date.MinValue Then oSB.Append(", fecha_entrada = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntrada) & " ")

			' For the three text columns, Nothing leaves the column unchanged, while an empty
			' string sets it to an empty literal. So passing "" for sTitulo clears the title, but
			' passing Nothing keeps it.
			If sTitulo IsNot Nothing Then oSB.Append(", titulo = " & Database("DBCentral").QueryLiteral.FromString(sTitulo) & " ")
			If sObservaciones IsNot Nothing Then oSB.Append(", observaciones = " & Database("DBCentral").QueryLiteral.FromString(sObservaciones) & " ")
			If sCodigoAntecedente IsNot Nothing Then oSB.Append(", antecedente = " & Database("DBCentral").QueryLiteral.FromString(sCodigoAntecedente) & " ")
			oSB.Append(sAuditValues)
			oSB.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)


		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function

#End Region


#Region "dbCmdSelectExpedienteCeWeb"

	''' <summary>
	''' The left joins keep the expediente even when the given owner has no owner row on it
	''' (callers let in entities that hold one of its works) or it has no observations;
	''' only the given owner's row is joined, so other owners add no rows.
	''' </summary>
	Friend Function dbCmdSelectExpedientesCeweb(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(384)

			oSB.Append("Select e.Id_Expediente , Expediente_Codigo , Expediente_Codigo_Estudio , e.Antecedente ")
			oSB.Append(",  Fecha_Entrada ,  Titulo , o.Observaciones, Id_Objeto_Unico_Avisable as Id_Objeto_Avisable ")

			oSB.Append("FROM expedientes  e left outer join  expedientes_propietarios  p On e.id_expediente=p.id_expediente And p.id_entidad_propietario = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & " " &
			"left outer join expedientes_observaciones_estudio o On e.id_expediente=o.id_expediente ")


			' Observations are joined without any further condition, so each observation row of
			' the expediente produces its own result row. With no observations, the query returns
			' one row with a null Observaciones.
			oSB.Append("WHERE e.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "  ")

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function


	''' <summary>
	''' Lists every expediente that has an owner row for the given entity, newest entry date first.
	''' Each row carries a municipality name and an address line, both taken from correlated
	''' subqueries.
	''' </summary>
	Friend Function dbCmdSelectExpedientesUniversoWebCe(ByVal iIdEntidadPropietario As Integer) As IDbCommand
		Dim oSB As StringBuilder = Nothing
		Dim dbCmdOut As IDbCommand = Nothing

		Try
			oSB = New StringBuilder(384)

			oSB.Append("Select p.Id_Expediente, Expediente_Codigo, Expediente_Codigo_Estudio,Antecedente, " &
					   " Fecha_Entrada, " &
					   " Titulo, ")
			' The subquery picks the municipality name of the current address, meaning Fecha_Final
			' is null, that has the lowest id_Domicilio, restricted to Id_Idioma 2. If there is no
			' current address, or no name in that language, Concello is null.
			oSB.Append("(Select TOP(1) Nombre " &
				"From DATOS_Objetos_Domicilios INNER Join DATOS_Domicilios " &
				"On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio " &
				"INNER Join TIPOS_Areas_Geograficas_Idiomas " &
				"On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area " &
				"WHERE TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2 " &
				"And DATOS_Objetos_Domicilios.Fecha_Final Is NULL " &
				"And DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio=e.id_Expediente " &
				"order by DATOS_Objetos_Domicilios.id_Domicilio) As Concello,  ")
			' Builds the address line from the same address row chosen for Concello. ISNULL(x + '
			' ', '') leaves out a null number or floor together with its trailing space. For
			' example, Calle 'Real', Numero '5', Piso null and Codigo_Postal '15001' give 'Real 5
			' 15001'.
			oSB.Append("(Select TOP(1) DATOS_Domicilios.Calle + ' ' +" &
				"ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + " &
				"ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + " &
				"ISNULL(DATOS_Domicilios.Codigo_Postal, '') " &
				" From DATOS_Objetos_Domicilios INNER Join DATOS_Domicilios " &
				"On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio " &
				"INNER Join TIPOS_Areas_Geograficas_Idiomas " &
				"On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area " &
				"WHERE TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2 " &
				"And DATOS_Objetos_Domicilios.Fecha_Final Is NULL " &
				"And DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio=e.id_Expediente " &
				"order by DATOS_Objetos_Domicilios.id_Domicilio) As Emplazamiento  ")

			' The join starts from Expedientes_Propietarios, so an expediente appears once for
			' each owner row it has for this entity. Expedientes with no such row are left out
			' entirely.
			oSB.Append(" From Expedientes_Propietarios p" &
				 " INNER Join ")
			oSB.Append(" Expedientes e On p.Id_Expediente = e.Id_Expediente  ")

			oSB.Append("WHERE  p.id_entidad_propietario = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidadPropietario) & "  ")
			oSB.Append(" order by e.fecha_entrada desc ")

			dbCmdOut = Database("DBCentral").NewCommand(oSB.ToString)

		Catch ex As Exception
			If dbCmdOut IsNot Nothing Then
				dbCmdOut.Dispose()
				dbCmdOut = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			oSB = Nothing
		End Try

		Return dbCmdOut
	End Function

#End Region

End Module
