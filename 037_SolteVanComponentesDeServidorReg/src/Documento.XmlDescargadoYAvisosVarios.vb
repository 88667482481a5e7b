' Fills a DataSet passed in by the caller with the named tables that feed the XML of two notices
' on a document: one for a document downloaded by an administration, one for the assorted notices
' that come from a template. Both routines build query commands from Consultas and run them
' against the DBCentral database. They use either the caller's transaction or one they open and
' commit themselves. Ids read from the first Documento row drive a second round of delegation and
' document queries. Each routine then appends an InfoAdicional table holding one row of computed
' values, and any error is logged once and surfaced as LogSavedException.
Imports Generic
Imports Generic.ServiceComponents
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports System.Web
Imports Generic.Reports


Partial Public Class Documento
	Inherits MarshalByRefObject
	Implements IAvisable

	'''--------------------------------------------------------
	'''Private ObtenDataSetXMLDocumentoDescargadoAdministracion
	'''Descripcion: Procedimiento que construye el documento XML del aviso.
	'''--------------------------------------------------------
	Private Sub ObtenDataSetXMLDocumentoDescargadoAdministracion(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Number, ByRef dSetResult _
																 As System.Data.DataSet, ByVal iObjetoUnico As Integer, ByVal sNombreAgente As String, ByVal sFechaDescarga As String)

		Dim dbCmdCatalogo As IDbCommand = Nothing
		' Set only after the local commit succeeds, so the catch blocks do not roll back a
		' transaction that is already committed, for example when building InfoAdicional fails
		' afterwards.
		Dim bTransLocalConfirmada As Boolean = False
		Dim dbCmdCatalogoEncargantes As IDbCommand = Nothing
		Dim dbCmdSituacion As IDbCommand = Nothing
		Dim dbCmdTelefonos, dbCmdDirecciones, dbCmdFax, dbCmdDelegacion, dbCmdDireccionDelegacion, dbCmdTelefonoDelegacion, dbCmdConfiguracionDelegacion As IDbCommand
		Dim dbCmdColegiadosDocumento As IDbCommand
		' Both stay Nothing when the caller supplies a transaction; the Finally block passes them
		' to CloseTransaction and CloseConnection in either case.
		Dim dbTransLocal As IDbTransaction = Nothing : Dim dbConnection As IDbConnection = Nothing

		' These Integers default to 0 when the Documento query returns no rows, so the dependent
		' queries below then run with id 0.
		Dim iIdDelegacionTramite As Integer
		Dim iIdExpediente, iIdDocumento As Integer

		Try

			' Only commands whose parameters come straight from the arguments are built here;
			' commands that need ids from the Documento table are built after that table is
			' filled.
			dbCmdCatalogo = Consultas.dbCmdSelectDatosXMLRetencion(iObjetoUnico)
			dbCmdTelefonos = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)
			dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.dtPersonal)
			dbCmdFax = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)
			dbCmdCatalogoEncargantes = Consultas.dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
			dbCmdSituacion = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
			dbCmdColegiadosDocumento = Consultas.dbCmdSelectXMLColegiadosDocumento(iObjetoUnico)

			' With a caller transaction every query enlists in it and nothing is committed here,
			' so commit or rollback stays with the caller.
			If dbTrans IsNot Nothing Then
				dbCmdCatalogo.Transaction = dbTrans
				' Documento is filled first because the delegation, expediente and documento ids
				' read below come from its first row.
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogo, dSetResult, "Documento")

				dbCmdTelefonos.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonos, dSetResult, "Telefonos")

				dbCmdDirecciones.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				' If the entity has no personal address, the professional address is queried into
				' the same table name, so the notice still gets an address when only that kind
				' exists.
				If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
					dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional) 'Profesional
					dbCmdDirecciones.Transaction = dbTrans
					Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				End If

				dbCmdFax.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

				dbCmdCatalogoEncargantes.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogoEncargantes, dSetResult, "Encargantes")

				dbCmdSituacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

				dbCmdColegiadosDocumento.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiadosDocumento, dSetResult, "ColegiadosDocumento")

				' Only the first row is used; any further rows have no effect on the delegation or
				' download queries.
				If dSetResult.Tables("Documento").Rows.Count > 0 Then
					iIdDelegacionTramite = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
					iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
					iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
				End If

				' The delegation's NIF, professional address, phones and general configuration are
				' all keyed by the delegation id from the Documento row, so they must run after it
				' is read.
				dbCmdDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
				dbCmdDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDelegacion, dSetResult, "Delegacion")
				dbCmdDireccionDelegacion = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacionTramite, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional, -1, False)
				dbCmdDireccionDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDireccionDelegacion, dSetResult, "DireccionDelegacion")
				dbCmdTelefonoDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacionTramite)
				dbCmdTelefonoDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonoDelegacion, dSetResult, "TelefonoDelegacion")
				dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacionTramite, Constantes.TiposDelegaciones.dtDtGeneral)
				dbCmdConfiguracionDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

				' The reused variable now holds the download-agent command, keyed by expediente
				' and documento, and this is the command the Finally block disposes.
				dbCmdCatalogo = Consultas.dbCmdSelectXMLAgenteDescargaAdministracion(iIdExpediente, iIdDocumento)
				dbCmdCatalogo.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogo, dSetResult, "DescargaAdministracion")
			Else
				' Without a caller transaction a local one is opened so all reads share one
				' transaction; its connection is kept so Finally can close it.
				dbTransLocal = Database.Item("DBCentral").OpenTransaction
				dbConnection = dbTransLocal.Connection

				dbCmdCatalogo.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogo, dSetResult, "Documento")

				dbCmdTelefonos.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonos, dSetResult, "Telefonos")

				dbCmdDirecciones.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
					dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional) 'Profesional
					dbCmdDirecciones.Transaction = dbTransLocal
					Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				End If

				dbCmdFax.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

				dbCmdCatalogoEncargantes.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogoEncargantes, dSetResult, "Encargantes")

				dbCmdDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
				dbCmdSituacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

				dbCmdColegiadosDocumento.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiadosDocumento, dSetResult, "ColegiadosDocumento")

				' Same extraction as in the caller-transaction branch; the ids stay 0 if Documento
				' is empty.
				If dSetResult.Tables("Documento").Rows.Count > 0 Then
					iIdDelegacionTramite = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
					iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
					iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
				End If

				dbCmdDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
				dbCmdDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDelegacion, dSetResult, "Delegacion")
				dbCmdDireccionDelegacion = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacionTramite, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional, -1, False)
				dbCmdDireccionDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDireccionDelegacion, dSetResult, "DireccionDelegacion")
				dbCmdTelefonoDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacionTramite)
				dbCmdTelefonoDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonoDelegacion, dSetResult, "TelefonoDelegacion")
				dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacionTramite, Constantes.TiposDelegaciones.dtDtGeneral)
				dbCmdConfiguracionDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

				dbCmdCatalogo = Consultas.dbCmdSelectXMLAgenteDescargaAdministracion(iIdExpediente, iIdDocumento)
				dbCmdCatalogo.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogo, dSetResult, "DescargaAdministracion")

				' Reached only after every query succeeded; an exception before this point goes to
				' a catch block that rolls the local transaction back.
				dbTransLocal.Commit()
				bTransLocalConfirmada = True
			End If

			' DataSet.Tables.Add throws DuplicateNameException if dSetResult already holds a table
			' of this name, so one DataSet cannot go through this routine twice.
			Dim dt As New System.Data.DataTable("InfoAdicional")
			dt.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
			dt.Columns.Add("Fecha_Descarga", System.Type.GetType("System.String"))
			dt.Columns.Add("Nombre_Agente", System.Type.GetType("System.String"))
			Dim dr As System.Data.DataRow = dt.NewRow

			' Now.ToShortDateString formats the server's current date with the current thread
			' culture, while the download date is stored exactly as the caller passed it.
			dr.Item("Fecha_Aviso") = Now.ToShortDateString()
			dr.Item("Fecha_Descarga") = sFechaDescarga
			dr.Item("Nombre_Agente") = "Concello"

			If dSetResult.Tables("DescargaAdministracion").Rows.Count > 0 Then
				If dSetResult.Tables("DescargaAdministracion").Rows(0).Item("id_entidad") = dSetResult.Tables("Situacion").Rows(0).Item("id_Area") Then
					dr.Item("Nombre_Agente") = "Concello"
				Else
					dr.Item("Nombre_Agente") = "Concello"
				End If
			End If

			dt.Rows.Add(dr)
			dSetResult.Tables.Add(dt)


		Catch ex As LogSavedException
			' LogSavedException is what the generic handler below throws after logging, so here it
			' is only rethrown, after an uncommitted local transaction is rolled back.
			If dbTransLocal IsNot Nothing AndAlso Not bTransLocalConfirmada Then dbTransLocal.Rollback()
			Throw ex
		Catch ex As Exception
			' Any other error is rolled back if local, written to the log file and replaced by a
			' new LogSavedException, so callers see one exception type and the original details
			' are kept only in the log.
			If dbTransLocal IsNot Nothing AndAlso Not bTransLocalConfirmada Then dbTransLocal.Rollback()
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			' Runs on success and failure alike; both arguments are Nothing when the caller's
			' transaction was used.
			Database.Item("DBCentral").CloseTransaction(dbTransLocal)
			Database.Item("DBCentral").CloseConnection(dbConnection)
			If dbCmdCatalogo IsNot Nothing Then dbCmdCatalogo.Dispose()
			dbCmdCatalogo = Nothing
			dbCmdDelegacion = Nothing
			dbCmdDireccionDelegacion = Nothing
			dbCmdTelefonoDelegacion = Nothing
			dbCmdConfiguracionDelegacion = Nothing
		End Try
	End Sub

	'''--------------------------------------------------------
	'''Private ObtenDataSetXMLAvisosVarios
	'''Descripcion: Procedimiento que construye el documento XML de los avisos procedentes de la plantilla.
	'''--------------------------------------------------------
	Private Sub ObtenDataSetXMLAvisosVarios(ByRef dbTrans As IDbTransaction, ByVal iIdEntidad As Number, ByRef dSetResult _
																 As System.Data.DataSet, ByVal iObjetoUnico As Integer, ByVal sAutores As String, ByVal sFechaEntrada As String)

		Dim dbCmdCatalogo, dbCmdLibroOrdenes As IDbCommand
		Dim dbCmdTelefonos, dbCmdDirecciones, dbCmdFax, dbCmdDelegacion, dbCmdDireccionDelegacion, dbCmdTelefonoDelegacion, dbCmdConfiguracionDelegacion As IDbCommand
		Dim dbCmdProfesionalDocumento, dbCmdSituacion, dbCmdCatalogoEncargantes As IDbCommand
		Dim dbCmdColegiadosDocumento As IDbCommand
		Dim dbTransLocal As IDbTransaction = Nothing : Dim dbConnection As IDbConnection = Nothing
		' Serves the same purpose as in the download routine: it is true only after the local
		' commit.
		Dim bTransLocalConfirmada As Boolean = False

		Dim iIdDelegacionTramite As Integer
		Dim iIdExpediente, iIdDocumento As Integer

		Try

			dbCmdCatalogo = Consultas.dbCmdSelectDatosXMLRetencion(iObjetoUnico)
			dbCmdTelefonos = Consultas.dbCmdSelectDatosXMLTelefonos(iIdEntidad)
			dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.dtPersonal)
			dbCmdFax = Consultas.dbCmdSelectDatosXMLFaxes(iIdEntidad)
			dbCmdCatalogoEncargantes = Consultas.dbCmdSelectXMLEncargantesDocumento(iObjetoUnico)
			dbCmdSituacion = Consultas.dbCmdSelectXMLSituacionExpediente(iObjetoUnico)
			dbCmdColegiadosDocumento = Consultas.dbCmdSelectXMLColegiadosDocumento(iObjetoUnico)
			' Only this routine loads the LibroOrdenes table, keyed by the same unique object id
			' as the Documento query.
			dbCmdLibroOrdenes = Consultas.dbCmdSelectDatosXMLTipoFormatoLO(iObjetoUnico)

			If dbTrans IsNot Nothing Then
				dbCmdCatalogo.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogo, dSetResult, "Documento")

				' Expediente and documento ids are read straight after Documento is filled,
				' because the ProfesionalesDocumento query later in this branch needs them.
				If dSetResult.Tables("Documento").Rows.Count > 0 Then
					iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
					iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
				End If

				dbCmdTelefonos.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonos, dSetResult, "Telefonos")

				dbCmdDirecciones.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
					dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional) 'Profesional
					dbCmdDirecciones.Transaction = dbTrans
					Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				End If

				dbCmdFax.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

				dbCmdCatalogoEncargantes.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogoEncargantes, dSetResult, "Encargantes")

				dbCmdSituacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

				dbCmdColegiadosDocumento.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiadosDocumento, dSetResult, "ColegiadosDocumento")

				' The delegation id comes from the same first Documento row and stays 0 when there
				' is none.
				If dSetResult.Tables("Documento").Rows.Count > 0 Then
					iIdDelegacionTramite = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
				End If

				dbCmdDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
				dbCmdDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDelegacion, dSetResult, "Delegacion")
				dbCmdDireccionDelegacion = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacionTramite, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional, -1, False)
				dbCmdDireccionDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDireccionDelegacion, dSetResult, "DireccionDelegacion")
				dbCmdTelefonoDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacionTramite)
				dbCmdTelefonoDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonoDelegacion, dSetResult, "TelefonoDelegacion")
				dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacionTramite, Constantes.TiposDelegaciones.dtDtGeneral)
				dbCmdConfiguracionDelegacion.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

				' Professionals are loaded here so the author list can be built from them when the
				' caller passes no authors.
				dbCmdProfesionalDocumento = Consultas.dbCmdSelectXMLProfesionalesDocumento(iIdExpediente, iIdDocumento)
				dbCmdProfesionalDocumento.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdProfesionalDocumento, dSetResult, "ProfesionalesDocumento")

				' Runs last in this branch; it needs no id from Documento, only the unique object
				' id given at construction.
				dbCmdLibroOrdenes.Transaction = dbTrans
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdLibroOrdenes, dSetResult, "LibroOrdenes")


			Else
				' Runs the same sequence of queries as the caller-transaction branch, under a
				' locally opened transaction that is committed at the end.
				dbTransLocal = Database.Item("DBCentral").OpenTransaction
				dbConnection = dbTransLocal.Connection

				dbCmdCatalogo.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogo, dSetResult, "Documento")

				' As in the other branch, expediente and documento are read early because the
				' ProfesionalesDocumento query depends on them.
				If dSetResult.Tables("Documento").Rows.Count > 0 Then
					iIdExpediente = dSetResult.Tables("Documento").Rows(0).Item("id_expediente")
					iIdDocumento = dSetResult.Tables("Documento").Rows(0).Item("id_documento")
				End If


				dbCmdTelefonos.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonos, dSetResult, "Telefonos")

				dbCmdDirecciones.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				If dSetResult.Tables("DireccionesEntidadAviso").Rows.Count = 0 Then
					dbCmdDirecciones = Consultas.dbCmdSelectDatosXMLDirecciones(iIdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional) 'Profesional
					dbCmdDirecciones.Transaction = dbTransLocal
					Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDirecciones, dSetResult, "DireccionesEntidadAviso")
				End If

				dbCmdFax.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdFax, dSetResult, "Faxes")

				dbCmdCatalogoEncargantes.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdCatalogoEncargantes, dSetResult, "Encargantes")

				dbCmdDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
				dbCmdSituacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdSituacion, dSetResult, "Situacion")

				dbCmdColegiadosDocumento.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdColegiadosDocumento, dSetResult, "ColegiadosDocumento")

				If dSetResult.Tables("Documento").Rows.Count > 0 Then
					iIdDelegacionTramite = dSetResult.Tables("Documento").Rows(0).Item("id_delegacion_tramite")
				End If

				dbCmdDelegacion = Consultas.dbCmdSelectXMLNifEntidad(iIdDelegacionTramite)
				dbCmdDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDelegacion, dSetResult, "Delegacion")
				dbCmdDireccionDelegacion = Consultas.dbCmdSelectXMLDomiciliosEntidad(iIdDelegacionTramite, ComponentesDeServidor.Constantes.TiposDomicilios.dtProfesional, -1, False)
				dbCmdDireccionDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdDireccionDelegacion, dSetResult, "DireccionDelegacion")
				dbCmdTelefonoDelegacion = Consultas.dbCmdSelectXMLTelefonos(iIdDelegacionTramite)
				dbCmdTelefonoDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdTelefonoDelegacion, dSetResult, "TelefonoDelegacion")
				dbCmdConfiguracionDelegacion = Consultas.dbCmdSelectXMLConfiguracionDelegacion(iIdDelegacionTramite, Constantes.TiposDelegaciones.dtDtGeneral)
				dbCmdConfiguracionDelegacion.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdConfiguracionDelegacion, dSetResult, "ConfiguracionDelegacion")

				dbCmdProfesionalDocumento = Consultas.dbCmdSelectXMLProfesionalesDocumento(iIdExpediente, iIdDocumento)
				dbCmdProfesionalDocumento.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdProfesionalDocumento, dSetResult, "ProfesionalesDocumento")

				dbCmdLibroOrdenes.Transaction = dbTransLocal
				Database.Item("DBCentral").GetDataSetFromQuery(dbCmdLibroOrdenes, dSetResult, "LibroOrdenes")


				' Committed only after every query, including LibroOrdenes, has succeeded.
				dbTransLocal.Commit()
				bTransLocalConfirmada = True
			End If

			' Built after the queries because two of its values can fall back to data just loaded
			' into Documento and ProfesionalesDocumento.
			Dim dt As New System.Data.DataTable("InfoAdicional")
			dt.Columns.Add("Fecha_Aviso", System.Type.GetType("System.String"))
			dt.Columns.Add("Fecha_Entrada_Aviso", System.Type.GetType("System.String"))
			dt.Columns.Add("Autores", System.Type.GetType("System.String"))
			dt.Columns.Add("Cobro_Aplazado", System.Type.GetType("System.String"))

			' An empty sFechaEntrada (a Nothing string also compares equal to "" in VB) is
			' replaced by Fecha_Entrada from the first Documento row. This needs that row to
			' exist; otherwise the indexing throws and ends in the generic catch, which logs it
			' and raises LogSavedException.
			If sFechaEntrada = "" Then
				sFechaEntrada = dSetResult.Tables("Documento").Rows(0).Item("Fecha_Entrada")
			End If

			' When no authors are passed, the professionals' names are joined with ", ". With rows
			' X and Y the loop gives "X, Y, ", and the Substring drops the last two characters to
			' give "X, Y". With no rows sAutores stays "", so the trim is skipped and Substring
			' never gets a negative length.
			If sAutores = "" Then
				For Each drProfesional As System.Data.DataRow In dSetResult.Tables("ProfesionalesDocumento").Rows
					sAutores &= drProfesional.Item("Nombre") & ", "
				Next
				If sAutores <> "" Then sAutores = sAutores.Substring(0, sAutores.Length - 2)
			End If

			' Fecha_Aviso uses the same server-date formatting as the download routine; the other
			' two values are the resolved date and author strings.
			Dim dr As System.Data.DataRow = dt.NewRow
			dr.Item("Fecha_Aviso") = Now.ToShortDateString()
			dr.Item("Fecha_Entrada_Aviso") = sFechaEntrada
			dr.Item("Autores") = sAutores
			dt.Rows.Add(dr)
			dSetResult.Tables.Add(dt)

		Catch ex As LogSavedException
			' An already-logged exception is rethrown unchanged after rolling back an uncommitted
			' local transaction.
			If dbTransLocal IsNot Nothing AndAlso Not bTransLocalConfirmada Then dbTransLocal.Rollback()
			Throw ex
		Catch ex As Exception
			' Other errors are rolled back if local, logged, and replaced by LogSavedException, as
			' in the download routine.
			If dbTransLocal IsNot Nothing AndAlso Not bTransLocalConfirmada Then dbTransLocal.Rollback()
			LogServer.SaveErrorInLogFile(ex)
			Throw New LogSavedException
		Finally
			' Closes the local transaction and connection on every exit path; both are Nothing
			' when the caller's transaction was used.
			Database.Item("DBCentral").CloseTransaction(dbTransLocal)
			Database.Item("DBCentral").CloseConnection(dbConnection)
			If dbCmdCatalogo IsNot Nothing Then dbCmdCatalogo.Dispose()
			dbCmdCatalogo = Nothing
			dbCmdDelegacion = Nothing
			dbCmdDireccionDelegacion = Nothing
			dbCmdTelefonoDelegacion = Nothing
			dbCmdConfiguracionDelegacion = Nothing
		End Try
	End Sub

End Class
