' Fetches a zipped XML dataset from the server, downloads the document files it lists, and then
' writes the server's data into the local DBCentral database. RecibirInformacionNueva drives the
' whole cycle in this order: LeerFicheroInformacionRelacional reads the dataset, RecibirArchivos
' downloads the files and returns error text, and SincronizaInformacionEnCliente applies the data.
' That last step refreshes type tables, renames expedient folders and paths, and replaces negative
' old ids with server-issued ids by copying rows, repointing references and deleting the
' originals. It then upserts every SERVIDOR_ table. All SQL is built as text and run with a
' Nothing transaction. Errors are logged once and travel upward as LogSavedException.
#Region " Imports "

Imports System.IO
Imports System.Xml
Imports System.Data
Imports System.Text
Imports System.Security.Cryptography

Imports Generic.Log
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.DataManager
Imports Generic.ServiceComponents

Imports SolteVan.EvlaRex

Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.RegistroDocumental

#End Region

Public Class RecibirInformacion

#Region " Constantes "

    ''' <summary>
    ''' Name of the received table that lists server files. RecibirArchivos reads it, and
    ''' SincronizarInfoDesdeServidor excludes it from the upsert loop by a case-insensitive
    ''' comparison.
    ''' </summary>
    Const TABLA_NO_ACTUALIZABLE_ARCHIVOS As String = "SERVIDOR_NOACTUALIZABLE_Archivos_Descargar"
    ''' <summary>
    ''' Column of the files table. Only rows whose value converts to 1 are download candidates;
    ''' every other row is removed from the working copy in the first pass of RecibirArchivos.
    ''' </summary>
    Const CAMPO_BAJAR_ARCHIVOS As String = "bajar_archivo"
    ''' <summary>
    ''' Resource key for the message of the LogSavedException that RecibirInformacionNueva raises
    ''' when any step fails.
    ''' </summary>
    Const RESOURCE_ERROR_RECIBIENDO_INFORMACION As String = "TextErrorRecibiendoInformacion"

#End Region

#Region " Métodos Públicos "

    ''' <summary>
    ''' Returns the dataset read from the server file, extended with a ResultadosArchivos table.
    ''' Both ByRef lists are replaced with new lists inside SincronizaEstructuraDocumental, so the
    ''' caller must read them after the call. The lists hold old and new expedient codes in matching
    ''' order. bComprobandoUltimaSincro only chooses a single-try or a retrying download of the zip.
    ''' Any exception, including a LogSavedException, is wrapped in a new LogSavedException that
    ''' carries the localized message.
    ''' </summary>
    Public Function RecibirInformacionNueva(ByRef oArrayDirectoriosAntiguos As ArrayList, ByRef oArrayDirectoriosNuevos As ArrayList, ByVal bComprobandoUltimaSincro As Boolean) As DataSet
        '10/03/2006
        Dim dsInfoRecibida As New DataSet
        Try
            '****************************************
            'Descomprime fichero con toda la info
            dsInfoRecibida = LeerFicheroInformacionRelacional(bComprobandoUltimaSincro)
            ' Pumps the UI message queue so the progress display can repaint between long blocking
            ' steps. The same call recurs throughout this class for that reason.
            Application.DoEvents()
            Dim sResultadosRecibir As String
            ' Runs before any database sync, so files are already on disk under their received
            ' Ruta paths when SincronizaEstructuraDocumental later copies each old expedient
            ' folder to its new folder.
            sResultadosRecibir = RecibirArchivos(dsInfoRecibida)

            'comprobar aqui si hay que cargar tablas de tipos y ajustes tortafen
            'despues coger los datos de los wsm, y cargarlos con los DBGateway.
            ' TRATAMIENTO DE ERRORES (VACIO)
            Try
                ' The file-error text is stored as a one-row, one-column table so it travels back
                ' to the caller inside the returned dataset. If adding the table fails, for
                ' example because a table with this name already exists, the error is swallowed
                ' and the dataset is returned without it.
                Dim tableResultadoArchivos As New DataTable("ResultadosArchivos")
                tableResultadoArchivos.Columns.Add("Resultados", type.gettype("System.String"))
                tableResultadoArchivos.Rows.Add(New Object() {sResultadosRecibir})
                dsInfoRecibida.Tables.Add(tableResultadoArchivos)
            Catch ex As Exception
                'No hacemos nada
            End Try

            Application.DoEvents()

            'Carga, Inserta y Actualiza tablas con WSM's en cliente.
            SincronizaInformacionEnCliente(dsInfoRecibida, oArrayDirectoriosAntiguos, oArrayDirectoriosNuevos)

        Catch ex As Exception
            Throw New LogSavedException(ResourcesPool.GetString(RESOURCE_ERROR_RECIBIENDO_INFORMACION), ex)
        End Try
        Return dsInfoRecibida
    End Function

	''' <summary>
	''' Sends the locally authorised members, serialized as XML with schema, to the server's
	''' DameDatosPreSincro operation and parses the reply into a DataSet. Setting the locals to
	''' Nothing in Finally does not change the value that Return has already taken.
	''' </summary>
	Public Function RecibirDatosPreSincro() As DataSet
		'10/03/2006
		Dim dsDatosPreSincro As DataSet
		Dim dsDatosASincronizar As DataSet
		Dim PrepararInfo As New PrepararInformacion
		Dim xmlDatosPreSincro As String
		Try
			dsDatosASincronizar = New DataSet()
			'Coger Datos De los colegiados autorizados a estar presentes en esta sincronizacion
			PrepararInfo.GetColegiadosAutorizados(dsDatosASincronizar)
			' The dataset filled by GetColegiadosAutorizados is serialized with its schema, so the
			' server receives typed columns and not only values.
			Dim sXmlSend As String = XmlUtils.GetXmlDataAndSchemaFromDataset(dsDatosASincronizar)

			' The server is addressed by the type name of the server-side class and by the method
			' name as a string, with the XML as the only argument. The reply is converted with
			' CStr before it is inspected.
			xmlDatosPreSincro = CStr(MejoraAccesoWebService.Ejecutar(GetType(ComponentesDeServidor.Sincronizacion.EnviarRecibirServidor).Name(), "DameDatosPreSincro", New Object() {sXmlSend}))
			Application.DoEvents()
			' Only a reply that starts with "<" is parsed. Any other reply leaves dsDatosPreSincro
			' unassigned, so the caller receives Nothing and must check for it.
			If xmlDatosPreSincro.StartsWith("<") Then

				dsDatosPreSincro = New DataSet
				dsDatosPreSincro = XmlUtils.GetDataSetFromXmlString(xmlDatosPreSincro)
			End If

			Return dsDatosPreSincro
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' The raw reply is logged with the exception so bad server output can be inspected. It
			' is Nothing when the service call itself failed.
			Server.LogServer.SaveErrorInLogFile(ex, New String() {xmlDatosPreSincro})
			Throw New LogSavedException
		Finally
			dsDatosPreSincro = Nothing
			dsDatosASincronizar = Nothing
		End Try
	End Function
#End Region

#Region " Métodos Privados "

    ''' <summary>
    ''' The order of the steps below matters. SincronizaEstructuraDocumental looks up each
    ''' expedient's code by its old id, and SincronizaIdsNuevos later renames that row and deletes
    ''' it, so the structure step must run first. File ids are handled after the general id passes,
    ''' and the SERVIDOR_ upserts run last.
    ''' </summary>
    Private Sub SincronizaInformacionEnCliente(ByVal dsInfoRecibida As DataSet, ByRef oArrayDirectoriosAntiguos As ArrayList, ByRef oArrayDirectoriosNuevos As ArrayList)
        'Pasa por todas las tablas del DATASET recibido, mira si pertenecen al grupo de tablas 
        'que debe descargar del servidor (WSM), genera la query de insert correspondiente y la ejecuta. 
        '10/03/2006
        Try
            'Fulanito: 28/04/2006.
            'Primero cargar las tablas de tipos
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextSincronizaInfoCliente") & "  " & ResourcesPool.GetString("TextActualizandoCacheLocal"), False, False)
            ' Type tables are checked and the local cache is cleared before any received data that
            ' may depend on them is written.
            SincronizaTablasTipos()
            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextSincronizaInfoCliente"), False, False)

            'Tablas con estructura documental ambiente/zona/unidad/expediente
            SincronizaEstructuraDocumental(dsInfoRecibida, oArrayDirectoriosAntiguos, oArrayDirectoriosNuevos)
            Application.DoEvents()

            'Tablas con Ids generados en servidor, en cliente
            SincronizaIdsNuevos(dsInfoRecibida)
            Application.DoEvents()

			'Tablas con archivos subidos desde cliente con Id generado en servidor.
			SincronizaInfoFicherosSubidos(dsInfoRecibida)
			Application.DoEvents()

			'Resto de tablas, para actualizar inserta o borrar
			SincronizarInfoDesdeServidor(dsInfoRecibida)
			Application.DoEvents()

			' Restores the general progress message once every step has finished.
			Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecbiendoDatos"), False, False)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' TRATAMIENTO DESCONOCIDOS
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

