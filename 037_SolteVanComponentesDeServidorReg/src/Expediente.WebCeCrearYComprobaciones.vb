' Loads, validates and writes expediente records for the web channel, as part of the Expediente
' class. WebCeDameDatosExpediente reads one expediente into a DataSet, enlarges its row with
' computed permission and encomenda columns, and attaches trabajos, addresses and agents through
' Documento and other helpers. The WebCeComprobaciones routines share one pattern: they append
' messages to a ByRef message table and can only set the ByRef blocking flag to True, so a caller
' can run several checks in a row and decide afterwards. The insert routine writes several rows
' inside the caller's transaction. Every method logs unexpected exceptions and rethrows them as
' LogSavedException, which callers pass through without logging again.
#Region " Imports "

Imports SolteVan.ComponentesDeServidor.Constantes
Imports System.Web.Services
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Utilidades
Imports SolteVan.ComponentesDeServidor.Utilidades

#End Region 'Imports

Partial Public Class Expediente
	Inherits MarshalByRefObject
	Implements IAvisable


#Region " Constantes "

#End Region ' Constantes

#Region " Crear "

   ''' <summary>
   ''' Builds the DataSet the web client shows for one expediente owned by the entity. If the query
   ''' returns no row, the result holds only the empty expediente table and none of the extra
   ''' columns or tables.
   ''' </summary>
   Public Function WebCeDameDatosExpediente(ByVal iIdExpediente As Integer, _
                                            ByVal iIdioma As Byte, _
                                            ByVal iIdEntidadPropietario As Integer, _
                                            Optional ByVal bMostrarDatosTrabajosCompletos As Boolean = False) As DataSet

       Dim dSetResult As DataSet
       Dim dbcmd As IDbCommand
       Dim oDocumento As New Documento
       Dim oExpediente As New Expediente
       Dim oTablaTipos As New TablasTipos
	Dim drFila As DataRow
	Dim iIdTipologia As Integer
       Dim sWhere As String = ""
       Dim sOrderBy As String = ""

       Try
           dSetResult = New DataSet

           ' The select is filtered by both the expediente id and the owning entity, so another
           ' entity's expediente comes back empty.
           dbcmd = Consultas.dbCmdSelectExpedientesCeweb(iIdExpediente, iIdEntidadPropietario)
           Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSetResult, TABLA_EXPEDIENTE)


           ' All enrichment below writes to row 0 only, so just the first row returned gets the
           ' computed values.
           If dSetResult.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then
               ' Adds the Emplazamiento-type addresses of the expediente into the same DataSet.
               WebCeGetDireccionesExpediente(iIdExpediente, dSetResult, TiposDireccionesExp.Emplazamiento, "")

               ' These columns are added after the fill, so each starts as DBNull in row 0 until
               ' it is set below. All except Descripcion_Encomenda_Actual are typed as Byte.
               dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("Id_Trabajo_Encomenda_Actual", Type.GetType("System.Byte"))
               dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("Id_Tipo_Grupo_Tematico_Actual", Type.GetType("System.Byte"))
               dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("Id_Tipo_Autorizacion_Municipal_Actual", Type.GetType("System.Byte"))
               dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("Descripcion_Encomenda_Actual")
               dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("SePuede_Editar", Type.GetType("System.Byte"))
               dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("SePuede_Eliminar", Type.GetType("System.Byte"))
               dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("SePuede_EditarSoloDatosEstudio", Type.GetType("System.Byte"))
			dSetResult.Tables(TABLA_EXPEDIENTE).Columns.Add("SePuede_CrearTrabajo", Type.GetType("System.Byte"))

               ' Fills the "Trabajos" table that the loop below reads. Passing Not
               ' bMostrarDatosTrabajosCompletos means the default call of False asks for the
               ' reduced form.
               oDocumento.WebCeDatosTrabajo(iIdExpediente, -1, iIdioma, iIdEntidadPropietario, dSetResult, False, Not bMostrarDatosTrabajosCompletos, False)
               ' Editing starts allowed and is turned off once any trabajo has a
               ' fecha_tramitacion. Example: with three trabajos where only the second has a date,
               ' the flag ends at 0.
               dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("SePuede_Editar") = 1
               For Each drFila In dSetResult.Tables("Trabajos").Rows()

                   If Not drFila.Item("fecha_tramitacion") Is DBNull.Value Then

                       dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("SePuede_Editar") = 0
                   End If
                   ' After the loop this holds the id_trabajo of the last row in table order, and
                   ' 0 if there were no trabajos. It is the fallback document for the agent
                   ' lookup.
                   iIdTipologia = drFila.Item("id_trabajo")
               Next

               dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("SePuede_Eliminar") = 1
               ' Deletion is blocked once Documento reports any presented trabajo in the
               ' expediente. The check runs without a transaction.
               If oDocumento.WebCeComprobarHayTrabajosPresentadosEnExpediente(Nothing, iIdExpediente) Then dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("SePuede_Eliminar") = 0

               ' Always set to 1 on this path; nothing in this method lowers it.
               dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("SePuede_EditarSoloDatosEstudio") = 1

			' A positive result is the id of the encomenda trabajo. Zero or less means there is
			' none, and that value also turns SePuede_CrearTrabajo off.
			Dim iIdTrabajoEncomenda As Integer = oExpediente.ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, False)
			dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0).Item("SePuede_CrearTrabajo") = IIf(iIdTrabajoEncomenda > 0, True, False)

               If dSetResult.Tables(TABLA_EXPEDIENTE).Rows.Count > 0 Then
                   If iIdTrabajoEncomenda > 0 Then
                       dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0)("Id_Trabajo_Encomenda_Actual") = iIdTrabajoEncomenda
					' Both values are read from fields of the encomenda document itself, not from
					' the expediente row.
					Dim iIdTipoGrupoTematico As Integer = oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajoEncomenda, "id_tipo_grupo_obra")
					Dim iIdTipoAutorizacionMunicipal As Integer = oDocumento.DameValorCampoEnDocumento(iIdExpediente, iIdTrabajoEncomenda, "id_tipo_autorizacion_municipal")
                       dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0)("Id_Tipo_Grupo_Tematico_Actual") = iIdTipoGrupoTematico
					dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0)("Id_Tipo_Autorizacion_Municipal_Actual") = iIdTipoAutorizacionMunicipal
                       ' The description is looked up only when a grupo temático exists. Otherwise
                       ' Descripcion_Encomenda_Actual stays DBNull while the two Id columns still
                       ' receive the raw values.
                       If iIdTipoGrupoTematico > 0 Then
                           dSetResult.Tables(TABLA_EXPEDIENTE).Rows(0)("Descripcion_Encomenda_Actual") = GetDescripcionTipoEncomenda(iIdTipoGrupoTematico, iIdTipoAutorizacionMunicipal, iIdioma)
                       End If
                   End If

                   ' Agents come from the encomenda document if there is one, otherwise from the
                   ' last trabajo seen in the loop. Example: encomenda 0 and trabajos 3 then 5
                   ' gives document 5.
                   WebCeDameAgentesExpediente(Nothing, dSetResult, iIdExpediente, IIf(iIdTrabajoEncomenda > 0, iIdTrabajoEncomenda, iIdTipologia), iIdioma)
               End If
           End If

       Catch exLog As Generic.Log.LogSavedException
           ' An already logged error is rethrown unchanged. Any other exception is written to the
           ' log file and replaced by a new LogSavedException, so its detail survives only in the
           ' log.
           Throw exLog
       Catch ex As Exception
           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException
       Finally
           ' Runs on success and on failure, dropping the helper instances created at the top.
           oExpediente = Nothing
           oDocumento = Nothing
           oTablaTipos = Nothing
       End Try

       ' Reached only when no exception escaped. The DataSet may contain just the empty expediente
       ' table.
       Return dSetResult

   End Function

   ''' <summary>
   ''' Adds the agents of one document of the expediente to the caller's DataSet, then formats the
   ''' agent tables for the requested language. The lookup runs with no transaction and with the Web
   ''' origin.
   ''' </summary>
   Public Sub WebCeDameAgentesExpediente(ByVal dbtrans As System.Data.IDbTransaction, _
                                           ByRef dSetResult As DataSet, _
                                           ByVal iIdExpediente As Integer, _
                                           ByVal iIdDocumento As Integer, _
                                           ByVal iIdioma As Byte)
       Dim oDocumento As New Documento

       Try
           ' Must run before the formatting call, which works on the agent tables this call places
           ' in dSetResult.
           oDocumento.DameAgentesDocumento(Nothing, dSetResult, iIdExpediente, iIdDocumento, False, TiposAplicacionesOrigen.Web)
           oDocumento.WebCeFormatearTablasAgentes(dSetResult, iIdioma, True)

       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception
           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException
       Finally

       End Try
   End Sub

   ''' <summary>
   ''' Creates a new expediente and returns its id. Every command is bound to dbtrans, so a rollback
   ''' by the caller undoes the main row, the observations, the tipología and the attribute rows
   ''' together. The sequence values are drawn outside that transaction.
   ''' </summary>
   Private Function WebCeInsertaExpediente(ByVal dbtrans As System.Data.IDbTransaction, _
                                           ByVal sCodigoExpedienteEstudio As String, _
                                           ByVal dtFechaEntrada As DateTime, _
                                           ByVal sTitulo As String, _
                                           ByVal sObservaciones As String, _
                                           ByVal sCodigoAntecedente As String,
										ByVal oAuditValues() As Object) As Integer

	Dim iIdExpediente As Integer
       Dim dbcmd As IDbCommand
       Dim iIdPropiedad As Integer
       Dim iIdPropietarioEscritura As Integer
	Dim iCodDelegacionDigital As Integer
	Dim register As DataRow
	Dim registerExpediente As New DataTable

       Try
		' Holds attribute id and value pairs. Two rows are seeded here, and each is inserted with
		' value 0 for the new expediente further down.
		registerExpediente.Columns.Add("Id_atributo")
		registerExpediente.Columns.Add("valor")

		registerExpediente.Rows.Add("1", 0)
		registerExpediente.Rows.Add("2", 0)

		' Draws the id from the Expediente sequence. When the provider is SqlServer the sequence
		' is advanced once more and that second value becomes the id.
		iIdExpediente = Generic.Databases.Database.Item("DBCentral").Sequences.GetNextSequence(SequenceKeys.Expediente)

		' sacamos la clave del registro
		If Generic.Databases.Database.Item("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
			iIdExpediente = Generic.Databases.Database.Item("DBCentral").Sequences.GetNextSequence(SequenceKeys.Expediente)
		End If

		' A separate Propietario sequence value is stored on the new expediente row through the
		' insert command.
		iIdPropiedad = Generic.Databases.Database.Item("DBCentral").Sequences.GetNextSequence(SequenceKeys.Propietario)

		iCodDelegacionDigital = System.Configuration.ConfigurationSettings.AppSettings.Get("CodDelegacionDigital")

		' Observations are passed as Nothing here because they are stored by their own insert
		' after the main row.
		dbcmd = Consultas.dbCmdInsertExpedientesCeWeb(iIdExpediente, _
													sCodigoExpedienteEstudio, _
													dtFechaEntrada, _
													sTitulo, _
													Nothing, _
													iIdPropiedad, _
													sCodigoAntecedente,
													oAuditValues)

           ' Binding the command to the caller's transaction keeps this row inside the same unit
           ' of work as the inserts that follow.
           dbcmd.Transaction = dbtrans

           Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbcmd)

           ' Uses the same transaction and the new id, so the observations are committed or rolled
           ' back together with the expediente row.
           InsertarExpedienteObservacionesEstudio(dbtrans, iIdExpediente, sObservaciones, oAuditValues)

           ' insertamos el tipo de documento TORTAFEN
		dbcmd = Consultas.dbCmdInsertExpedientesTipologias(iIdExpediente, 56, 1, oAuditValues)
		' The tipología row is tied to the caller's transaction like the others.
		dbcmd.Transaction = dbtrans
		Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbcmd)

		' Inserts one attribute row per entry in the seeded table, each under the same
		' transaction.
		For Each register In registerExpediente.Rows
			dbcmd = Consultas.dbCmdInsertAtributosExpediente(iIdExpediente, register("id_Atributo"), register("valor"), oAuditValues)
			dbcmd.Transaction = dbtrans
			Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbcmd)
		Next

       	' Returned only after every insert succeeded. Commit is left to the owner of dbtrans.
       	Return iIdExpediente

       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception

           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

           Throw New Generic.Log.LogSavedException

       Finally

       End Try

   End Function

   ''' <summary>
   ''' Updates an existing expediente without a transaction: the observations are written first and
   ''' committed on their own, so a failure in the main update leaves them already changed. The
   ''' return value is whatever ExecuteQuery returns for the update.
   ''' </summary>
   Public Function WebCeActualizaExpediente(ByVal iIdExpediente As Integer, _
                                           ByVal sCodigoExpedienteEstudio As String, _
                                           ByVal dtFechaEntrada As DateTime, _
                                           ByVal sTitulo As String, _
                                           ByVal sObservaciones As String, _
                                           ByVal sCodigoAntecedente As String,
										ByVal oAuditValues() As Object) As Integer

       Dim dbcmd As IDbCommand

       Try

           ' Observations are updated before the main row, under no transaction.
           ActualizarExpedienteObservacionesEstudio(Nothing, iIdExpediente, sObservaciones, oAuditValues)

           dbcmd = Consultas.dbCmdUpdateExpedientesCeWeb(iIdExpediente, _
                                                           sCodigoExpedienteEstudio, _
                                                           dtFechaEntrada, _
                                                           sTitulo, _
                                                           Nothing, _
                                                           sCodigoAntecedente,
														oAuditValues)

           ' Runs the command outside any transaction, matching the observations update above.
           dbcmd.Transaction = Nothing

           Return Generic.Databases.Database.Item("DBCentral").ExecuteQuery(dbcmd)

       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception

           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException

       Finally

       End Try


   End Function

   ''' <summary>
   ''' Links an owner entity to an expediente inside the caller's transaction. The returned value is
   ''' the scalar produced by the insert command, not the incoming expediente id.
   ''' </summary>
   Private Function InsertaExpedientePropietario(ByVal dbtrans As System.Data.IDbTransaction, _
                                           ByVal iIdExpediente As Integer, _
                                           ByVal pIdPropietario As Integer,
										ByVal oAuditValues() As Object) As Integer

       Dim dbcmd As IDbCommand

       Try


           dbcmd = Consultas.dbCmdInsertExpedientesPropietarios(iIdExpediente, pIdPropietario, oAuditValues)

           ' Runs in the caller's transaction so the owner link rolls back with the rest of the
           ' operation.
           dbcmd.Transaction = dbtrans

           ' The parameter variable is overwritten with the scalar result, and that result is what
           ' is returned.
           iIdExpediente = Generic.Databases.Database.Item("DBCentral").GetScalarFromQuery(dbcmd)

           Return iIdExpediente


       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception

           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

           Throw New Generic.Log.LogSavedException

       Finally

       End Try


   End Function

   ''' <summary>
   ''' Validates the values for creating or changing an expediente. Each failed rule adds one
   ''' message and sets the blocking flag, and no rule clears it. bEsInsercion turns off the
   ''' duplicate-code lookup once the study code already failed a format rule, so a bad code yields
   ''' its own message instead of a duplicate one.
   ''' </summary>
   Private Sub WebCeComprobacionesInsertaExpediente(ByRef dTableMensajesProcesado As DataTable, _
                                                   ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                                   ByVal bIgnorarObservaciones As Boolean, _
                                                   ByVal iIdioma As Byte, _
                                                   ByVal iIdEntidadPropietario As Integer, _
                                                   ByVal iIdExpediente As Integer, _
                                                   ByVal sCodigoExpedienteEstudio As String, _
                                                   ByVal dtFechaEntrada As DateTime, _
                                                   ByVal sTitulo As String, _
                                                   ByVal sObservaciones As String, _
                                                   ByVal sCodigoAntecedente As String, _
                                                   ByVal dTableDirecciones As DataTable)

       Dim dSetDeConsulta As New DataSet
       Dim bEsInsercion As Boolean = True

       Try


           'comprobamos que estén informados los campos de titulo y fecha de entrada
           If sTitulo Is Nothing OrElse sTitulo.Trim = "" Then
               ' A title that is Nothing, empty or only spaces is rejected with a localized
               ' message.
               Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                              Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesSinTitulo", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)))
               bHayIncidenciasQueImpidenGrabacion = True
           End If

           ' Control de formatos de TORTAFEN:
           If Not sCodigoExpedienteEstudio = "" Then
               ' A study code must not have the TORTAFEN format. The antecedent below is required
               ' to have it, which is the opposite rule.
               If bCompruebaSiEsCodigoExpedienteTORTAFEN(sCodigoExpedienteEstudio) Then
                   Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                                  Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesCodigoEstudioFormatoTortafen", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)))
                   bHayIncidenciasQueImpidenGrabacion = True
                   bEsInsercion = False

               End If
           End If

		' Rejects study codes containing any of the listed characters. Unlike the other checks,
		' this message is a fixed literal and is not localized.
		If Not sCodigoExpedienteEstudio = "" AndAlso ((sCodigoExpedienteEstudio.Contains("/")) Or (sCodigoExpedienteEstudio.Contains("\")) Or (sCodigoExpedienteEstudio.Contains("'")) Or (sCodigoExpedienteEstudio.Contains("´")) Or (sCodigoExpedienteEstudio.Contains("|")) Or (sCodigoExpedienteEstudio.Contains(">")) Or (sCodigoExpedienteEstudio.Contains("<")) Or (sCodigoExpedienteEstudio.Contains("*")) Or (sCodigoExpedienteEstudio.Contains("?")) Or (sCodigoExpedienteEstudio.Contains("¿")) Or (sCodigoExpedienteEstudio.Contains(":")) Or (sCodigoExpedienteEstudio.Contains("""")) Or (sCodigoExpedienteEstudio.Contains("!")) Or (sCodigoExpedienteEstudio.Contains("¡")) Or (sCodigoExpedienteEstudio.Contains("&"))) Then
			Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor,
				"Debe evitar caracteres / \ ' ´ | < > * ? ¿ ! ¡ & : "" en código de estudio")
			bHayIncidenciasQueImpidenGrabacion = True
			bEsInsercion = False
		End If

		' The antecedent is optional. It is validated only when it is not empty.
		If Not sCodigoAntecedente = "" Then
               If Not bCompruebaSiEsCodigoExpedienteTORTAFEN(sCodigoAntecedente) Then
                   Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                                  Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesAntecedenteNoTortafen", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)))
                   bHayIncidenciasQueImpidenGrabacion = True

               End If
           End If

           ' ***************************************
           ' COMPROBACIONES COMUNES A UPDATE Y A INSERT

           ' Comprobamos que no se pone fecha de publicación posterior (en el futuro) a la de hoy
           ' Dar una tolerancia de 1 día en previsión de posibles diferencias horarias con el cliente. !!!
           If dtFechaEntrada >= CDate(Now.ToShortDateString).AddDays(1) Then
               ' The limit is midnight of tomorrow. Example: on day D, an entry on day D at any
               ' hour passes, while an entry on day D+1 at 00:00 or later is rejected.
               Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                              Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesFechaentradaPosteriorActual", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)))
               bHayIncidenciasQueImpidenGrabacion = True
           End If


           ' Looks for another expediente of the same entity with the same study code. The current
           ' id is excluded, so an update that keeps its own code finds no match. Example:
           ' expediente 7 saving code A1, held only by 7, gives 0 rows.
           If bEsInsercion AndAlso WebCeGetUniversoDeExpedientes(iIdEntidadPropietario, "").Tables("expedientes").Select("id_expediente<> " & iIdExpediente.ToString & " And expediente_codigo_estudio= '" & sCodigoExpedienteEstudio & "'").Length > 0 Then
               Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                              Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesCodigoEstudioExiste", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)))
               bHayIncidenciasQueImpidenGrabacion = True
           End If

       Catch exLog As Generic.Log.LogSavedException
           ' Even on failure a message is added to the table before rethrowing, so the caller's
           ' message table still explains the stop.
           Utilidades.WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorAlProcessoPeticion, exLog.Message)
           Throw exLog
       Catch ex As Exception
           WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorAlProcessoPeticion, ex.Message)
           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException
       Finally

       End Try


   End Sub

   ''' <summary>
   ''' Checks that an expediente can be read by the entity. The ownership test runs only if the id
   ''' exists, so a missing id yields exactly one message.
   ''' </summary>
   Friend Sub WebCeComprobacionesSelectExpedienteParaConsulta(ByRef dTableMensajesProcesado As DataTable, _
                                                  ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                                  ByVal bIgnorarObservaciones As Boolean, _
                                                  ByVal iIdioma As Byte, _
                                                  ByVal iIdEntidadPropietario As Integer, _
                                                  ByVal iIdExpediente As Integer)

       Try
           ' ExisteIdExpediente returns a number where 0 means the id was not found, and any other
           ' value counts as found.
           Dim bExisteIdExpediente As Boolean = IIf(ExisteIdExpediente(iIdExpediente) = 0, False, True)

           If Not bExisteIdExpediente Then
               WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                   Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesNoExisteIdExpediente", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)) & " " & iIdExpediente.ToString)
               bHayIncidenciasQueImpidenGrabacion = True
           End If

           ' Ownership is checked only for an existing expediente, because the header text and
           ' owner lookups need the record.
           If bExisteIdExpediente Then

               '' El expediente debe pertenecer a la entidad de la llamada de consulta
               If WebCeEsExpedienteDeIdEntidadParaConsulta(iIdExpediente, iIdEntidadPropietario) = 0 Then
                   WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                              WebCeGeneraEncabezadoMensajeExpediente(iIdExpediente) & " no pertenece a usuario ")
                   bHayIncidenciasQueImpidenGrabacion = True

               End If

           End If
       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception
           ' Unexpected errors are also recorded in the message table, through the generic error
           ' helper, before being logged and rethrown.
           WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException
       Finally

       End Try

   End Sub

   ''' <summary>
   ''' Checks only that the emplazamiento id exists within the given expediente. A result of 0 from
   ''' ExisteIdEmplazamiento counts as missing and blocks the operation.
   ''' </summary>
   Friend Sub WebCeComprobacionesSelectEmplazamiento(ByRef dTableMensajesProcesado As DataTable, _
                                                  ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                                  ByVal bIgnorarObservaciones As Boolean, _
                                                  ByVal iIdioma As Byte, _
                                                  ByVal iIdEntidadPropietario As Integer, _
                                                  ByVal iIdExpediente As Integer, _
                                                  ByVal iIdEmplazamiento As Integer)

       Try

           Dim bExisteIdEmplazamiento As Boolean = IIf(ExisteIdEmplazamiento(iIdExpediente, iIdEmplazamiento) = 0, False, True)

           If Not bExisteIdEmplazamiento Then
               WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                   Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesNoExisteIdEmplazamiento", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)) & " " & iIdEmplazamiento.ToString)
               bHayIncidenciasQueImpidenGrabacion = True
           End If

       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception
           WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException
       Finally

       End Try


   End Sub

   ''' <summary>
   ''' Same as the consultation check but uses the stricter operating permission test. Its failure
   ''' uses the ErrorSinPermisosSobreEsteExpediente message type, so callers can tell a permission
   ''' refusal apart from a missing record.
   ''' </summary>
   Friend Sub WebCeComprobacionesSelectExpedienteParaOperar(ByRef dTableMensajesProcesado As DataTable, _
                                                  ByRef bHayIncidenciasQueImpidenGrabacion As Boolean, _
                                                  ByVal bIgnorarObservaciones As Boolean, _
                                                  ByVal iIdioma As Byte, _
                                                  ByVal iIdEntidadPropietario As Integer, _
                                                  ByVal iIdExpediente As Integer)

       Try
           ' As in the consultation check, 0 from ExisteIdExpediente means the id is missing.
           Dim bExisteIdExpediente As Boolean = IIf(ExisteIdExpediente(iIdExpediente) = 0, False, True)

           If Not bExisteIdExpediente Then
               WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorDeInsertContenidoEnElServidor, _
                                                   Generic.Resources.ResourcesPool.GetStringServidor("TextExpedientesNoExisteIdExpediente", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)) & " " & iIdExpediente.ToString)
               bHayIncidenciasQueImpidenGrabacion = True
           End If

           '' Caso de rellenar expediente 8, no hay seguridad
		If Not iIdExpediente = 8 Then
			'' El expediente debe pertenecer a la entidad de la llamada de operación
			If bExisteIdExpediente AndAlso Not Me.WebCeComprobacionesPermisosEsExpedienteDeIdEntidadParaOperar(iIdExpediente, iIdEntidadPropietario) Then
				WebCeMensajesProcesadoNuevoRegistro(dTableMensajesProcesado, TiposProcesadoMensajes.ErrorSinPermisosSobreEsteExpediente, _
														   WebCeGeneraEncabezadoMensajeExpediente(iIdExpediente) & " " & _
														   Generic.Resources.ResourcesPool.GetStringServidor("TextNoperteneceasuario", CType(iIdioma, Generic.Resources.LanguagesClass.Languages)))
				bHayIncidenciasQueImpidenGrabacion = True

			End If
		End If

       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception
           WebCeMensajesProcesadoError(dTableMensajesProcesado, ex.Message)
           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException
       Finally

       End Try

   End Sub

   ''' <summary>
   ''' Builds a message header from the expediente code, falling back to the study code and then to
   ''' the numeric id. Example: id 42 with both codes empty gives the header text followed by " 42".
   ''' </summary>
   Friend Function WebCeGeneraEncabezadoMensajeExpediente(ByVal iidExpediente As Integer, Optional ByVal sEncabezado As String = TABLA_EXPEDIENTE) As String
       Try
           Dim sCodigoExpediente As String = DameExpedienteCodigo(iidExpediente)
           If sCodigoExpediente = "" Then sCodigoExpediente = DameExpedienteCodigoEstudio(iidExpediente)
           If sCodigoExpediente = "" Then sCodigoExpediente = iidExpediente.ToString

           Return sEncabezado & " " & sCodigoExpediente

       Catch exLog As Generic.Log.LogSavedException
           Throw exLog
       Catch ex As Exception
           Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
           Throw New Generic.Log.LogSavedException
       Finally

       End Try

   End Function

''' <summary>
''' Returns 1 when the entity may consult the expediente and 0 otherwise. If ExisteTrabajo with
''' trabajo 0 reports nothing, ownership comes from the expediente owners table. Otherwise the
''' trabajo-level permission check in Documento decides.
''' </summary>
Private Function WebCeEsExpedienteDeIdEntidadParaConsulta(ByVal iIdExpediente As Integer, ByVal iIdEntidad As Integer) As Byte
	Dim dbcmd As IDbCommand
	Dim dSetDeConsulta As New DataSet
	Dim iResult As Integer
	Dim oDocumento As New Documento

	Try

		If oDocumento.ExisteTrabajo(iIdExpediente, 0) = 0 Then

			dbcmd = Consultas.dbCmdSelectExpedientePropietario(iIdExpediente, iIdEntidad)

			Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSetDeConsulta, "ExpedientePropietarios")

			' Any owner row matching both ids is enough. With no row, iResult keeps its default of
			' 0.
			If dSetDeConsulta.Tables("ExpedientePropietarios").Rows.Count > 0 Then iResult = 1

		Else

			'Comprobamos si el trabajo es tratado por el colegio, en cuyo caso es válido para la entidad

			Dim iResultadoTrabajoTratadoColegio As Integer
			iResultadoTrabajoTratadoColegio = oDocumento.WebCeComprobacionesPermisosEsTrabajoDeIdEntidad(iIdExpediente, 0, iIdEntidad)

			' Only a positive result from the trabajo check grants access. Zero and negative
			' results leave 0.
			If iResultadoTrabajoTratadoColegio > 0 Then iResult = 1

		End If

	Catch exLog As Generic.Log.LogSavedException
		Throw exLog
	Catch ex As Exception

		Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
		Throw New Generic.Log.LogSavedException

	Finally

		oDocumento = Nothing

	End Try

	' Returned after the Try block, so the Finally block has already cleared oDocumento.
	Return iResult

