' Builds SQL commands against the "DBCentral" database for entities, their e-mails, phones,
' addresses and NIF history, plus a generic delete by id. Each function renders its values as
' literals through QueryLiteral, concatenates the statement in a StringBuilder, and returns an
' unexecuted IDbCommand from NewCommand for the caller to run. Several callers must chain these
' commands in order: changing an entity's NIF means closing the open histo_nif row, inserting a
' new one, then updating the NIF on datos_entidades_entidades. On any failure a function writes
' the exception to the log file and throws a new Generic.Log.LogSavedException with no inner
' exception, so callers only ever see that type.
Imports System.Text
Imports System.Text.RegularExpressions
Imports Generic.Databases
Imports Generic.Log.Server
Partial Public Module Consultas
	
#Region "  Datos_Entidades_Entidades_Mail                                                               "
	
	''' <summary>
	''' Closes the open link between an entity and one e-mail of one mail type by stamping
	''' fecha_final. Only rows whose fecha_final is still NULL are touched, so running it again on
	''' an already closed link updates nothing.
	''' </summary>
	Friend Function dbCmdUpdateDatosEntidadesEntidadesMailsFechaFinal(ByVal iIdEntidad As Integer, _
															ByVal iIdMail As Integer, _
															ByVal iIdTipoMail As Integer, _
															ByVal sAuditUpdateString As String) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(492)
			
			' getdate() takes the time from the database server's clock, unlike the methods below
			' that send the application's Now as a literal.
			sSQL.Append("UPDATE datos_entidades_entidades_mail Set fecha_final=getdate() ")
			' The audit fragment is pasted between the SET list and WHERE, so it must be empty or
			' begin with a comma that continues the SET list, and it must end in whitespace,
			' because "WHERE" follows it with no separator.
			sSQL.Append(sAuditUpdateString)
			
			' Each ") And ( " opens the next group while closing the previous one, so for ids 5, 7
			' and 2 the clause reads WHERE ( id_entidad = 5 ) And ( id_mail = 7 ) And (
			' id_tipo_mail = 2 ) And ( fecha_final Is NULL ), with each number rendered by
			' FromNumber.
			sSQL.Append("WHERE ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			sSQL.Append(") And ( id_mail = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdMail) & " ")
			sSQL.Append(") And ( id_tipo_mail = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoMail) & " ")
			sSQL.Append(") And ( fecha_final Is NULL ) ")
			
			' The command is built but not executed. Nothing here disposes it on success, so the
			' caller that runs it owns it.
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			' The original exception goes to the log file, and the caller receives a fresh
			' LogSavedException in its place. Every function in this module ends with this same
			' pattern.
			LogServer.SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function

#End Region
	
#Region "  Datos_Entidades_Entidades_Telefonos                                                            "

	''' <summary>
	''' Closes open phone links of an entity by stamping fecha_final with the server time. It can
	''' close either one phone type or every open row for that phone, depending on iIdTipoTelefono.
	''' </summary>
	Friend Function dbCmdUpdateDatosEntidadesEntidadesTelefonoFechaFinal(ByVal iIdEntidad As Integer, _
															ByVal iIdTelefono As Integer, _
															ByVal iIdTipoTelefono As Integer, _
															ByVal sAuditUpdateString As String) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(492)
			
			sSQL.Append("UPDATE datos_entidades_entidades_telefonos Set fecha_final=getdate() ")
			sSQL.Append(sAuditUpdateString)

			sSQL.Append("WHERE ( id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & ") ")

			sSQL.Append(" And ( id_telefono = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTelefono) & ") ")

			' -1 means any type: with iIdTipoTelefono = -1 the clause becomes id_entidad,
			' id_telefono and fecha_final Is NULL only, so every open row for that phone is closed
			' whatever its type. Any other value closes just that type.
			If iIdTipoTelefono <> -1 Then
				sSQL.Append(" And ( id_tipo_telefono = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTelefono) & ") ")
			End If
			
			sSQL.Append(" And ( fecha_final Is NULL ) ")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function

#End Region

#Region "  Datos_Entidades_Entidades                                                                    "

	''' <summary>
	''' Reads the entity's type id. The caller gets no row when the entity does not exist.
	''' </summary>
	Friend Function dbCmdSelectTipoEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(97)
			sSQL.Append("Select id_tipo_entidad ")
			sSQL.Append("FROM datos_entidades_entidades ")
			sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function

       ''' <summary>
       ''' Rewrites observaciones and stamps the last-modification user and time on one entity.
       ''' sObservaciones is typed Object so that the caller can pass DBNull.Value.
       ''' </summary>
       Public Function dbCmdUpdateEntidades(ByVal iIdEntidad As Integer, _
                                            ByVal sObservaciones As Object, _
                                            ByVal sUsuario As String) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(187)

               ' Only DBNull.Value becomes SQL null. Any other value is converted with CStr and
               ' quoted by FromString.
               If IsDBNull(sObservaciones) Then
                   sSQL.Append("UPDATE datos_entidades_entidades Set observaciones = null ")
               Else
                   sSQL.Append("UPDATE datos_entidades_entidades Set observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(sObservaciones)) & " ")
               End If

               sSQL.Append(" ,ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
               ' The timestamp is the application's Now, converted by FromDateTime, not the
               ' database clock.
               sSQL.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

               sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

       '///// ATENCION-> ESTE COMANDO NUNCA LO DEBEMOS CONSUMIR DESDE FRONTEARQUITECTO, EL PROCESO <TANKATLANTE>
       '///// ACCEDE A ARQ-PERSONAS Y EN OCASIONES NO SE SABRA EL 'USUARIO' QUE HALLA REALIZADO UN CAMBIO
       '///// PERO SI QUE SE RECONOZCA EL "PROCESO", POR TANTO, LA AUDITORIA DEBE PASARSE "EN CADA LLAMADA"
       '///// ES DECIR EL 'DBCMDUPDATEENTIDADES' NO ES VALIDO EN ESTE CASO
       Friend Function dbCmdUpdateEntidadAuditoria(ByVal iIdEntidad As Integer, _
                                                   ByVal sUsuario As String) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(187)

               ' No observaciones column is set here; the user column is first in the SET list,
               ' which is why it has no leading comma.
               sSQL.Append("UPDATE datos_entidades_entidades Set  ")

               sSQL.Append(" ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
               sSQL.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

               sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

       '///// ATENCION-> ESTE COMANDO NUNCA LO DEBEMOS CONSUMIR DESDE FRONTEARQUITECTO, EL PROCESO <TANKATLANTE>
       '///// ACCEDE A ARQ-ENTIDADES_ORGANISMOS, POR LO QUE NO HAY UN USUARIO QUE REALICE UN CAMBIO QUE DE ORIGEN
       '///// A UN UPDATE DE AUDITORIA, POR TANTO, EL UPDATE DE ALTAS/UPDATE/BAJAS DE AUDITORIA NO SE VA A CONSUMIR
       '///// ESTE ES EL MOTIVO POR EL QUE EN ESTE COMANDO SOLO UN ACTUALIZA LOS CAMPOS DE ULTIMA_MODIFICACION
       '///// EN EL SISTEMA ORIGEN, TODO ESE PROCESO ENTRARA <POR EL DBCMDUPDATEENTIDADES>

       '///// ATENCION-> ESTE COMANDO NUNCA LO DEBEMOS CONSUMIR DESDE FRONTEARQUITECTO, EL PROCESO <TANKATLANTE>
       '///// ACCEDE A ARQ-ENTIDADES_ORGANISMOS, POR LO QUE NO HAY UN USUARIO QUE REALICE UN CAMBIO QUE DE ORIGEN
       '///// A UN UPDATE DE AUDITORIA, POR TANTO, EL UPDATE DE ALTAS/UPDATE/BAJAS DE AUDITORIA NO SE VA A CONSUMIR
       '///// ESTE ES EL MOTIVO POR EL QUE EN ESTE COMANDO SOLO UN ACTUALIZA LOS CAMPOS DE ULTIMA_MODIFICACION
       '///// EN EL SISTEMA ORIGEN, TODO ESE PROCESO ENTRARA <POR EL DBCMDUPDATEENTIDADES>
       Friend Function dbCmdUpdateEntidadOrganismoAuditoria(ByVal iIdEntidad As Integer, _
                                                   ByVal sUsuario As String) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(187)

               ' Same stamp as dbCmdUpdateEntidadAuditoria, but applied to
               ' datos_entidades_organismos, whose rows are keyed by id_entidad as well.
               sSQL.Append("UPDATE datos_entidades_organismos Set  ")

               sSQL.Append(" ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
               sSQL.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

               sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

       '///// ATENCION-> ESTE COMANDO NUNCA LO DEBEMOS CONSUMIR DESDE FRONTEARQUITECTO, EL PROCESO <TANKATLANTE>
       '///// ACCEDE A ARQ-PERSONAS Y EN OCASIONES NO SABREMOS QUE USUARIO HA REALIZADO UN CAMBIO EN LA INFORMACION
       '///// DE LA PERSONA USUARIO, POR TANTO ESTE PROCESO NO TENDRA DATOS DE AUDITORIA SOBRE UPDATE, ALTA Y BAJAS
       '///// NOSOTROS INFORMAREMOS LA FECHA DE MODIFICACION Y EL PROCESO QUE ESTA RECIBIENDO DE FEATURES
       '///// EN ESTE COMANDO SOLO UN ACTUALIZA LOS CAMPOS DE ULTIMA_MODIFICACION
       '///// EN EL SISTEMA ORIGEN, TODO ESE PROCESO ENTRARA <POR EL DBCMDUPDATEENTIDADES>
       Friend Function dbCmdUpdateEntidadPersonaAuditoria(ByVal iIdEntidad As Integer, _
                                                   ByVal sUsuario As String) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(187)

               ' Same stamp again, applied to datos_entidades_personas by id_entidad.
               sSQL.Append("UPDATE datos_entidades_personas Set  ")

               sSQL.Append(" ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
               sSQL.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

               sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

       '///// ATENCION-> ESTE COMANDO NUNCA LO DEBEMOS CONSUMIR DESDE FRONTEARQUITECTO, EL PROCESO <TANKATLANTE>
       '///// ACCEDE A ARQ-ENCARGANTES-ENTIDAD Y NO PODEMOS OBTENER EL USUARIO QUE LO ESTA EJECUTANDO, POR TANTO
       '///// NO PODEMOS RELLENAR (FIABLEMENTE) LOS DATOS DE AUDITORIA, SOOLO PODEMOS INFORMAR LA FECHA_MODIFICACION
       '///// RELLANDO CON FEATUREASTERISK Y LA FECHA
       Friend Function dbCmdUpdateEncarganteAuditoria(ByVal iIdEntidad As Integer, _
                                   ByVal sUsuario As String) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(187)

               sSQL.Append("UPDATE encargantes Set  ")

               sSQL.Append(" ultima_modificacion_usuario = " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuario) & " ")
               sSQL.Append(" ,ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")

               ' The value passed as iIdEntidad is matched against id_encargante of the
               ' encargantes table, so the caller must pass an encargante id.
               sSQL.Append("WHERE id_encargante = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

	''' <summary>
	''' Overwrites the type, NIF and observaciones of one entity in a single UPDATE. Unlike
	''' dbCmdUpdateNIFDatosEntidades, it writes no histo_nif row, so any NIF history has to be kept
	''' by the caller.
	''' </summary>
	Public Function dbCmdUpdateCompletoEntidades(ByVal iIdEntidad As Integer, _
	                                             ByVal iIdTipoEntidad As Integer, _
                                                    ByVal sNif As String, _
                                                    ByVal sObservaciones As Object, _
                                                    ByVal sAuditUpdate As String) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(187)
			
			sSQL.Append("UPDATE datos_entidades_entidades Set ")
			
			' The type id is written with CStr rather than QueryLiteral; an Integer renders as
			' plain digits with an optional minus sign.
			sSQL.Append(" id_Tipo_Entidad = " & CStr(iIdTipoEntidad) & ", ")
			sSQL.Append(" Nif = " & Database.Item("DBCentral").QueryLiteral.FromString(sNif) & ", ")
			If IsDBNull(sObservaciones) Then
				sSQL.Append(" observaciones = null ")
			Else
				sSQL.Append(" observaciones = " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(sObservaciones)) & " ")
			End If
			
			' observaciones is the last column in the SET list, so sAuditUpdate must start with a
			' comma and end in whitespace before WHERE. With an empty fragment, the statement ends
			' "observaciones = null  WHERE …".
			sSQL.Append(" " & sAuditUpdate)
			
			sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function
	
	''' <summary>
	''' Returns every column of one entity row, or no row when the id is unknown.
	''' </summary>
	Public Function dbCmdSelectEntidades(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(130)
			sSQL.Append("Select * ")
			sSQL.Append("FROM datos_entidades_entidades ")
			sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function
	
	Friend Function dbCmdSelectNombreEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(482)
			
			'Se utilizan dos Left outer join porque puede haber varios organismos con el mismo nif
			
			sSQL.Append(" SELECT ")
			' Under SQL Server's default null-concatenation setting, the person name becomes NULL
			' if any of its three parts is NULL, so a person missing apellido2 falls back to the
			' organism name. An entity found in neither joined table yields Nombre NULL.
			sSQL.Append(" coalesce(p1.nombre+ ' '+p1.apellido1+' '+p1.apellido2,o1.nombre) as Nombre ")
			sSQL.Append(" FROM  ")
			sSQL.Append("  datos_entidades_entidades de1 ")
			sSQL.Append("  Left outer join datos_Entidades_personas p1 On de1.id_entidad=p1.id_entidad  ")
			sSQL.Append(" Left outer join datos_Entidades_organismos o1 On de1.id_entidad=o1.id_entidad  ")
			sSQL.Append(" WHERE de1.Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function

	Friend Function dbCmdSelectCountEntidadesFormNif(ByVal sNIF As String) As System.Data.IDbCommand

		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand

		Try
			sSQL = New StringBuilder(130)
			' Returns one scalar row: 0 when no entity has that NIF, or more than 1 when the NIF
			' is shared. The NIF is compared exactly as passed; no trimming or case change is
			' applied here.
			sSQL.Append("Select Count(*) ")
			sSQL.Append("FROM datos_entidades_entidades ")
			sSQL.Append("WHERE NIF = " & Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ")

			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try

		Return dbCom
	End Function

	''' <summary>
	''' Shortcut for the two-argument overload with no ORDER BY, so the row order among entities
	''' sharing the NIF is whatever the database returns.
	''' </summary>
	Friend Function dbCmdSelectIdEntidadFromNIF(ByVal sNIF As String) As System.Data.IDbCommand

		Try
			Return dbCmdSelectIdEntidadFromNIF(sNIF, False)
		Catch ex As Exception
			LogServer.SaveErrorInLogFile(ex, New String() {sNIF})
			Throw New Generic.Log.LogSavedException
		Finally
		End Try
	End Function

	Friend Function dbCmdSelectIdEntidadFromNIF(ByVal sNIF As String, ByVal bOrderByDesc As Boolean) As System.Data.IDbCommand

		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand

		Try
			sSQL = New StringBuilder(154)
			sSQL.Append("SELECT id_entidad ")
			sSQL.Append("FROM datos_entidades_entidades ")
			sSQL.Append("WHERE nif = " & Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ")
			' With bOrderByDesc, the highest id_entidad comes first, so a caller reading only the
			' first row gets the most recently numbered entity with that NIF.
			If bOrderByDesc Then
				sSQL.Append(" order by id_entidad desc ")
			End If

			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
               LogServer.SaveErrorInLogFile(ex, New String() {sNIF})
               Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try

		Return dbCom
	End Function
	
	Friend Function dbCmdSelectIdEntidadFromNIFDeColegiado(ByVal sNIF As String) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(154)
               sSQL.Append("Select arq_colegiados.id_entidad ")
               ' The inner join limits the result to entities that also have a row in
               ' Arq_Colegiados. A NIF belonging only to a non-colegiado entity returns no row.
               sSQL.Append("FROM datos_entidades_entidades inner join Arq_Colegiados On datos_entidades_entidades.id_entidad=Arq_Colegiados.id_entidad ")
               sSQL.Append("WHERE nif = " & Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex, New String() {sNIF})
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

	''' <summary>
	''' Acts as an existence check: it returns the same id back when the entity is in
	''' arq_colegiados, and no row otherwise.
	''' </summary>
	Friend Function dbCmdSelectIdColegiadoDeEntidad(ByVal iIdEntidadColegiado As Integer) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(154)
			sSQL.Append("Select arq_colegiados.id_entidad ")
			sSQL.Append("FROM arq_colegiados ")
			sSQL.Append("WHERE id_entidad= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado) & " ")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function

	''' <summary>
	''' Existence check for an entity id: the single scalar row is 0 when the id is unknown.
	''' </summary>
	Friend Function dbCmdSelectCountEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand

		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand

		Try
			sSQL = New StringBuilder(130)
			sSQL.Append("Select Count(*) ")
			sSQL.Append("FROM datos_entidades_entidades ")
			sSQL.Append("WHERE id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try

		Return dbCom
	End Function

#End Region

#Region "  Datos_Entidades_Nif                                                                          "

	''' <summary>
	''' Closes the entity's current NIF in histo_nif by giving it the supplied end date. Run it
	''' before dbCmdInsertNuevoNIF: the filter matches every open row of the entity, so running it
	''' afterwards would also close the new row whenever that row's fecha_final is stored as null.
	''' </summary>
	Friend Function dbCmdUpdateFechaFinalNIF(ByVal iIdEntidad As Integer, _
	                                         ByVal dtFechaFinal As Date, _
                                                ByVal sAuditUpdateValues As String) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(300)

			sSQL.Append("UPDATE histo_nif SET ")
			' dtFechaFinal is the caller's date, not the server's time, so the close date can be
			' set to match the new row's fecha_inicial.
			sSQL.Append("fecha_final = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal) & " ")
			' Follows the fecha_final assignment, so the fragment must be empty or start with a
			' comma. No trailing space is needed because " WHERE" brings its own.
			sSQL.Append(sAuditUpdateValues)
			sSQL.Append(" WHERE Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			sSQL.Append(" AND fecha_final Is null")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			LogServer.SaveErrorInLogFile(ex, New String() {CStr(iIdEntidad), dtFechaFinal.ToString()})
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function

       ''' <summary>
       ''' Opens a new histo_nif row for the entity with the given NIF, starting on dtFechaInicial.
       ''' </summary>
       Public Function dbCmdInsertNuevoNIF(ByVal iIdEntidad As Integer, _
                                           ByVal sNIF As String, _
                                           ByVal dtFechaInicial As Date, _
                                           ByVal sAuditInsertInto As String, _
                                           ByVal sAuditInsertValues As String) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(250)

               ' sAuditInsertInto lands after fecha_cambio inside the column list, so it must be
               ' empty or start with a comma. It must list the same columns, in the same order, as
               ' the values in sAuditInsertValues.
               sSQL.Append("INSERT INTO histo_nif ( " & _
                           "id_entidad , " & _
                           "nif , " & _
                           "fecha_inicial, " & _
                           "fecha_final, " & _
                           "fecha_cambio " & _
                           sAuditInsertInto & ")")
               sSQL.Append(" VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " , " & Database.Item("DBCentral").QueryLiteral.FromString(sNIF) & " ")
               ' fecha_final is left open: FromDateTime writes DateTime.MinValue as NULL, so the
               ' close step in dbCmdUpdateFechaFinalNIF, which matches only rows where
               ' fecha_final Is null, finds this row.
               sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " , " & Database.Item("DBCentral").QueryLiteral.FromDateTime(System.DateTime.MinValue) & " ")
               ' fecha_cambio receives dtFechaInicial too, so the change date and the start date
               ' of a new row are always equal.
               sSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
               ' sAuditInsertValues is placed right after the fecha_cambio value, before the
               ' closing parenthesis, so it needs a leading comma whenever it is not empty.
               sSQL.Append(sAuditInsertValues & " ) ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex)
               Throw New Generic.Log.LogSavedException
           Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
	End Function
	
	''' <summary>
	''' Sets the current NIF on the entity row, the last step after histo_nif has been closed and
	''' reopened. The audit fragment follows the NIF assignment, so it must be empty or start with a
	''' comma.
	''' </summary>
	Public Function dbCmdUpdateNIFDatosEntidades(ByVal iIdEntidad As Integer, _
	                                             ByVal sNuevoNIF As String, _
                                                    ByVal sAuditUpdateValues As String) As System.Data.IDbCommand
		
		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand
		
		Try
			sSQL = New StringBuilder(300)
			
			sSQL.Append("UPDATE DATOS_Entidades_Entidades SET ")
			sSQL.Append("NIF = " & Database.Item("DBCentral").QueryLiteral.FromString(sNuevoNIF) & " ")
			sSQL.Append(sAuditUpdateValues)
			sSQL.Append(" WHERE Id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
			
			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
			' The log entry records the entity id and the new NIF so the failed change can be
			' traced.
			LogServer.SaveErrorInLogFile(ex, New String() {CStr(iIdEntidad), sNuevoNIF})
			Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try
		
		Return dbCom
       End Function

#End Region

#Region "  Datos_Objetos_Domicilios                                                                     "

       ''' <summary>
       ''' Lists the address ids attached to an entity. The entity id is matched against
       ''' id_objeto_con_domicilio, so addresses of other kinds of owner with the same numeric id
       ''' would match as well.
       ''' </summary>
       Friend Function dbCmdSelectIdDomiciliosDeEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(300)
               sSQL.Append("Select Id_Domicilio from Datos_Objetos_Domicilios ")
               sSQL.Append("where id_objeto_con_domicilio = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex, New String() {CStr(iIdEntidad)})
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

#End Region

#Region "  Datos_Entidades_Entidades_Telefonos                                                          "

       ''' <summary>
       ''' Lists every phone id linked to the entity, including links already closed with
       ''' fecha_final.
       ''' </summary>
       Friend Function dbCmdSelectIdTelefonosDeEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(300)
               sSQL.Append("Select Id_Telefono from Datos_Entidades_Entidades_Telefonos ")
               sSQL.Append("where id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex, New String() {CStr(iIdEntidad)})
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

#End Region

#Region "  Datos_Entidades_Entidades_Mail                                                               "

       ''' <summary>
       ''' Lists every e-mail id linked to the entity. Closed links are included, since there is no
       ''' fecha_final filter.
       ''' </summary>
       Friend Function dbCmdSelectIdMailsDeEntidad(ByVal iIdEntidad As Integer) As System.Data.IDbCommand

           Dim sSQL As StringBuilder
           Dim dbCom As System.Data.IDbCommand

           Try
               sSQL = New StringBuilder(300)
               sSQL.Append("Select Id_Mail from Datos_Entidades_Entidades_Mail ")
               sSQL.Append("where id_Entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

               dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
           Catch ex As Exception
               If Not dbCom Is Nothing Then
                   dbCom.Dispose()
                   dbCom = Nothing
               End If
               LogServer.SaveErrorInLogFile(ex, New String() {CStr(iIdEntidad)})
               Throw New Generic.Log.LogSavedException
           Finally
               sSQL = Nothing
           End Try

           Return dbCom
       End Function

#End Region

#Region "  Funciones genericas                                                                          "
       
	''' <summary>
	''' Deletes every row of the named table whose named column equals iIdValor. The table and
	''' column names are pasted into the SQL as they are; only the value goes through QueryLiteral.
	''' </summary>
	Public Function dbCmdDeleteGenerico(ByVal iIdValor As Integer, ByVal sNombreTabla As String, ByVal sNombreCampo As String) As System.Data.IDbCommand

		Dim sSQL As StringBuilder
		Dim dbCom As System.Data.IDbCommand

		Try
			'Los nombres de tabla y campo solo pueden ser identificadores
			If Not Regex.IsMatch(If(sNombreTabla, ""), "^[\w\.\[\]]*$") OrElse Not Regex.IsMatch(If(sNombreCampo, ""), "^[\w\.\[\]]*$") Then
				' This ArgumentException is caught by the Catch below, logged along with the
				' names, and replaced by LogSavedException, so callers never receive it directly.
				Throw New ArgumentException("Nombre de tabla o campo no valido")
			End If

			sSQL = New StringBuilder(300)
			sSQL.Append("Delete From " & sNombreTabla & " ")
			sSQL.Append("where " & sNombreCampo & " = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdValor) & " ")

			dbCom = Database.Item("DBCentral").NewCommand(sSQL.ToString())
		Catch ex As Exception
			If Not dbCom Is Nothing Then
				dbCom.Dispose()
				dbCom = Nothing
			End If
               ' The log entry carries the value, the table and the column, so a rejected name can
               ' be identified from the log file alone.
               LogServer.SaveErrorInLogFile(ex, New String() {CStr(iIdValor), sNombreTabla, sNombreCampo})
               Throw New Generic.Log.LogSavedException
		Finally
			sSQL = Nothing
		End Try

		Return dbCom
	End Function

#End Region
	
End Module