#Region " Estructura Documental "

	''' <summary>
	''' For each CodsExpedientes row (Id_Antiguo, Id_Nuevo), this method rewrites the Archivos paths
	''' from the old code to Id_Nuevo and records both codes in the out lists. It then copies the
	''' old folder under the document base into a folder named by Id_Nuevo. When the table is absent
	''' or empty, the caller still receives two new empty lists.
	''' </summary>
	Private Sub SincronizaEstructuraDocumental(ByVal dsInfoRecibida As DataSet, ByRef oArrayDirectoriosAntiguos As ArrayList, ByRef oArrayDirectoriosNuevos As ArrayList)
        Dim oEstructDocumebtal As New EstructuraDocumental
        Dim oIOUtil As New IOUtils
        Dim sCodExped As String
        Dim sIdNuevoExped As String
        Dim sRutaServidor As String
		Try
			' Assigning new lists here is what reaches the caller through ByRef. Any lists the
			' caller passed in are discarded.
			oArrayDirectoriosAntiguos = New ArrayList
			oArrayDirectoriosNuevos = New ArrayList

			'Actualizar ids expedientes
			If Not (dsInfoRecibida.Tables("CodsExpedientes") Is Nothing) AndAlso dsInfoRecibida.Tables("CodsExpedientes").Rows.Count > 0 Then

				For Each oRow As DataRow In dsInfoRecibida.Tables("CodsExpedientes").Rows
					'Coger el codigo del expediente con las nuevas ids
					sCodExped = sCodigoExpedienteFromIdExpediente(CInt(oRow("Id_Antiguo")))
					sIdNuevoExped = CStr(oRow("Id_Nuevo"))

					'Cambiar rutas tabla archivos (Cliente) con el nuevo codigo.
					ActualizaRutaDeArchivo(sCodExped, sIdNuevoExped)
					Application.DoEvents()

					'Ids Expedientes que se sincronizan este proceso.
					oArrayDirectoriosAntiguos.Add(sCodExped)
					oArrayDirectoriosNuevos.Add(sIdNuevoExped)

					'Copiar directorios temporales a sus directorios definitivos
					'con los nuevos codigos en cliente
					sRutaServidor = oEstructDocumebtal.DameRutaBaseEstructuraDocumental
					' The base path is read on every row. Example: base "D:\Docs", old code "E-12"
					' and new id "345" create "D:\Docs\345" and copy "D:\Docs\E-12" into it.
					Directory.CreateDirectory(sRutaServidor & "\" & sIdNuevoExped)
					oIOUtil.CopyDirectories(sRutaServidor & "\" & sCodExped, sRutaServidor & "\" & sIdNuevoExped)
					Application.DoEvents()
				Next
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Loads the Archivos ids tied to the old code through dSetIdArchivos and rewrites each path
	''' with ActualizaRuta. Nothing happens when no row matches.
	''' </summary>
	Private Sub ActualizaRutaDeArchivo(ByVal sCodExpedienteAntiguo As String, ByVal sCodExpedienteNuevo As String)
		Dim dsArchivos As DataSet

		Try
			'sacar las ruts de los archivos con su id para actualizarlas
			dsArchivos = dSetIdArchivos(sCodExpedienteAntiguo)

			If dsArchivos.Tables("Ids_Archivo").Rows.Count > 0 Then

				For Each drId As DataRow In dsArchivos.Tables("Ids_Archivo").Rows
					' The first column of Ids_Archivo is taken as the file id and must convert to
					' Integer.
					ActualizaRuta(CInt(drId.Item(0)), sCodExpedienteAntiguo, sCodExpedienteNuevo)
				Next
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Declared to return Object, but always returns the CStr of the scalar read from DBCentral. A
	''' DBNull scalar cannot be converted, so it raises, is logged and is rethrown as
	''' LogSavedException.
	''' </summary>
	Private Function sCodigoExpedienteFromIdExpediente(ByVal iIdExpediente As Integer) As Object
		Dim oDbCommand As IDbCommand
		Dim sCodigoExpediente As String

		Try
			oDbCommand = MejoraConsultas.m_dbCmdSelectCodigoExpediente(iIdExpediente)
			sCodigoExpediente = CStr(Database.Item("DBCentral").GetScalarFromQuery(oDbCommand))
			Return sCodigoExpediente
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Function

	''' <summary>
	''' Fills a table named "Ids_Archivo", and ActualizaRutaDeArchivo reads that table by this exact
	''' name. The parameter is converted with CStr before the command is built.
	''' </summary>
	Private Function dSetIdArchivos(ByVal sCodExpedienteAntiguo As Object) As DataSet
		Dim oDbCommand As IDbCommand
		Dim oDataSet As DataSet

		Try
			oDbCommand = MejoraConsultas.m_dbCmdSelectIdArchivos(CStr(sCodExpedienteAntiguo))
			oDataSet = New DataSet
			Database.Item("DBCentral").GetDataSetFromQuery(oDbCommand, oDataSet, "Ids_Archivo")

			Return oDataSet
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Function

	''' <summary>
	''' Replaces everything before the first backslash of the stored path with the new code and
	''' writes the result back. Example: "E-12\Docs\plano.pdf" with new code "345" becomes
	''' "345\Docs\plano.pdf". A path without a backslash makes IndexOf return -1, so Substring
	''' raises and the error is logged and rethrown.
	''' </summary>
	Private Sub ActualizaRuta(ByVal iIdArchivo As Integer, ByVal sCodExpedienteAntiguo As String, ByVal sCodExpedienteNuevo As String)
		Dim oDbCommand As IDbCommand
		Dim sRutaNueva As String
		Dim sRuta As String

		Try
			'obtenemos los valores actuales.
			oDbCommand = MejoraConsultas.m_dbCmdSelectRutaFromIdArchivo(iIdArchivo)
			sRuta = CStr(Database.Item("DBCentral").GetScalarFromQuery(oDbCommand))

			' The length passed to Substring is the remaining length from the first backslash, so
			' the separator and everything after it are kept unchanged.
			sRutaNueva = sCodExpedienteNuevo & sRuta.Substring(sRuta.IndexOf("\"), sRuta.Length - sRuta.IndexOf("\"))

			'Actualizamos la tabla archivos
			oDbCommand = MejoraConsultas.m_dbCmdUpdateRutaArchivo(iIdArchivo, sRutaNueva)
			Database.Item("DBCentral").ExecuteQuery(oDbCommand)
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

#End Region

#Region " Id's "

	''' <summary>
	''' Renumbers in four fixed passes. PrepararIds renames expedient codes. InsertarIds copies rows
	''' with negative old ids under their new ids. ActualizarIds repoints the referencing columns.
	''' BorrarIds deletes the negative-id originals. Copying before repointing and deleting last
	''' keeps a parent row present for children at every step. A Nothing transaction is passed, so
	''' this code does not group the passes in one transaction.
	''' </summary>
	Private Sub SincronizaIdsNuevos(ByVal dsInfoRecibida As DataSet)
		Try
			PrepararIds(Nothing, dsInfoRecibida)
			InsertarIds(Nothing, dsInfoRecibida)
			ActualizarIds(Nothing, dsInfoRecibida)
			BorrarIds(Nothing, dsInfoRecibida)

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' TRATAMIENTO DE EXCEPCIONES DESCONOCIDAS
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

	Private Sub PrepararIds(ByVal DbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
		Try
			' Sets Expediente_Codigo to the literal of Id_Nuevo where Id_Expediente equals
			' Id_Antiguo. The expedient keeps its old id for now but takes the new code. A missing
			' CodsExpedientes table is a no-op.
			ActualizarIdsEnTabla(DbTrans, "Expedientes", "Id_Expediente", "Expediente_Codigo", dSetActualizado.Tables("CodsExpedientes"))

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

	Private Sub InsertarIds(ByVal dbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
        ' arrCampos and arrTablas are parallel lists: the column at index i is remapped through
        ' the mapping table at index i.
        Dim arrCampos As New ArrayList 'Campos con alguna tabla asociada
        Dim arrTablas As New ArrayList      'Tablas que contienen la tabla Ids anteriores
        Try
            arrCampos.Add("Id_Objeto_Unico_Avisable")
            If Not (dSetActualizado.Tables("IdsAvisos") Is Nothing) Then
                arrTablas.Add(dSetActualizado.Tables("IdsAvisos"))
            End If
			' Expedientes is copied first, with its avisable column remapped through IdsAvisos, so
			' the child tables copied below find their parent under the new id.
			InsertarNuevosIds(dbTrans, "Expedientes", "Id_Expediente", dSetActualizado.Tables("Expedientes"), arrCampos, arrTablas)

			Application.DoEvents()
			InsertarNuevosIds(dbTrans, "Expedientes_Superficies", "Id_Superficie", dSetActualizado.Tables("Expedientes_Superficies"))

			Application.DoEvents()

			InsertarNuevosIds(dbTrans, "Documentos_Superficies_Baremar", "Id_Superficie", dSetActualizado.Tables("Documentos_Superficies_Baremar"))

			Application.DoEvents()

			InsertarNuevosIds(dbTrans, "DATOS_ENTIDADES_Entidades", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
			Application.DoEvents()

			InsertarNuevosIds(dbTrans, "DATOS_Domicilios", "Id_Domicilio", dSetActualizado.Tables("DATOS_Domicilios"))
			Application.DoEvents()

			InsertarNuevosIds(dbTrans, "DATOS_ENTIDADES_Telefonos", "Id_Telefono", dSetActualizado.Tables("DATOS_ENTIDADES_Telefonos"))
			Application.DoEvents()

			InsertarNuevosIds(dbTrans, "DATOS_ENTIDADES_Mail", "Id_Mail", dSetActualizado.Tables("DATOS_ENTIDADES_Mail"))
			Application.DoEvents()

            ' Structure rows are copied from the IdsEstructuraDocumental map, which later also
            ' repoints parent-structure and file links in ActualizarIds.
            InsertarNuevosIds(dbTrans, "Estructura_Documental", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))
            Application.DoEvents()

			InsertarNuevosIds(dbTrans, "Elementos_Firmados", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))
			Application.DoEvents()

            ' DataSet table lookup by name is case-insensitive when only one table matches, so
            ' "Datos_Entidades_Entidades" finds the same mapping table as
            ' "DATOS_ENTIDADES_Entidades".
            InsertarNuevosIds(dbTrans, "Encargantes", "id_Encargante", dSetActualizado.Tables("Datos_Entidades_Entidades"))

            ' Every table copied under Id_Expediente uses the Expedientes map. Each negative
            ' expedient id copies all rows of that table that belong to it.
            InsertarNuevosIds(dbTrans, "Carpetas", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

			InsertarNuevosIds(dbTrans, "Conceptos_Economicos", "Id_Concepto", dSetActualizado.Tables("Conceptos_Economicos"))
			Application.DoEvents()

			InsertarNuevosIds(dbTrans, "Minutas", "Id_Minuta", dSetActualizado.Tables("Minutas"))

			InsertarNuevosIds(dbTrans, "Profesionales", "id_profesional", dSetActualizado.Tables("Datos_Entidades_Entidades"))

			' New lists are built for Documentos, so the workflow column is added only when
			' IdsWorkflow was received. This keeps both lists the same length.
			arrCampos = New ArrayList			'Campos con alguna tabla asociada
			arrTablas = New ArrayList			'Tablas que contienen la tabla Ids anteriores

			arrCampos.Add("Id_Objeto_Unico_Avisable")
			If Not (dSetActualizado.Tables("IdsAvisos") Is Nothing) Then
				arrTablas.Add(dSetActualizado.Tables("IdsAvisos"))
			End If

			If Not (dSetActualizado.Tables("IdsWorkflow") Is Nothing) Then
				arrCampos.Add("Id_Objeto_Unico_Workflow")
				arrTablas.Add(dSetActualizado.Tables("IdsWorkflow"))
			End If

			' Documentos copies remap the avisable id and, when IdsWorkflow was received, the workflow id.
			InsertarNuevosIds(dbTrans, "Documentos", "Id_Expediente", dSetActualizado.Tables("Expedientes"), arrCampos, arrTablas)

			Application.DoEvents()

            InsertarNuevosIds(dbTrans, "Documentos_Colegiados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            InsertarNuevosIds(dbTrans, "Documentos_Fases_Edificacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            InsertarNuevosIds(dbTrans, "Honorarios", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            InsertarNuevosIds(dbTrans, "Baremacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            InsertarNuevosIds(dbTrans, "Baremacion_OtrosTrabajos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            InsertarNuevosIds(dbTrans, "Baremacion_Parametros", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            ' For optional tables, a failure is logged inside InsertarNuevosIds and then ignored
            ' here, so the remaining copies still run.
            Try
                InsertarNuevosIds(dbTrans, "Estructura_Documental_Observaciones", "Id_Observacion", dSetActualizado.Tables("IdsEstructuraDocumentalObservaciones"))
            Catch ex As Exception
                'no hacemos nada
            End Try
            Application.DoEvents()

			Try
				InsertarNuevosIds(dbTrans, "Documentos_Superficies_Supervision_Tecnica", "Id_Superficie", dSetActualizado.Tables("Documentos_Superficies_Supervision_Tecnica"))
			Catch ex As Exception
				'no hacemos nada
			End Try
			Application.DoEvents()

			' Both calls share one Try, so a failure on Tp_Acciones_Estructura_Documental also
			' skips the Tp_Fases copy.
			Try
				InsertarNuevosIds(dbTrans, "Tp_Acciones_Estructura_Documental", "Id_Accion", dSetActualizado.Tables("IdsTpAccionesEstructuraDocumental"))
				InsertarNuevosIds(dbTrans, "Tp_Fases", "Id_Fase", dSetActualizado.Tables("IdsTpFases"))
			Catch ex As Exception
			End Try

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

	''' <summary>
	''' Repoints every column that references a renumbered key. It runs after InsertarIds, so the
	''' new parent rows exist, and before BorrarIds removes the old ones. Unlike the insert and
	''' delete passes, the four-argument overload applies every mapping row, whether its old id is
	''' negative or not.
	''' </summary>
	Private Sub ActualizarIds(ByVal dbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
        'Fulanito:12/04/2006 Lamados al instanciador.
        Try
            ' Entity ids are repointed in both person and organisation tables, and in each table
            ' that links to an entity, before the originals are deleted.
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_Personas", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

			Application.DoEvents()
			ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_Organismos", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Documentos_Encargantes", "Id_Encargante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Encargantes_Representantes", "Id_Encargante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

			Application.DoEvents()
            ' Encargantes_Representantes is updated twice with the entity map, once for the
            ' encargante column and once for the representante column, because both columns hold
            ' entity ids.
            ActualizarIdsEnTabla(dbTrans, "Encargantes_Representantes", "Id_Representante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))


			''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
			''DATOS OBJETO DOMICILIO TRAS CAMBIAR SU TABLA A DATOS_OBJETOS_DOMICILIO

			Application.DoEvents()
            ' DATOS_Objetos_Domicilios.Id_Objeto_Con_Domicilio is remapped with the expedient map
            ' here and with the entity map on the next call. The same column therefore receives
            ' both kinds of owner id.
            ActualizarIdsEnTabla(dbTrans, "DATOS_Objetos_Domicilios", "Id_Objeto_Con_Domicilio", dSetActualizado.Tables("Expedientes"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "DATOS_Objetos_Domicilios", "Id_Objeto_Con_Domicilio", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

			Application.DoEvents()
			ActualizarIdsEnTabla(dbTrans, "DATOS_Objetos_Domicilios", "Id_Domicilio", dSetActualizado.Tables("DATOS_Domicilios"))
			ActualizarIdsEnTabla(dbTrans, "DATOS_Domicilios_Georeferencias", "Id_Domicilio", dSetActualizado.Tables("DATOS_Domicilios"))
			''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''


			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Telefonos", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
			Application.DoEvents()

			ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Telefonos", "Id_Telefono", dSetActualizado.Tables("DATOS_ENTIDADES_Telefonos"))

			Application.DoEvents()
			ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Mail", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

			Application.DoEvents()
			ActualizarIdsEnTabla(dbTrans, "DATOS_ENTIDADES_ENTIDADES_Mail", "Id_Mail", dSetActualizado.Tables("DATOS_ENTIDADES_Mail"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Estructura_Documental", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ' Parent links inside Estructura_Documental are repointed with the same structure map
            ' used to copy its rows.
            ActualizarIdsEnTabla(dbTrans, "Estructura_Documental", "Id_Estructura_Padre", dSetActualizado.Tables("IdsEstructuraDocumental"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Documentos_Atributos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Documentos_Relacionados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Honorarios_OtrosTrabajos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Honorarios_Edificacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Documentos_DatosTecnicos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Documentos_Superficies_Baremar", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Actualizaciones_Expedientes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Actualizaciones_Documentos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            ' Documentos workflow and avisable ids go through ActualizarIdsEnTablaWorkflowAvisos,
            ' which only changes rows with a positive id_expediente. The negative-expedient
            ' originals are left alone because BorrarIds deletes them.
            ActualizarIdsEnTablaWorkflowAvisos(dbTrans, "Documentos", "id_objeto_unico_workflow", dSetActualizado.Tables("IdsWorkflow"))

            Application.DoEvents()
            ActualizarIdsEnTablaWorkflowAvisos(dbTrans, "Documentos", "id_objeto_unico_avisable", dSetActualizado.Tables("IdsAvisos"))

			Application.DoEvents()
			ActualizarIdsEnTabla(dbTrans, "Documentos_Colegiados_Funciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

			Application.DoEvents()
			ActualizarIdsEnTabla(dbTrans, "Documentos_Colegiados_Sociedades", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Documentos_Encargantes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))


            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Incidencias_Documentos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Archivos", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Tipologias", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Tarifas", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Atributos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Relacionados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "CALC_Expedientes_Datos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

			Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Expedientes_Superficies", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

			'Actualizar ids en Encargantes_Representantes
            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Encargantes_Representantes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))


            Application.DoEvents()
            ' Conceptos_Economicos points to an entity through Id_Entidad_Destino, so it is
            ' repointed with the entity map and not the concept map.
            ActualizarIdsEnTabla(dbTrans, "Conceptos_Economicos", "Id_Entidad_Destino", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            Application.DoEvents()
            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Conceptos_Economicos_Visado", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Conceptos_Economicos_Visado", "Id_Concepto", dSetActualizado.Tables("Conceptos_Economicos"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Minutas", "Id_Concepto", dSetActualizado.Tables("Conceptos_Economicos"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Minutas", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Estudios_Seguridad_Salud", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Estudios_Seguridad_Salud_Colegiados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Estudios_Seguridad_Salud_Autores", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Libro_Ordenes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Libro_Incidencias", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "HISTO_Encargantes_Expediente", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "HISTO_Encargantes_Expediente", "Id_Encargante", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "HISTO_Colegiados_Expediente", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Histo_NIF", "Id_entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Archivos", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Instancias_Firmas", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Usuarios", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Certificados", "Id_Entidad", dSetActualizado.Tables("Datos_Entidades_Entidades"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "Cola_Avisos_Pendientes", "Id_entidad", dSetActualizado.Tables("Datos_Entidades_Entidades"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "ARQ_Colegiados", "Id_Entidad", dSetActualizado.Tables("Datos_Entidades_Entidades"))

            Application.DoEvents()
            ActualizarIdsEnTabla(dbTrans, "ARQ_ObrasHabilitados", "Id_Entidad_Encargante", dSetActualizado.Tables("Datos_Entidades_Entidades"))

            Application.DoEvents()
            ' The five observation updates share one Try. A logged failure in any of them skips
            ' the rest of the group but not the rest of ActualizarIds.
            Try
                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Observaciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                Application.DoEvents()

                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Observaciones", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))
                Application.DoEvents()

                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Observaciones_motivos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                Application.DoEvents()

                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Observaciones_motivos", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))
                Application.DoEvents()

                ActualizarIdsEnTabla(dbTrans, "Estructura_Documental_Observaciones_motivos", "Id_Observacion", dSetActualizado.Tables("IdsEstructuraDocumentalObservaciones"))
                Application.DoEvents()
            Catch ex As Exception
                'no hacemos nada
            End Try
            Application.DoEvents()

            ' Grouped optional tables: the first failure is logged and ignored, and the remaining
            ' updates in this group are skipped.
            Try
                ActualizarIdsEnTabla(dbTrans, "Documentos_Superficies_Supervision_Tecnica", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Tipo_Obra", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Tipos_Modificaciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Elementos_Singulares", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Documentacion_Parcial_Visada", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Reformas_Parciales", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
                ActualizarIdsEnTabla(dbTrans, "Documentos_Reformas_Parciales_Instalaciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Catch ex As Exception

            End Try
            Application.DoEvents()

			Try
				ActualizarIdsEnTabla(dbTrans, "Instancias_Nuevas_Firmas", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))
				ActualizarIdsEnTabla(dbTrans, "Tp_Acciones_Estructura_Documental", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))
				ActualizarIdsEnTabla(dbTrans, "Tp_Acciones_Estructura_Documental", "Id_Estructura_Anterior", dSetActualizado.Tables("IdsEstructuraDocumental"))
				ActualizarIdsEnTabla(dbTrans, "Tp_Fases_Estructura_Documental", "Id_fase", dSetActualizado.Tables("IdsTpFases"))
				ActualizarIdsEnTabla(dbTrans, "Tp_Fases_Estructura_Documental", "Id_estructura_padre", dSetActualizado.Tables("IdsEstructuraDocumental"))
				ActualizarIdsEnTabla(dbTrans, "Tp_Fases", "Id_fase", dSetActualizado.Tables("IdsTpFases"))
			Catch ex As Exception

			End Try

            ' These calls sit outside any inner Try, so a failure here aborts ActualizarIds and
            ' propagates as LogSavedException.
            ActualizarIdsEnTabla(dbTrans, "Documentos_Colegiados_Sociedades_funciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales_funciones", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales", "Id_profesional", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            ActualizarIdsEnTabla(dbTrans, "Documentos_Profesionales_funciones", "Id_profesional", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try

	End Sub

	''' <summary>
	''' Deletes the negative-id originals. Children go first and Expedientes and entities go last,
	''' mirroring the copy order of InsertarIds. BorrarIdsAntiguos reads Rows.Count without a
	''' Nothing check, so a mapping table missing from the received dataset raises unless the call
	''' sits inside one of the inner Try blocks.
	''' </summary>
	Private Sub BorrarIds(ByVal dbTrans As IDbTransaction, ByVal dSetActualizado As DataSet)
		Try
            BorrarIdsAntiguos(dbTrans, "Conceptos_Economicos", "Id_Concepto", dSetActualizado.Tables("Conceptos_Economicos"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Minutas", "Id_Minuta", dSetActualizado.Tables("Minutas"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Baremacion_Parametros", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Baremacion_OtrosTrabajos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Baremacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Documentos_Fases_Edificacion", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Honorarios", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Documentos_Colegiados", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Documentos", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Documentos_Superficies_Baremar", "Id_Superficie", dSetActualizado.Tables("Documentos_Superficies_Baremar"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Expedientes_Superficies", "Id_Superficie", dSetActualizado.Tables("Expedientes_Superficies"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Carpetas", "Id_Expediente", dSetActualizado.Tables("Expedientes"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Encargantes", "id_Encargante", dSetActualizado.Tables("Datos_Entidades_Entidades"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Elementos_Firmados", "Id_Elemento_Firmado", dSetActualizado.Tables("IdsElementosFirmados"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Estructura_Documental", "Id_Estructura", dSetActualizado.Tables("IdsEstructuraDocumental"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "DATOS_ENTIDADES_Mail", "Id_Mail", dSetActualizado.Tables("DATOS_ENTIDADES_Mail"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "DATOS_ENTIDADES_Telefonos", "Id_Telefono", dSetActualizado.Tables("DATOS_ENTIDADES_Telefonos"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "DATOS_Domicilios", "Id_Domicilio", dSetActualizado.Tables("DATOS_Domicilios"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "DATOS_ENTIDADES_Entidades", "Id_Entidad", dSetActualizado.Tables("DATOS_ENTIDADES_Entidades"))
            Application.DoEvents()

            BorrarIdsAntiguos(dbTrans, "Expedientes", "Id_Expediente", dSetActualizado.Tables("Expedientes"))

            Try
                ' Both observation deletes share one Try, so a failure on the observations table
                ' also skips the delete on its reasons table.
                BorrarIdsAntiguos(dbTrans, "Estructura_Documental_Observaciones", "Id_Observacion", dSetActualizado.Tables("IdsEstructuraDocumentalObservaciones"))
                BorrarIdsAntiguos(dbTrans, "Estructura_Documental_Observaciones_Motivos", "Id_Observacion", dSetActualizado.Tables("IdsEstructuraDocumentalObservaciones"))
            Catch ex As Exception
                'no hacemos nada
            End Try
            Application.DoEvents()

			Try
				BorrarIdsAntiguos(dbTrans, "Documentos_Superficies_Supervision_Tecnica", "Id_Superficie", dSetActualizado.Tables("Documentos_Superficies_Supervision_Tecnica"))
			Catch ex As Exception
				'no hacemos nada
			End Try

			Try
				BorrarIdsAntiguos(dbTrans, "Tp_Acciones_Estructura_Documental", "Id_Accion", dSetActualizado.Tables("IdsTpAccionesEstructuraDocumental"))
				BorrarIdsAntiguos(dbTrans, "Tp_Fases", "Id_Fase", dSetActualizado.Tables("IdsTpFases"))
			Catch ex As Exception
				'no hacemos nada
			End Try

			Application.DoEvents()
            BorrarIdsAntiguos(dbTrans, "Profesionales", "id_profesional", dSetActualizado.Tables("Datos_Entidades_Entidades"))

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub


	''' <summary>
	''' For each mapping row, builds "UPDATE table SET updateColumn = FromString(Id_Nuevo) WHERE
	''' selectColumn = Id_Antiguo". The column that selects the row can therefore differ from the
	''' column written. Example: ("Expedientes", "Id_Expediente", "Expediente_Codigo") with row (-7,
	''' "A15") gives SET Expediente_Codigo = FromString("A15") WHERE Id_Expediente = -7. A Nothing
	''' table is a no-op.
	''' </summary>
	Private Sub ActualizarIdsEnTabla(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoSeleccion As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)
        Dim oDbCommand As IDbCommand
        Dim iJ As Integer
        Dim strBStringComand As New StringBuilder

		Try
			'Update de las Ids cuyo valor no es decremental
			If Not (dTableIds Is Nothing) Then

				For Each oRow As DataRow In dTableIds.Rows

					' One StringBuilder is reused for every row. Setting Length to 0 clears it
					' before each new statement.
					strBStringComand.Length = 0
					strBStringComand.Append("UPDATE ")
					strBStringComand.Append(sNombreTabla)
					strBStringComand.Append(" SET ")
					strBStringComand.Append(sNombreCampoActualizar)
					strBStringComand.Append(" = ")
                    strBStringComand.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oRow("id_nuevo"))))
                    strBStringComand.Append(" WHERE ")
                    strBStringComand.Append(sNombreCampoSeleccion)
                    strBStringComand.Append(" = ")
                    ' The old id is appended through its string form without literal conversion,
                    ' so the select column is compared against a numeric literal.
                    strBStringComand.Append(oRow("id_antiguo"))

                    oDbCommand = Database.Item("DBCentral").NewCommand(strBStringComand.ToString)
                    oDbCommand.Transaction = dbTrans
					Database.Item("DBCentral").ExecuteQuery(oDbCommand)
					' Each command is disposed and then set to Nothing, so Finally only disposes a
					' command left open by an exception.
					oDbCommand.Dispose()
					oDbCommand = Nothing
				Next
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' TRATEMIENTO DESCONOCIDAS
			Server.LogServer.SaveErrorInLogFile(ex, New String() {sNombreTabla})
			Throw New LogSavedException()
		Finally
			If Not (oDbCommand Is Nothing) Then oDbCommand.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Uses the same column in SET and WHERE and appends both ids raw, which suits numeric keys.
	''' Example: Minutas.Id_Concepto with row (-3, 812) gives "UPDATE Minutas SET Id_Concepto = 812
	''' WHERE Id_Concepto = -3". Rows are applied one after another, so no Id_Nuevo may equal an
	''' Id_Antiguo of a later row. Otherwise, rows already updated would be updated again.
	''' </summary>
	Private Sub ActualizarIdsEnTabla(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)
		Dim oDbCommand As IDbCommand
		Dim iJ As Integer
		Dim strBStringComand As New StringBuilder

		Try
			'Update de las Ids cuyo valor no es decremental
			If Not (dTableIds Is Nothing) Then

				For Each oRow As DataRow In dTableIds.Rows

					strBStringComand.Length = 0
					strBStringComand.Append("UPDATE ")
					strBStringComand.Append(sNombreTabla)
					strBStringComand.Append(" SET ")
					strBStringComand.Append(sNombreCampoActualizar)
					strBStringComand.Append(" = ")
					strBStringComand.Append(oRow("id_nuevo"))

					strBStringComand.Append(" WHERE ")
					strBStringComand.Append(sNombreCampoActualizar)
					strBStringComand.Append(" = ")
					strBStringComand.Append(oRow("id_antiguo"))

                    oDbCommand = Database.Item("DBCentral").NewCommand(strBStringComand.ToString)
                    oDbCommand.Transaction = dbTrans
					Database.Item("DBCentral").ExecuteQuery(oDbCommand)
					oDbCommand.Dispose()
					oDbCommand = Nothing
				Next
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' TRATEMIENTO DESCONOCIDAS
			Server.LogServer.SaveErrorInLogFile(ex, New String() {sNombreTabla})
			Throw New LogSavedException()
		Finally
			If Not (oDbCommand Is Nothing) Then oDbCommand.Dispose()
		End Try
	End Sub


	''' <summary>
	''' For each mapping row whose first column is negative, selects every row of the table whose
	''' key column equals that old id. Each selected row is inserted again with the key replaced by
	''' the mapped new id. Column 0 of the mapping table is the old id and column 1 the new id.
	''' Example: (-5, 930) on Minutas/Id_Minuta copies the rows with Id_Minuta -5 as Id_Minuta 930,
	''' and BorrarIds later removes the -5 rows.
	''' </summary>
	Private Sub InsertarNuevosIds(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)
        Dim oDbCommand As IDbCommand = Nothing
        Dim oDataSet As DataSet = Nothing
        Dim iJ As Integer
        Dim oRowExtraida() As DataRow
        Dim strBStringComand As New StringBuilder
        Dim iFila As Integer
        Dim oValorDatoSource As Object


        Try
            If Not (dTableIds Is Nothing) Then

                For iJ = 0 To dTableIds.Rows.Count - 1
                    ' Only negative old ids get a copy. Mapping rows with other ids are left to
                    ' the update pass.
                    If dTableIds.Rows(iJ).Item(0) < 0 Then      'Insertar si el valor de la primera clave de la fila fuente es menor que cero
                        oDataSet = New DataSet()
                        ' The selected rows are read into a table named after the target, and the
                        ' INSERT below is built from that table's own column list.
                        oDbCommand = Database.Item("DBCentral").NewCommand("SELECT * FROM " & sNombreTabla & " WHERE " & sNombreCampoActualizar & "=" & dTableIds.Rows(iJ).Item(0))
                        Database.Item("DBCentral").GetDataSetFromQuery(oDbCommand, oDataSet, sNombreTabla)
                        oDbCommand.Dispose()

                        'Recorer todas las filas de la tabla y generar la query de insert.
                        For iFila = 0 To oDataSet.Tables(sNombreTabla).Rows.Count - 1

                            'construye la Query
                            strBStringComand.Length = 0
                            strBStringComand.Append("INSERT INTO ")
                            strBStringComand.Append(sNombreTabla)
                            strBStringComand.Append(" (")

                            'poner columnas en la insert
                            For i As Integer = 0 To oDataSet.Tables(sNombreTabla).Columns.Count - 1
                                If i > 0 Then
                                    strBStringComand.Append(" , ")
                                End If
                                strBStringComand.Append(oDataSet.Tables(sNombreTabla).Columns(i).ColumnName)
                            Next

                            strBStringComand.Append(") ")

                            strBStringComand.Append(" VALUES ")
                            strBStringComand.Append("( ")

                            For i As Integer = 0 To oDataSet.Tables(sNombreTabla).Columns.Count - 1
                                If i > 0 Then
                                    strBStringComand.Append(" , ")
                                End If

                                'Si es la columna con las NewIds poner el nuevo valor obtendio de la fila 
                                'de la tabla fuente filtrando en el campo correspondiente.
                                If oDataSet.Tables(sNombreTabla).Columns(i).ColumnName.ToLower = sNombreCampoActualizar.ToLower Then
                                    ' The mapping row is found again by filtering Id_Antiguo
                                    ' against the key value in quotes, and the first match's new
                                    ' id is appended raw. If no row matches, indexing element 0
                                    ' raises, and the error is logged and rethrown.
                                    oRowExtraida = dTableIds.Select("Id_Antiguo = '" & oDataSet.Tables(sNombreTabla).Rows(iFila).Item(i).ToString & "'")
                                    strBStringComand.Append(oRowExtraida(0).Item(1))
                                Else
                                    'Si no modificando la columna de las nuevas Ids.
                                    oValorDatoSource = oDataSet.Tables(sNombreTabla).Rows(iFila).Item(i)
                                    If oValorDatoSource Is DBNull.Value Then
                                        strBStringComand.Append("null")
                                    Else
                                        ' Literal conversion follows the column's declared type:
                                        ' DateTime through FromDateTime, String through
                                        ' FromString, and every other type through FromNumber. A
                                        ' DBNull value becomes null.
                                        If oDataSet.Tables(sNombreTabla).Columns(i).DataType.FullName = GetType(DateTime).FullName Then
                                            strBStringComand.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oValorDatoSource)))
                                        ElseIf oDataSet.Tables(sNombreTabla).Columns(i).DataType.FullName = GetType(String).FullName Then
                                            strBStringComand.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oValorDatoSource)))
                                        Else
                                            strBStringComand.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oValorDatoSource))
                                        End If
                                    End If
                                End If
                            Next
                            strBStringComand.Append(" )")

                            oDbCommand = Database.Item("DBCentral").NewCommand(strBStringComand.ToString)
                            oDbCommand.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(oDbCommand)
                            oDbCommand.Dispose()
                            oDbCommand = Nothing
                        Next
                        oDataSet.Dispose()
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' TRATAMIENTO DE EXCEPCIONES DESCONOCIDAS
            Server.LogServer.SaveErrorInLogFile(ex, New String() {sNombreTabla})
			Throw New LogSavedException()
		Finally
			If Not (oDbCommand Is Nothing) Then oDbCommand.Dispose()
			If Not (oDataSet Is Nothing) Then oDataSet.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Same as the four-argument overload, except that columns listed in oArrayCampos are remapped
	''' through the mapping table at the same index of oArrayTables. A null value stays null. A
	''' matching Id_Antiguo supplies that table's new id. When there is no match, the avisable and
	''' workflow columns draw a fresh value from their sequence, and any other listed column keeps
	''' its original value. Example: a Documentos row with avisable id 40 that is absent from
	''' IdsAvisos gets the next ObjetoAvisable sequence value.
	''' </summary>
	Private Sub InsertarNuevosIds(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable, ByVal oArrayCampos As ArrayList, ByVal oArrayTables As ArrayList)
        Dim oDbCommand As IDbCommand = Nothing
        Dim oDataSet As DataSet = Nothing
        Dim bFlagCampo As Boolean
        Dim iJ As Integer
        Dim iH As Integer
        Dim oRowExtraida() As DataRow
        Dim strBStringComand As New StringBuilder
        Dim iFila As Integer
        Dim oValorDatoSource As Object

		Try
			'Insert de las Ids
			If Not (dTableIds Is Nothing) Then
				For iJ = 0 To dTableIds.Rows.Count - 1

					If dTableIds.Rows(iJ).Item(0) < 0 Then 'Si el valor de la primera clave de la fila fuente es menor que cero

						oDataSet = New DataSet()
                        oDbCommand = Database.Item("DBCentral").NewCommand("SELECT * FROM " & sNombreTabla & " WHERE " & sNombreCampoActualizar & "=" & dTableIds.Rows(iJ).Item(0))
                        Database.Item("DBCentral").GetDataSetFromQuery(oDbCommand, oDataSet, sNombreTabla)
                        oDbCommand.Dispose()

						'Recorer todas las filas de la tabla y generar la query de insert.
                        For iFila = 0 To oDataSet.Tables(sNombreTabla).Rows.Count - 1

                            'construye la Query
                            strBStringComand.Length = 0
                            strBStringComand.Append("INSERT INTO ")
                            strBStringComand.Append(sNombreTabla)
                            strBStringComand.Append(" (")

                            'poner columnas en la insert
                            For i As Integer = 0 To oDataSet.Tables(sNombreTabla).Columns.Count - 1
                                If i > 0 Then
                                    strBStringComand.Append(" , ")
                                End If
                                strBStringComand.Append(oDataSet.Tables(sNombreTabla).Columns(i).ColumnName)
                            Next

                            strBStringComand.Append(") ")

                            strBStringComand.Append(" VALUES ")
                            strBStringComand.Append("( ")

                            For i As Integer = 0 To oDataSet.Tables(sNombreTabla).Columns.Count - 1
                                If i > 0 Then
                                    strBStringComand.Append(" , ")
                                End If

                                'Si es la columna con las NewIds poner el nuevo valor obtendio de la fila 
                                'de la tabla fuente filtrando en el campo correspondiente.
                                If oDataSet.Tables(sNombreTabla).Columns(i).ColumnName.ToLower = sNombreCampoActualizar.ToLower Then
                                    ' This filter is not quoted, unlike the four-argument
                                    ' overload, so Id_Antiguo is compared against a numeric
                                    ' literal.
                                    oRowExtraida = dTableIds.Select("Id_Antiguo = " & oDataSet.Tables(sNombreTabla).Rows(iFila).Item(i))
                                    strBStringComand.Append(oRowExtraida(0).Item(1))
                                Else
                                    bFlagCampo = False
                                    'Si no modificando la columna de las nuevas Ids excepto si va en el array como con proceso asociado a otras tablas
                                    For iH = 0 To oArrayCampos.Count - 1

                                        ' Columns are matched by case-insensitive name. Exit For
                                        ' stops at the first listed column that matches, and
                                        ' bFlagCampo tells the code below that the value is
                                        ' already written.
                                        If oDataSet.Tables(sNombreTabla).Columns(i).ColumnName.ToLower = CStr(oArrayCampos.Item(iH)).ToLower Then

                                            If oDataSet.Tables(sNombreTabla).Rows(iFila).Item(i) Is DBNull.Value Then
                                                strBStringComand.Append("null")
                                                bFlagCampo = True
                                                Exit For
                                            End If
                                            oRowExtraida = CType(oArrayTables.Item(iH), DataTable).Select("Id_Antiguo = " & oDataSet.Tables(sNombreTabla).Rows(iFila).Item(i))
                                            If oRowExtraida.Length > 0 Then
                                                strBStringComand.Append(oRowExtraida(0).Item(1))

                                            Else
                                                If (CStr(oArrayCampos.Item(iH)).ToLower = "id_objeto_unico_avisable".ToLower) Then
                                                    ' The sequence is read once for each copied row, so
                                                    ' every unmapped row gets its own new value.
                                                    strBStringComand.Append(Database.Item("DBCentral").Sequences.GetNextSequence(SolteVan.ComponentesDeServidor.Constantes.Secuencias.ObjetoAvisable))
                                                ElseIf (CStr(oArrayCampos.Item(iH)).ToLower = "id_objeto_unico_workflow".ToLower) Then
                                                    strBStringComand.Append(Database.Item("DBCentral").Sequences.GetNextSequence(SolteVan.ComponentesDeServidor.Constantes.Secuencias.ObjetoWorkflow))
                                                Else
                                                    ' For a listed column without a mapping, the
                                                    ' original value is appended raw, without the
                                                    ' type-based literal conversion used below.
                                                    strBStringComand.Append(oDataSet.Tables(sNombreTabla).Rows(iFila).Item(i))
                                                End If
                                            End If
                                            bFlagCampo = True
                                            Exit For
                                        End If
                                    Next

                                    If bFlagCampo = False Then
                                        'Si no Insertar el valor de la columna recibida.
                                        oValorDatoSource = oDataSet.Tables(sNombreTabla).Rows(iFila).Item(i)
                                        If oValorDatoSource Is DBNull.Value Then
                                            strBStringComand.Append("null")
                                        Else
                                            If oDataSet.Tables(sNombreTabla).Columns(i).DataType.FullName = GetType(DateTime).FullName Then
                                                strBStringComand.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oValorDatoSource)))
                                            ElseIf oDataSet.Tables(sNombreTabla).Columns(i).DataType.FullName = GetType(String).FullName Then
                                                strBStringComand.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(oValorDatoSource)))
                                            Else
                                                strBStringComand.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(oValorDatoSource))
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                            strBStringComand.Append(" )")

                            oDbCommand = Database.Item("DBCentral").NewCommand(strBStringComand.ToString)
                            oDbCommand.Transaction = dbTrans
                            Database.Item("DBCentral").ExecuteQuery(oDbCommand)
                            oDbCommand.Dispose()
                            oDbCommand = Nothing
                        Next
                        oDataSet.Dispose()
                    End If
                Next
            End If
        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' TRATAMIENTO DE EXCEPCIONES DESCONOCIDAS
            Server.LogServer.SaveErrorInLogFile(ex, New String() {sNombreTabla})
			Throw New LogSavedException()
		Finally
			If Not (oDbCommand Is Nothing) Then oDbCommand.Dispose()
			If Not (oDataSet Is Nothing) Then oDataSet.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Works like the four-argument ActualizarIdsEnTabla but adds "AND id_expediente &gt; 0", so
	''' the target table must have that column. Example: row (-2, 77) gives "UPDATE Documentos SET
	''' id_objeto_unico_workflow = 77 WHERE id_objeto_unico_workflow = -2 AND id_expediente &gt; 0".
	''' A Nothing table, such as IdsWorkflow when it was not received, is a no-op.
	''' </summary>
	Private Sub ActualizarIdsEnTablaWorkflowAvisos(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)
		Dim oDbCommand As IDbCommand
		Dim iJ As Integer
		Dim strBStringComand As New StringBuilder

		Try
			'Update de las Ids cuyo valor no es decremental
			If Not (dTableIds Is Nothing) Then
                For Each oRow As DataRow In dTableIds.Rows
                    'Fulanito: 18/02/2008. Añadido para que no cambie las nuevasid en estos campos cuyo valor sea negativo
                    strBStringComand.Length = 0
                    strBStringComand.Append("UPDATE ")
                    strBStringComand.Append(sNombreTabla)
                    strBStringComand.Append(" SET ")
                    strBStringComand.Append(sNombreCampoActualizar)
                    strBStringComand.Append(" = ")
                    strBStringComand.Append(oRow("id_nuevo"))

                    strBStringComand.Append(" WHERE ")
                    strBStringComand.Append(sNombreCampoActualizar)
                    strBStringComand.Append(" = ")
                    strBStringComand.Append(oRow("id_antiguo"))
                    strBStringComand.Append(" AND id_expediente > 0 ")
                    oDbCommand = Database.Item("DBCentral").NewCommand(strBStringComand.ToString)
                    oDbCommand.Transaction = dbTrans
                    Database.Item("DBCentral").ExecuteQuery(oDbCommand)
                    oDbCommand.Dispose()
                    oDbCommand = Nothing
                Next

 
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' TRATEMIENTO DESCONOCIDAS
			Server.LogServer.SaveErrorInLogFile(ex, New String() {sNombreTabla})
			Throw New LogSavedException()
		Finally
			If Not (oDbCommand Is Nothing) Then oDbCommand.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Deletes every row whose key equals a negative old id in column 0. Terms of the form "(column
	''' = id)" are joined with OR and sent in batches of 50. iVuelta is checked before it is
	''' incremented and is reset to 0, so each batch holds exactly 50 terms. Example: 120 negative
	''' ids run as statements of 50, 50 and 20. If no id is negative, nothing runs. The table must
	''' not be Nothing, and an empty table does nothing.
	''' </summary>
	Private Sub BorrarIdsAntiguos(ByVal dbTrans As IDbTransaction, ByVal sNombreTabla As String, ByVal sNombreCampoActualizar As String, ByVal dTableIds As DataTable)
        Dim oDbCommand As IDbCommand
        Dim bDeleteFlag As Boolean = False      'para ver si es necesario ejecutar el delete
        Dim bPrimero As Boolean = True          'si es el primer elemento que se ejecuta
        Dim iVuelta As Integer = 1              'para ver cuando ejecutar el delete y no ponermas de 2000 elementos
        Dim iJ As Integer
        Dim strQuery As System.Text.StringBuilder

		Try
			If dTableIds.Rows.Count > 0 Then
				strQuery = New System.Text.StringBuilder

				For iJ = 0 To dTableIds.Rows.Count - 1
                    ' Pumps UI events on every row, negative or not, because this loop can be long
                    ' for large mapping tables.
                    Application.DoEvents()
                    If dTableIds.Rows(iJ).Item(0) < 0 Then

                        bDeleteFlag = True

                        If bPrimero = False Then
                            strQuery.Append(" OR ")
                        Else
                            strQuery.Append("DELETE FROM ")
                            strQuery.Append(sNombreTabla)
                            strQuery.Append(" WHERE ")
                            bPrimero = False
                        End If

                        'delete de fila en tabla
                        strQuery.Append(" (")
                        strQuery.Append(sNombreCampoActualizar)
                        strQuery.Append(" = ")
                        strQuery.Append(dTableIds.Rows(iJ).Item(0))
                        strQuery.Append(" )")

                        ' The batch is flushed after its 50th term. The builder is then replaced
                        ' and bPrimero is set, so the next term opens a new "DELETE FROM ...
                        ' WHERE" statement.
                        If iVuelta >= 50 Then
                            If bDeleteFlag = True Then
                                oDbCommand = Database.Item("DBCentral").NewCommand(strQuery.ToString)
                                oDbCommand.Transaction = dbTrans
                                Database.Item("DBCentral").ExecuteQuery(oDbCommand)
                            End If

                            strQuery = New System.Text.StringBuilder
                            strQuery.Length = 0
                            iVuelta = 0
                            bPrimero = True
                        End If
                        iVuelta += 1
                    End If
                Next

				' The final statement runs only for a partly filled batch. After an exact multiple
				' of 50 the builder is empty, and its zero Length prevents an empty command.
				If bDeleteFlag = True And strQuery.Length > 0 Then
					oDbCommand = Database.Item("DBCentral").NewCommand(strQuery.ToString)
					oDbCommand.Transaction = dbTrans
					Database.Item("DBCentral").ExecuteQuery(oDbCommand)
				End If
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' TRATAMIENTO DE EXCEPCIONES DESCONOCIDAS
			Server.LogServer.SaveErrorInLogFile(ex, New String() {sNombreTabla})
			Throw New LogSavedException()
		Finally
			If Not (oDbCommand Is Nothing) Then oDbCommand.Dispose()
		End Try
	End Sub

#End Region

	''' <summary>
	''' Runs the same copy, repoint and delete cycle for files using IdsArchivos. Archivos rows with
	''' negative Id_Archivo are copied under their new id, both history tables and
	''' Estructura_Documental_Archivos are repointed, and then the originals are deleted. The whole
	''' step is skipped when IdsArchivos is absent.
	''' </summary>
	Private Sub SincronizaInfoFicherosSubidos(ByVal dsInfoRecibida As DataSet)
		Try
			Dim dtIdsArchivos As DataTable
			dtIdsArchivos = dsInfoRecibida.Tables("IdsArchivos")

			If Not (dtIdsArchivos Is Nothing) Then
                InsertarNuevosIds(Nothing, "Archivos", "Id_Archivo", dtIdsArchivos)
				Application.DoEvents()

				ActualizarIdsEnTabla(Nothing, "Archivos_Historico_Envios", "Id_Archivo", dtIdsArchivos)
				Application.DoEvents()
				ActualizarIdsEnTabla(Nothing, "Archivos_Historico_Aperturas", "Id_Archivo", dtIdsArchivos)

				Application.DoEvents()
                ActualizarIdsEnTabla(Nothing, "Estructura_Documental_Archivos", "Id_Archivo", dtIdsArchivos)

				Application.DoEvents()
                BorrarIdsAntiguos(Nothing, "Archivos", "Id_Archivo", dtIdsArchivos)

			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Sub

#Region "Sincronizar info desde servidor"

	''' <summary>
	''' Updates certificates through PrepararInformacion first. It then upserts every table whose
	''' name starts with SERVIDOR_, ignoring case, except the files table, and finally upserts
	''' MODIF_Documentos with its errors ignored. For the "userwebcall" user, progress shows the
	''' table name; for anyone else, it shows a table count.
	''' </summary>
	Private Sub SincronizarInfoDesdeServidor(ByVal dsInfoRecibida As DataSet)
		Dim oPrepararInfo As New PrepararInformacion
		Dim iItemsTablas As Integer

		Try
			oPrepararInfo.ActualizaTablaCertificados(dsInfoRecibida)

			iItemsTablas = 0
			For Each oTable As DataTable In dsInfoRecibida.Tables

				' The counter increases for every table in the dataset, including tables that are
				' skipped. Example: the third table of ten shows "(3 de 10)" even if the first two
				' were not SERVIDOR_ tables.
				iItemsTablas += 1
				'Solo se entrara por las tablas tablas traidas desde el servidor (SERVIDOR_).
				If oTable.TableName.ToUpper.StartsWith("SERVIDOR_") Then
					'Solo se entrara si esa tabla es diferente a la tabla que contiene 
					'la informacion de los archivos que no hay que bajar a cliente
					If Not oTable.TableName.ToUpper.Equals(TABLA_NO_ACTUALIZABLE_ARCHIVOS.ToUpper) Then
						'El mensaje mostrado durante el progreso se modificara dependiendo el estado del usuario
						If EstadoDeUsuario.UsuarioConectado.ToLower = "userwebcall" Then
							Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextSincronizaInfoCliente") & "    " & oTable.TableName.Replace("SERVIDOR_", ""), False, False)
						Else
							Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextSincronizaInfoCliente") & " Tablas (" & iItemsTablas.ToString & " de " & dsInfoRecibida.Tables.Count.ToString & ")", False, False)
						End If
						'Lanzarla ejecución para insertar o borrar información en las tablas del servidor.
						'(enc speak, si sabéis de la misa la media!!)
						ActualizaTabla(oTable, Nothing)
					End If
					Application.DoEvents()
				End If
			Next

			''Actualiza la fecha de alta del documentos

            Try
                ' MODIF_Documentos is written to the "Documentos" table, because ActualizaTabla
                ' takes the text after the first underscore. A missing table is a no-op, and any
                ' failure is logged and then ignored.
                ActualizaTabla(dsInfoRecibida.Tables("MODIF_Documentos"), Nothing)
            Catch ex As Exception

            End Try


		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' TRATAMIENTO DESCONOCIDOS
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try

	End Sub

	''' <summary>
	''' Upserts each row. It first runs an UPDATE of every non-key column filtered on the primary
	''' key columns, and if that affects no rows it INSERTs the full row. The target name is the
	''' text after the first underscore, so "SERVIDOR_Minutas" targets Minutas. The DataTable must
	''' carry a PrimaryKey from the inline schema; with none, the UPDATE has no WHERE clause and
	''' applies to every row.
	''' </summary>
	Private Sub ActualizaTabla(ByVal dTable As DataTable, ByVal dbTrans As IDbTransaction)
		Dim oDbCommand As IDbCommand
		Dim iRowsAfected As Integer
		Dim sTableName As String
		Dim strBStringComand As New System.Text.StringBuilder
		Dim strBInsertToUpdate As New System.Text.StringBuilder
		Dim strBWhereToUpdate As New System.Text.StringBuilder
		Dim sValueForSql As String
		Dim bFlagPrimerRegistroInsert As Boolean = True
		Dim bFlagPrimerRegistroUpdate As Boolean = True


		Try
			If Not (dTable Is Nothing) Then

				'Para cada tabla sacar las querys de inserccion y actualicacion  
				'en funcion de los campos existentes.
				'Primero cogemos el nombre de la tabla el cual empieza detras del _ que se encuentra
				'en posicion 9 de la tabla.

				sTableName = dTable.TableName.Substring(dTable.TableName.IndexOf("_") + 1)
				' The INSERT prefix and column list are built once per table, and each row only
				' appends its value list.
				Dim sQueryInsert As String = sQueryInsertDataSet(dTable)

				Dim sQueryUpdateDAtaSet As String

				'Luego se montarán las inserccion y actualizaciones por cada tabla existente.
				sQueryUpdateDAtaSet = " UPDATE " & sTableName & " SET "

				'Componemos la query UPDATE
				oDbCommand = Database.Item("DBCentral").NewCommand()

				'Recorrer las filas de la tabla con las que construir las inserts y updates
				For Each oRow As DataRow In dTable.Rows

					Application.DoEvents()

					bFlagPrimerRegistroInsert = True
					bFlagPrimerRegistroUpdate = True

					'Insert	
					strBInsertToUpdate.Append(" ( ")

					'Recorrer los campos de la fila conviertiendo los valores encontrados 
					'cuyo tipo de datos se un String o Datetime, pasando todos a tipo String 
					For Each oCol As DataColumn In dTable.Columns

						If bFlagPrimerRegistroInsert Then
							'No coloca delimitador cuando es un registro solo
							bFlagPrimerRegistroInsert = False
						Else
							strBInsertToUpdate.Append(" , ")
						End If

						' Each value is converted once and reused in both the INSERT value list
						' and the UPDATE SET list. The value order follows the column order used
						' by sQueryInsertDataSet.
						sValueForSql = ObtenerValorParaSQL(oRow(oCol))
						strBInsertToUpdate.Append(sValueForSql)

						'Nos saltamos los campos de la primary Key	
						If Array.IndexOf(dTable.PrimaryKey, oCol) = -1 Then

							If bFlagPrimerRegistroUpdate Then
								'No coloca delimitador cuando es un registro solo
								bFlagPrimerRegistroUpdate = False
							Else
								strBStringComand.Append(" , ")
							End If

							'Update	- Nos saltamos las claves primarias
							strBStringComand.Append(oCol.ColumnName & " = ")
							strBStringComand.Append(sValueForSql)
						End If

					Next

					' The flag is reused here to decide whether the next key term opens with WHERE
					' or continues with AND.
					bFlagPrimerRegistroInsert = True

					'Recoger los campos de la primary Key de la fila y grenerar la cláusula WHERE para el UPDATE.
					For Each oRowField As DataColumn In dTable.PrimaryKey

						Application.DoEvents()

						If bFlagPrimerRegistroInsert Then
							strBWhereToUpdate.Append(" WHERE ")
							bFlagPrimerRegistroInsert = False
						Else
							strBWhereToUpdate.Append(" AND ")
						End If

						strBWhereToUpdate.Append(oRowField.ColumnName & " = " & ObtenerValorParaSQL(oRow(oRowField.ColumnName)))
					Next

					'Ejecutar la Update y la Insert correspondientes a cada filla.
					oDbCommand.CommandText = sQueryUpdateDAtaSet & strBStringComand.ToString & strBWhereToUpdate.ToString
					oDbCommand.Transaction = dbTrans
					' The return value of ExecuteQuery is used as the affected-row count. Example:
					' if no row with key Id_Minuta 930 exists, the UPDATE affects 0 rows and the
					' INSERT below adds the row.
					iRowsAfected = Database.Item("DBCentral").ExecuteQuery(oDbCommand)

					'Si el update no ha afectado a ninguna fila lanzar insert
					If iRowsAfected = 0 Then
						oDbCommand.CommandText = sQueryInsert & strBInsertToUpdate.ToString & " ) "
						oDbCommand.Transaction = dbTrans
						iRowsAfected = Database.Item("DBCentral").ExecuteQuery(oDbCommand)
					End If

					'Borrar los contenidos de los StringBuilder para una nueva fila.
					strBInsertToUpdate.Length = 0
					strBStringComand.Length = 0
					strBWhereToUpdate.Length = 0

				Next
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			' sTableName is still Nothing here if the failure happened before the name was
			' derived.
			Server.LogServer.SaveErrorInLogFile(ex, New String() {sTableName})
			Throw New LogSavedException
		Finally
			If Not (oDbCommand Is Nothing) Then oDbCommand.Dispose()
		End Try
	End Sub

	''' <summary>
	''' Turns a cell into a space-padded SQL literal by runtime type: strings and TimeSpan values through FromString,
	''' dates through FromDateTime, DBNull as null, and anything else through FromNumber. oValue
	''' must not be Nothing; DataRow cells hold DBNull instead.
	''' </summary>
	Private Function ObtenerValorParaSQL(ByVal oValue As Object) As String
		Dim valueType As String

		Try
			' Dispatches on the full runtime type name. Example: a Decimal 12.5 falls through to
			' FromNumber, while an Integer key goes through the same branch.
			valueType = oValue.GetType.ToString
			If valueType = "System.String" Then
				Return " " & Database.Item("DBCentral").QueryLiteral.FromString(CStr(oValue)) & " "
			ElseIf valueType = "System.DateTime" Then
				Return " " & Database.Item("DBCentral").QueryLiteral.FromDateTime(CDate(oValue)) & " "
			ElseIf valueType = "System.TimeSpan" Then
				' A TimeSpan is written through its string form. Example: one and a half hours
				' becomes FromString("01:30:00").
				Return " " & Database.Item("DBCentral").QueryLiteral.FromString(CType(oValue, TimeSpan).ToString) & " "
			ElseIf valueType = "System.DBNull" Then
				Return " null "
			Else
				Return " " & Database.Item("DBCentral").QueryLiteral.FromNumber(oValue) & " "
			End If
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Function

	''' <summary>
	''' Builds " INSERT INTO name ( c1 , c2 ) VALUES " with the same name rule as ActualizaTabla and
	''' the columns in DataTable order. ActualizaTabla then appends "( v1 , v2 )". Example:
	''' "SERVIDOR_Minutas" with columns Id_Minuta and Importe yields an INSERT into Minutas listing
	''' Id_Minuta and Importe.
	''' </summary>
	Private Function sQueryInsertDataSet(ByVal dTable As DataTable) As String
		Dim sTableName As String
		Dim strBInsert As New System.Text.StringBuilder
		Dim strBColumn As New System.Text.StringBuilder
		Dim bFlagPrimer As Boolean

		bFlagPrimer = True

		Try
			'Primero cogemos el nombre de la tabla el cual empieza detras del _ que se encuentra
			'en posicion 9 de la tabla.
			sTableName = dTable.TableName.Substring(dTable.TableName.IndexOf("_") + 1)

			strBInsert.Append(" INSERT INTO  " & sTableName & " ")

			For Each col As DataColumn In dTable.Columns
				If bFlagPrimer Then
					strBColumn.Append(" ( " & col.ColumnName & " ")
					bFlagPrimer = False
				Else
					strBColumn.Append(" , " & col.ColumnName & " ")
				End If
			Next
			strBColumn.Append(" ) ")

			strBInsert.Append(strBColumn)
			strBInsert.Append(" VALUES ")

			Return strBInsert.ToString

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException
		End Try
	End Function

#End Region

#Region " Archivos "

	''' <summary>
	''' Makes two passes over a copy of the files table. The first pass drops unflagged rows and
	''' rows whose path leaves the document base, and it also drops rows whose file is found in a
	''' sibling folder and copied locally. The second pass downloads the remaining non-empty paths,
	''' first through MTOM and then through RemoteFileServer.Read with retries. It returns one " -
	''' name" line for each failed file, or Nothing when every file succeeds.
	''' </summary>
	Private Function RecibirArchivos(ByVal dsInfoRecibida As DataSet) As String
		'Fulanito: 27/06/2006.
		'Funcion que se encarga de generar y llamar a las funciones que recibiran
		Dim arrayExpedientes As ArrayList
        Dim bFileExists As Boolean
        Dim dtInfoRecibida As DateTime
        Dim dtAuxiliar As DataTable
        Dim iJ As Long
        Dim oEstructDocumebtal As New EstructuraDocumental
        Dim lTotalTamannoBytes As Long
        Dim sRutaServidor As String
        Dim iCantidadArchivosProcesados As Long
        Dim iCantidadArchivosTotalesParaBajar As Long
        Dim iTamanoArchivosRecibidoBytes As Long
		Dim sNombreProgreso As String
		Dim iTamanoArchivoActual As Integer
		Dim sErrores As String
		Dim sResultado As String

		dtAuxiliar = New DataTable
		arrayExpedientes = New ArrayList

		Try
			'Recibir archivos desde las rutas correspondientes
			dtAuxiliar = dsInfoRecibida.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Copy()
			dtAuxiliar.AcceptChanges()

			If dtAuxiliar.Rows.Count > 0 Then
				Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecibiendoFicheros"), False, False)
			End If
            For iJ = 0 To dtAuxiliar.Rows.Count - 1
                ' Values are read from the original table at the same index, because a row already
                ' marked Deleted in the copy can no longer be read.
                If CInt(dsInfoRecibida.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(CInt(iJ)).Item(CAMPO_BAJAR_ARCHIVOS)) = 1 Then

                    Dim sRutaArchivoActual As String = dsInfoRecibida.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(CInt(iJ)).Item("Ruta")
                    sRutaServidor = oEstructDocumebtal.DameRutaBaseEstructuraDocumental & "\" & sRutaArchivoActual
                    iTamanoArchivoActual = dsInfoRecibida.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(CInt(iJ)).Item("Tamano_Fichero")

                    dtInfoRecibida = dsInfoRecibida.Tables(TABLA_NO_ACTUALIZABLE_ARCHIVOS).Rows(CInt(iJ)).Item("Fecha_Modificacion")
                    arrayExpedientes = New ArrayList

                    ' The containment check runs before the path is used for anything else. Rows
                    ' outside the base are logged and dropped. Empty paths reach the last Else and
                    ' are only logged, and the second pass skips them because it checks Ruta
                    ' again.
                    If sRutaArchivoActual.Trim <> "" AndAlso Not bRutaDentroDeBase(oEstructDocumebtal.DameRutaBaseEstructuraDocumental, sRutaArchivoActual) Then
                        Server.LogServer.SaveErrorInLogFile("Ruta de archivo fuera de la estructura documental: " & sRutaArchivoActual)
                        dtAuxiliar.Rows(CInt(iJ)).Delete()
                    ElseIf sRutaArchivoActual.Trim <> "" Then

                        Dim vRutaArchivo() As String = sRutaArchivoActual.Split("\"c)

                        ' The local lookup is tried only for paths with at least five segments
                        ' whose first two segments pass the expedient-document check with "|VD".
                        ' Example: "A\B\C\D\f.pdf" splits into five parts.
                        If vRutaArchivo.Length >= 5 AndAlso Util_EnviarRecibir.CompruebaCodigoExpedienteDocumentoTORTAFEN(vRutaArchivo(0), vRutaArchivo(1), "|VD") Then

                            ' Searches base\segment0\segment1\ for the file name after the last
                            ' backslash, with the expected size and modification date. The call
                            ' fills arrayExpedientes with candidate files.
                            bFileExists = IOUtils.bFileExistsInDir(oEstructDocumebtal.DameRutaBaseEstructuraDocumental() & "\" & vRutaArchivo(0) & "\" & vRutaArchivo(1) & "\", sRutaArchivoActual.Substring(sRutaArchivoActual.LastIndexOf("\") + 1), iTamanoArchivoActual, dtInfoRecibida, arrayExpedientes)

                            If bFileExists = True Then
                                'COPIA DE ARCHIVO CUYA fecha es mayor que la del lado servidor.
                                Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextActualizandoHistorico") & " " & IOUtils.GetFileNameFromPath(sRutaArchivoActual), False, False)
                                ' When a match exists, the file is copied locally instead of
                                ' downloaded, and the row is dropped so the second pass skips it.
                                bCopiaFicheroANuevaRutaCliente(sRutaServidor, arrayExpedientes)
                                dtAuxiliar.Rows(CInt(iJ)).Delete()
                            End If
                        End If
                    Else
                        Server.LogServer.SaveErrorInLogFile("Para algunos archivos se están tratando de bajar Rutas vacías...")
                    End If

                Else
                    dtAuxiliar.Rows(CInt(iJ)).Delete()
                End If

				Application.DoEvents()
			Next

			' Obtener tamaño de los archivos que se van a recibir
            iCantidadArchivosTotalesParaBajar = 0
			' Totals for the progress text: bytes and the number of files that remain to download
			' after the first pass.
			For Each oRow As DataRow In dtAuxiliar.Rows()
                If Not oRow.RowState = DataRowState.Deleted Then
                    If CBool(Not (oRow("Ruta").Trim = "")) Then
                        lTotalTamannoBytes += CInt(oRow("Tamano_Fichero"))
                        iCantidadArchivosTotalesParaBajar += 1
                    End If

                End If
			Next
			iCantidadArchivosProcesados = 0

			' Tomamos el dato de la ruta de destino de los documentos
			Dim sDirectorio As String = oEstructDocumebtal.DameRutaBaseEstructuraDocumental()

            If dtAuxiliar.Rows.Count > 0 Then
                ' The processed counter starts at 1 whenever the copy has rows, and progress shows
                ' the counter minus 1. Example: after two successful files the counter is 3 and
                ' the text reads "(2 de N)".
                iCantidadArchivosProcesados = 1
            End If
			'Loop que recorre las filas de la tabla de archivos que han de bajarse. 
			For Each oRow As DataRow In dtAuxiliar.Rows
                If Not oRow.RowState = DataRowState.Deleted Then

                    Dim sCodExped As String
                    'Fulanito: 05/12/2006. El primer campo sin arroba es expedientes
                    If Not (oRow("Ruta").Trim = "") Then

                        Try
                            Dim vRutaCodExped() As String = oRow("Ruta").Trim.Split("\")
                            ' The progress label is built from segments 0, 1 and 3. A path with
                            ' fewer than four segments raises inside the empty Catch, and
                            ' sCodExped keeps whatever it held, because a Dim without an
                            ' initializer inside a loop keeps its value across iterations.
                            sCodExped = vRutaCodExped(0) & "\" & vRutaCodExped(1) & "\" & vRutaCodExped(3)
                        Catch ex As Exception
                        End Try

                        sNombreProgreso = IOUtils.GetFileNameFromPath(CStr(oRow("ruta")))
                        iTamanoArchivoActual = CInt(oRow("Tamano_Fichero"))

                        ' Labels longer than 60 characters are cut to their first 59 characters
                        ' followed by "..".
                        If (sCodExped & "\" & sNombreProgreso).Length > 60 Then

                            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecibiendoArchivos") & "   Recibidos " & Format(Math.Ceiling(iTamanoArchivosRecibidoBytes / 1024), "#,0") & " de " & Format(Math.Ceiling(lTotalTamannoBytes / 1024), "#,0") & " Kb. (" & CStr(iCantidadArchivosProcesados - 1) & " de " & CStr(iCantidadArchivosTotalesParaBajar) & ")", False, False)

                            Util_EnviarRecibir.ActualizaInfoProgresoArchivo((sCodExped & "\" & sNombreProgreso).Substring(0, 59) & "..")
                        Else
                            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecibiendoArchivos") & "   Recibidos " & Format(Math.Ceiling(iTamanoArchivosRecibidoBytes / 1024), "#,0") & " de " & Format(Math.Ceiling(lTotalTamannoBytes / 1024), "#,0") & " Kb. (" & CStr(iCantidadArchivosProcesados - 1) & " de " & CStr(iCantidadArchivosTotalesParaBajar) & ") ", False, False)

                            Util_EnviarRecibir.ActualizaInfoProgresoArchivo(sCodExped & "\" & sNombreProgreso)
                        End If

                        Util_EnviarRecibir.ActualizaBarraProgreso(1)
                        ' The MTOM download takes the user's entity id, the base directory, the
                        ' relative path and the retry count from the NumerodeIntentos setting.
                        sResultado = MejoraAccesoWebService.RecibirConMtom(CInt(EstadoDeUsuario.IdEntidadUsuario), sDirectorio, CStr(oRow("ruta")), CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("NumerodeIntentos")), EstadoDeUsuario.UsuarioConectado)

                        ' A download counts as complete only when a result came back and the size
                        ' on disk is within one byte of Tamano_Fichero. Example: 2048 accepts
                        ' sizes from 2047 to 2049.
                        If Not sResultado Is Nothing AndAlso IOUtils.GetSize(Path.Combine(sDirectorio, CStr(oRow("ruta")))) >= iTamanoArchivoActual - 1 AndAlso IOUtils.GetSize(Path.Combine(sDirectorio, CStr(oRow("ruta")))) <= iTamanoArchivoActual + 1 Then

                            iTamanoArchivosRecibidoBytes += iTamanoArchivoActual
                            iCantidadArchivosProcesados += 1
                        Else

                            Util_EnviarRecibir.ActualizaBarraProgreso(20)
                            Util_EnviarRecibir.ActualizaInfoEstadoArchivo("")
                            ' Fallback download. Only the exact reply "<OK/>" counts as success;
                            ' any other reply adds the file name to sErrores and marks the file
                            ' state as "error".
                            sResultado = MejoraAccesoWebService.RecibirConWSEVariosIntentos(GetType(Generic.ServiceComponents.Server.RemoteFileServer).Name, "Read", New Object() {EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.UsuarioConectado, "PDF", sDirectorio, oRow("Ruta")}, CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("NumerodeIntentos")))
                            If sResultado = "<OK/>" Then
                                Util_EnviarRecibir.ActualizaBarraProgreso(50)
                                System.Threading.Thread.Sleep(100)
                                Util_EnviarRecibir.ActualizaBarraProgreso(75)
                                System.Threading.Thread.Sleep(100)
                                Util_EnviarRecibir.ActualizaBarraProgreso(100)

                                iTamanoArchivosRecibidoBytes += iTamanoArchivoActual
                                iCantidadArchivosProcesados += 1
                            Else
                                sErrores += " - " & sNombreProgreso & ControlChars.NewLine

                                Util_EnviarRecibir.ActualizaInfoEstadoArchivo("error")
                            End If
                        End If
                        ' sResultado is reset here and never returned. The function's result comes
                        ' from sErrores alone.
                        sResultado = "ok"

                        If (sCodExped & "\" & sNombreProgreso).Length > 60 Then
                            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecibiendoArchivos") & "   Recibidos " & Format(Math.Ceiling(iTamanoArchivosRecibidoBytes / 1024), "#,0") & " de " & Format(Math.Ceiling(lTotalTamannoBytes / 1024), "#,0") & " Kb. (" & CStr(iCantidadArchivosProcesados - 1) & " de " & CStr(iCantidadArchivosTotalesParaBajar) & ")", False, False)
                        Else
                            Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecibiendoArchivos") & "   Recibidos " & Format(Math.Ceiling(iTamanoArchivosRecibidoBytes / 1024), "#,0") & " de " & Format(Math.Ceiling(lTotalTamannoBytes / 1024), "#,0") & " Kb. (" & CStr(iCantidadArchivosProcesados - 1) & " de " & CStr(iCantidadArchivosTotalesParaBajar) & ") ", False, False)
                        End If

                    Else
                        Server.LogServer.SaveErrorInLogFile("Para algunos archivos se están tratando de bajar Rutas vacías...")
                    End If
                End If
			Next
			'Fulanito 17/03/2006.
			'Practicamente por defecto mostramos un -1
			' Barra Amarilla
			Util_EnviarRecibir.ActualizaBarraProgreso(-1)

			'TODO CORRECTO *****
			Util_EnviarRecibir.ActualizaInfoProgreso(ResourcesPool.GetString("TextRecbiendoDatos"), False, False)

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		Finally
		End Try
		' Returns Nothing when no file failed, and RecibirInformacionNueva stores that value in
		' ResultadosArchivos.
		Return sErrores
	End Function

	''' <summary>
	''' Turns the base into a full path that ends in exactly one separator, combines it with the
	''' trimmed relative path, and resolves any ".." segments through GetFullPath. The result must
	''' start with the base, compared ordinally and ignoring case. The trailing separator stops
	''' "C:\Docs2" from matching "C:\Docs". Example: "..\x.pdf" under "C:\Docs" resolves to
	''' "C:\x.pdf", which gives False. An empty base resolves to the current directory.
	''' </summary>
	Private Function bRutaDentroDeBase(ByVal sBase As String, ByVal sRuta As String) As Boolean
		Dim sBaseCompleta As String = Path.GetFullPath(If(String.IsNullOrEmpty(sBase), ".", sBase)).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
		Dim sRutaCompleta As String = Path.GetFullPath(Path.Combine(sBaseCompleta, sRuta.Trim))
		Return sRutaCompleta.StartsWith(sBaseCompleta, StringComparison.OrdinalIgnoreCase)
	End Function
#End Region

    ''' <summary>
    ''' Downloads the zip named by the FicheroDatosRelacionalesSincro setting into the
    ''' CompressionPath folder and extracts it there. It then reads the XML with the same base name,
    ''' for example "datos.zip" to "datos.xml". ReadSchema applies the inline schema, so tables get
    ''' their column types and any keys, which ActualizaTabla needs for its WHERE clause.
    ''' </summary>
    Private Function LeerFicheroInformacionRelacional(ByVal bComprobandoUltimaSincro As Boolean) As DataSet
        Dim oDataSet As New DataSet
        Dim oZip As ZipManager = New ZipManager
        Dim sRutaZip As String
        Dim sRutaCompletaZip As String
        Dim sNombreFichRelacional As String

        Try
            sRutaZip = IOUtils.GetAbsoluteDirectoryFromRelativePathInConfig("CompressionPath")
            sNombreFichRelacional = System.Configuration.ConfigurationSettings.AppSettings.Item("FicheroDatosRelacionalesSincro")

			' When checking the last sync, the zip is requested once. Otherwise the request is
			' retried up to the NumerodeIntentos setting.
			If bComprobandoUltimaSincro = True Then
                'Servidor REMOTO//COMPRIME//PARA DESCARGAR//DESCOMPRIME
                MejoraAccesoWebService.RecibirConWSE(GetType(Generic.ServiceComponents.Server.RemoteFileServer).Name, "Read", New Object() {EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.UsuarioConectado, "ZIP", sRutaZip, sNombreFichRelacional})
            Else
                'Servidor REMOTO//COMPRIME//PARA DESCARGAR//DESCOMPRIME
                MejoraAccesoWebService.RecibirConWSEVariosIntentos(GetType(Generic.ServiceComponents.Server.RemoteFileServer).Name, "Read", New Object() {EstadoDeUsuario.IdEntidadUsuario, EstadoDeUsuario.UsuarioConectado, "ZIP", sRutaZip, sNombreFichRelacional}, CInt(System.Configuration.ConfigurationSettings.AppSettings.Get("NumerodeIntentos")))
            End If

            sRutaCompletaZip = sRutaZip & "\" & sNombreFichRelacional
            oZip.OpenZipFile(sRutaCompletaZip)
            oZip.ExtractZipToFolder(sRutaCompletaZip, sRutaZip, False)
            Application.DoEvents()

            ' Extraemos la información en el DataSet
            oDataSet.ReadXml(sRutaZip & "\" & IOUtils.GetFileNameWithoutExtension(sNombreFichRelacional) & ".xml", XmlReadMode.ReadSchema)
            Application.DoEvents()

        Catch ex As LogSavedException
            Throw ex
        Catch ex As Exception
            ' TRATAMIENTO DE EXCEPCIONES DESCONOCIDAS
            Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
            Throw New LogSavedException
        Finally
            ' ELIMINAMOS EL ZIP Y EL XML GENERADO
            If File.Exists(sRutaCompletaZip) Then
                File.Delete(sRutaCompletaZip)
                File.Delete(sRutaZip & "\" & IOUtils.GetFileNameWithoutExtension(sNombreFichRelacional) & ".xml")
            End If
            oZip = Nothing
        End Try

        Return oDataSet
    End Function

    ''' <summary>
    ''' Checks the local cache tables. On any failure it clears the cache and checks again with a
    ''' new instance, and a second failure is logged and rethrown as LogSavedException. The cache is
    ''' cleared once more at the end in every successful case.
    ''' </summary>
    Private Sub SincronizaTablasTipos()
		Dim oBdCache As New CacheBDClienteTorneRa
		Try
			Try
				oBdCache.CompruebaTablas()
			Catch ex As Exception
                'UNA INVOCACIÓN A LA SOBRECARGA PERMITIRIA COMPROBAR SI EXISTEN DATOS
				oBdCache = New CacheBDClienteTorneRa
				SolteVan.EvlaRex.CacheBDCliente.LimpiarCache()
				oBdCache.CompruebaTablas()
			End Try
			oBdCache = New CacheBDClienteTorneRa
			SolteVan.EvlaRex.CacheBDCliente.LimpiarCache()
			oBdCache = Nothing
		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException
		End Try
	End Sub

	''' <summary>
	''' Runs only when the destination file does not exist. It picks the file in the list with the
	''' latest creation time, creates the destination folder if needed, and copies the file. With an
	''' empty list no source is chosen, so File.Copy raises, and the error is logged and rethrown.
	''' </summary>
	Private Function bCopiaFicheroANuevaRutaCliente(ByVal sRutaFichero As String, ByVal arraylistfiles As ArrayList) As Boolean
		''RECORRE ARRAYLIST BUSCANDO FECHAS

		Dim oFileInfoOrigen As FileInfo
		Dim oDirInfoDestino As DirectoryInfo


		Try
			Dim oDate As System.DateTime
			' The search starts from the minimum DateTime, so any real file with a later creation
			' time replaces it as the chosen source.
			oDate = New DateTime(1, 1, 1)

			Dim oFincheroACopiar As FileInfo
			Dim i As Integer

			oFincheroACopiar = New FileInfo(sRutaFichero)

			If Not oFincheroACopiar.Exists Then

				For Each ofle As FileInfo In arraylistfiles
					If DateTime.Compare(ofle.CreationTime, oDate) > 0 Then
						oFileInfoOrigen = ofle
						oDate = ofle.CreationTime
					End If
				Next

				'Comprobar si exist en dir destino, sino crearlo
				If Not Directory.Exists(sRutaFichero.Substring(0, sRutaFichero.LastIndexOf("\"))) Then
					' The destination folder is everything before the last backslash of the target
					' path.
					oDirInfoDestino = Directory.CreateDirectory(sRutaFichero.Substring(0, sRutaFichero.LastIndexOf("\")))
				End If

				File.Copy(oFileInfoOrigen.FullName, sRutaFichero)
			End If

		Catch ex As LogSavedException
			Throw ex
		Catch ex As Exception
			Server.LogServer.SaveErrorInLogFile(ex, New String() {ex.Message})
			Throw New LogSavedException()
		End Try
	End Function

#End Region

End Class
