' Builds the SQL SELECT commands that read, from the central database, a document's professionals,
' fees, visa data, delegation settings, download agents, pending-visa counts and municipal data.
' Each builder assembles its statement in a StringBuilder and turns the arguments into SQL text,
' mostly through the QueryLiteral helpers of the "DBCentral" database object. It returns the
' command from NewCommand without running it. Several overloads only forward to a fuller version
' with default arguments. Comma-separated id lists pass through ListaNumerica so that each entry
' is parsed as an integer before it reaches the SQL. When an exception is raised inside a builder,
' it is written to the server log and a LogSavedException is thrown in its place.
Imports SolteVan.ComponentesDeServidor
Imports Generic.Databases
Imports System.Text
Imports System.Data.SqlClient
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Databases.Errors
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports Generic.Log.Server

Partial Public Module Consultas


   '''*****************************************************************
   ''' <summary> Crea el comando para obtener un xml con los profesionales del
   ''' documento. 
   ''' </summary>
   ''' <param name="iIdExpediente">Identificador del expediente</param>
   ''' <param name="iIdDocumento">Identificador del documento</param>    
   ''' <returns>Un objeto IDbCommand con el comando de selección</returns>
   ''' <remarks>
   ''' -------------------------References-------------------------
   '''     classes:
   '''    methods:
   '''  variables:
   ''' -----------------------End References-----------------------
   ''' -------------------------Used By--------------------------
   '''     classes:
   '''    methods:   ObtenerXMLProfesionalesDocumento
   '''  variables:
   ''' -----------------------End Used By----------------------
   ''' <history>
   ''' 	05/07/2006	Created
   ''' </history>
   '''******************************************************************
   Friend Function dbCmdSelectXMLProfesionalesDocumento(ByVal iIdExpediente As Integer, _
                                                       ByVal iIdDocumento As Integer) As IDbCommand

      ' Declared outside the Try so that the Finally block can reach it on every exit path.
      Dim sb As StringBuilder

      Try

         ' The capacity is only the initial buffer size. StringBuilder grows on its own if the
         ' statement is longer, so changing this value affects allocations but never the SQL
         ' produced.
         Const CAPACITY As Int32 = 2000
         sb = New StringBuilder(CAPACITY)

         ' Returns one row for each professional linked to the document, with the professional's
         ' NIF, the professional type description, the colegiado id, the share percentage and, for
         ' organisms, the organism type.
         sb.Append("SELECT     Documentos_Profesionales.id_profesional,DATOS_ENTIDADES_entidades.Nif,TIPOS_Profesionales.Descripcion as Tipo, ")
         ' An entity is either a person or an organism, so the left joins leave one side null.
         ' Coalesce takes the person's full name when it is present and otherwise falls back to
         ' the organism name.
         sb.Append(" coalesce(DATOS_ENTIDADES_Personas.Nombre+ ' '+DATOS_ENTIDADES_Personas.Apellido1+ ' '+DATOS_ENTIDADES_Personas.Apellido2,DATOS_ENTIDADES_Organismos.Nombre) as Nombre,Id_Colegiado,")
         sb.Append(" Documentos_Profesionales.Porcentaje, DATOS_ENTIDADES_ENTIDADES.id_entidad, DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo ")
         sb.Append(" FROM         Profesionales INNER JOIN ")
         sb.Append(" Documentos_Profesionales INNER JOIN ")
         ' This uses nested join syntax. Documentos_Profesionales is first inner-joined to
         ' DATOS_ENTIDADES_Entidades, and the combined result is then joined to Profesionales by
         ' the ON clause that follows.
         sb.Append(" DATOS_ENTIDADES_Entidades ON Documentos_Profesionales.Id_Profesional = DATOS_ENTIDADES_Entidades.Id_Entidad ON  ")
         sb.Append(" Profesionales.Id_Profesional = Documentos_Profesionales.Id_Profesional INNER JOIN ")
         ' This is an inner join, so a professional whose type id has no row in
         ' TIPOS_Profesionales is left out of the result.
         sb.Append(" TIPOS_Profesionales ON Profesionales.Id_Tipo_Profesional = TIPOS_Profesionales.Id_Tipo_Profesional LEFT OUTER JOIN ")
         ' Left outer joins keep the entity row whether it has a matching person row, a matching
         ' organism row, or neither.
         sb.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
         sb.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")

         sb.Append(" WHERE ")
         sb.Append(" Documentos_Profesionales.Id_Expediente = ")
         ' FromNumber renders the integer as SQL literal text for the "DBCentral" database. The id
         ' becomes part of the statement text rather than a bound parameter.
         sb.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
         sb.Append(" AND Documentos_Profesionales.Id_Documento = ")
         sb.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))


         ' The command is returned unexecuted. The caller receives it and is responsible for
         ' running and disposing it.
         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception
         If Not (dbCmdSelectXMLProfesionalesDocumento Is Nothing) Then
            dbCmdSelectXMLProfesionalesDocumento.Dispose()
            dbCmdSelectXMLProfesionalesDocumento = Nothing
         End If

         ' The original exception reaches only the log file. Callers get a LogSavedException,
         ' which is created here without the original error passed to it.
         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   '''*****************************************************************
   ''' <summary> Crea el comando para obtener un xml con los hinorarios de un expediente
   ''' </summary>
   ''' <param name="iObjetoUnico">Identificador del objeto único avisable del documento</param>   
   ''' <returns>Un objeto IDbCommand con el comando de selección</returns>
   ''' <remarks>
   ''' -------------------------References-------------------------
   '''     classes:
   '''    methods:
   '''  variables:
   ''' -----------------------End References-----------------------
   ''' -------------------------Used By--------------------------
   '''     classes:
   '''    methods:   ObtenerXMLdocumentosHonorariosExpediente
   '''  variables:
   ''' -----------------------End Used By----------------------
   ''' <history>
   ''' 	05/07/2006	Created
   ''' </history>
   '''******************************************************************
   Friend Function dbCmdSelectXMLDocumentoHonorarios(ByVal iObjetoUnico As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try
         Const CAPACITY As Int32 = 274
         sb = New StringBuilder(CAPACITY)
         ' Every amount column is passed through the database function dbo.moneda with an empty
         ' second argument. The output keeps the original column names as aliases, so consumers
         ' see the same names as the stored columns.
         sb.Append("SELECT d.id_expediente , d.id_documento , dbo.moneda(Honorarios_Referencia,'') as Honorarios_Referencia,dbo.moneda(Honorarios_Finales,'') as Honorarios_Finales,dbo.moneda(Honorarios_reales,'') as Honorarios_reales,id_motivo, dbo.moneda(Precio_Final,'') as Precio_Final, dbo.moneda(Precio,'') as Precio, dbo.moneda(Dificultad,'') as Dificultad, dbo.moneda(Dificultad_Final,'') as Dificultad_Final")
         ' This is an implicit comma join filtered in WHERE, so it behaves as an inner join. A
         ' document without a honorarios row for the same expediente and document produces no
         ' rows.
         sb.Append(" FROM honorarios h, documentos d ")
         sb.Append(" WHERE  h.id_Expediente=d.id_expediente ")
         sb.Append(" AND h.id_documento=d.id_documento ")
         ' Selection is by the document's id_objeto_unico_avisable only. Every document carrying
         ' that value, together with its fee rows, is returned.
         sb.Append(" AND d.id_objeto_unico_avisable = ")
         sb.Append(Database("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))


         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectXMLDocumentoHonorarios Is Nothing) Then
            dbCmdSelectXMLDocumentoHonorarios.Dispose()
            dbCmdSelectXMLDocumentoHonorarios = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   '''*****************************************************************
   ''' <summary> Devuelve el comando para recuperar los datos de los
   ''' teléfonos de la entidad 'iIdEntidad'. Utilizar el método 'dbTelefonosGetXML'
   ''' para obtener los datos en formato XML.
   ''' </summary>
   ''' <param name="iIdEntidad">Identificador de la entidad</param>    
   ''' <returns>Un objeto IDbCommand con el comando de selección</returns>
   ''' <remarks>
   ''' -------------------------References-------------------------
   '''     classes:
   '''    methods:
   '''  variables:
   ''' -----------------------End References-----------------------
   ''' -------------------------Used By--------------------------
   '''     classes:
   '''    methods:   dbTelefonosGetXML
   '''  variables:
   ''' -----------------------End Used By----------------------
   ''' <history>
   ''' 	16/04/2005	Created
   ''' </history>
   '''******************************************************************
   Friend Function dbCmdSelectXMLTelefonos(ByVal iIdEntidad As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try
         Const CAPACITY As Int32 = 322
         sb = New StringBuilder(CAPACITY)
         ' The type description and the number are aliased TT and Telefono. These aliases become
         ' the column names the XML consumer sees.
         sb.Append("SELECT tt.descripcion AS TT , det.telefono AS Telefono ")
         ' Three tables are joined implicitly through the WHERE conditions. A link whose phone id
         ' or phone type id has no matching row drops out.
         sb.Append("FROM datos_entidades_entidades_telefonos AS deet , datos_entidades_telefonos ")
         sb.Append("AS det , tipos_telefonos AS tt ")
         sb.Append("WHERE deet.id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND deet.id_telefono ")
         sb.Append("= det.id_telefono AND deet.id_tipo_telefono = tt.id_tipo_telefono AND ")
         ' Only links with no end date are kept. A phone that was unlinked from the entity by
         ' setting FECHA_FINAL does not appear.
         sb.Append("DEET.FECHA_FINAL IS NULL ")

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectXMLTelefonos Is Nothing) Then
            dbCmdSelectXMLTelefonos.Dispose()
            dbCmdSelectXMLTelefonos = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   '''*****************************************************************
   ''' <summary> Devuelve el comando xml para recuperar los datos de la
   ''' configuracion de la delegación 
   ''' </summary>
   ''' <param name="iIdEntidad">Identificador de la Delegacion</param>   
   ''' <param name="sClave">Clave de la configuracion</param> 
   ''' <returns>Un objeto IDbCommand con el comando de selección</returns>
   ''' <remarks>
   ''' -------------------------References-------------------------
   '''     classes:
   '''    methods:
   '''  variables:
   ''' -----------------------End References-----------------------
   ''' -------------------------Used By--------------------------
   '''     classes:
   '''    methods:  ObtenerXMLConfiguracionDelegacion
   '''  variables:
   ''' -----------------------End Used By----------------------
   ''' <history>
   ''' 	22/06/2009	Created
   ''' </history>
   '''******************************************************************
   Friend Function dbCmdSelectXMLConfiguracionDelegacion(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer, ByVal sClave As String) As IDbCommand

      Dim sb As StringBuilder

      Try
         Const CAPACITY As Int32 = 322
         sb = New StringBuilder(CAPACITY)
         ' SELECT * means the returned columns follow the Configuracion_Delegacion table schema.
         ' Adding a column to that table changes the result shape.
         sb.Append("SELECT * ")
         sb.Append("FROM Configuracion_Delegacion ")
         ' Both the delegation entity id and the language id are always required, so settings are
         ' returned for a single delegation in a single language.
         sb.Append("WHERE id_entidad_delegacion = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
         sb.Append(" AND id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
         ' The clave filter is added only when sClave is not Nothing. With Nothing, every key for
         ' that delegation and language is returned. An empty string is not Nothing, so it still
         ' adds the condition.
         If Not sClave Is Nothing Then
            sb.Append(" AND clave = " & Database("DBCentral").QueryLiteral.FromString(sClave))
         End If

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectXMLConfiguracionDelegacion Is Nothing) Then
            dbCmdSelectXMLConfiguracionDelegacion.Dispose()
            dbCmdSelectXMLConfiguracionDelegacion = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function


   '''*****************************************************************
   ''' <summary> Devuelve el comando xml para recuperar los agentes de administracion
   ''' </summary>    
   ''' <returns>Un objeto IDbCommand con el comando de selección</returns>
   ''' <remarks>
   ''' -------------------------References-------------------------
   '''     classes:
   '''    methods:
   '''  variables:
   ''' -----------------------End References-----------------------
   ''' <history>
   ''' 	06/06/2012	Created
   ''' </history>
   '''******************************************************************
   Friend Function dbCmdSelectXMLAgenteDescargaAdministracion(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try
         Const CAPACITY As Int32 = 322
         sb = New StringBuilder(CAPACITY)
         ' DISTINCT collapses the repeated download-log rows, so each agent that downloaded the
         ' document appears once however many downloads it logged.
         sb.Append(" Select  distinct SEI_Agentes_Externos.Id_Agente, SEI_Agentes_Externos.Id_Entidad, SEI_Agentes_Externos.Descripcion ")
         sb.Append(" From SEI_Log_Descargas INNER Join ")
         sb.Append(" SEI_Agentes_Externos On SEI_Log_Descargas.Id_Agente = SEI_Agentes_Externos.Id_Agente ")
         ' These ids are appended with Integer.ToString, unlike most builders here, which go
         ' through QueryLiteral.FromNumber.
         sb.Append(" where id_expediente =" & iIdExpediente.ToString)
         sb.Append(" and id_documento =" & iIdDocumento.ToString)

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectXMLAgenteDescargaAdministracion Is Nothing) Then
            dbCmdSelectXMLAgenteDescargaAdministracion.Dispose()
            dbCmdSelectXMLAgenteDescargaAdministracion = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   ''' <history>
   ''' 	22/06/2009	Created
   ''' </history>
   '''******************************************************************
   Friend Function dbCmdSelectXMLConfiguracionDelegacion(ByVal iIdEntidad As Integer, ByVal iIdioma As Integer) As IDbCommand

      Try
         ' Passes Nothing as the key, which makes the three-argument overload skip the clave
         ' condition. The result is every configuration key for the delegation and language.
         Return dbCmdSelectXMLConfiguracionDelegacion(iIdEntidad, iIdioma, Nothing)

      Catch oEx As Exception

         ' A LogSavedException thrown by the three-argument overload is also caught here. It is
         ' written to the log again before a new LogSavedException is thrown.
         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      End Try

   End Function


   ''' <summary> Funcion para crear un objeto DbCommand que permita hacer
   ''' un SELECT que me devuelva los datos de una solicitud de visado de un
   ''' documento.
   ''' </summary>
   ''' <param name="iIdExpediente">identificador del expediente del documento
   ''' al que queremos poder acceder</param>
   ''' <param name="iIdDocumento">Identificador del documento</param>
   ''' <returns>IDbCommand con el comando para hacer la consulta</returns>
   ''' <remarks>
   ''' </remarks>
   '''******************************************************************
   Friend Function dbCmdSelectVisadoDocumentos(ByVal iIdExpediente As Integer _
                                   , ByVal iIdDocumento As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try

         Const CAPACITY As Int32 = 613
         sb = New StringBuilder(CAPACITY)
         ' Returns the visa-related columns of a single document, identified by expediente and
         ' document, plus the visador's name.
         sb.Append("Select documentos.id_documento , documentos.id_expediente, documentos.fecha_visado ")
         sb.Append(", datos_entidades_personas.nombre + ' ' + datos_entidades_personas.apellido1 ")
         ' The visador is left-joined. For a document with no id_visador, or with no matching
         ' person row, the concatenated nombre column comes back null.
         sb.Append("+ ' ' + datos_entidades_personas.apellido2 AS nombre,documentos.id_tratamiento_formato, documentos.fecha_entrada, documentos.Id_Tipo_Documento_Titulo, documentos.id_delegacion_tramite, documentos.id_sello,documentos.id_delegacion_economica,documentos.pendiente_firma, documentos.id_tratamiento_formato,interterritorial  ")
         sb.Append("FROM documentos ")
         sb.Append("LEFT OUTER JOIN datos_entidades_personas ON documentos.id_visador ")
         sb.Append("= datos_entidades_personas.id_entidad ")
         sb.Append("WHERE ( documentos.id_documento = ")
         ' StringBuilder.Append(Integer) writes the number's text directly, without going through
         ' QueryLiteral.
         sb.Append(iIdDocumento)
         sb.Append(" ) AND ( documentos.id_expediente ")
         sb.Append("= ")
         sb.Append(iIdExpediente)
         sb.Append(" ) ")

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectVisadoDocumentos Is Nothing) Then
            dbCmdSelectVisadoDocumentos.Dispose()
            dbCmdSelectVisadoDocumentos = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   ''' <summary> Funcion para crear un objeto DbCommand que permita hacer
   ''' un SELECT que me devuelva los datos de una solicitud de visado del ultimo documento 
   ''' visado de un expediente.
   ''' </summary>
   ''' <param name="iIdExpediente">identificador del expediente</param>
   ''' <returns>IDbCommand con el comando para hacer la consulta</returns>
   ''' <remarks>
   ''' </remarks>
   '''******************************************************************
   Friend Function dbCmdSelectUltimoDocumentoVisadoDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try

         Const CAPACITY As Int32 = 613
         sb = New StringBuilder(CAPACITY)
         ' MAX without GROUP BY always yields exactly one row. Its value is the highest visado
         ' document id of the expediente, or NULL when the expediente has none.
         sb.Append("SELECT max(id_documento) ")
         sb.Append("FROM documentos ")
         sb.Append("LEFT OUTER JOIN datos_entidades_personas ON documentos.id_visador ")
         sb.Append("= datos_entidades_personas.id_entidad ")
         ' Only documents with a visa date count. Documents still pending a visa are never picked
         ' as the latest.
         sb.Append("WHERE ( documentos.fecha_visado is not null ) ")
         sb.Append("  AND ( documentos.id_expediente ")
         sb.Append("= ")
         sb.Append(iIdExpediente)
         sb.Append(" ) ")

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectUltimoDocumentoVisadoDeExpediente Is Nothing) Then
            dbCmdSelectUltimoDocumentoVisadoDeExpediente.Dispose()
            dbCmdSelectUltimoDocumentoVisadoDeExpediente = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function


   ''' <summary> Devuelve los documentos que estan esperando a ser visados por
   ''' algún visador
   ''' </summary> 
   '''******************************************************************
   Friend Function dbCmdSelectCountDocumentosPendientesVisador(ByVal sIdEntidadesVisadoresVigentes As String, ByVal dtFechaEntradaInicial As Date, ByVal bExcluirRetenidos As Boolean) As IDbCommand

      Dim sb As StringBuilder

      Try

         Const CAPACITY As Int32 = 613
         sb = New StringBuilder(CAPACITY)
         ' The query counts, for each visador, the unvisaed documents assigned to them. COUNT
         ' ignores nulls, and the concatenated expediente,document key is non-null whenever both
         ' ids are.
         sb.Append("SELECT     WORKFLOW_Titularidad_Objetos.Id_Entidad_Visador, isnull(COUNT(CONVERT(varchar, Documentos.Id_Expediente) + ',' + CONVERT(varchar,Documentos.Id_Documento)),0) As Docs ")
         sb.Append(" FROM         Documentos INNER JOIN ")
         ' This is an inner join on the workflow object. Documents without a
         ' WORKFLOW_Titularidad_Objetos row are never counted for anyone.
         sb.Append("WORKFLOW_Titularidad_Objetos ON Documentos.Id_Objeto_Unico_WorkFlow = WORKFLOW_Titularidad_Objetos.Id_Objeto_Unico_Workflow ")
         ' The visador ids arrive as a comma-separated string and pass through ListaNumerica. A
         ' non-integer entry makes Integer.Parse throw, and the exception ends up logged as a
         ' LogSavedException.
         sb.Append(" WHERE     (Documentos.Fecha_Visado IS NULL) AND (WORKFLOW_Titularidad_Objetos.Id_Entidad_Visador IN ( " & ListaNumerica(sIdEntidadesVisadoresVigentes) & ")) ")
         sb.Append(" And fecha_entrada>=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaInicial))
         ' When bExcluirRetenidos is set, documents whose workflow object currently has an open
         ' state row with state id 7 are removed from the count.
         If bExcluirRetenidos Then
            sb.Append(" and documentos.id_objeto_unico_workflow not in ")
            sb.Append(" (Select Estados_Documentos.Id_Objeto_Unico_WorkFlow ")
            sb.Append(" FROM Documentos INNER JOIN ")
            sb.Append(" Estados_Documentos ON Documentos.Id_Objeto_Unico_WorkFlow = Estados_Documentos.Id_Objeto_Unico_WorkFlow ")
            sb.Append("  INNER join WORKFLOW_Titularidad_Objetos ON Documentos.Id_Objeto_Unico_WorkFlow = WORKFLOW_Titularidad_Objetos.Id_Objeto_Unico_Workflow ")
            ' Only state rows with no end date are considered. A document that left that state
            ' earlier is counted again.
            sb.Append(" where  estados_documentos.fecha_final is null ")
            sb.Append(" And id_estado_documento= " & 7 & " ) ")
            sb.Append(" And fecha_entrada>=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaInicial))
         End If
         ' Grouping yields one row per visador that has at least one pending document. Visadores
         ' with no pending documents are absent rather than shown with 0. The ascending sort on
         ' docs puts the least-loaded visador first.
         sb.Append(" GROUP BY WORKFLOW_Titularidad_Objetos.Id_Entidad_Visador ")
         sb.Append(" Order by docs")

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectCountDocumentosPendientesVisador Is Nothing) Then
            dbCmdSelectCountDocumentosPendientesVisador.Dispose()
            dbCmdSelectCountDocumentosPendientesVisador = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Reads the full data of one document, identified by expediente and document, together with its
   ''' expediente, folder and typology. Compared with dbCmdSelectDocumentoOleDb, it also returns
   ''' Id_Sello, Id_Objeto_Unico_Avisable, id_delegacion_entrega and id_aplicacion_origen.
   ''' </summary>
   Friend Function dbCmdSelectDocumentoSqlServer(ByVal iIdExpediente As Integer _
                                   , ByVal iIdDocumento As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try

         Const CAPACITY As Int32 = 1118
         sb = New StringBuilder(CAPACITY)
         sb.Append("SELECT d.id_expediente AS id_exp , d.id_documento AS id_doc, e.Expediente_Codigo, e.expediente_codigo_archivo ")
         sb.Append(", c.fecha AS fecha_carpeta ")
         sb.Append(", d.id_carpeta AS id_carpeta ")
         sb.Append(", d.id_tipo_trabajo AS id_tipo_trabajo, d.enviocompleto AS envio_completo ")
         sb.Append(", d.fecha_entrada AS fecha_entrada, d.id_visado_tramite AS id_visado_tramite, d.fecha_visado AS fecha_visado ")
         sb.Append(", d.titulo AS titulo, d.numero_viviendas_afectadas AS numero_viviendas_afectadas ")
         sb.Append(", d.id_visador AS visador, d.id_delegacion_tramite AS id_delegacion_tramite ")
         sb.Append(", d.id_delegacion_economica AS id_delegacion_economica ")
         sb.Append(", d.id_tratamiento_formato AS id_tratamiento_formato ")
         sb.Append(", d.observaciones, et.id_tipologia,d.id_tipo_Documento_titulo,d.Titulo_Complementario, e.titulo as Expediente_Titulo, d.Id_Sello, d.envio_administracion, d.Id_Objeto_Unico_Avisable,d.id_objeto_unico_workflow,d.id_delegacion_entrega, d.Id_Tipo_Rama ")
         sb.Append(",id_Tipo_Grupo_Obra, Id_tipo_Autorizacion_Municipal, id_tipo_fase, modalidad_presentacion, id_aplicacion_origen  ")
         sb.Append("FROM (( documentos d ")
         sb.Append("INNER JOIN expedientes e ON d.id_expediente = e.id_expediente ")
         ' Folders are matched on both expediente and folder id. The left join keeps documents
         ' that have no folder, with fecha_carpeta null.
         sb.Append(")LEFT JOIN carpetas c ON d.id_expediente = c.id_expediente AND d.id_carpeta ")
         sb.Append("= c.id_carpeta ")
         ' Typologies are joined on the expediente only. An expediente with several typology rows
         ' returns one row per typology for the same document.
         sb.Append(")LEFT JOIN expedientes_tipologias et ON d.id_expediente = et.id_expediente ")
         sb.Append("WHERE ")
         sb.Append("( d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
         sb.Append(") AND ( d.id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
         sb.Append(") ")

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception

         If Not (dbCmdSelectDocumentoSqlServer Is Nothing) Then
            dbCmdSelectDocumentoSqlServer.Dispose()
            dbCmdSelectDocumentoSqlServer = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Forwards with expediente 0 and document 0. With a non-empty list, the list selects the
   ''' expedientes and no document filter is applied. With an empty list, the filter becomes
   ''' expediente 0 and document 0.
   ''' </summary>
   Friend Function dbCmdSelectConcellosDocumento(ByVal sIdsCodsExpediente As String) As IDbCommand
      Try
         Return dbCmdSelectConcellosDocumento(0, 0, sIdsCodsExpediente)

      Catch oEx As Exception
         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally

      End Try
   End Function

   ''' <summary>
   ''' Same as the single-argument overload, but it restricts each listed expediente to iIdDocumento
   ''' whenever that value is greater than 0.
   ''' </summary>
   Friend Function dbCmdSelectConcellosDocumento(ByVal sIdsCodsExpediente As String, ByVal iIdDocumento As Integer) As IDbCommand
      Try
         Return dbCmdSelectConcellosDocumento(0, iIdDocumento, sIdsCodsExpediente)

      Catch oEx As Exception
         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally

      End Try
   End Function

   ''' <summary>
   ''' Returns visaed documents with their expediente, type descriptions, modification flags and
   ''' municipality. It selects them either by a single expediente and document pair or by a list of
   ''' expediente ids.
   ''' </summary>
   Friend Function dbCmdSelectConcellosDocumento(ByVal iIdExpediente As Integer _
                                   , ByVal iIdDocumento As Integer _
                                   , Optional ByVal sIdsCodsExpediente As String = "") As IDbCommand

      Dim sb As StringBuilder

      Try

         Const CAPACITY As Int32 = 1118
         sb = New StringBuilder(CAPACITY)

         ' DISTINCT removes identical rows that the outer joins can produce. Rows that differ in
         ' any selected column are all kept.
         sb.Append(" Select DISTINCT ")
         sb.Append(" d.Id_Expediente AS id_expediente, d.Id_Documento As id_trabajo, e.expediente_codigo, e.Titulo As expediente_titulo,  d.Fecha_Entrada As fecha_entrada, d.Fecha_Visado As fecha_tramitacion,  ")
         sb.Append(" Tipos_Wizard_Grupos_Tematicos.Descripcion As grupo_tematico, Tipos_Autorizacion_Municipal.Descripcion As tipo_tramitacion_municipal, Tipos_Wizard_Fases.Descripcion As fase, d.titulo, ")
         sb.Append(" TIPOS_Documentos_VisadoTramite.Descripcion AS tipo_tramite, dtm.Nuevo_Documento, dtm.Modificaciones, dtm.Afectan_Edificacion, dtm.No_Afectan_Edificacion, dtm.Sustancial, dtm.Requerido_administracion, ")
         sb.Append(" d.Id_Tipo_Grupo_Obra As id_grupo_tematico, d.Id_Tipo_Autorizacion_Municipal as id_tipo_autorizacion_municipal, d.Id_Tipo_Fase As id_fase, d.Id_Tipo_Documento_Titulo As id_tipo_titulo, d.Id_Visado_Tramite As id_tipo_tramite,  ")
         sb.Append(" d.id_objeto_unico_workflow,  ")

         ' This correlated subquery takes one current address, meaning Fecha_Final is null, from
         ' the expediente's address links and returns its municipality. id_concello is null when
         ' the expediente has no current address.
         sb.Append("  (SELECT    top 1    DATOS_Domicilios.Id_Municipio ")
         sb.Append(" From DATOS_Objetos_Domicilios INNER Join ")
         sb.Append(" DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ")
         sb.Append(" Where DATOS_Objetos_Domicilios.Fecha_Final Is NULL And DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = e.id_expediente) As id_concello ")

         sb.Append(" From Documentos As d INNER Join ")
         sb.Append(" Expedientes As e On d.Id_Expediente = e.Id_Expediente LEFT OUTER Join ")
         sb.Append(" Tipos_Autorizacion_Municipal On d.Id_Tipo_Autorizacion_Municipal = Tipos_Autorizacion_Municipal.Id_Tipo_Autorizacion_Municipal LEFT OUTER Join ")
         sb.Append(" TIPOS_Documentos_VisadoTramite On d.Id_Visado_Tramite = TIPOS_Documentos_VisadoTramite.Id_Visado_Tramite LEFT OUTER Join ")
         sb.Append(" Tipos_Wizard_Fases On d.Id_Tipo_Fase = Tipos_Wizard_Fases.Id_Tipo_Fase LEFT OUTER Join ")
         sb.Append(" Tipos_Wizard_Grupos_Tematicos On d.Id_Tipo_Grupo_Obra = Tipos_Wizard_Grupos_Tematicos.Id_Tipo_Grupo_Tematico LEFT OUTER Join ")
         sb.Append(" Carpetas As c On d.Id_Expediente = c.Id_Expediente And d.Id_Carpeta = c.Id_Carpeta LEFT OUTER Join ")
         ' Modification flags are left-joined on expediente and document. Documents without a
         ' Documentos_Tipos_Modificaciones row return nulls in those columns.
         sb.Append(" Documentos_Tipos_Modificaciones As dtm On d.Id_Expediente = dtm.Id_Expediente And dtm.Id_Documento = d.Id_Documento ")


         sb.Append("WHERE ")
         ' VB's = compares Nothing as equal to "", so a Nothing list also takes the single
         ' expediente and document branch.
         If sIdsCodsExpediente = "" Then
            sb.Append("( d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ") ")
            sb.Append(" And ( d.id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ") ")
         Else
            ' Surrounding spaces and parentheses are stripped before parsing. For example, " (12,
            ' 34) " becomes "12, 34", and ListaNumerica then produces two FromNumber literals
            ' joined by a comma.
            sb.Append(" d.id_expediente In (" & ListaNumerica(sIdsCodsExpediente.Trim().TrimStart("("c).TrimEnd(")"c)) & ")")
            ' In list mode, the document filter is applied only for positive ids. A value of 0
            ' returns every matching document of each listed expediente.
            If iIdDocumento > 0 Then
               sb.Append(" And ( d.id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ") ")
            End If
         End If
         ' These two conditions apply in both branches. Only documents with id_tratamiento_formato
         ' 2 and a visa date are returned.
         sb.Append(" And id_tratamiento_formato = 2 ")
         sb.Append(" And fecha_visado is not null ")

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception
         If Not (dbCmdSelectConcellosDocumento Is Nothing) Then
            dbCmdSelectConcellosDocumento.Dispose()
            dbCmdSelectConcellosDocumento = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Turns a comma-separated id string into SQL literal text for an IN list. Each non-blank entry
   ''' is parsed as an integer and rendered through FromNumber.
   ''' </summary>
   Private Function ListaNumerica(ByVal sLista As String) As String
      Dim sbLista As New StringBuilder()
      ' Blank entries are skipped. For example, "5, 7,,9" yields three literals joined by commas,
      ' with no empty slot.
      For Each sValor As String In sLista.Split(","c)
         If sValor.Trim().Length > 0 Then
            If sbLista.Length > 0 Then sbLista.Append(",")
            ' Parsing uses the invariant culture, so formatting is the same on any server locale.
            ' A non-numeric or out-of-range entry throws, and no partial list is returned.
            sbLista.Append(Database("DBCentral").QueryLiteral.FromNumber(Integer.Parse(sValor.Trim(), System.Globalization.CultureInfo.InvariantCulture)))
         End If
      Next
      ' Returns an empty string when the input has no non-blank entries.
      Return sbLista.ToString()
   End Function

   ''' <summary>
   ''' Like dbCmdSelectDocumentoSqlServer, but for a visa certificate. It adds the title type's
   ''' Obligatorio flag and the official title name in the requested language.
   ''' </summary>
   Friend Function dbCmdSelectDocumentoCertVisado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdIdioma As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try

         Const CAPACITY As Int32 = 1118
         sb = New StringBuilder(CAPACITY)
         sb.Append("Select d.id_expediente As id_exp , d.id_documento As id_doc, e.expediente_codigo")
         sb.Append(", c.fecha As fecha_carpeta ")
         sb.Append(", d.id_carpeta As id_carpeta ")
         sb.Append(", d.id_tipo_trabajo As id_tipo_trabajo, d.enviocompleto As envio_completo ")
         sb.Append(", d.fecha_entrada As fecha_entrada, d.id_visado_tramite As id_visado_tramite, d.fecha_visado As fecha_visado ")
         sb.Append(", d.titulo As titulo, d.numero_viviendas_afectadas As numero_viviendas_afectadas ")
         sb.Append(", d.id_visador As visador, d.id_delegacion_tramite As id_delegacion_tramite ")
         sb.Append(", d.id_delegacion_economica As id_delegacion_economica, tdt.Obligatorio ")
         sb.Append(", d.id_tratamiento_formato As id_tratamiento_formato, tdti.Nombre_Oficial, d.envio_administracion, d.Id_Tipo_Documento_Titulo ")
         sb.Append(", d.observaciones, et.id_tipologia, d.id_tipo_Documento_titulo, d.Titulo_Complementario, e.titulo As Expediente_Titulo, d.Id_Sello, tdti.Id_Idioma ")
         sb.Append(", id_tipo_grupo_obra, id_tipo_autorizacion_municipal, id_tipo_fase ")
         sb.Append("FROM (( documentos d ")
         sb.Append("INNER JOIN expedientes e On d.id_expediente = e.id_expediente ")
         sb.Append(")LEFT OUTER JOIN carpetas c On d.id_expediente = c.id_expediente And d.id_carpeta ")
         sb.Append("= c.id_carpeta ")
         sb.Append(")LEFT OUTER JOIN expedientes_tipologias et On d.id_expediente = et.id_expediente ")
         ' The document's title type is left-joined. Its translations in
         ' Tipos_Documentos_Titulos_Idiomas are then left-joined to it.
         sb.Append("LEFT OUTER JOIN Tipos_Documentos_Titulos tdt On d.Id_Tipo_Documento_Titulo = tdt.Id_Tipo_Documento_Titulo ")
         sb.Append("LEFT OUTER JOIN Tipos_Documentos_Titulos_Idiomas tdti On tdt.Id_Tipo_Documento_Titulo = tdti.Id_Tipo_Documento_Titulo ")
         sb.Append("WHERE ")
         sb.Append("( d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
         sb.Append(") And ( d.id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ") ")
         ' This filter is on the left-joined translation table. As a result, a document whose
         ' title type has no translation in iIdIdioma returns no rows at all.
         sb.Append(" And tdti.Id_Idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma))

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception
         If Not (dbCmdSelectDocumentoCertVisado Is Nothing) Then
            dbCmdSelectDocumentoCertVisado.Dispose()
            dbCmdSelectDocumentoCertVisado = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Reads the same document data as dbCmdSelectDocumentoSqlServer, through the same "DBCentral"
   ''' database object. It leaves out Id_Sello, Id_Objeto_Unico_Avisable, id_delegacion_entrega and
   ''' id_aplicacion_origen.
   ''' </summary>
   Friend Function dbCmdSelectDocumentoOleDb(ByVal iIdExpediente As Integer _
                                   , ByVal iIdDocumento As Integer) As IDbCommand

      Dim sb As StringBuilder

      Try

         Const CAPACITY As Int32 = 1118
         sb = New StringBuilder(CAPACITY)
         sb.Append("Select d.id_expediente As id_exp , d.id_documento As id_doc, e.expediente_codigo, e.expediente_codigo_archivo ")
         sb.Append(", c.fecha As fecha_carpeta ")
         sb.Append(", d.id_carpeta As id_carpeta ")
         sb.Append(", d.id_tipo_trabajo As id_tipo_trabajo, d.enviocompleto As envio_completo ")
         sb.Append(", d.fecha_entrada As fecha_entrada, d.id_visado_tramite As id_visado_tramite, d.fecha_visado As fecha_visado ")
         sb.Append(", d.titulo As titulo, d.numero_viviendas_afectadas As numero_viviendas_afectadas ")
         sb.Append(", d.id_visador As visador, d.id_delegacion_tramite As id_delegacion_tramite ")
         sb.Append(", d.id_delegacion_economica As id_delegacion_economica ")
         sb.Append(", d.id_tratamiento_formato As id_tratamiento_formato ")
         sb.Append(", d.observaciones, et.id_tipologia,d.id_tipo_Documento_titulo,d.Titulo_Complementario, e.titulo As Expediente_Titulo, d.envio_administracion,d.id_objeto_unico_workflow, d.Id_Tipo_Rama ")
         sb.Append(", id_tipo_grupo_obra, id_tipo_autorizacion_municipal, id_tipo_fase, modalidad_presentacion ")
         ' The parentheses group the joins left to right. Documents first join expedientes, then
         ' folders, then typologies. A document without an expediente row is dropped, while
         ' missing folders and missing typologies leave nulls.
         sb.Append("FROM (( documentos d ")
         sb.Append("INNER JOIN expedientes e On d.id_expediente = e.id_expediente ")
         sb.Append(")LEFT JOIN carpetas c On d.id_expediente = c.id_expediente And d.id_carpeta ")
         sb.Append("= c.id_carpeta ")
         sb.Append(")LEFT JOIN expedientes_tipologias et On d.id_expediente = et.id_expediente ")
         sb.Append("WHERE ")
         sb.Append("( d.id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
         sb.Append(") And ( d.id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
         sb.Append(") ")

         Return Database("DBCentral").NewCommand(sb.ToString())

      Catch oEx As Exception
         If Not (dbCmdSelectDocumentoOleDb Is Nothing) Then
            dbCmdSelectDocumentoOleDb.Dispose()
            dbCmdSelectDocumentoOleDb = Nothing
         End If

         LogServer.SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException()

      Finally
         sb = Nothing
      End Try


   End Function
End Module