End Function

''' <summary>
''' Comprueba los permisos de un expediente sobre para idEntidad.
''' </summary>
''' <param name="iIdExpediente">Identificador doe expedinete</param>
''' <param name="iIdEntidad">Identificador de la entidad que debe ser propietario del trabajo o expediente</param>
''' <returns>Boolean indicando si pertenece al expediente o trabajo.</returns>
''' <remarks>Es un criterio de seguridad de acceso a los datos.</remarks>
Public Function WebCeComprobacionesPermisosEsExpedienteDeIdEntidadParaOperar(ByVal iIdExpediente As Integer, ByVal iIdEntidad As Integer) As Boolean
	' Tries each grant in turn and returns True at the first one that matches. Order: direct
	' ownership; then the trabajo-level check on the encomenda trabajo, or on trabajo 0 when there
	' is none; then ownership again when the encomenda lookup with its extra argument returns 0.
	Dim dbcmd As IDbCommand
	Dim dSetDeConsulta As New DataSet
	Dim iResult As Byte
	Dim iResultadoExisteResultado As Integer
	Dim iResultadoEsTrabajoDeIdEntidad As Integer

	Dim oDocumento As New Documento

	Try

		'Comprwueba si es Expediente
		If oDocumento.ExisteTrabajo(iIdExpediente, 0) = 0 Then

			dbcmd = Consultas.dbCmdSelectExpedientePropietario(iIdExpediente, iIdEntidad)

			Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSetDeConsulta, "ExpedientePropietarios")

			If dSetDeConsulta.Tables("ExpedientePropietarios").Rows.Count > 0 Then
				Return True
			End If

			'Exite el trabajo en el expediente?
			iResultadoExisteResultado = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente)

			If iResultadoExisteResultado = 0 Then
				'No, el expediente no tiene trabajos.

				iResultadoEsTrabajoDeIdEntidad = oDocumento.WebCeComprobacionesPermisosEsTrabajoDeIdEntidad(iIdExpediente, 0, iIdEntidad)

				' Only a positive result grants. A negative result falls through to the final
				' False.
				If iResultadoEsTrabajoDeIdEntidad > 0 Then
					Return True
				End If

			Else
				'Si, existe al menos un trabajo en el expediente
				'comprueba para este ultimo.

				'Verifica si es un trabajo tratado porel colegio
				iResultadoEsTrabajoDeIdEntidad = oDocumento.WebCeComprobacionesPermisosEsTrabajoDeIdEntidad(iIdExpediente, iResultadoExisteResultado, iIdEntidad)

				' A negative result matches neither branch, so it falls through to False without
				' the second ownership lookup.
				If iResultadoEsTrabajoDeIdEntidad > 0 Then
					Return True

				ElseIf iResultadoEsTrabajoDeIdEntidad = 0 Then
					'Ni es el trabajo de la entidad, ni del colegio
					'Comprueba finalmente que el expediente sea de la entidad.
					iResultadoExisteResultado = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, , True)
					' The repeated owner query loads into the same DataSet and table name as the
					' first one, so rows from that earlier query are still counted here.
					If iResultadoExisteResultado = 0 Then

						dbcmd = Consultas.dbCmdSelectExpedientePropietario(iIdExpediente, iIdEntidad)

						Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSetDeConsulta, "ExpedientePropietarios")

						If dSetDeConsulta.Tables("ExpedientePropietarios").Rows.Count > 0 Then
							Return True
						End If


					End If
				End If

			End If
			''Es trabajo.
		Else


			' On this path iResultadoExisteResultado was never assigned, so the trabajo check
			' below receives 0 as the trabajo id.
			Dim iResultadoTrabajoTratadoColegio As Integer
			'Verifica si es un trabajo tratado porel colegio
			iResultadoTrabajoTratadoColegio = oDocumento.WebCeComprobacionesPermisosEsTrabajoDeIdEntidad(iIdExpediente, iResultadoExisteResultado, iIdEntidad)


			' As above, a positive value grants, zero leads to the owner lookup, and a negative
			' value goes straight to False.
			If iResultadoTrabajoTratadoColegio > 0 Then
				Return True

			ElseIf iResultadoTrabajoTratadoColegio = 0 Then
				''Si el trabajo no lo lleva el  se busca el expediente y sus propietarios.

				'Ni es el trabajo de la entidad, ni del colegio
				'Comprueba finalmente que el expediente sea de la entidad.
				iResultadoExisteResultado = ComprobarExisteComunicacionEncomenda(Nothing, iIdExpediente, , True)
				' The owner table is consulted only when the second encomenda lookup returns 0.
				If iResultadoExisteResultado = 0 Then

					dbcmd = Consultas.dbCmdSelectExpedientePropietario(iIdExpediente, iIdEntidad)

					Generic.Databases.Database.Item("DBCentral").GetDataSetFromQuery(dbcmd, dSetDeConsulta, "ExpedientePropietarios")

					If dSetDeConsulta.Tables("ExpedientePropietarios").Rows.Count > 0 Then
						Return True
					End If
				End If
			End If


		End If

		' Reached when no grant matched, including negative results from the trabajo checks.
		Return False

	Catch exLog As Generic.Log.LogSavedException
		Throw exLog
	Catch ex As Exception

		Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
		Throw New Generic.Log.LogSavedException

	Finally

		' Clears the Documento reference on every exit, including the early Return True statements
		' inside the Try block.
		oDocumento = Nothing

	End Try

End Function

#End Region 'Crear

End Class
