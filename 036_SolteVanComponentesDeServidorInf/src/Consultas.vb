' Builds, without executing, the database commands behind the report and listing features: address
' labels, print-layout configurations, report metadata lookups, member rosters, economic concept
' and collection listings, and project certificates. Each public function assembles one SQL
' statement in a StringBuilder and passes the finished text to NewCommand of the "DBCentral"
' database. Arguments enter the text in three ways: through that database's QueryLiteral helpers,
' by plain concatenation of numbers, or, for comma lists, after being rebuilt by
' ListaDeIdentificadores. The functions share no state besides the named database, so they can be
' called in any order. On success the caller receives an IDbCommand and is responsible for
' executing and disposing it. On any failure the exception is written with SaveErrorInLogFile and
' replaced by a LogSavedException.
Imports Generic.Databases
Imports Generic.Log.Server

''' <summary>
''' Friend keeps these builders visible only inside their own assembly. Because this is a Module,
''' every function is shared and is called by name without an instance, which is how the builders
''' reach the private ListaDeIdentificadores helper at the end.
''' </summary>
Friend Module Consultas

#Region "INFORMES"
   ''' <summary>
   ''' Returns a command that lists one current postal address per matching colegiado entity. Each
   ''' row carries a display name, street, number, floor, postal code, municipality and upper-cased
   ''' province, followed by every column of arq_colegiados. iIdTipoDomicilio selects which kind of
   ''' domicile link is used. sQuery is appended verbatim after AND, so it must be a complete
   ''' predicate written against the table names used in this statement. An empty value adds no
   ''' condition.
   ''' </summary>
   Public Function dbCmdSelectDireccionesFiltroArquitectos( _
   ByVal sQuery As String _
   , ByVal iIdTipoDomicilio As Integer _
 ) As System.Data.IDbCommand

      Try
         ' The number given to the StringBuilder is only its initial buffer size. Longer text
         ' makes the buffer grow, so the figure does not have to track the length of the SQL when
         ' the statement is edited.
         Dim oStringBuilder As New System.Text.StringBuilder(2471)

         ' The display name prefers a person: a courtesy prefix picked from sexo ('H' gives 'D. ',
         ' 'M' gives 'DÑA. ', anything else nothing), then nombre, apellido1 and apellido2.
         ' apellido1 is not wrapped in isnull. With the usual NULL-yields-NULL concatenation, a
         ' missing person row therefore nulls the whole expression and coalesce falls back to the
         ' organisation name. Example: sexo 'H', nombre 'N', apellido1 'A', apellido2 null gives
         ' 'D. N A ', with a trailing space left by the empty apellido2.
         oStringBuilder.Append("SELECT coalesce ( case sexo WHEN 'H' THEN 'D. ' WHEN 'M' THEN 'DÑA. ' else '' ")
         oStringBuilder.Append(" end + isnull(datos_entidades_personas.nombre,'') + ' ' + datos_entidades_personas.apellido1 ")
         oStringBuilder.Append("+ ' ' + isnull(datos_entidades_personas.apellido2,'') , datos_entidades_organismos.nombre) ")
         oStringBuilder.Append(" AS nombre , datos_domicilios.calle AS calle , ")
         ' A missing number or floor comes back as a single space rather than NULL, so every row
         ' carries a string in both columns for whatever lays out the labels.
         oStringBuilder.Append("isnull ( datos_domicilios.numero , ' ' ) AS numero , isnull ( datos_domicilios.piso ")
         oStringBuilder.Append(", ' ' ) AS piso , datos_domicilios.codigo_postal AS cp , ")
         oStringBuilder.Append("tipos_areas_geograficas_idiomas.nombre AS municipio , upper ")
         oStringBuilder.Append("( tipos_areas_geograficas_idiomas_1.nombre ) AS provincia , ")
         oStringBuilder.Append("datos_entidades_entidades.id_entidad AS id_entidad , arq_colegiados.* ")
         oStringBuilder.Append("FROM arq_colegiados ")
         ' The joins here are nested. Each INNER JOIN opened in this run is closed by an ON clause
         ' that appears later, and those ON clauses pair with the open joins from the innermost
         ' outward. datos_domicilios joins datos_objetos_domicilios first, then the municipality
         ' names match datos_domicilios.id_municipio, then tipos_areas_geograficas matches those
         ' names. arq_colegiados is finally tied to the entity by the ON that follows the province
         ' join. Moving one ON clause changes which pair of tables it links.
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas ")
         oStringBuilder.Append("INNER JOIN datos_entidades_entidades ")
         oStringBuilder.Append("INNER JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ")
         oStringBuilder.Append("INNER JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio ")
         oStringBuilder.Append("= datos_domicilios.id_domicilio ON tipos_areas_geograficas_idiomas.id_area ")
         oStringBuilder.Append("= datos_domicilios.id_municipio ON tipos_areas_geograficas.id_area ")
         oStringBuilder.Append("= tipos_areas_geograficas_idiomas.id_area ")
         ' The second copy of the names table, aliased with the _1 suffix, is reached through
         ' id_padre_area. It therefore yields the name of the area that contains the municipality,
         ' which is selected upper-cased as the province, while the first copy supplies the
         ' municipality name itself.
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas tipos_areas_geograficas_idiomas_1 ")
         oStringBuilder.Append("ON tipos_areas_geograficas.id_padre_area = tipos_areas_geograficas_idiomas_1.id_area ")
         oStringBuilder.Append("ON arq_colegiados.id_entidad = datos_entidades_entidades.id_entidad ")
         ' Organisations and persons are left-joined because an entity may have a row in either
         ' table. An inner join on both would keep only entities present in both, and that would
         ' drop every ordinary person or organisation.
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_entidades_organismos.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
         ' The fixed filters keep only areas whose id_ambito_area is 4 and read both the
         ' municipality and the parent names in language 2. These numbers are concatenated into
         ' the text as constants, giving for example "=2  )". The joins are inner, so an address
         ' whose municipality or parent lacks a name row in that language disappears from the
         ' result.
         oStringBuilder.Append("WHERE ( tipos_areas_geograficas.id_ambito_area = 4 ) AND ( tipos_areas_geograficas_idiomas_1.id_idioma ")
         oStringBuilder.Append("=" & 2 & "  ) AND ( tipos_areas_geograficas_idiomas.id_idioma ")
         oStringBuilder.Append("= " & 2 & " )  ")
         ' Only domicile links of the requested type whose Fecha_Final is null take part. An
         ' entity whose link of that type has been closed is left out entirely rather than listed
         ' with the closed address, and an entity with two open links of the type appears twice.
         oStringBuilder.Append(" AND ( datos_objetos_domicilios.id_tipo_domicilio ")
         oStringBuilder.Append("= " & iIdTipoDomicilio & " ) ")
         oStringBuilder.Append(" AND ( datos_objetos_domicilios.Fecha_Final is null) ")
         ' In Visual Basic a Nothing string compares equal to "", so both Nothing and an empty
         ' string skip the caller's extra condition. Any other value, even a single space,
         ' produces " AND   " followed by that text.
         If sQuery <> "" Then
            oStringBuilder.Append(" AND " & sQuery & " ")
         End If

         ' Postal code is the only sort key. Rows that share a code come back in whatever order
         ' the database chooses, so consumers that need a stable order within a code must sort
         ' further themselves.
         oStringBuilder.Append("order by datos_domicilios.codigo_postal ")

         ' NewCommand only wraps the finished text. Nothing is executed here, so errors in the SQL
         ' itself, such as a malformed sQuery, surface when the caller runs the command, outside
         ' this Try.
         dbCmdSelectDireccionesFiltroArquitectos = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         ' On failure, the return variable is disposed and reset if it holds a command, so the
         ' caller never receives a half-built object. The same release, log and rethrow sequence
         ' ends every builder in this module.
         If Not dbCmdSelectDireccionesFiltroArquitectos Is Nothing Then
            dbCmdSelectDireccionesFiltroArquitectos.Dispose()
            dbCmdSelectDireccionesFiltroArquitectos = Nothing
         End If
         ' The original exception is logged first because the LogSavedException thrown next is
         ' created fresh without it attached. The log file is then the only place where the real
         ' cause, message and stack survive, and callers can only tell that something failed and
         ' was logged.
         Call SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns a command that lists current addresses of the requested domicile type for entities
   ''' that appear in encargantes (id_encargante equal to id_entidad), followed by all encargantes
   ''' columns. It uses the same name, address and area columns as the colegiado version. There is
   ''' no ORDER BY, so row order is left to the database. sQuery behaves as in the colegiado
   ''' version.
   ''' </summary>
   Public Function dbCmdSelectDireccionesFiltroEncargantes( _
   ByVal sQuery As String _
   , ByVal iIdTipoDomicilio As Integer _
 ) As System.Data.IDbCommand


      Try
         Dim oStringBuilder As New System.Text.StringBuilder(2443)

         ' Here every person part and the organisation name are wrapped in isnull, and the
         ' fallback prefix is a single space. Example: sexo 'M', nombre 'N', apellido1 'A',
         ' apellido2 null gives 'DÑA. N A '.
         oStringBuilder.Append("SELECT coalesce ( case sexo WHEN 'H' THEN 'D. ' WHEN 'M' THEN 'DÑA. ' else ' '  ")
         oStringBuilder.Append(" end + isnull(datos_entidades_personas.nombre,'') + ' ' + isnull(datos_entidades_personas.apellido1,'') ")
         oStringBuilder.Append("+ ' ' + isnull(datos_entidades_personas.apellido2,'') , isnull(datos_entidades_organismos.nombre,'') ")
         oStringBuilder.Append(") AS nombre , datos_domicilios.calle AS calle , ")
         oStringBuilder.Append("isnull ( datos_domicilios.numero , ' ' ) AS numero , isnull ( datos_domicilios.piso ")
         oStringBuilder.Append(", ' ' ) AS piso , datos_domicilios.codigo_postal AS cp , ")
         oStringBuilder.Append("tipos_areas_geograficas_idiomas.nombre AS municipio , upper ")
         oStringBuilder.Append("( tipos_areas_geograficas_idiomas_1.nombre ) AS provincia , ")
         oStringBuilder.Append("datos_entidades_entidades.id_entidad AS id_entidad , encargantes.* ")
         ' The FROM clause starts at the area tables. encargantes is attached after the province
         ' lookup with its own ON, instead of closing an outer nesting level the way
         ' arq_colegiados does in the colegiado version. Both shapes still require a match in
         ' every inner-joined table.
         oStringBuilder.Append("FROM tipos_areas_geograficas ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas ")
         oStringBuilder.Append("INNER JOIN datos_entidades_entidades ")
         oStringBuilder.Append("INNER JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ")
         oStringBuilder.Append("INNER JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio ")
         oStringBuilder.Append("= datos_domicilios.id_domicilio ON tipos_areas_geograficas_idiomas.id_area ")
         oStringBuilder.Append("= datos_domicilios.id_municipio ON tipos_areas_geograficas.id_area ")
         oStringBuilder.Append("= tipos_areas_geograficas_idiomas.id_area ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas tipos_areas_geograficas_idiomas_1 ")
         oStringBuilder.Append("ON tipos_areas_geograficas.id_padre_area = tipos_areas_geograficas_idiomas_1.id_area ")
         oStringBuilder.Append("INNER JOIN encargantes ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= encargantes.id_encargante ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_entidades_organismos.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
         ' The area scope 4 and the language 2 filters are the same constants as in the colegiado
         ' version. A change of language in one of these two builders leaves the other returning
         ' names in the old language.
         oStringBuilder.Append("WHERE ( tipos_areas_geograficas.id_ambito_area = 4 ) AND ( tipos_areas_geograficas_idiomas_1.id_idioma ")
         oStringBuilder.Append("= " & 2 & " ) AND ( tipos_areas_geograficas_idiomas.id_idioma ")
         oStringBuilder.Append("= " & 2 & " ) ")
         oStringBuilder.Append(" AND ( datos_objetos_domicilios.id_tipo_domicilio ")
         oStringBuilder.Append("= " & iIdTipoDomicilio & " ) ")
         oStringBuilder.Append(" AND ( datos_objetos_domicilios.Fecha_Final is null) ")
         ' sQuery is appended as a raw predicate after AND. An empty or Nothing value adds
         ' nothing, since Visual Basic treats Nothing as "" in this comparison.
         If sQuery <> "" Then
            oStringBuilder.Append(" AND " & sQuery & " ")
         End If

         dbCmdSelectDireccionesFiltroEncargantes = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectDireccionesFiltroEncargantes Is Nothing Then
            dbCmdSelectDireccionesFiltroEncargantes.Dispose()
            dbCmdSelectDireccionesFiltroEncargantes = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns a command that lists, for each entity in the given list, its current address of
   ''' domicile type iTipoDomicilio. Each row has name, street, number, floor, postal code,
   ''' municipality, province, entity id and domicilio id. The list is rebuilt by
   ''' ListaDeIdentificadores before use. A non-numeric item there raises ArgumentException inside
   ''' this Try, so it reaches the caller as LogSavedException after being logged.
   ''' </summary>
   Public Function dbCmdSelectDireccionesDeEntidades(ByVal sEntidades As String, ByVal iTipoDomicilio As Integer) As System.Data.IDbCommand
      'Evidentemente esta llamada tiene un filtro IN (...), es decir, el argumento sEntidades debe contener 
      'una cadena del estilo 1, 2, 7, 8, 65, etc.

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(2212)

         ' DISTINCT collapses rows identical in every selected column; id_domicilio is among them,
         ' so two different addresses of one entity still give two rows. No person part is wrapped
         ' in isnull here. With the usual NULL-yields-NULL rule, a null nombre, apellido1 or
         ' apellido2 makes coalesce use the organisation name instead. The prefixes are written
         ' 'Dña. ' in mixed case here, unlike the upper-case form of the two filter builders.
         oStringBuilder.Append("SELECT DISTINCT coalesce ( Case Sexo when 'H' then 'D. ' when 'M' then 'Dña. ' else ' ' end  + datos_entidades_personas.nombre ")
         oStringBuilder.Append(" + ' ' + datos_entidades_personas.apellido1 + ' ' +  datos_entidades_personas.apellido2 , datos_entidades_organismos.nombre  ")
         oStringBuilder.Append(") AS nombre , datos_domicilios.calle AS calle , isnull ( datos_domicilios.numero ")
         ' The fallback for a missing number or floor is a single space produced by
         ' QueryLiteral.FromString of the same database, rather than the quoted literal written
         ' inline in the other address builders.
         oStringBuilder.Append(", " & Database("DBCentral").QueryLiteral.FromString(" ") & " ) AS numero , isnull ( datos_domicilios.piso ")
         oStringBuilder.Append("," & Database("DBCentral").QueryLiteral.FromString(" ") & " ) AS piso , datos_domicilios.codigo_postal AS cp , tipos_areas_geograficas_idiomas.nombre ")
         oStringBuilder.Append("AS municipio , upper ( tipos_areas_geograficas_idiomas_1.nombre ")
         oStringBuilder.Append(") AS provincia , datos_entidades_entidades.id_entidad as id_Entidad, datos_domicilios.id_domicilio ")
         ' Persons and organisations are attached with RIGHT OUTER JOINs whose ON clauses come
         ' last. This has the same effect as left-joining them to the inner address chain: each
         ' address row survives even when the entity is in neither table, and its name is then
         ' null.
         oStringBuilder.Append("FROM datos_entidades_personas right OUTER JOIN ")
         oStringBuilder.Append("datos_entidades_organismos right OUTER JOIN ")
         oStringBuilder.Append("tipos_areas_geograficas ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas ")
         oStringBuilder.Append("INNER JOIN datos_entidades_entidades ")
         oStringBuilder.Append("INNER JOIN datos_objetos_domicilios ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ")
         oStringBuilder.Append("INNER JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio ")
         oStringBuilder.Append("= datos_domicilios.id_domicilio ON tipos_areas_geograficas_idiomas.id_area ")
         oStringBuilder.Append("= datos_domicilios.id_municipio ON tipos_areas_geograficas.id_area ")
         oStringBuilder.Append("= tipos_areas_geograficas_idiomas.id_area ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas tipos_areas_geograficas_idiomas_1 ")
         oStringBuilder.Append("ON tipos_areas_geograficas.id_padre_area = tipos_areas_geograficas_idiomas_1.id_area ")
         oStringBuilder.Append("ON datos_entidades_organismos.id_entidad = datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("ON datos_entidades_personas.id_entidad = datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("WHERE ( tipos_areas_geograficas.id_ambito_area = 4 ) AND ( tipos_areas_geograficas_idiomas_1.id_idioma ")
         oStringBuilder.Append("= " & 2 & " ) AND ( tipos_areas_geograficas_idiomas.id_idioma ")
         ' The parenthesis opened before the IN test stays open across the domicile-type and
         ' end-date tests and is closed by the final parenthesis appended below. A condition
         ' inserted in between must respect that pairing. Example: entities "3, 8" with type 1
         ' give "( ...id_entidad IN ( 3 , 8 ) AND ( ...= 1 ) AND ( ...is null) )".
         oStringBuilder.Append("= " & 2 & " ) AND ( datos_entidades_entidades.id_entidad IN ( ")
         ' The rebuilt list is separated by " , ". An empty or Nothing argument produces nothing
         ' between the parentheses, so callers are expected to pass at least one id.
         oStringBuilder.Append(ListaDeIdentificadores(sEntidades) & " ")
         oStringBuilder.Append(") AND ( datos_objetos_domicilios.id_tipo_domicilio ")
         oStringBuilder.Append("= " & iTipoDomicilio & " ) ")
         oStringBuilder.Append(" AND ( datos_objetos_domicilios.Fecha_Final is null) ) ")

         dbCmdSelectDireccionesDeEntidades = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectDireccionesDeEntidades Is Nothing Then
            dbCmdSelectDireccionesDeEntidades.Dispose()
            dbCmdSelectDireccionesDeEntidades = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns a command that gives, for each pending notice in Cola_Avisos_Pendientes whose
   ''' id_aviso is in the list, the notified entity's name and current address of the given domicile
   ''' type. Each row also carries a reference to the notified object and id_tipo_serie. The
   ''' recipient is Cola_Avisos_Pendientes.Id_Entidad, and the notified object is matched through
   ''' Id_Objeto_Unico_Avisable.
   ''' </summary>
   Public Function dbCmdSelectDireccionesDeAvisos(ByVal sAvisos As String, ByVal iTipoDomicilio As Integer) As System.Data.IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(2212)

         ' Name building follows the entity-address builder: person name parts joined without
         ' isnull, organisation name as fallback. id_aviso is selected first, so each row can be
         ' matched back to the notice that requested it.
         oStringBuilder.Append(" SELECT DISTINCT      id_aviso,COALESCE (CASE Sexo WHEN 'H' THEN 'D. ' WHEN 'M' THEN 'Dña. ' ELSE ' ' END + DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 ")
         oStringBuilder.Append("  + ' ' + DATOS_ENTIDADES_Personas.Apellido2, DATOS_ENTIDADES_Organismos.Nombre) AS nombre, DATOS_Domicilios.Calle AS calle,  ")
         oStringBuilder.Append(" ISNULL(DATOS_Domicilios.Numero, '') AS numero, ISNULL(DATOS_Domicilios.Piso, '') AS piso, DATOS_Domicilios.Codigo_Postal AS cp,  ")
         oStringBuilder.Append(" TIPOS_Areas_Geograficas_Idiomas.Nombre AS municipio, UPPER(tipos_areas_geograficas_idiomas_1.Nombre) AS provincia,  ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad AS id_Entidad, DATOS_Domicilios.Id_Domicilio,  ")
         ' The reference prefers an expediente that is itself the notified object (Expedientes_1).
         ' Otherwise it uses the document that is the notified object, giving its expediente code
         ' and document id. Example: a notice on expediente E7 gives 'REF-E7', and a notice on
         ' document 3 of E7 gives 'REF-E7,3'. If neither matches, the column is null.
         oStringBuilder.Append(" COALESCE ('REF-' + Expedientes_1.Expediente_Codigo, ")
         oStringBuilder.Append(" 'REF-' + Expedientes.Expediente_Codigo + ',' + CONVERT(varchar, Documentos.Id_Documento)) AS Referencia, id_tipo_serie ")
         ' Documentos and Expedientes are on the optional side of RIGHT OUTER JOINs, so every
         ' notice whose address chain matches is kept. When the notice is not about a document,
         ' the document columns, and so the fallback reference, are null.
         oStringBuilder.Append(" FROM         Documentos RIGHT OUTER JOIN ")
         oStringBuilder.Append("        Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente RIGHT OUTER JOIN ")
         oStringBuilder.Append(" Cola_Avisos_Pendientes INNER JOIN ")
         oStringBuilder.Append(" Tipos_Areas_Geograficas INNER JOIN ")
         oStringBuilder.Append(" TIPOS_Areas_Geograficas_Idiomas INNER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades INNER JOIN ")
         oStringBuilder.Append(" DATOS_Objetos_Domicilios ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio INNER JOIN ")
         oStringBuilder.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON  ")
         oStringBuilder.Append(" TIPOS_Areas_Geograficas_Idiomas.Id_Area = DATOS_Domicilios.Id_Municipio ON  ")
         oStringBuilder.Append(" Tipos_Areas_Geograficas.Id_Area = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN ")
         oStringBuilder.Append(" TIPOS_Areas_Geograficas_Idiomas AS tipos_areas_geograficas_idiomas_1 ON  ")
         oStringBuilder.Append(" Tipos_Areas_Geograficas.Id_Padre_Area = tipos_areas_geograficas_idiomas_1.Id_Area ON  ")
         oStringBuilder.Append(" Cola_Avisos_Pendientes.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ON  ")
         ' Expedientes_1 is left-joined on the same Id_Objeto_Unico_Avisable that links documents.
         ' A notified object that is an expediente therefore fills the first branch of the
         ' reference coalesce and leaves the document branch unused.
         oStringBuilder.Append(" Documentos.Id_Objeto_Unico_Avisable = Cola_Avisos_Pendientes.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
         oStringBuilder.Append(" Expedientes AS Expedientes_1 ON Cola_Avisos_Pendientes.Id_Objeto_Unico_Avisable = Expedientes_1.Id_Objeto_Unico_Avisable LEFT OUTER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad LEFT OUTER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
         oStringBuilder.Append(" WHERE ( tipos_areas_geograficas.id_ambito_area = 4 ) AND ( tipos_areas_geograficas_idiomas_1.id_idioma ")
         oStringBuilder.Append("= " & 2 & " ) AND ( tipos_areas_geograficas_idiomas.id_idioma ")
         ' The IN list closes on its own. The parenthesis opened before id_aviso stays open until
         ' after the end-date test, as in the entity version, so the type and end-date conditions
         ' sit inside that group.
         oStringBuilder.Append("= " & 2 & " ) AND ( id_aviso IN ( ")
         oStringBuilder.Append(ListaDeIdentificadores(sAvisos))
         oStringBuilder.Append(") ")
         ' The domicile type is concatenated as an Integer, which renders as plain digits with an
         ' optional sign. Missing number and floor here become empty strings, not the single space
         ' used by the entity version.
         oStringBuilder.Append(" AND ( datos_objetos_domicilios.id_tipo_domicilio = " & iTipoDomicilio & " ) ")
         oStringBuilder.Append(" AND ( datos_objetos_domicilios.Fecha_Final is null) ) ")

         dbCmdSelectDireccionesDeAvisos = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectDireccionesDeAvisos Is Nothing Then
            dbCmdSelectDireccionesDeAvisos.Dispose()
            dbCmdSelectDireccionesDeAvisos = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns a command that inserts one row into configuraciones_impresion. The id is supplied by
   ''' the caller, so the caller must choose one not already present. Twenty-one columns are listed
   ''' and twenty-one values follow in the same order, the last two being the user name and the time
   ''' taken from Now when the text is built.
   ''' </summary>
   Public Function dbCmdInsertConfiguraciones_Impresion( _
   ByVal iIdConfiguracion As Integer, _
   ByVal iIdTipoConfiguracion As Integer, _
   ByVal iIdDelegacion As Integer, _
   ByVal iIdCreador As Integer, _
   ByVal DescripcionConfiguracion As String, _
   ByVal DesplazamientoH As String, _
   ByVal DesplazamientoV As String, _
   ByVal DimensionH As String, _
   ByVal DimensionV As String, _
   ByVal NumeroElementosH As String, _
   ByVal NumeroElementosV As String, _
   ByVal PrimerElemento As String, _
   ByVal iIdFuente As Integer, _
   ByVal TamañoFuente As Integer, _
   ByVal EstiloFuente As String, _
   ByVal iIdTipoPapel As Integer, _
   ByVal iIdOrientacion As Integer, _
     ByVal Margen_Superior As Integer, _
   ByVal Margen_Izquierdo As Integer, _
   ByVal sUsuario As String) As IDbCommand


      Try


         Dim oStringBuilder As New System.Text.StringBuilder(1584)
         oStringBuilder.Append("INSERT INTO configuraciones_impresion ( id_configuracion , id_tipo_configuracion ")
         oStringBuilder.Append(", id_delegacion , id_entidad_creador_configuracion , descripcion_configuracion ")
         oStringBuilder.Append(", desplazamiento_h , desplazamiento_v , dimension_h , dimension_v ")
         oStringBuilder.Append(", numero_elementos_h , numero_elementos_v , localizacion_primer_elemento ")
         oStringBuilder.Append(", id_fuente , tamaño_fuente,estilo_fuente , id_tipo_papel , id_orientacion ,Margen_Superior, Margen_Izquierdo,  ultima_modificacion_usuario ")
         oStringBuilder.Append(", ultima_modificacion_fecha ) VALUES ( ")
         ' Every value passes through a QueryLiteral helper of the same database: FromNumber for
         ' ids, sizes and margins, FromString for the description, font style and user, and
         ' FromDateTime for the timestamp. VALUES is positional. Adding or moving a column in the
         ' column list without the same change here shifts every later value into the wrong
         ' column.
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdConfiguracion) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdTipoConfiguracion) & " ")
         oStringBuilder.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdCreador) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromString(DescripcionConfiguracion) & " , ")
         ' The offsets, dimensions, element counts and first-element position are declared as
         ' String yet rendered with FromNumber, the same helper used for the Integer arguments.
         ' The text they carry is therefore placed in the statement as numbers, not as quoted
         ' strings.
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(DesplazamientoH) & " ")
         oStringBuilder.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(DesplazamientoV) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(DimensionH) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(DimensionV) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(NumeroElementosH) & " ")
         oStringBuilder.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(NumeroElementosV) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(PrimerElemento) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdFuente) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(TamañoFuente) & " , ")
         ' EstiloFuente is the only style value quoted as a string; the font itself is stored by
         ' id and its size as a number.
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromString(EstiloFuente) & " ")
         oStringBuilder.Append(", " & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoPapel) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdOrientacion) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(Margen_Superior) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromNumber(Margen_Izquierdo) & " , ")
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromString(sUsuario) & " , ")
         ' Now is read while the text is built, not when the command runs. A command built early
         ' and executed later records the moment of building, in the local time of the process
         ' that built it.
         oStringBuilder.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now) & " ) ")

         dbCmdInsertConfiguraciones_Impresion = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdInsertConfiguraciones_Impresion Is Nothing Then
            dbCmdInsertConfiguraciones_Impresion.Dispose()
            dbCmdInsertConfiguraciones_Impresion = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function


   ''' <summary>
   ''' Returns a command that overwrites every stored column of the configuration whose
   ''' id_configuracion equals iIdConfiguracion. Its argument list is the same as the insert
   ''' builder's. An id with no matching row makes the statement affect zero rows rather than raise
   ''' an error, so callers that must know whether a row changed need to check the affected count.
   ''' </summary>
   Public Function dbCmdUpdateConfiguraciones_Impresion( _
   ByVal iIdConfiguracion As Integer, _
   ByVal iIdTipoConfiguracion As Integer, _
   ByVal iIdDelegacion As Integer, _
   ByVal iIdCreador As Integer, _
   ByVal DescripcionConfiguracion As String, _
   ByVal DesplazamientoH As String, _
   ByVal DesplazamientoV As String, _
   ByVal DimensionH As String, _
   ByVal DimensionV As String, _
   ByVal NumeroElementosH As String, _
   ByVal NumeroElementosV As String, _
   ByVal PrimerElemento As String, _
   ByVal iIdFuente As Integer, _
   ByVal TamañoFuente As Integer, _
   ByVal EstiloFuente As String, _
   ByVal iIdTipoPapel As Integer, _
   ByVal iIdOrientacion As Integer, _
    ByVal Margen_Superior As Integer, _
   ByVal Margen_Izquierdo As Integer, _
   ByVal sUsuario As String) As IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(1584)
         oStringBuilder.Append("UPDATE configuraciones_impresion ")
         oStringBuilder.Append(" SET ")
         ' Each assignment ends with a comma except the last, which runs straight into the WHERE
         ' clause. A new column must therefore either end with its own comma before
         ' ultima_modificacion_fecha or add one to the line above it.
         oStringBuilder.Append(" id_tipo_configuracion=" & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoConfiguracion) & ", ")
         oStringBuilder.Append("id_delegacion =" & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion) & ", ")
         oStringBuilder.Append("id_entidad_creador_configuracion = " & Database("DBCentral").QueryLiteral.FromNumber(iIdCreador) & ", ")
         oStringBuilder.Append("descripcion_configuracion = " & Database("DBCentral").QueryLiteral.FromString(DescripcionConfiguracion) & ", ")
         oStringBuilder.Append("desplazamiento_h =" & Database("DBCentral").QueryLiteral.FromNumber(DesplazamientoH) & ", ")
         oStringBuilder.Append("desplazamiento_v =" & Database("DBCentral").QueryLiteral.FromNumber(DesplazamientoV) & ", ")
         oStringBuilder.Append("dimension_h =" & Database("DBCentral").QueryLiteral.FromNumber(DimensionH) & ", ")
         oStringBuilder.Append("dimension_v=" & Database("DBCentral").QueryLiteral.FromNumber(DimensionV) & ", ")
         oStringBuilder.Append("numero_elementos_h =" & Database("DBCentral").QueryLiteral.FromNumber(NumeroElementosH) & ", ")
         oStringBuilder.Append("numero_elementos_v =" & Database("DBCentral").QueryLiteral.FromNumber(NumeroElementosV) & ", ")
         oStringBuilder.Append("localizacion_primer_elemento=" & Database("DBCentral").QueryLiteral.FromNumber(PrimerElemento) & ", ")
         oStringBuilder.Append("id_fuente =" & Database("DBCentral").QueryLiteral.FromNumber(iIdFuente) & ", ")
         oStringBuilder.Append("tamaño_fuente=" & Database("DBCentral").QueryLiteral.FromNumber(TamañoFuente) & ", ")
         oStringBuilder.Append("estilo_fuente =" & Database("DBCentral").QueryLiteral.FromString(EstiloFuente) & ", ")
         oStringBuilder.Append("id_tipo_papel =" & Database("DBCentral").QueryLiteral.FromNumber(iIdTipoPapel) & ", ")
         oStringBuilder.Append("id_orientacion=" & Database("DBCentral").QueryLiteral.FromNumber(iIdOrientacion) & ", ")
         oStringBuilder.Append("Margen_Superior=" & Database("DBCentral").QueryLiteral.FromNumber(Margen_Superior) & ", ")
         oStringBuilder.Append("Margen_Izquierdo=" & Database("DBCentral").QueryLiteral.FromNumber(Margen_Izquierdo) & ", ")
         oStringBuilder.Append("ultima_modificacion_usuario=" & Database("DBCentral").QueryLiteral.FromString(sUsuario) & ", ")
         ' The id appears only in the WHERE clause, so this command never changes the key itself.
         ' The modification date again comes from Now at build time.
         oStringBuilder.Append("ultima_modificacion_fecha=" & Database("DBCentral").QueryLiteral.FromDateTime(Now) & " WHERE id_configuracion= " & Database("DBCentral").QueryLiteral.FromNumber(iIdConfiguracion))
         dbCmdUpdateConfiguraciones_Impresion = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdUpdateConfiguraciones_Impresion Is Nothing Then
            dbCmdUpdateConfiguraciones_Impresion.Dispose()
            dbCmdUpdateConfiguraciones_Impresion = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns a command that reads every configuration row of one id_tipo_configuracion. The
   ''' Integer is concatenated directly as digits, and a type with no rows yields an empty result.
   ''' </summary>
   Public Function dbCmdSelectConfiguraciones_Impresion(ByVal iTipoImpresion As Integer) As IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(153)
         oStringBuilder.Append("SELECT * ")
         oStringBuilder.Append("FROM configuraciones_impresion ")
         oStringBuilder.Append("WHERE id_tipo_configuracion = " & iTipoImpresion & " ")
         dbCmdSelectConfiguraciones_Impresion = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectConfiguraciones_Impresion Is Nothing Then
            dbCmdSelectConfiguraciones_Impresion.Dispose()
            dbCmdSelectConfiguraciones_Impresion = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try
   End Function

   ''' <summary>
   ''' Returns a command that deletes by id_configuracion. Although the argument shares its name
   ''' with the select above, its value is compared with the configuration id, not with
   ''' id_tipo_configuracion, so only rows carrying that id are removed.
   ''' </summary>
   Public Function dbCmdDeleteConfiguraciones_Impresion(ByVal iTipoImpresion As Integer) As IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(153)
         oStringBuilder.Append("DELETE  ")
         oStringBuilder.Append("FROM configuraciones_impresion ")
         oStringBuilder.Append("WHERE id_configuracion = " & iTipoImpresion & " ")
         dbCmdDeleteConfiguraciones_Impresion = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdDeleteConfiguraciones_Impresion Is Nothing Then
            dbCmdDeleteConfiguraciones_Impresion.Dispose()
            dbCmdDeleteConfiguraciones_Impresion = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try
   End Function
    ''' <summary>
    ''' Returns a command listing the report templates assigned to one delegation. It covers reports
    ''' marked Generico = 1 with no Fecha_Final, and gives one row per language the delegation has
    ''' for each report. Each row has the report name, language name, report id, proposed file name,
    ''' id_grupo and language id.
    ''' </summary>
    Public Function dbCmdSelectInformesDisponibles(ByVal iId_Delegacion As Integer) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(361)

            oStringBuilder.Append("SELECT tp.nombreinforme AS informe , ti.nombre AS idioma , tp.id_informe, TP.NombreArchivoPropuesto, id_grupo, ti.id_idioma AS Id_Idioma ")
      ' The tables are listed with commas and joined only by the equality tests in the WHERE
      ' clause. If a table's join test is dropped, every row is multiplied by every row of that
      ' table.
      oStringBuilder.Append("FROM tipos_plantillas AS tp , plantillas_delegaciones AS pd , datos_entidades_colegios_delegaciones ")
      oStringBuilder.Append("AS decd , tipos_idiomas AS ti, tipos_informes ")
      ' tipos_plantillas is matched to plantillas_delegaciones on both id_informe and id_idioma.
      ' Each template row therefore pairs only with the delegation assignment for its own
      ' language.
      oStringBuilder.Append("WHERE tipos_informes.Fecha_Final is null  AND tipos_informes.Generico = 1  AND pd.id_idioma = ti.id_idioma AND tp.id_informe = pd.id_informe AND ")
      oStringBuilder.Append(" tipos_informes.id_informe=tp.id_informe AND ")
      oStringBuilder.Append("TP.ID_IDIOMA = pd.id_idioma AND pd.id_delegacion = decd.id_entidad_delegacion AND ")
      ' The delegation must exist in datos_entidades_colegios_delegaciones with this id. A
      ' delegation absent there returns nothing even if plantillas_delegaciones references it,
      ' because decd is joined by equality.
      oStringBuilder.Append("decd.id_entidad_delegacion = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Delegacion) & " ")

            dbCmdSelectInformesDisponibles = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectInformesDisponibles Is Nothing Then
                dbCmdSelectInformesDisponibles.Dispose()
                dbCmdSelectInformesDisponibles = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Returns a command listing the parameters of every data method a report calls, described in
    ''' one language. Each row has the parameter description, allowed VALORES, parameter type
    ''' description, ORDEN and method id. Rows are sorted by method and then by ORDEN, so the
    ''' parameters of each method come back together.
    ''' </summary>
    Public Function dbCmdSelectParametros( _
      ByVal iId_Informe As Integer _
    , ByVal iId_Idioma As Integer _
    ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(667)

            ' The statement is appended one token at a time, each token carrying its own trailing
            ' space, and the empty Append calls add nothing. When editing, keep those trailing
            ' spaces: without the one after AS, for example, AS and PARAMETRO would merge into
            ' ASPARAMETRO.
            oStringBuilder.Append("SELECT ")
      oStringBuilder.Append("PARCODFUEIDI.DESCRIPCION ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("PARAMETRO ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("PARCODFUE.VALORES AS VALORES, ")
      oStringBuilder.Append("TIPPARCODFUE.DESCRIPCION ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("TIPO ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("")
      oStringBuilder.Append("")
      oStringBuilder.Append("PARCODFUE.ORDEN ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("")
      oStringBuilder.Append(" LLADATINF.Id_Metodo ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("METODO ")
      ' Five tables are joined in the WHERE clause: language descriptions, parameters, methods,
      ' report calls and parameter types. Descriptions must match a parameter on both ID_METODO
      ' and ID_PARAMETRO. Matching on the method alone would pair each description with every
      ' parameter of that method.
      oStringBuilder.Append("FROM ")
      oStringBuilder.Append("PARAMETROS_CODIGO_FUENTE_IDIOMA ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("PARCODFUEIDI ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("")
      oStringBuilder.Append("LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("PARCODFUE ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("")
      oStringBuilder.Append("LLAMADAS_DINAMICAS_CODIGO_FUENTE ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("CODFUE ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("")
      oStringBuilder.Append("LLAMADAS_A_DATOS_INFORMES ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("LLADATINF ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("")
      oStringBuilder.Append("TIPOS_LLAMADAS_DINAMICAS_PARAMETROS_CODIGO_FUENTE ")
      oStringBuilder.Append("AS ")
      oStringBuilder.Append("TIPPARCODFUE ")
      oStringBuilder.Append("WHERE ")
      oStringBuilder.Append("PARCODFUEIDI.ID_METODO ")
      oStringBuilder.Append("= ")
      oStringBuilder.Append("PARCODFUE.ID_METODO ")
      oStringBuilder.Append("AND ")
      oStringBuilder.Append("PARCODFUEIDI.ID_PARAMETRO ")
      oStringBuilder.Append("= ")
      oStringBuilder.Append("PARCODFUE.ID_PARAMETRO ")
      oStringBuilder.Append("AND ")
      oStringBuilder.Append("PARCODFUE.ID_METODO ")
      oStringBuilder.Append("= ")
      oStringBuilder.Append("")
      ' Methods link through CODFUE.ID_MIEMBRO, which must equal both the parameter's method and
      ' the report call's method. A report call whose method has no row in
      ' LLAMADAS_DINAMICAS_CODIGO_FUENTE contributes no parameters.
      oStringBuilder.Append("CODFUE.ID_MIEMBRO ")
      oStringBuilder.Append("AND ")
      oStringBuilder.Append("CODFUE.ID_MIEMBRO ")
      oStringBuilder.Append("= ")
      oStringBuilder.Append("")
      oStringBuilder.Append("LLADATINF.ID_METODO ")
      oStringBuilder.Append("AND ")
      oStringBuilder.Append("PARCODFUE.ID_TIPO_PARAMETRO ")
      oStringBuilder.Append("")
      oStringBuilder.Append("= ")
      oStringBuilder.Append("")
      oStringBuilder.Append("TIPPARCODFUE.ID_TIPO_PARAMETRO ")
      oStringBuilder.Append("AND ")
      ' Only the report and the language vary, and both go through FromNumber. A language with no
      ' description rows removes every parameter from the result, because each join here is an
      ' equality.
      oStringBuilder.Append("LLADATINF.ID_INFORME ")
            oStringBuilder.Append("= " & "" & Database("DBCentral").QueryLiteral.FromNumber(iId_Informe) & " ")
            oStringBuilder.Append("AND ")
            oStringBuilder.Append("PARCODFUEIDI.Id_Idioma ")
      oStringBuilder.Append("= ")
            oStringBuilder.Append("" & Database("DBCentral").QueryLiteral.FromNumber(iId_Idioma) & " ")
            ' ORDER BY uses METODO, the select-list alias for LLADATINF.Id_Metodo, and ORDEN,
            ' which resolves to the selected PARCODFUE.ORDEN column.
            oStringBuilder.Append("ORDER ")
            oStringBuilder.Append("BY ")
      oStringBuilder.Append("METODO ")
      oStringBuilder.Append(", ")
      oStringBuilder.Append("")
      oStringBuilder.Append("ORDEN ")

            dbCmdSelectParametros = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectParametros Is Nothing Then
                dbCmdSelectParametros.Dispose()
                dbCmdSelectParametros = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Returns a command that lists, for one report, each data method id with its principal and
    ''' secondary location from llamadas_a_datos_informes. dbCmdSelectParametros joins the same
    ''' table, so the method ids returned here are the ones whose parameters that query lists.
    ''' </summary>
    Public Function dbCmdSelectMetodosDeInforme(ByVal iId_Informe As Integer) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(89)

            oStringBuilder.Append("SELECT id_metodo, ubicacionprincipal, ubicacionsecundaria ")
            oStringBuilder.Append("FROM llamadas_a_datos_informes ")
            oStringBuilder.Append("WHERE id_informe = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Informe) & " ")

            dbCmdSelectMetodosDeInforme = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectMetodosDeInforme Is Nothing Then
                dbCmdSelectMetodosDeInforme.Dispose()
                dbCmdSelectMetodosDeInforme = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Returns a command that reads id_aplicacion of one report from tipos_informes. An unknown
    ''' report id yields no rows rather than an error.
    ''' </summary>
    Public Function dbCmdSelectAplicacionDeInforme(ByVal iId_Informe As Integer) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(89)

            oStringBuilder.Append("SELECT id_aplicacion ")
            oStringBuilder.Append("FROM tipos_informes ")
            oStringBuilder.Append("WHERE id_informe = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Informe) & " ")

            dbCmdSelectAplicacionDeInforme = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectAplicacionDeInforme Is Nothing Then
                dbCmdSelectAplicacionDeInforme.Dispose()
                dbCmdSelectAplicacionDeInforme = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

   ''' <summary>
   ''' Returns a command that reads Id_CVE_Serie from the same tipos_informes row used by the
   ''' application and archive lookups, selected by report id.
   ''' </summary>
   Public Function dbCmdSelectIdSerieCVEDeInforme(ByVal iId_Informe As Integer) As System.Data.IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(89)

         oStringBuilder.Append("SELECT Id_CVE_Serie ")
         oStringBuilder.Append("FROM tipos_informes ")
         oStringBuilder.Append("WHERE id_informe = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Informe) & " ")

         dbCmdSelectIdSerieCVEDeInforme = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectIdSerieCVEDeInforme Is Nothing Then
            dbCmdSelectIdSerieCVEDeInforme.Dispose()
            dbCmdSelectIdSerieCVEDeInforme = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

    ''' <summary>
    ''' Returns a command that reads the template path for one report in one language. Both parts of
    ''' the key must match, so a missing language gives an empty result rather than another
    ''' language's template.
    ''' </summary>
    Public Function dbCmdSelectPlantillaDeInforme( _
        ByVal iId_Informe As Integer _
      , ByVal iId_Idioma As Integer _
      ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(89)

            oStringBuilder.Append("SELECT RutaPlantilla ")
            oStringBuilder.Append("FROM tipos_Plantillas ")
            oStringBuilder.Append("WHERE id_informe = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Informe) & " ")
            oStringBuilder.Append("AND id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iId_Idioma) & " ")

            dbCmdSelectPlantillaDeInforme = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectPlantillaDeInforme Is Nothing Then
                dbCmdSelectPlantillaDeInforme.Dispose()
                dbCmdSelectPlantillaDeInforme = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Returns a command that reads the archivar column of one tipos_informes row, chosen by the
    ''' same report id used by the other lookups in this section.
    ''' </summary>
    Public Function dbCmdSelectArchivarInforme(ByVal iIdInforme As Integer) As IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(138)
            oStringBuilder.Append("SELECT archivar ")
            oStringBuilder.Append("FROM tipos_informes ")
            oStringBuilder.Append("WHERE id_informe = " & Database("DBCentral").QueryLiteral.FromNumber(iIdInforme) & " ")
            dbCmdSelectArchivarInforme = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectArchivarInforme Is Nothing Then
                dbCmdSelectArchivarInforme.Dispose()
                dbCmdSelectArchivarInforme = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try
    End Function

    ''' <summary>
    ''' The arguments come in the order language then report, the reverse of
    ''' dbCmdSelectPlantillaDeInforme, although both filter tipos_plantillas on id_informe and
    ''' id_idioma. Swapped arguments would silently look up another report.
    ''' </summary>
    Public Function dbCmdSelectNombrePropuestoDePlantilla(ByVal iIdIdioma As Integer, ByVal iIdInforme As Integer) As IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(255)

            oStringBuilder.Append("SELECT nombrearchivopropuesto ")
            oStringBuilder.Append("FROM tipos_plantillas ")
            oStringBuilder.Append("WHERE ( id_informe = " & Database("DBCentral").QueryLiteral.FromNumber(iIdInforme) & " ")
            oStringBuilder.Append(") AND ( id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            oStringBuilder.Append(") ")

            dbCmdSelectNombrePropuestoDePlantilla = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectNombrePropuestoDePlantilla Is Nothing Then
                dbCmdSelectNombrePropuestoDePlantilla.Dispose()
                dbCmdSelectNombrePropuestoDePlantilla = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

   ''' <summary>
   ''' Returns a command listing the economic concepts addressed to one colegiado and issued by
   ''' entity 0. Each row has the second surname, description, amount, date and, when a visado row
   ''' exists, the expediente code, document id and expediente title. The argument is a String,
   ''' rendered with FromNumber, and compared with arq_colegiados.id_colegiado.
   ''' </summary>
   Public Function dbCmdSelectSelectConceptosEconómicos(ByVal iCodigocolegiado As String) As System.Data.IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(1155)

         oStringBuilder.Append("SELECT datos_entidades_personas.apellido2 , conceptos_economicos.descripcion ")
         oStringBuilder.Append(", conceptos_economicos.importe , conceptos_economicos.fecha , ")
         oStringBuilder.Append("expedientes.expediente_codigo , conceptos_economicos_visado.id_documento ")
         oStringBuilder.Append(", expedientes.titulo ")
         ' The RIGHT OUTER JOIN keeps each concept even when it has no visado row, and the
         ' expediente columns are then null. The inner joins from conceptos_economicos through
         ' entities and arq_colegiados to persons require the destination to be a person
         ' registered as a colegiado.
         oStringBuilder.Append("FROM expedientes ")
         oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON expedientes.id_expediente ")
         oStringBuilder.Append("= conceptos_economicos_visado.id_expediente right OUTER JOIN ")
         oStringBuilder.Append("conceptos_economicos ")
         oStringBuilder.Append("INNER JOIN datos_entidades_entidades ON conceptos_economicos.id_entidad_destino ")
         oStringBuilder.Append("= datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("INNER JOIN arq_colegiados ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= arq_colegiados.id_entidad ")
         oStringBuilder.Append("INNER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_entidades_personas.id_entidad ON conceptos_economicos_visado.id_concepto ")
         oStringBuilder.Append("= conceptos_economicos.id_concepto ")
         ' Only the emitter value 0 qualifies; concepts issued by any other entity are excluded,
         ' whoever their destination is.
         oStringBuilder.Append("WHERE ( conceptos_economicos.id_entidad_emisora = 0 ) AND ( arq_colegiados.id_colegiado ")
         oStringBuilder.Append("= " & Database("DBCentral").QueryLiteral.FromNumber(iCodigocolegiado) & " ) ")

         dbCmdSelectSelectConceptosEconómicos = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectSelectConceptosEconómicos Is Nothing Then
            dbCmdSelectSelectConceptosEconómicos.Dispose()
            dbCmdSelectSelectConceptosEconómicos = Nothing
         End If
         Call SaveErrorInLogFile(oEx)
         Throw New Generic.Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns a command listing colegiados with number, colegial and laboral status descriptions,
   ''' NIF, observations, first registration date, address parts, municipality, province, mail,
   ''' delegation name, attribute long description, postal code, name, and studio, fax and mobile
   ''' phones. It takes no argument: the fixed filters below decide who appears.
   ''' </summary>
   Public Function dbCmdSelectColegiados() As System.Data.IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(5292)

         ' DISTINCT drops only rows identical in every column. A colegiado with two mails or two
         ' phones of one kind still appears once per distinct combination of those values.
         oStringBuilder.Append("SELECT DISTINCT arq_colegiados.id_colegiado AS ")
         oStringBuilder.Append("COLEGIADO , tipos_arq_estatus_colegial.descripcion AS estado , ")
         oStringBuilder.Append("tipos_arq_estatus_laboral.descripcion AS situacion ")
         oStringBuilder.Append(", datos_entidades_entidades.nif , datos_entidades_entidades.observaciones ")
         oStringBuilder.Append(", arq_colegiados.fecha_primera_alta AS alta , ")
         oStringBuilder.Append("datos_domicilios.calle , datos_domicilios.numero , datos_domicilios.piso ")
         oStringBuilder.Append(", tipos_areas_geograficas_idiomas.nombre AS municipio ")
         oStringBuilder.Append(", tipos_areas_geograficas_idiomas_1.nombre AS provincia , datos_entidades_mail.mail ")
         oStringBuilder.Append(", datos_entidades_organismos_1.nombre AS delegacion ")
         oStringBuilder.Append(", tipos_arq_atributos.descripcion_larga , datos_domicilios.codigo_postal ")
         ' The name column is aliased with a quoted string that includes a leading and a trailing
         ' space, so its result name is ' NOMBREYAPELLIDO ' with both spaces. Consumers reading it
         ' by name must use it exactly. The name is nombre apellido1 apellido2, and falls back to
         ' the organisation name when any part is null.
         oStringBuilder.Append("AS codigopostal , coalesce ( datos_entidades_personas.nombre ")
         oStringBuilder.Append("+ ' ' + datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
         oStringBuilder.Append(", datos_entidades_organismos_2.nombre ) AS ' ")
         oStringBuilder.Append("NOMBREYAPELLIDO ' , vdatos_entidades_telefonos_particulares.telefono ")
         oStringBuilder.Append("AS telestudio , vdatos_entidades_telefonos_faxes.telefono ")
         oStringBuilder.Append("AS fax , vdatos_entidades_telefonos_movilestudio.telefono AS estudiomovil ")
         oStringBuilder.Append("")
         oStringBuilder.Append("FROM tipos_areas_geograficas_idiomas ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas ON tipos_areas_geograficas_idiomas.id_area ")
         oStringBuilder.Append("= tipos_areas_geograficas.id_area ")
         oStringBuilder.Append("INNER JOIN datos_entidades_entidades ")
         oStringBuilder.Append("INNER JOIN datos_objetos_domicilios ")
         oStringBuilder.Append("INNER JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio ")
         oStringBuilder.Append("= datos_domicilios.id_domicilio ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ON ")
         oStringBuilder.Append("tipos_areas_geograficas.id_area = datos_domicilios.id_municipio ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas tipos_areas_geograficas_idiomas_1 ")
         oStringBuilder.Append("ON tipos_areas_geograficas.id_padre_area = tipos_areas_geograficas_idiomas_1.id_area ")
         ' The colegial status, fax and phone tables are attached through right outer joins whose
         ' ON clauses close much further down. This nesting keeps arq_colegiados as the preserved
         ' table and hangs the status and phone data off it.
         oStringBuilder.Append("RIGHT OUTER JOIN tipos_arq_estatus_colegial ")
         oStringBuilder.Append("INNER JOIN arq_estatus_colegial ON tipos_arq_estatus_colegial.id_estatus_colegial ")
         oStringBuilder.Append("= arq_estatus_colegial.id_estatus_colegial right OUTER JOIN ")
         oStringBuilder.Append("vdatos_entidades_telefonos_faxes right OUTER JOIN ")
         oStringBuilder.Append("arq_colegiados ")
         oStringBuilder.Append("LEFT OUTER JOIN vdatos_entidades_telefonos_movilestudio ")
         oStringBuilder.Append("ON arq_colegiados.id_entidad = vdatos_entidades_telefonos_movilestudio.entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN vdatos_entidades_telefonos_particulares ")
         oStringBuilder.Append("ON arq_colegiados.id_entidad = vdatos_entidades_telefonos_particulares.entidad ")
         oStringBuilder.Append("ON vdatos_entidades_telefonos_faxes.entidad = ")
         oStringBuilder.Append("arq_colegiados.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN tipos_arq_estatus_laboral ")
         oStringBuilder.Append("INNER JOIN arq_estatus_laboral ON tipos_arq_estatus_laboral.id_estatus_laboral ")
         oStringBuilder.Append("= arq_estatus_laboral.id_estatus_laboral ON ")
         oStringBuilder.Append("ARQ_COLEGIADOS.ID_COLEGIADO = arq_estatus_laboral.id_colegiado ON arq_estatus_colegial.id_colegiado ")
         oStringBuilder.Append("= arq_colegiados.id_colegiado ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= arq_colegiados.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_2 ")
         oStringBuilder.Append("ON datos_entidades_entidades.id_entidad = datos_entidades_organismos_2.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_mail ")
         oStringBuilder.Append("INNER JOIN datos_entidades_entidades_mail ON datos_entidades_mail.id_mail ")
         oStringBuilder.Append("= datos_entidades_entidades_mail.id_mail ON ")
         oStringBuilder.Append("DATOS_ENTIDADES_ENTIDADES.ID_ENTIDAD = datos_entidades_entidades_mail.id_entidad ")
         ' Attributes and the delegation of last residence are left-joined pairs. Each pair is an
         ' inner join of a data table with its type table, closed by an ON that ties it to the
         ' colegiado.
         oStringBuilder.Append("LEFT OUTER JOIN arq_atributos ")
         oStringBuilder.Append("INNER JOIN tipos_arq_atributos ON arq_atributos.id_ambito ")
         oStringBuilder.Append("= tipos_arq_atributos.id_ambito AND arq_atributos.id_atributo ")
         oStringBuilder.Append("= tipos_arq_atributos.id_atributo ON arq_colegiados.id_colegiado = ")
         oStringBuilder.Append("arq_atributos.id_colegiado ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_colegios_delegaciones ")
         oStringBuilder.Append("INNER JOIN datos_entidades_organismos datos_entidades_organismos_1 ")
         oStringBuilder.Append("ON datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
         oStringBuilder.Append("= datos_entidades_organismos_1.id_entidad ON ")
         oStringBuilder.Append("arq_colegiados.id_ultima_residencia = datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
         oStringBuilder.Append("")
         ' Several filters test outer-joined columns, and a NULL fails an equality, so rows
         ' survive only where those joins found data. The row needs an open colegial status equal
         ' to 1 or none at all, an open laboral status 1 whose type has no Fecha_Final, attribute
         ' ambito 2 and id 7, a type 2 address, and a number below 9000. Example: laboral status 2
         ' drops the colegiado.
         oStringBuilder.Append("WHERE ( arq_estatus_colegial.fecha_final IS NULL ) AND ( datos_objetos_domicilios.id_tipo_domicilio ")
         oStringBuilder.Append("= 2 ) AND ( arq_estatus_laboral.fecha_final ")
         oStringBuilder.Append("IS NULL ) AND ( arq_estatus_colegial.id_estatus_colegial = 1 OR ")
         oStringBuilder.Append("arq_estatus_colegial.id_estatus_colegial IS NULL ")
         oStringBuilder.Append(") AND ( arq_estatus_laboral.id_estatus_laboral = 1 ) AND ( arq_atributos.id_ambito ")
         oStringBuilder.Append("= 2 ) AND ( arq_atributos.id_atributo = ")
         oStringBuilder.Append("7 ) AND ( tipos_arq_estatus_laboral.fecha_final IS NULL ) AND ( arq_colegiados.id_colegiado ")
         oStringBuilder.Append("< 9000 ) ")

         dbCmdSelectColegiados = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectColegiados Is Nothing Then
            dbCmdSelectColegiados.Dispose()
            dbCmdSelectColegiados = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

   ''' <summary>
   ''' Returns the same columns, joins and fixed filters as dbCmdSelectColegiados, written in
   ''' different letter case, with the name column aliased ' NombreyApellido ' including its
   ''' surrounding spaces. Both return the same rows, so a rule changed in only one of them makes
   ''' the two listings diverge.
   ''' </summary>
   Public Function dbCmdSelectColegiadosActivos() As System.Data.IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(5292)

         oStringBuilder.Append(" SELECT DISTINCT ")
         oStringBuilder.Append(" ARQ_Colegiados.Id_Colegiado AS Colegiado, TIPOS_ARQ_Estatus_Colegial.Descripcion AS Estado, ")
         oStringBuilder.Append(" TIPOS_ARQ_Estatus_Laboral.Descripcion AS Situacion, DATOS_ENTIDADES_Entidades.NIF, DATOS_ENTIDADES_Entidades.Observaciones, ")
         oStringBuilder.Append(" ARQ_Colegiados.Fecha_Primera_Alta AS Alta, DATOS_Domicilios.Calle, DATOS_Domicilios.Numero, DATOS_Domicilios.Piso, ")
         oStringBuilder.Append(" TIPOS_Areas_Geograficas_Idiomas.Nombre AS Municipio, TIPOS_Areas_Geograficas_Idiomas_1.Nombre AS Provincia, DATOS_ENTIDADES_Mail.Mail, ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Organismos_1.Nombre AS Delegacion, TIPOS_ARQ_Atributos.Descripcion_Larga, ")
         oStringBuilder.Append(" DATOS_Domicilios.Codigo_Postal AS CodigoPostal, ")
         oStringBuilder.Append(" COALESCE (DATOS_ENTIDADES_Personas.Nombre + ' ' + DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2, ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Organismos_2.Nombre) AS ' NombreyApellido ', VDatos_Entidades_Telefonos_Particulares.Telefono AS TelEstudio, ")
         oStringBuilder.Append(" VDatos_Entidades_Telefonos_Faxes.Telefono AS Fax, VDatos_Entidades_Telefonos_MovilEstudio.Telefono AS EstudioMovil ")
         oStringBuilder.Append(" FROM         TIPOS_Areas_Geograficas_Idiomas INNER JOIN ")
         oStringBuilder.Append(" Tipos_Areas_Geograficas ON TIPOS_Areas_Geograficas_Idiomas.Id_Area = Tipos_Areas_Geograficas.Id_Area INNER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades INNER JOIN ")
         oStringBuilder.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
         oStringBuilder.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ON ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio ON ")
         oStringBuilder.Append(" Tipos_Areas_Geograficas.Id_Area = DATOS_Domicilios.Id_Municipio INNER JOIN ")
         oStringBuilder.Append(" TIPOS_Areas_Geograficas_Idiomas TIPOS_Areas_Geograficas_Idiomas_1 ON ")
         oStringBuilder.Append(" Tipos_Areas_Geograficas.Id_Padre_Area = TIPOS_Areas_Geograficas_Idiomas_1.Id_Area RIGHT OUTER JOIN ")
         oStringBuilder.Append(" TIPOS_ARQ_Estatus_Colegial INNER JOIN ")
         oStringBuilder.Append(" ARQ_Estatus_Colegial ON TIPOS_ARQ_Estatus_Colegial.Id_Estatus_Colegial = ARQ_Estatus_Colegial.Id_Estatus_Colegial RIGHT OUTER JOIN ")
         oStringBuilder.Append(" VDatos_Entidades_Telefonos_Faxes RIGHT OUTER JOIN ")
         oStringBuilder.Append(" ARQ_Colegiados LEFT OUTER JOIN ")
         oStringBuilder.Append(" VDatos_Entidades_Telefonos_MovilEstudio ON ARQ_Colegiados.Id_Entidad = VDatos_Entidades_Telefonos_MovilEstudio.Entidad LEFT OUTER JOIN ")
         oStringBuilder.Append(" VDatos_Entidades_Telefonos_Particulares ON ARQ_Colegiados.Id_Entidad = VDatos_Entidades_Telefonos_Particulares.Entidad ON ")
         oStringBuilder.Append(" VDatos_Entidades_Telefonos_Faxes.Entidad = ARQ_Colegiados.Id_Entidad LEFT OUTER JOIN ")
         oStringBuilder.Append(" TIPOS_ARQ_Estatus_Laboral INNER JOIN ")
         oStringBuilder.Append(" ARQ_Estatus_Laboral ON TIPOS_ARQ_Estatus_Laboral.Id_Estatus_Laboral = ARQ_Estatus_Laboral.Id_Estatus_Laboral ON  ")
         oStringBuilder.Append(" ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Laboral.Id_Colegiado ON ARQ_Estatus_Colegial.Id_Colegiado = ARQ_Colegiados.Id_Colegiado ON ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad LEFT OUTER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_2 ON ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos_2.Id_Entidad LEFT OUTER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Mail INNER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades_Mail ON DATOS_ENTIDADES_Mail.id_Mail = DATOS_ENTIDADES_Entidades_Mail.Id_Mail ON ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Entidades_Mail.Id_Entidad LEFT OUTER JOIN ")
         oStringBuilder.Append(" ARQ_Atributos INNER JOIN ")
         oStringBuilder.Append(" TIPOS_ARQ_Atributos ON ARQ_Atributos.Id_Ambito = TIPOS_ARQ_Atributos.Id_Ambito AND ")
         oStringBuilder.Append(" ARQ_Atributos.Id_Atributo = TIPOS_ARQ_Atributos.Id_Atributo ON ARQ_Colegiados.Id_Colegiado = ARQ_Atributos.Id_Colegiado LEFT OUTER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Colegios_Delegaciones INNER JOIN ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_1 ON  ")
         oStringBuilder.Append(" DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion = DATOS_ENTIDADES_Organismos_1.Id_Entidad ON ")
         oStringBuilder.Append(" ARQ_Colegiados.Id_Ultima_Residencia = DATOS_ENTIDADES_Colegios_Delegaciones.Id_Entidad_Delegacion ")
         ' The conditions match those of dbCmdSelectColegiados one for one: status ids 1, domicile
         ' type 2, attribute ambito 2 and id 7, and the number limit 9000.
         oStringBuilder.Append(" WHERE     (ARQ_Estatus_Colegial.Fecha_Final IS NULL) AND (DATOS_Objetos_Domicilios.Id_Tipo_Domicilio = 2) AND  ")
         oStringBuilder.Append(" (ARQ_Estatus_Laboral.Fecha_Final IS NULL) AND (ARQ_Estatus_Colegial.Id_Estatus_Colegial = 1 OR ")
         oStringBuilder.Append(" ARQ_Estatus_Colegial.Id_Estatus_Colegial IS NULL) AND (ARQ_Estatus_Laboral.Id_Estatus_Laboral = 1) AND (ARQ_Atributos.Id_Ambito = 2) AND  ")
         oStringBuilder.Append(" (ARQ_Atributos.Id_Atributo = 7) AND (TIPOS_ARQ_Estatus_Laboral.Fecha_Final IS NULL)and(ARQ_Colegiados.Id_Colegiado < 9000)")

         dbCmdSelectColegiadosActivos = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectColegiadosActivos Is Nothing Then
            dbCmdSelectColegiadosActivos.Dispose()
            dbCmdSelectColegiadosActivos = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

    ''' <summary>
    ''' Returns a command listing the minutas with Status 'Z' of one colegiado, ordered by minuta
    ''' number. Each row has the minuta number, expediente and document, date, Num_Colexiado_Iva,
    ''' concept, colegiado number, name and NIF, and client name and NIF. It ends with the amount,
    ''' IRPF, IVA and total as text with a comma decimal separator.
    ''' </summary>
    Public Function dbCmdSelectMinutasColegiado(ByVal iIdColegiado As Integer) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(5292)

            ' Expediente code and document id are joined with ' ,'; code E7 and document 3 give
            ' 'E7 ,3'. The colegiado name falls back from organisation to person, the reverse of
            ' the order used by the address builders.
            oStringBuilder.Append("SELECT Minutas.Minuta_Num, Expedientes.Expediente_Codigo+' ,'+convert(varchar,Documentos.Id_Documento) AS Documento, ")
            oStringBuilder.Append("Minutas.Fecha,Facturas_Externas.Num_Colexiado_Iva,Minutas.Concepto,  ARQ_Colegiados.Id_Colegiado AS Colegiado, COALESCE (DATOS_ENTIDADES_Organismos_1.Nombre, ")
            oStringBuilder.Append("DATOS_ENTIDADES_Personas_1.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_1.Apellido2 + ' ' + DATOS_ENTIDADES_Personas_1.Nombre) ")
            oStringBuilder.Append("AS NombreCol, DATOS_ENTIDADES_Entidades_1.NIF AS Nif, COALESCE (DATOS_ENTIDADES_Organismos.Nombre, ")
            oStringBuilder.Append("DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ' ' + DATOS_ENTIDADES_Personas.Nombre) AS Cliente, ")
            ' The three amount columns have no alias, so readers reach them by position. Each is
            ' cast to decimal(12,2) and its point replaced by a comma. Total rounds each part
            ' first, then adds IVA and subtracts IRPF. Example: importe 100, IVA 21, IRPF 15 gives
            ' '100,00', '15,00', '21,00' and Total '106,00'.
            oStringBuilder.Append("DATOS_ENTIDADES_Entidades.NIF AS NifCliente, replace(convert(decimal(12,2),Conceptos_Economicos.Importe),'.',','), replace(convert(decimal(12,2),Conceptos_Economicos.Importe_IRPF),'.',','), replace(convert(decimal(12,2),Conceptos_Economicos.Iva),'.',','), ")
            oStringBuilder.Append("replace(convert(decimal(12,2),Conceptos_Economicos.Importe) + convert(decimal(12,2),Conceptos_Economicos.Iva) - convert(decimal(12,2),Conceptos_Economicos.Importe_IRPF),'.',',') AS Total ")
            oStringBuilder.Append(" ")
            ' The colegiado is reached from the concept's emitting entity,
            ' DATOS_ENTIDADES_Entidades_1 joined on Id_Entidad_Emisora. The client is the entity
            ' recorded on the minuta itself. The expediente and document come through the visado
            ' link of the invoiced concept.
            oStringBuilder.Append(" FROM         ARQ_Colegiados RIGHT OUTER JOIN ")
            oStringBuilder.Append(" Expedientes INNER JOIN ")
            oStringBuilder.Append(" Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente RIGHT OUTER JOIN ")
            oStringBuilder.Append(" Facturas_Externas INNER JOIN ")
            oStringBuilder.Append(" Resumenes_Conceptos_Economicos ON Facturas_Externas.Id_Factura = Resumenes_Conceptos_Economicos.Id_Factura LEFT OUTER JOIN ")
            oStringBuilder.Append(" Conceptos_Economicos_Visado ON Resumenes_Conceptos_Economicos.Id_Concepto = Conceptos_Economicos_Visado.Id_Concepto ON  ")
            oStringBuilder.Append(" Documentos.Id_Documento = Conceptos_Economicos_Visado.Id_Documento AND  ")
            oStringBuilder.Append(" Expedientes.Id_Expediente = Conceptos_Economicos_Visado.Id_Expediente LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos RIGHT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades DATOS_ENTIDADES_Entidades_1 INNER JOIN ")
            oStringBuilder.Append(" Conceptos_Economicos ON DATOS_ENTIDADES_Entidades_1.Id_Entidad = Conceptos_Economicos.Id_Entidad_Emisora LEFT OUTER JOIN ")
            oStringBuilder.Append(" Tipos_Resumenes_Economicos_Estatus INNER JOIN ")
            oStringBuilder.Append(" Minutas ON Tipos_Resumenes_Economicos_Estatus.Id_Estatus = Minutas.Status ON Conceptos_Economicos.id_Concepto = Minutas.Id_Concepto ON ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = Minutas.Id_Entidad ON ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ON  ")
            oStringBuilder.Append(" Conceptos_Economicos_Visado.Id_Concepto = Conceptos_Economicos.id_Concepto LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos DATOS_ENTIDADES_Organismos_1 ON ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades_1.Id_Entidad = DATOS_ENTIDADES_Organismos_1.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Personas DATOS_ENTIDADES_Personas_1 ON  ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades_1.Id_Entidad = DATOS_ENTIDADES_Personas_1.Id_Entidad ON  ")
            oStringBuilder.Append(" ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades_1.Id_Entidad ")
            ' 'Z' is rendered with FromString and the colegiado with FromNumber. arq_colegiados is
            ' reached through the emitting entity, so minutas whose concept was not issued by this
            ' colegiado's entity are excluded.
            oStringBuilder.Append("  WHERE Minutas.Status =" & Database("DBCentral").QueryLiteral.FromString("Z"))
            oStringBuilder.Append(" and arq_colegiados.id_colegiado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            oStringBuilder.Append(" order by Minutas.Minuta_Num")

            dbCmdSelectMinutasColegiado = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectMinutasColegiado Is Nothing Then
                dbCmdSelectMinutasColegiado.Dispose()
                dbCmdSelectMinutasColegiado = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Returns a command listing active colegiados of one delegation, matched by codigo_delegacion,
    ''' ordered by number. Each row has the name, NIF, a one-line address, postal code,
    ''' municipality, province, statuses, observations, first registration date, delegation name,
    ''' attribute description, phones, mail and the delegation code.
    ''' </summary>
    Public Function dbCmdSelectColegiadosActivosDelegacionOld(ByVal sDelegacionCod As String) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(5848)

            oStringBuilder.Append("SELECT DISTINCT arq_colegiados.id_colegiado AS ")
            oStringBuilder.Append("COLEGIADO , coalesce ( datos_entidades_personas.nombre ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            oStringBuilder.Append(", datos_entidades_organismos_2.nombre ) AS ' ")
            oStringBuilder.Append("NOMBREYAPELLIDO ' , datos_entidades_entidades.nif , ")
            ' The address joins street, number and floor with single spaces, and a missing number
            ' or floor becomes an empty string. Street 'S' with no number and floor 2 gives 'S  2'
            ' with two spaces.
            oStringBuilder.Append("datos_domicilios.calle + ' ' + isnull ( datos_domicilios.numero ")
            oStringBuilder.Append(", '' ) + ' ' + isnull ( datos_domicilios.piso , '' ) AS direccion ")
            oStringBuilder.Append(", datos_domicilios.codigo_postal , tipos_areas_geograficas_idiomas.nombre ")
            oStringBuilder.Append("AS municipio , tipos_areas_geograficas_idiomas_1.nombre ")
            oStringBuilder.Append("AS provincia , tipos_arq_estatus_colegial.descripcion AS estado , ")
            oStringBuilder.Append("tipos_arq_estatus_laboral.descripcion AS situacion ")
            oStringBuilder.Append(", datos_entidades_entidades.observaciones , arq_colegiados.fecha_primera_alta ")
            oStringBuilder.Append("AS fechaalta , datos_entidades_organismos_1.nombre AS delegacion , ")
            oStringBuilder.Append("tipos_arq_atributos.descripcion_larga , vdatos_entidades_telefonos_particulares.telefono ")
            oStringBuilder.Append(", vdatos_entidades_telefonos_faxes.telefono AS fax , ")
            oStringBuilder.Append("vdatos_entidades_telefonos_movilestudio.telefono AS movilestudio ")
            oStringBuilder.Append(", datos_entidades_mail.mail , datos_entidades_colegios_delegaciones.codigo_delegacion ")
            ' Mail enters through an inner chain of tipos_mail, entidades_mail and mail that is
            ' right-joined to arq_colegiados. The WHERE clause then accepts mail types 1, 5 or
            ' none, so a colegiado whose only mail is of another type is dropped rather than shown
            ' without mail.
            oStringBuilder.Append("FROM vdatos_entidades_telefonos_particulares right OUTER JOIN ")
            oStringBuilder.Append("tipos_mail ")
            oStringBuilder.Append("INNER JOIN datos_entidades_entidades_mail ")
            oStringBuilder.Append("INNER JOIN datos_entidades_mail ON datos_entidades_entidades_mail.id_mail ")
            oStringBuilder.Append("= datos_entidades_mail.id_mail ON tipos_mail.id_tipo_mail ")
            oStringBuilder.Append("= datos_entidades_entidades_mail.id_tipo_mail right OUTER JOIN ")
            oStringBuilder.Append("arq_colegiados ")
            ' The delegation, colegial status and laboral status tables are inner joins. A
            ' colegiado therefore needs a delegation matching id_ultima_residencia plus status
            ' rows of both kinds to appear at all.
            oStringBuilder.Append("INNER JOIN datos_entidades_colegios_delegaciones ")
            oStringBuilder.Append("ON arq_colegiados.id_ultima_residencia = datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
            oStringBuilder.Append("INNER JOIN datos_entidades_organismos datos_entidades_organismos_1 ")
            oStringBuilder.Append("ON datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
            oStringBuilder.Append("= datos_entidades_organismos_1.id_entidad ")
            oStringBuilder.Append("INNER JOIN tipos_arq_estatus_colegial ")
            oStringBuilder.Append("INNER JOIN arq_estatus_colegial ON tipos_arq_estatus_colegial.id_estatus_colegial ")
            oStringBuilder.Append("= arq_estatus_colegial.id_estatus_colegial ON ")
            oStringBuilder.Append("arq_colegiados.id_colegiado = arq_estatus_colegial.id_colegiado ")
            oStringBuilder.Append("INNER JOIN tipos_arq_estatus_laboral ")
            oStringBuilder.Append("INNER JOIN arq_estatus_laboral ON tipos_arq_estatus_laboral.id_estatus_laboral ")
            oStringBuilder.Append("= arq_estatus_laboral.id_estatus_laboral ON arq_colegiados.id_colegiado ")
            oStringBuilder.Append("= arq_estatus_laboral.id_colegiado ON datos_entidades_entidades_mail.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN vdatos_entidades_telefonos_movilestudio ")
            oStringBuilder.Append("ON arq_colegiados.id_entidad = vdatos_entidades_telefonos_movilestudio.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN vdatos_entidades_telefonos_faxes ")
            oStringBuilder.Append("ON arq_colegiados.id_entidad = vdatos_entidades_telefonos_faxes.id_entidad ")
            oStringBuilder.Append("ON vdatos_entidades_telefonos_particulares.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN tipos_arq_atributos ")
            oStringBuilder.Append("INNER JOIN arq_atributos ON tipos_arq_atributos.id_ambito ")
            oStringBuilder.Append("= arq_atributos.id_ambito AND tipos_arq_atributos.id_atributo = arq_atributos.id_atributo ")
            oStringBuilder.Append("ON arq_colegiados.id_colegiado = arq_atributos.id_colegiado ")
            ' The address tables form an inner chain right-joined to datos_entidades_entidades.
            ' Together with the WHERE tests on datos_objetos_domicilios, only entities with an
            ' open type 2 address remain.
            oStringBuilder.Append("LEFT OUTER JOIN tipos_areas_geograficas_idiomas ")
            oStringBuilder.Append("INNER JOIN tipos_areas_geograficas ")
            oStringBuilder.Append("INNER JOIN datos_objetos_domicilios ")
            oStringBuilder.Append("INNER JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio ")
            oStringBuilder.Append("= datos_domicilios.id_domicilio ON tipos_areas_geograficas.id_area ")
            oStringBuilder.Append("= datos_domicilios.id_municipio ON tipos_areas_geograficas_idiomas.id_area ")
            oStringBuilder.Append("= tipos_areas_geograficas.id_area ")
            oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas tipos_areas_geograficas_idiomas_1 ")
            oStringBuilder.Append("ON tipos_areas_geograficas.id_padre_area = tipos_areas_geograficas_idiomas_1.id_area ")
            oStringBuilder.Append("RIGHT OUTER JOIN datos_entidades_entidades ON datos_objetos_domicilios.id_objeto_con_domicilio ")
            oStringBuilder.Append("= datos_entidades_entidades.id_entidad ON arq_colegiados.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_2 ")
            oStringBuilder.Append("ON datos_entidades_entidades.id_entidad = datos_entidades_organismos_2.id_entidad ")
            ' The fixed filters require open colegial and laboral status rows with id 1 whose type
            ' rows have no Fecha_Final, attribute ambito 6 and id 7, and an open type 2 address.
            ' The delegation code is compared as a string literal produced by FromString.
            oStringBuilder.Append("WHERE ( arq_estatus_laboral.fecha_final IS NULL ) AND ( arq_estatus_colegial.fecha_final ")
            oStringBuilder.Append("IS NULL ) AND ( arq_estatus_laboral.id_estatus_laboral = 1 ) ")
            oStringBuilder.Append("AND ( arq_estatus_colegial.id_estatus_colegial = ")
            oStringBuilder.Append("1 ) AND ( tipos_arq_estatus_colegial.fecha_final IS NULL ) AND ")
            oStringBuilder.Append("( tipos_arq_estatus_laboral.fecha_final IS NULL ) ")
            oStringBuilder.Append("AND ( datos_objetos_domicilios.id_tipo_domicilio = 2 ) AND ( arq_atributos.id_ambito ")
            oStringBuilder.Append("= 6 ) AND ( arq_atributos.id_atributo = 7 ")
            oStringBuilder.Append(") AND ( tipos_mail.id_tipo_mail = 1 OR tipos_mail.id_tipo_mail ")
            oStringBuilder.Append("= 5 OR tipos_mail.id_tipo_mail IS NULL ) AND ")
            oStringBuilder.Append("( datos_objetos_domicilios.fecha_final IS NULL ) AND ")
            oStringBuilder.Append(" datos_entidades_colegios_delegaciones.codigo_delegacion = " & Database("DBCentral").QueryLiteral.FromString(sDelegacionCod))
            oStringBuilder.Append("ORDER BY arq_colegiados.id_colegiado ")

            dbCmdSelectColegiadosActivosDelegacionOld = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If dbCmdSelectColegiadosActivosDelegacionOld IsNot Nothing Then
                dbCmdSelectColegiadosActivosDelegacionOld.Dispose()
                dbCmdSelectColegiadosActivosDelegacionOld = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function


   ''' <summary>
   ''' Returns the same population as dbCmdSelectColegiadosActivosDelegacionOld, using the same
   ''' joins and filters. It selects fewer columns, writes the name as 'apellido1 apellido2,
   ''' nombre', and sorts by that name instead of by number.
   ''' </summary>
   Public Function dbCmdSelectColegiadosActivosDelegacion(ByVal sCodigoDelegacion As String) As System.Data.IDbCommand

      Try

         Dim oStringBuilder As New System.Text.StringBuilder(5614)

         oStringBuilder.Append("SELECT DISTINCT arq_colegiados.id_colegiado AS ")
         oStringBuilder.Append("COLEGIADO , coalesce (  ")
         ' Example: apellido1 'A', apellido2 'B' and nombre 'N' give 'A B, N'. If any part is
         ' null, the organisation name is used instead.
         oStringBuilder.Append("datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2+', '+datos_entidades_personas.nombre ")
         oStringBuilder.Append(", datos_entidades_organismos_2.nombre ) AS ' ")
         ' The alias ' NOMBRE ' keeps its surrounding spaces, and the delegation column is named
         ' [del.] including the period; consumers reading these columns by name must use those
         ' exact names.
         oStringBuilder.Append("NOMBRE ' , datos_entidades_entidades.nif AS nif , ")
         oStringBuilder.Append("datos_domicilios.calle + ' ' + isnull ( datos_domicilios.numero ")
         oStringBuilder.Append(", '' ) + ' ' + isnull ( datos_domicilios.piso , '' ) AS direccion ")
         oStringBuilder.Append(", datos_domicilios.codigo_postal AS cp , tipos_areas_geograficas_idiomas.nombre ")
         oStringBuilder.Append("AS municipio , tipos_areas_geograficas_idiomas_1.nombre ")
         oStringBuilder.Append("AS provincia , tipos_arq_estatus_colegial.descripcion AS estado , ")
         oStringBuilder.Append("arq_colegiados.fecha_primera_alta AS fechaalta , ")
         oStringBuilder.Append("datos_entidades_organismos_1.nombre AS [del.] , ")
         oStringBuilder.Append("vdatos_entidades_telefonos_particulares.telefono , vdatos_entidades_telefonos_faxes.telefono ")
         oStringBuilder.Append("AS fax , vdatos_entidades_telefonos_movilestudio.telefono ")
         oStringBuilder.Append("AS movilestudio , datos_entidades_mail.mail ")
         oStringBuilder.Append("FROM vdatos_entidades_telefonos_particulares right OUTER JOIN ")
         oStringBuilder.Append("tipos_mail ")
         oStringBuilder.Append("INNER JOIN datos_entidades_entidades_mail ")
         oStringBuilder.Append("INNER JOIN datos_entidades_mail ON datos_entidades_entidades_mail.id_mail ")
         oStringBuilder.Append("= datos_entidades_mail.id_mail ON tipos_mail.id_tipo_mail ")
         oStringBuilder.Append("= datos_entidades_entidades_mail.id_tipo_mail right OUTER JOIN ")
         oStringBuilder.Append("arq_colegiados ")
         oStringBuilder.Append("INNER JOIN datos_entidades_colegios_delegaciones ")
         oStringBuilder.Append("ON arq_colegiados.id_ultima_residencia = datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
         oStringBuilder.Append("INNER JOIN datos_entidades_organismos datos_entidades_organismos_1 ")
         oStringBuilder.Append("ON datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
         oStringBuilder.Append("= datos_entidades_organismos_1.id_entidad ")
         oStringBuilder.Append("INNER JOIN tipos_arq_estatus_colegial ")
         oStringBuilder.Append("INNER JOIN arq_estatus_colegial ON tipos_arq_estatus_colegial.id_estatus_colegial ")
         oStringBuilder.Append("= arq_estatus_colegial.id_estatus_colegial ON ")
         oStringBuilder.Append("arq_colegiados.id_colegiado = arq_estatus_colegial.id_colegiado ")
         oStringBuilder.Append("INNER JOIN tipos_arq_estatus_laboral ")
         oStringBuilder.Append("INNER JOIN arq_estatus_laboral ON tipos_arq_estatus_laboral.id_estatus_laboral ")
         oStringBuilder.Append("= arq_estatus_laboral.id_estatus_laboral ON arq_colegiados.id_colegiado ")
         oStringBuilder.Append("= arq_estatus_laboral.id_colegiado ON datos_entidades_entidades_mail.id_entidad ")
         oStringBuilder.Append("= arq_colegiados.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN vdatos_entidades_telefonos_movilestudio ")
         oStringBuilder.Append("ON arq_colegiados.id_entidad = vdatos_entidades_telefonos_movilestudio.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN vdatos_entidades_telefonos_faxes ")
         oStringBuilder.Append("ON arq_colegiados.id_entidad = vdatos_entidades_telefonos_faxes.id_entidad ")
         oStringBuilder.Append("ON vdatos_entidades_telefonos_particulares.id_entidad ")
         oStringBuilder.Append("= arq_colegiados.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN tipos_arq_atributos ")
         oStringBuilder.Append("INNER JOIN arq_atributos ON tipos_arq_atributos.id_ambito ")
         oStringBuilder.Append("= arq_atributos.id_ambito AND tipos_arq_atributos.id_atributo = arq_atributos.id_atributo ")
         oStringBuilder.Append("ON arq_colegiados.id_colegiado = arq_atributos.id_colegiado ")
         oStringBuilder.Append("LEFT OUTER JOIN tipos_areas_geograficas_idiomas ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas ")
         oStringBuilder.Append("INNER JOIN datos_objetos_domicilios ")
         oStringBuilder.Append("INNER JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio ")
         oStringBuilder.Append("= datos_domicilios.id_domicilio ON tipos_areas_geograficas.id_area ")
         oStringBuilder.Append("= datos_domicilios.id_municipio ON tipos_areas_geograficas_idiomas.id_area ")
         oStringBuilder.Append("= tipos_areas_geograficas.id_area ")
         oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas tipos_areas_geograficas_idiomas_1 ")
         oStringBuilder.Append("ON tipos_areas_geograficas.id_padre_area = tipos_areas_geograficas_idiomas_1.id_area ")
         oStringBuilder.Append("RIGHT OUTER JOIN datos_entidades_entidades ON datos_objetos_domicilios.id_objeto_con_domicilio ")
         oStringBuilder.Append("= datos_entidades_entidades.id_entidad ON arq_colegiados.id_entidad ")
         oStringBuilder.Append("= datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
         oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_2 ")
         oStringBuilder.Append("ON datos_entidades_entidades.id_entidad = datos_entidades_organismos_2.id_entidad ")
         oStringBuilder.Append("WHERE ( arq_estatus_laboral.fecha_final IS NULL ) AND ( arq_estatus_colegial.fecha_final ")
         oStringBuilder.Append("IS NULL ) AND ( arq_estatus_laboral.id_estatus_laboral = 1 ) ")
         oStringBuilder.Append("AND ( arq_estatus_colegial.id_estatus_colegial = ")
         oStringBuilder.Append("1 ) AND ( tipos_arq_estatus_colegial.fecha_final IS NULL ) AND ")
         oStringBuilder.Append("( tipos_arq_estatus_laboral.fecha_final IS NULL ) ")
         oStringBuilder.Append("AND ( datos_objetos_domicilios.id_tipo_domicilio = 2 ) AND ( arq_atributos.id_ambito ")
         oStringBuilder.Append("= 6 ) AND ( arq_atributos.id_atributo = 7 ")
         oStringBuilder.Append(") AND ( tipos_mail.id_tipo_mail = 1 OR tipos_mail.id_tipo_mail ")
         oStringBuilder.Append("= 5 OR tipos_mail.id_tipo_mail IS NULL ) AND ")
         oStringBuilder.Append("( datos_objetos_domicilios.fecha_final IS NULL ) AND  ")
         ' The delegation condition sits in its own parentheses, closed on the next append. The
         ' trailing spaces there only pad the text before ORDER BY.
         oStringBuilder.Append("    ( datos_entidades_colegios_delegaciones.codigo_delegacion = " & Database("DBCentral").QueryLiteral.FromString(sCodigoDelegacion))
         oStringBuilder.Append(" )                        ")
         ' ORDER BY repeats the coalesce expression rather than the alias. The sort therefore
         ' follows the same fallback from person name to organisation name as the selected column.
         oStringBuilder.Append(" order by coalesce(datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2+', '+datos_entidades_personas.nombre ")
         oStringBuilder.Append(", datos_entidades_organismos_2.nombre ) ")

         dbCmdSelectColegiadosActivosDelegacion = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If dbCmdSelectColegiadosActivosDelegacion IsNot Nothing Then
            dbCmdSelectColegiadosActivosDelegacion.Dispose()
            dbCmdSelectColegiadosActivosDelegacion = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try

   End Function

    ''' <summary>
    ''' Returns a command listing economic concepts addressed to one colegiado, issued by entity 0,
    ''' with estatus_concepto 'Z' or 'T', optionally limited by date and sorted by date. The columns
    ''' are expediente and document, date, description, colegiado number, name, amount, IRPF, IVA
    ''' and total. None has an alias, so readers use positions.
    ''' </summary>
    Public Function dbCmdSelectConceptosColegiado( _
         ByVal iIdColegiado As Integer _
         , ByVal dtFechadesde As Date _
         , ByVal dtFechahasta As Date _
      ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(2116)
            ' Expediente code and document id are joined with ', '. When the concept has no visado
            ' row, both are null and so is the joined value.
            oStringBuilder.Append("SELECT expedientes.expediente_codigo +', '+ convert(varchar,conceptos_economicos_visado.id_documento) ")
            oStringBuilder.Append(", conceptos_economicos.fecha,conceptos_economicos.descripcion,arq_colegiados.id_colegiado ")
            oStringBuilder.Append(", coalesce ( datos_entidades_personas.apellido2 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.nombre ")
            oStringBuilder.Append(", datos_entidades_organismos.nombre ) , replace(convert(decimal(12,2),conceptos_economicos.importe),'.',',') ")
            oStringBuilder.Append(", replace(convert(decimal(12,2),conceptos_economicos.importe_irpf),'.',',') , replace(convert(decimal(12,2),conceptos_economicos.iva),'.',',') , ")
            ' The total rounds each part to two decimals before adding IVA and subtracting IRPF,
            ' then swaps the point for a comma. Importe 50, IVA 10.5 and IRPF 0 give '60,50'.
            oStringBuilder.Append("replace(convert(decimal(12,2),conceptos_economicos.importe) + convert(decimal(12,2),conceptos_economicos.iva) ")
            oStringBuilder.Append("- convert(decimal(12,2),conceptos_economicos.importe_irpf),'.',',')  ")
            oStringBuilder.Append("FROM datos_entidades_personas right OUTER JOIN ")
            oStringBuilder.Append("datos_entidades_entidades ")
            oStringBuilder.Append("LEFT OUTER JOIN arq_colegiados ON datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("= datos_entidades_organismos.id_entidad ON datos_entidades_personas.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades.id_entidad right OUTER JOIN ")
            oStringBuilder.Append("conceptos_economicos ON datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("= conceptos_economicos.id_entidad_destino ")
            oStringBuilder.Append("LEFT OUTER JOIN expedientes right OUTER JOIN ")
            oStringBuilder.Append("conceptos_economicos_visado ON expedientes.id_expediente ")
            oStringBuilder.Append("= conceptos_economicos_visado.id_expediente ON ")
            oStringBuilder.Append("conceptos_economicos.id_concepto = conceptos_economicos_visado.id_concepto ")
            ' The two status tests are enclosed in parentheses closed on the next append, so they
            ' bind together inside the AND with the emitter test. Without them AND would take
            ' precedence, and 'T' rows from any emitter would pass.
            oStringBuilder.Append("WHERE conceptos_economicos.id_entidad_emisora = 0 " & " AND " & " ( conceptos_economicos.estatus_concepto" & "=" & Database("DBCentral").QueryLiteral.FromString("Z"))
            oStringBuilder.Append(" OR conceptos_economicos.estatus_concepto" & "=" & Database("DBCentral").QueryLiteral.FromString("T") & ")")

            ' A Date left at Nothing equals Date.MinValue in Visual Basic, so passing Nothing, or
            ' a never-assigned date, omits that bound. Both bounds are inclusive. Example: a start
            ' date with the end left at Nothing produces only a lower bound on fecha.
            If dtFechadesde <> Nothing Then oStringBuilder.Append("  AND conceptos_economicos.fecha >= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechadesde))
            If dtFechahasta <> Nothing Then oStringBuilder.Append(" AND  conceptos_economicos.fecha <=" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechahasta))
            ' arq_colegiados is left-joined, so a concept whose destination is not a colegiado has
            ' null there and fails this equality. Only concepts addressed to this colegiado
            ' remain.
            oStringBuilder.Append(" AND  arq_colegiados.id_colegiado =" & Database("DBCentral").QueryLiteral.FromNumber(iIdColegiado))
            oStringBuilder.Append(" ORDER BY  conceptos_economicos.fecha ")

            dbCmdSelectConceptosColegiado = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectConceptosColegiado Is Nothing Then
                dbCmdSelectConceptosColegiado.Dispose()
                dbCmdSelectConceptosColegiado = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try


    End Function

    ''' <summary>
    ''' Returns a command listing documents handled by one delegation, found through
    ''' id_delegacion_tramite and codigo_delegacion, whose entry and visado dates fall in the given
    ''' range. Rows are ordered by colegiado number. Each row has the expediente, document,
    ''' colegiado and encargante names, NIFs and percentages, the entry and visado dates, visado
    ''' type, site address, municipality and colegiado number.
    ''' </summary>
    Public Function dbCmdSelectDocumentosdeEntrada( _
    ByVal sCodigoDel As String _
    , ByVal dtFechaDesde As Date _
    , ByVal dtFechaHasta As Date _
 ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(5100)

            oStringBuilder.Append("SELECT DISTINCT expedientes.expediente_codigo AS ")
            oStringBuilder.Append("EXP , expedientes.titulo AS titulo , CONVERT ( varchar , documentos.id_documento ")
            oStringBuilder.Append(") + ' ' + documentos.titulo AS documento , ")
            oStringBuilder.Append("coalesce ( datos_entidades_personas_1.apellido1 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas_1.apellido2 + ' ' + datos_entidades_personas_1.nombre ")
            oStringBuilder.Append(", datos_entidades_organismos_1.nombre ) AS nombrecolegiado ")
            oStringBuilder.Append(", datos_entidades_entidades_1.nif , documentos_colegiados.porcentaje ")
            ' Square brackets let the aliases [%col] and [%enc] contain the percent sign, which a
            ' bare SQL identifier cannot.
            oStringBuilder.Append("AS [%col] , coalesce ( datos_entidades_personas_2.apellido1 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas_2.apellido2 + ' ' + datos_entidades_personas_2.nombre ")
            oStringBuilder.Append(", datos_entidades_organismos_1.nombre ) AS nombreencargante ")
            oStringBuilder.Append(", datos_entidades_entidades_2.nif AS nifenc , ")
            oStringBuilder.Append("documentos_encargantes.porcentaje AS [%enc] , documentos.fecha_entrada ")
            oStringBuilder.Append("AS fechaentrada , documentos.fecha_visado AS fechavisado , ")
            oStringBuilder.Append("tipos_documentos_visadotramite.descripcion AS tipovisado ")
            oStringBuilder.Append(", datos_domicilios.calle + ' ' + CONVERT ( varchar , datos_domicilios.numero ")
            oStringBuilder.Append(") + ' ' + CONVERT ( varchar , datos_domicilios.piso ")
            oStringBuilder.Append(") AS direccion , tipos_areas_geograficas_idiomas.nombre AS municipio ")
            oStringBuilder.Append(", arq_colegiados.id_colegiado ")
            oStringBuilder.Append("FROM datos_entidades_organismos datos_entidades_organismos_1 ")
            oStringBuilder.Append("INNER JOIN documentos ")
            oStringBuilder.Append("INNER JOIN tipos_documentos_visadotramite ON documentos.id_visado_tramite ")
            oStringBuilder.Append("= tipos_documentos_visadotramite.id_visado_tramite ")
            oStringBuilder.Append("INNER JOIN datos_entidades_colegios_delegaciones ")
            oStringBuilder.Append("ON documentos.id_delegacion_tramite = datos_entidades_colegios_delegaciones.id_entidad_delegacion ")
            oStringBuilder.Append("ON datos_entidades_organismos_1.id_entidad = ")
            oStringBuilder.Append("DATOS_ENTIDADES_COLEGIOS_DELEGACIONES.ID_ENTIDAD_DELEGACION ")
            oStringBuilder.Append("LEFT OUTER JOIN documentos_fases_edificacion ON ")
            oStringBuilder.Append("DOCUMENTOS.ID_EXPEDIENTE = documentos_fases_edificacion.id_expediente ")
            oStringBuilder.Append("AND documentos.id_documento = documentos_fases_edificacion.id_documento ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_entidades datos_entidades_entidades_1 ")
            oStringBuilder.Append("LEFT OUTER JOIN arq_colegiados ON datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas datos_entidades_personas_1 ")
            oStringBuilder.Append("ON datos_entidades_entidades_1.id_entidad = datos_entidades_personas_1.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas datos_entidades_personas_2 ")
            ' Colegiado and encargante data hang off each document through documentos_colegiados
            ' and documentos_encargantes, inner-joined to each other on expediente and document. A
            ' document yields one row per colegiado and encargante pair. DISTINCT removes only
            ' rows identical in every column.
            oStringBuilder.Append("RIGHT OUTER JOIN encargantes right OUTER JOIN ")
            oStringBuilder.Append("datos_entidades_entidades datos_entidades_entidades_2 ")
            oStringBuilder.Append("ON encargantes.id_encargante = datos_entidades_entidades_2.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_2 ")
            oStringBuilder.Append("ON datos_entidades_entidades_2.id_entidad = datos_entidades_organismos_2.id_entidad ")
            oStringBuilder.Append("ON datos_entidades_personas_2.id_entidad = datos_entidades_entidades_2.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN documentos_colegiados ")
            oStringBuilder.Append("INNER JOIN documentos_encargantes ON documentos_colegiados.id_expediente ")
            oStringBuilder.Append("= documentos_encargantes.id_expediente AND documentos_colegiados.id_documento ")
            oStringBuilder.Append("= documentos_encargantes.id_documento ON encargantes.id_encargante ")
            oStringBuilder.Append("= documentos_encargantes.id_encargante ON arq_colegiados.id_colegiado ")
            oStringBuilder.Append("= documentos_colegiados.id_colegiado ON documentos.id_expediente ")
            oStringBuilder.Append("= documentos_colegiados.id_expediente AND documentos.id_documento ")
            oStringBuilder.Append("= documentos_colegiados.id_documento right OUTER JOIN ")
            oStringBuilder.Append("expedientes ")
            ' The site address comes from datos_objetos_domicilios keyed by the expediente id,
            ' through inner joins to the municipality names. Those names are filtered to language
            ' 1 below, so each document row carries the municipality name in that language.
            oStringBuilder.Append("INNER JOIN datos_objetos_domicilios ON expedientes.id_expediente ")
            oStringBuilder.Append("= datos_objetos_domicilios.id_objeto_con_domicilio ")
            oStringBuilder.Append("INNER JOIN datos_domicilios ON datos_objetos_domicilios.id_domicilio ")
            oStringBuilder.Append("= datos_domicilios.id_domicilio ")
            oStringBuilder.Append("INNER JOIN tipos_areas_geograficas ON datos_domicilios.id_municipio ")
            oStringBuilder.Append("= tipos_areas_geograficas.id_area ")
            oStringBuilder.Append("INNER JOIN tipos_areas_geograficas_idiomas ON tipos_areas_geograficas.id_area ")
            oStringBuilder.Append("= tipos_areas_geograficas_idiomas.id_area ON ")
            oStringBuilder.Append("DOCUMENTOS.ID_EXPEDIENTE = expedientes.id_expediente ")
            ' Requiring a colegiado number drops the documents that the outer joins kept without
            ' any colegiado attached.
            oStringBuilder.Append("WHERE  arq_colegiados.id_colegiado IS NOT NULL  ")

            oStringBuilder.Append(" AND tipos_areas_geograficas_idiomas.id_idioma =  " & Database("DBCentral").QueryLiteral.FromNumber(1))
            ' The two dates bound different columns. Entry must be on or after dtFechaDesde and
            ' visado on or before dtFechaHasta, so a document with no fecha_visado fails the upper
            ' test and is excluded.
            oStringBuilder.Append(" AND documentos.fecha_entrada >= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaDesde))
            oStringBuilder.Append("AND documentos.fecha_visado <= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaHasta))
            oStringBuilder.Append(" AND datos_entidades_colegios_delegaciones.codigo_delegacion = " & Database("DBCentral").QueryLiteral.FromString(sCodigoDel))
            oStringBuilder.Append("ORDER BY arq_colegiados.id_colegiado ")

            dbCmdSelectDocumentosdeEntrada = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectDocumentosdeEntrada Is Nothing Then
                dbCmdSelectDocumentosdeEntrada.Dispose()
                dbCmdSelectDocumentosdeEntrada = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try


    End Function

   ''' <summary>
   ''' Returns a command that lists collections recorded for one delegation between two dates,
   ''' inclusive, for summaries with estatus_resumen 'Z', ordered by collection date and expediente
   ''' code. Each row splits the collected concept into columns by concept type. Amounts are
   ''' returned as text with a comma decimal separator.
   ''' </summary>
   Public Function dbCmdSelectDiarioDeCobros( _
    ByVal iIdDelegacion As Integer _
   , ByVal dtFechaInicial As Date _
   , ByVal dtFechaFinal As Date _
) As System.Data.IDbCommand

      Try


         Dim oStringBuilder As New System.Text.StringBuilder(5523)
         ' Style 103 of CONVERT formats the collection date as dd/mm/yyyy text. The liquidation
         ' number comes from the first of the tortafen liquidation or external summary that
         ' exists.
         oStringBuilder.Append("SELECT CONVERT ( varchar , cobros_pagos.fecha , 103 ) AS fechacobro ")
         oStringBuilder.Append(", isnull ( minutas.minuta_num , '' ) AS minuta , coalesce ( resumenes_tortafen_liquidaciones.liquidacion_num ")
         oStringBuilder.Append(", resumenes_externos.resumen_num ) AS nrodeliq ")
         oStringBuilder.Append(", expedientes.expediente_codigo AS exp , conceptos_economicos_visado.id_documento ")
         ' The alias = expression form names the column colegiado. When the concept type's
         ' identificador is 5, the number comes from the colegiado behind the issuing entity
         ' (arq_colegiados_2). Otherwise it comes from the colegiado behind the destination entity
         ' (arq_colegiados_1). A destination that is not a colegiado leaves it null.
         oStringBuilder.Append("AS doc ,                     colegiado = case tipos_conceptos_economicos.identificador ")
         oStringBuilder.Append("WHEN 5 THEN arq_colegiados_2.id_colegiado ELSE arq_colegiados_1.id_colegiado ")
         oStringBuilder.Append("END , coalesce ( datos_entidades_personas.apellido1 ")
         oStringBuilder.Append("+ ' ' + datos_entidades_personas.apellido2 + ' ' + datos_entidades_personas.nombre ")
         oStringBuilder.Append(", datos_entidades_organismos.nombre ) AS cobradoa ")
         oStringBuilder.Append(", datos_entidades_entidades_1.nif , conceptos_economicos.descripcion ")
         ' Importe, IRPF and IVA are each rounded to two decimals and given a comma separator. The
         ' total is importe plus IVA minus IRPF, computed before rounding: importe 100, IVA 21 and
         ' IRPF 15 give '106,00'.
         oStringBuilder.Append(", replace ( CONVERT ( decimal ( 12 , 2 ) , ")
         oStringBuilder.Append("CONCEPTOS_ECONOMICOS.IMPORTE ) , '.' , ',' ) AS importe , replace ")
         oStringBuilder.Append("( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe_irpf ")
         oStringBuilder.Append(") , '.' , ',' ) AS irpf , replace ( CONVERT ( decimal ( 12 , 2 ")
         oStringBuilder.Append(") , conceptos_economicos.iva ) , '.' , ',' ) AS iva , ")
         oStringBuilder.Append("replace ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ")
         oStringBuilder.Append("+ conceptos_economicos.iva - conceptos_economicos.importe_irpf ) , '.' ")
         oStringBuilder.Append(", ',' ) AS total , cobros_pagos.cuenta AS ")
         ' The same total is placed in exactly one of dtosede, dtodel or minuta according to
         ' identificador: 1 or 3 go to dtosede, 2 or 4 to dtodel, 5 to minuta. A CASE without ELSE
         ' yields NULL, so the other two columns stay null. Example: identificador 3 with total
         ' 60.50 gives dtosede '60,50', dtodel and minuta NULL.
         oStringBuilder.Append("CANAL , cobros_pagos.id_cobro_pago AS nrodecobro , dtosede ")
         oStringBuilder.Append("= case  ")
         oStringBuilder.Append(" WHEN (tipos_conceptos_economicos.identificador=" & 1 & " or tipos_conceptos_economicos.identificador=" & 3 & ") ")
         oStringBuilder.Append(" THEN replace (CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe + conceptos_economicos.iva ")
         oStringBuilder.Append("- conceptos_economicos.importe_irpf ) , '.' , ',' ) end ,                   ")
         oStringBuilder.Append("dtodel = case  ")
         oStringBuilder.Append(" WHEN (tipos_conceptos_economicos.identificador=" & 2 & " or tipos_conceptos_economicos.identificador=" & 4 & ") ")
         oStringBuilder.Append(" THEN  REPLACE ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ")
         oStringBuilder.Append("+ conceptos_economicos.iva - conceptos_economicos.importe_irpf ) , '.' ")
         oStringBuilder.Append(", ',' ) end ,                                minuta = case tipos_conceptos_economicos.identificador ")
         oStringBuilder.Append("WHEN " & 5 & " THEN replace ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ")
         oStringBuilder.Append("+ conceptos_economicos.iva - conceptos_economicos.importe_irpf ) , '.', ',' ) end , ")
         ' For identificador 6 asemas receives the bare importe, without IVA or IRPF. Other types
         ' leave asemas null.
         oStringBuilder.Append(" asemas = case tipos_conceptos_economicos.identificador ")
         oStringBuilder.Append("WHEN " & 6 & " THEN replace ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ")
         oStringBuilder.Append(") , '.' , ',' ) end ,                                       tipos_conceptos_economicos.descripcion ")
         oStringBuilder.Append("AS tipoconcepto , conceptos_economicos.estatus_concepto ")
         oStringBuilder.Append(", resumenes_economicos.estatus_resumen ,                                    importe_cobrado ")
         ' importe_cobrado is an empty string when the summary status is 'T'. For any other status
         ' it is the importe of the collection record itself, which can differ from the concept
         ' total.
         oStringBuilder.Append("= case resumenes_economicos.estatus_resumen WHEN 'T' THEN '' ELSE replace ")
         oStringBuilder.Append("( CONVERT ( decimal ( 12 , 2 ) , cobros_pagos.importe ) , '.' , ")
         oStringBuilder.Append("',' ) end,     ")
         ' IVA is reported separately, using the same grouping as the totals: identificador 1 or 3
         ' fill ivadtosede and 2 or 4 fill ivadtodel.
         oStringBuilder.Append("ivadtosede = case WHEN tipos_conceptos_economicos.identificador ")
         oStringBuilder.Append("IN ( " & 1 & " ," & 3 & " ) THEN replace ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.iva ")
         oStringBuilder.Append(") , '.' , ',' ) end , ")
         oStringBuilder.Append("ivadtodel = case WHEN tipos_conceptos_economicos.identificador ")
         oStringBuilder.Append("IN ( " & 2 & " ," & 4 & " ) THEN replace ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.iva ")
         oStringBuilder.Append(") , '.' , ',' ) end ")
         ' Entity, colegiado and collection data are attached through nested outer joins with
         ' conceptos_economicos as the preserved table. Summaries reach the concept through
         ' resumenes_conceptos_economicos, and their collections through resumenes_cobros_pagos.
         ' That join also requires the collection's summary to equal the concept's summary.
         oStringBuilder.Append("FROM arq_colegiados arq_colegiados_2 right OUTER JOIN ")
         oStringBuilder.Append("datos_entidades_organismos right OUTER JOIN ")
         oStringBuilder.Append("datos_entidades_personas right OUTER JOIN ")
         oStringBuilder.Append("datos_entidades_entidades datos_entidades_entidades_1 ON ")
         oStringBuilder.Append("datos_entidades_personas.id_entidad = datos_entidades_entidades_1.id_entidad ")
         oStringBuilder.Append("ON datos_entidades_organismos.id_entidad = datos_entidades_entidades_1.id_entidad ")
         oStringBuilder.Append("RIGHT OUTER JOIN arq_colegiados arq_colegiados_1 ")
         oStringBuilder.Append("RIGHT OUTER JOIN conceptos_economicos ON arq_colegiados_1.id_entidad ")
         oStringBuilder.Append("= conceptos_economicos.id_entidad_destino ON ")
         oStringBuilder.Append("DATOS_ENTIDADES_ENTIDADES_1.ID_ENTIDAD = conceptos_economicos.id_entidad_destino ")
         oStringBuilder.Append("LEFT OUTER JOIN cobros_pagos right OUTER JOIN ")
         oStringBuilder.Append("resumenes_cobros_pagos ")
         oStringBuilder.Append("INNER JOIN resumenes_economicos ON resumenes_cobros_pagos.id_resumen ")
         oStringBuilder.Append("= resumenes_economicos.id_resumen ")
         oStringBuilder.Append("LEFT OUTER JOIN resumenes_externos ON resumenes_economicos.id_resumen ")
         oStringBuilder.Append("= resumenes_externos.id_resumen_externo ")
         oStringBuilder.Append("LEFT OUTER JOIN resumenes_tortafen_liquidaciones ON ")
         oStringBuilder.Append("resumenes_economicos.id_resumen = resumenes_tortafen_liquidaciones.id_resumen_tortafen ")
         oStringBuilder.Append("RIGHT OUTER JOIN resumenes_conceptos_economicos ")
         oStringBuilder.Append("ON resumenes_economicos.id_resumen = resumenes_conceptos_economicos.id_resumen ")
         oStringBuilder.Append("AND resumenes_cobros_pagos.id_resumen = resumenes_conceptos_economicos.id_resumen ")
         oStringBuilder.Append("ON cobros_pagos.id_cobro_pago = resumenes_cobros_pagos.id_cobro_pago ")
         oStringBuilder.Append("ON conceptos_economicos.id_concepto = resumenes_conceptos_economicos.id_concepto ")
         oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_entidades datos_entidades_entidades_2 ")
         oStringBuilder.Append("ON conceptos_economicos.id_entidad_emisora = ")
         oStringBuilder.Append("DATOS_ENTIDADES_ENTIDADES_2.ID_ENTIDAD ON arq_colegiados_2.id_entidad ")
         oStringBuilder.Append("= datos_entidades_entidades_2.id_entidad ")
         oStringBuilder.Append("LEFT OUTER JOIN minutas ON conceptos_economicos.id_concepto ")
         ' tipos_conceptos_economicos is the right side of a RIGHT OUTER JOIN at this point. The
         ' WHERE tests on summaries and collections still remove any type row that gained no
         ' concept.
         oStringBuilder.Append("= minutas.id_concepto right OUTER JOIN tipos_conceptos_economicos ")
         oStringBuilder.Append("ON conceptos_economicos.id_tipo_concepto = tipos_conceptos_economicos.id_tipo_concepto ")
         oStringBuilder.Append("LEFT OUTER JOIN expedientes ")
         oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON expedientes.id_expediente ")
         oStringBuilder.Append("= conceptos_economicos_visado.id_expediente ON ")
         oStringBuilder.Append("conceptos_economicos.id_concepto = conceptos_economicos_visado.id_concepto ")
         ' The filters require a summary in status 'Z', a concept belonging to the delegation, and
         ' a collection date within the inclusive range. Concepts without any collection have a
         ' null date and fail these tests.
         oStringBuilder.Append("WHERE  resumenes_economicos.estatus_resumen = 'Z'")
         oStringBuilder.Append(" AND  conceptos_economicos.id_delegacion  = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
         oStringBuilder.Append(" AND  cobros_pagos.fecha > = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
         oStringBuilder.Append(" AND  cobros_pagos.fecha < = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
         oStringBuilder.Append(" ORDER BY cobros_pagos.fecha,expedientes.expediente_codigo ")


         dbCmdSelectDiarioDeCobros = Database("DBCentral").NewCommand(oStringBuilder.ToString)

      Catch oEx As Exception

         If Not dbCmdSelectDiarioDeCobros Is Nothing Then
            dbCmdSelectDiarioDeCobros.Dispose()
            dbCmdSelectDiarioDeCobros = Nothing
         End If
         Call SaveErrorInLogFile(oEx)

         Throw New Generic.Log.LogSavedException

      End Try


   End Function

    ''' <summary>
    ''' Returns a command that combines two listings for one delegation and an inclusive
    ''' collection-date range, sorted by colegiado number. The first lists concepts addressed to
    ''' colegiados and settled in tortafen liquidations. The second lists concepts issued by
    ''' colegiados and collected through external summaries. Each row splits amounts into typed
    ''' columns as comma-decimal text.
    ''' </summary>
    Public Function dbCmdSelectMinutasCobradas( _
            ByVal iIdDelegacion As Integer _
            , ByVal dtFechaInicial As Date _
            , ByVal dtFechaFinal As Date _
      ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(11067)

            oStringBuilder.Append("SELECT DISTINCT expedientes.expediente_codigo AS exp , conceptos_economicos_visado.id_documento ")
            oStringBuilder.Append("AS doc , tipos_conceptos_economicos.identificador , arq_colegiados.id_colegiado ")
            oStringBuilder.Append("AS col , coalesce ( datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas.nombre , datos_entidades_organismos.nombre ")
            ' In this branch nombre and nif belong to the destination colegiado (entidades_1), and
            ' a missing NIF becomes an empty string.
            oStringBuilder.Append(") AS nombre , isnull ( datos_entidades_entidades_1.nif , '' ) AS nif ")
            oStringBuilder.Append(", isnull ( coalesce ( datos_entidades_personas_1.apellido1 + ' ' + ")
            oStringBuilder.Append("DATOS_ENTIDADES_PERSONAS_1.APELLIDO2 + ' ' + datos_entidades_personas_1.nombre ")
            ' The client is the destination of the related concept (id_concepto_relacionado). When
            ' that concept has no entity, coalesce gives NULL and isnull substitutes the literal
            ' 'CG'.
            oStringBuilder.Append(", datos_entidades_organismos_1.nombre ) , 'CG' ) AS cliente , cobros_pagos.id_cobro_pago ")
            oStringBuilder.Append("AS nrocobro , CONVERT ( varchar , cobros_pagos.fecha , 103 ) AS ")
            oStringBuilder.Append("FECHACOBRO , resumenes_tortafen_liquidaciones.liquidacion_num ")
            oStringBuilder.Append("AS liq , conceptos_economicos.descripcion AS tipodto , ")
            ' importe is blank for concepts with estatus_concepto 'Z'; any other status shows the
            ' amount as comma-decimal text.
            oStringBuilder.Append("importe = case conceptos_economicos.estatus_concepto ")
            oStringBuilder.Append("WHEN 'Z' THEN '' ELSE replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("conceptos_economicos.importe ) , '.' , ',' ) ")
            ' The discount columns split by identificador: 1 or 3 fill dtosede and ivadtosede, 2
            ' or 4 fill dtodel and ivadtodel, 6 fills asemas and 13 fills fav. Other types leave
            ' these columns null.
            oStringBuilder.Append("end , dtosede = case WHEN tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append("IN ( 1 , 3 ) THEN isnull ( replace ( CONVERT ( decimal ( 12 , 2 ) ")
            oStringBuilder.Append(", conceptos_economicos.importe ) , '.' , ")

            oStringBuilder.Append("' , ' ) , 0 ) end , ivadtosede = case WHEN tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append("IN ( 1 , 3 ) THEN isnull ( replace ( CONVERT ( decimal ( 12 , 2 ) ")
            oStringBuilder.Append(", conceptos_economicos.iva ) , '.' , ' , ")
            oStringBuilder.Append("' ) , 0 ) end , dtodel = case WHEN tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append("IN ( 2 , 4 ) THEN isnull ( replace ( CONVERT ( decimal ( 12 , 2 ) ")
            oStringBuilder.Append(", conceptos_economicos.importe ) , '.' , ")

            oStringBuilder.Append("' , ' ) , 0 ) end , ivadtodel = case WHEN tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append("IN ( 2 , 4 ) THEN replace ( CONVERT ( decimal ")
            oStringBuilder.Append("( 12 , 2 ) , conceptos_economicos.iva ) , '.' , ',' ) end , asemas ")
            oStringBuilder.Append("= case tipos_conceptos_economicos.identificador WHEN ")
            oStringBuilder.Append("'6'THEN replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("conceptos_economicos.importe ) , '.' , ',' ) end , fav = ")
            oStringBuilder.Append("case tipos_conceptos_economicos.identificador WHEN 13 THEN replace ( ")
            oStringBuilder.Append("CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ) , '.' ")
            ' totalcobrado, importemin, ivamin and irpfmin are constant '0' in this branch; the
            ' second branch fills them and sets the discount columns to '0' instead. Both branches
            ' must keep the same twenty-seven columns in the same order for UNION, and the result
            ' takes its column names from this first branch.
            oStringBuilder.Append(", ' , ' ) end , totalcobrado = '0' , ")
            oStringBuilder.Append("isnull ( conceptos_economicos.estatus_concepto ")
            oStringBuilder.Append(", '' ) AS estatusc , resumenes_economicos.estatus_resumen AS estatusr ")
            oStringBuilder.Append(", resumenes_economicos.id_delegacion AS del ")
            oStringBuilder.Append(", isnull ( conceptos_economicos.descripcion , '' ) AS concepto , importemin ")
            oStringBuilder.Append("= '0' , tipos_conceptos_economicos.descripcion , ivamin = '0' , irpfmin ")
            oStringBuilder.Append("= '0' ")
            ' Concepts reach their summary, liquidation, summary collection and collection through
            ' a chain of inner joins. Only concepts already included in a tortafen liquidation
            ' with a recorded collection appear in this branch.
            oStringBuilder.Append("FROM expedientes ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON expedientes.id_expediente ")
            oStringBuilder.Append("= conceptos_economicos_visado.id_expediente right OUTER JOIN ")
            oStringBuilder.Append("conceptos_economicos conceptos_economicos ")
            oStringBuilder.Append("INNER JOIN resumenes_conceptos_economicos ON conceptos_economicos.id_concepto ")
            oStringBuilder.Append("= resumenes_conceptos_economicos.id_concepto ")
            oStringBuilder.Append("INNER JOIN resumenes_economicos ON resumenes_conceptos_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_economicos.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_tortafen_liquidaciones ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_tortafen_liquidaciones.id_resumen_tortafen ")
            oStringBuilder.Append("INNER JOIN resumenes_cobros_pagos ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_cobros_pagos.id_resumen ")
            oStringBuilder.Append("INNER JOIN cobros_pagos ON resumenes_cobros_pagos.id_cobro_pago ")
            oStringBuilder.Append("= cobros_pagos.id_cobro_pago ON conceptos_economicos_visado.id_concepto ")
            oStringBuilder.Append("= conceptos_economicos.id_concepto ")
            oStringBuilder.Append("LEFT OUTER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            ' The related concept, and through it the client, is a left join. The colegiado is
            ' also a left join, tied to the concept's destination entity by the ON that closes the
            ' nested person and organisation joins.
            oStringBuilder.Append("LEFT OUTER JOIN conceptos_economicos conceptos_economicos_1 ")
            oStringBuilder.Append("ON conceptos_economicos.id_concepto_relacionado ")
            oStringBuilder.Append("= conceptos_economicos_1.id_concepto ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas right ")
            oStringBuilder.Append("OUTER JOIN datos_entidades_entidades datos_entidades_entidades_1 ")
            oStringBuilder.Append("ON datos_entidades_personas.id_entidad = datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("= datos_entidades_organismos.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN arq_colegiados ON datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ON conceptos_economicos.id_entidad_destino ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas datos_entidades_personas_1 ")
            oStringBuilder.Append("RIGHT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_1 ")
            oStringBuilder.Append("RIGHT OUTER JOIN datos_entidades_entidades datos_entidades_entidades_2 ")
            oStringBuilder.Append("ON datos_entidades_organismos_1.id_entidad = ")
            oStringBuilder.Append("datos_entidades_entidades_2.id_entidad ON datos_entidades_personas_1.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades_2.id_entidad ON ")
            oStringBuilder.Append("CONCEPTOS_ECONOMICOS_1.ID_ENTIDAD_DESTINO = datos_entidades_entidades_2.id_entidad ")
            oStringBuilder.Append("")

            ' First-branch filters: collection date in the inclusive range, summary of this
            ' delegation, summary status 'Z' or 'T', and concept type identificador other than 10.
            oStringBuilder.Append("WHERE " & " cobros_pagos.fecha" & " > =" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            oStringBuilder.Append(" AND " & " cobros_pagos.fecha" & " < =" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            oStringBuilder.Append(" AND " & " resumenes_economicos.id_delegacion" & "=" & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            oStringBuilder.Append(" AND ( resumenes_economicos.estatus_resumen = 'Z'")
            oStringBuilder.Append(" or " & " resumenes_economicos.estatus_resumen = 'T' )")
            oStringBuilder.Append(" AND tipos_conceptos_economicos.identificador" & "<> " & 10)

            oStringBuilder.Append("")

            ' UNION without ALL removes rows that are identical across both branches. Two
            ' collections that differ only in a value not selected are merged into one row.
            oStringBuilder.Append("UNION ")

            ' In the second branch the colegiado is the issuing entity of the concept, and nombre
            ' is that colegiado's name. The client is the concept's destination.
            oStringBuilder.Append("SELECT DISTINCT expedientes.expediente_codigo AS exp , conceptos_economicos_visado.id_documento ")
            oStringBuilder.Append("AS doc , tipos_conceptos_economicos.identificador , arq_colegiados.id_colegiado ")
            oStringBuilder.Append("AS col , coalesce ( datos_entidades_personas_1.apellido1 + ' ' + datos_entidades_personas_1.apellido2 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas_1.nombre , datos_entidades_organismos_1.nombre ")
            oStringBuilder.Append(") AS nombre , isnull ( datos_entidades_entidades.nif , '' ) AS nif ")
            oStringBuilder.Append(", coalesce ( datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas.nombre , datos_entidades_organismos.nombre ")
            oStringBuilder.Append(") AS cliente , cobros_pagos.id_cobro_pago AS nrocobro , CONVERT ( ")
            oStringBuilder.Append("VARCHAR , cobros_pagos.fecha , 103 ) AS fechacobro , ")
            oStringBuilder.Append("resumenes_tortafen_liquidaciones.liquidacion_num AS liq , conceptos_economicos.descripcion ")
            oStringBuilder.Append("AS tipodto , importe = case conceptos_economicos.estatus_concepto ")
            oStringBuilder.Append("WHEN 'Z' THEN '' ELSE replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("conceptos_economicos.importe ) , '.' , ',' ) ")
            ' Here the discount columns are constant '0'. totalcobrado is importe plus IVA minus
            ' IRPF. importemin, ivamin and irpfmin carry the concept's own amount, IVA and IRPF,
            ' with isnull giving 0 for a missing amount or IRPF.
            oStringBuilder.Append("end , dtosede = '0' , ivadtosede = '0' , ")
            oStringBuilder.Append("DTODEL = '0' , ivadtodel = '0' , asemas = '0' , fav = '0' , ")
            oStringBuilder.Append("REPLACE ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ")
            oStringBuilder.Append("+ conceptos_economicos.iva - conceptos_economicos.importe_irpf ) , '.' ")
            oStringBuilder.Append(", ' , ' ) AS totalcobrado , isnull ( conceptos_economicos.estatus_concepto ")
            oStringBuilder.Append(", '' ) AS estatusc , resumenes_economicos.estatus_resumen AS estatusr ")
            oStringBuilder.Append(", resumenes_economicos.id_delegacion AS del , ")
            oStringBuilder.Append("isnull ( conceptos_economicos.descripcion , '' ) AS concepto , isnull ")
            oStringBuilder.Append("( replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("CONCEPTOS_ECONOMICOS.IMPORTE ) , '.' , ',' ) , 0 ) AS importemin ")
            oStringBuilder.Append(", tipos_conceptos_economicos.descripcion AS descripcion , ivamin = replace ")
            oStringBuilder.Append("( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.iva ) , '.' ")
            oStringBuilder.Append(", ' , ' ) , irpfmin = isnull ( replace ( ")
            oStringBuilder.Append("CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe_irpf ) ")
            oStringBuilder.Append(", '.' , ',' ) , 0 ) ")
            ' The inner chain requires a colegiado issuer, a summary with a collection, an
            ' external summary and a visado link. It also requires another concept whose
            ' id_concepto_relacionado points back at this one, so concepts without such a
            ' counterpart are excluded.
            oStringBuilder.Append("FROM datos_entidades_organismos right OUTER JOIN ")
            oStringBuilder.Append("datos_entidades_personas datos_entidades_personas_1 right OUTER ")
            oStringBuilder.Append("JOIN datos_entidades_entidades datos_entidades_entidades_1 ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos conceptos_economicos_1 ")
            oStringBuilder.Append("INNER JOIN datos_entidades_entidades ")
            oStringBuilder.Append("INNER JOIN arq_colegiados ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos conceptos_economicos ")
            oStringBuilder.Append("INNER JOIN resumenes_conceptos_economicos resumenes_conceptos_economicos_3 ")
            oStringBuilder.Append("ON conceptos_economicos.id_concepto = resumenes_conceptos_economicos_3.id_concepto ")
            oStringBuilder.Append("INNER JOIN resumenes_economicos ON resumenes_conceptos_economicos_3.id_resumen ")
            oStringBuilder.Append("= resumenes_economicos.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_cobros_pagos ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_cobros_pagos.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_externos ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_externos.id_resumen_externo ")
            oStringBuilder.Append("INNER JOIN cobros_pagos ON resumenes_cobros_pagos.id_cobro_pago ")
            oStringBuilder.Append("= cobros_pagos.id_cobro_pago ON arq_colegiados.id_entidad ")
            oStringBuilder.Append("= conceptos_economicos.id_entidad_emisora ")
            oStringBuilder.Append("INNER JOIN expedientes ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON expedientes.id_expediente ")
            oStringBuilder.Append("= conceptos_economicos_visado.id_expediente ON ")
            oStringBuilder.Append("conceptos_economicos.id_concepto = conceptos_economicos_visado.id_concepto ")
            oStringBuilder.Append("ON datos_entidades_entidades.id_entidad = conceptos_economicos.id_entidad_destino ")
            oStringBuilder.Append("ON conceptos_economicos_1.id_concepto_relacionado ")
            oStringBuilder.Append("= conceptos_economicos.id_concepto ON datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ON datos_entidades_personas_1.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_1 ")
            oStringBuilder.Append("ON datos_entidades_entidades_1.id_entidad = ")
            oStringBuilder.Append("DATOS_ENTIDADES_ORGANISMOS_1.ID_ENTIDAD ON datos_entidades_organismos.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades.id_entidad ")
            ' The liquidation number comes from the summary of the counterpart concept, through a
            ' left join. A counterpart not yet liquidated leaves liq null.
            oStringBuilder.Append("LEFT OUTER JOIN resumenes_conceptos_economicos ")
            oStringBuilder.Append("RESUMENES_CONCEPTOS_ECONOMICOS_1 ")
            oStringBuilder.Append("INNER JOIN resumenes_economicos resumenes_economicos_1 ")
            oStringBuilder.Append("ON resumenes_conceptos_economicos_1.id_resumen ")
            oStringBuilder.Append("= resumenes_economicos_1.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_tortafen_liquidaciones ON resumenes_economicos_1.id_resumen ")
            oStringBuilder.Append("= resumenes_tortafen_liquidaciones.id_resumen_tortafen ON ")
            oStringBuilder.Append("conceptos_economicos_1.id_concepto = resumenes_conceptos_economicos_1.id_concepto ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")

            ' Second-branch filters repeat the date range and the delegation but accept only
            ' summary status 'Z', and apply no concept-type exclusion.
            oStringBuilder.Append("WHERE " & " cobros_pagos.fecha" & " > =" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            oStringBuilder.Append(" AND " & " cobros_pagos.fecha" & " < =" & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            oStringBuilder.Append(" AND " & " resumenes_economicos.id_delegacion" & "=" & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            oStringBuilder.Append(" AND  resumenes_economicos.estatus_resumen = 'Z'")

            ' This ORDER BY applies to the combined result of both branches, not only to the
            ' second SELECT.
            oStringBuilder.Append("ORDER BY arq_colegiados.id_colegiado ")

            dbCmdSelectMinutasCobradas = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectMinutasCobradas Is Nothing Then
                dbCmdSelectMinutasCobradas.Dispose()
                dbCmdSelectMinutasCobradas = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try


    End Function

    ''' <summary>
    ''' Returns a command with the same two-branch structure as dbCmdSelectMinutasCobradas, with
    ''' three differences. It adds the collection number and the raw collection date as the last two
    ''' columns. It excludes further concept types from the first branch, and it accepts status 'T'
    ''' in the second. The date bounds are declared as String and passed to FromDateTime as
    ''' received.
    ''' </summary>
    Public Function dbCmdSelectMinutasCobradasEntreFechas( _
      ByVal iIdDelegacion As Integer _
      , ByVal dtFechaInicial As String _
      , ByVal dtFechaFinal As String _
) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(11543)

            oStringBuilder.Append("SELECT DISTINCT expedientes.expediente_codigo AS exp , conceptos_economicos_visado.id_documento ")
            oStringBuilder.Append("AS doc , arq_colegiados.id_colegiado AS col , coalesce ( datos_entidades_personas.apellido1 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas.apellido2 + ' ' + datos_entidades_personas.nombre ")
            oStringBuilder.Append(", datos_entidades_organismos.nombre ) AS nombre , isnull ( datos_entidades_entidades_1.nif ")
            oStringBuilder.Append(", '' ) AS nif , isnull ( coalesce ( datos_entidades_personas_1.apellido1 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas_1.apellido2 + ' ' + datos_entidades_personas_1.nombre ")
            ' identificador is placed after the client here instead of after the document number.
            ' Both branches of this method must keep the same twenty-eight columns in the same
            ' positions for the UNION to line up.
            oStringBuilder.Append(", datos_entidades_organismos_1.nombre ) , 'CG' ) AS cliente , tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append(", CONVERT ( varchar , cobros_pagos.fecha , 103 ) AS fechacobro , ")
            oStringBuilder.Append("resumenes_tortafen_liquidaciones.liquidacion_num AS liq , ")
            oStringBuilder.Append("conceptos_economicos.descripcion AS tipodto , ")
            oStringBuilder.Append("importe = case conceptos_economicos.estatus_concepto WHEN 'Z' ")
            oStringBuilder.Append("THEN '' ELSE replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("conceptos_economicos.importe ) , '.' , ',' ) end , ")
            oStringBuilder.Append("dtosede = case WHEN tipos_conceptos_economicos.identificador IN ( ")
            oStringBuilder.Append("1 , 3 ) THEN isnull ( replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("conceptos_economicos.importe ) , '.' , ',' ")
            oStringBuilder.Append(") , 0 ) end , ivadtosede = case WHEN tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append("IN ( 1 , 3 ) THEN isnull ( replace ( CONVERT ( decimal ( 12 , 2 ) ")
            oStringBuilder.Append(", conceptos_economicos.iva ) , '.' , ' , ")
            oStringBuilder.Append("' ) , 0 ) end , dtodel = case WHEN tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append("IN ( 2 , 4 ) THEN isnull ( replace ( CONVERT ( decimal ( 12 , 2 ) ")
            oStringBuilder.Append(", conceptos_economicos.importe ) , '.' , ")
            oStringBuilder.Append("' , ' ) , 0 ) end , ivadtodel = case WHEN tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append("IN ( 2 , 4 ) THEN replace ( CONVERT ( decimal ")
            oStringBuilder.Append("( 12 , 2 ) , conceptos_economicos.iva ) , '.' , ',' ) end , asemas ")
            oStringBuilder.Append("= case tipos_conceptos_economicos.identificador WHEN ")
            oStringBuilder.Append("'6'THEN replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("conceptos_economicos.importe ) , '.' , ',' ) end , fav = ")
            oStringBuilder.Append("case tipos_conceptos_economicos.identificador WHEN 13 THEN replace ( ")
            oStringBuilder.Append("CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ) , '.' ")
            oStringBuilder.Append(", ' , ' ) end , totalcobrado = '0' , ")
            oStringBuilder.Append("isnull ( conceptos_economicos.estatus_concepto ")
            oStringBuilder.Append(", '' ) AS estatusc , resumenes_economicos.estatus_resumen AS estatusr ")
            oStringBuilder.Append(", resumenes_economicos.id_delegacion AS del ")
            oStringBuilder.Append(", isnull ( conceptos_economicos.descripcion , '' ) AS concepto , importemin ")
            oStringBuilder.Append("= '0' , tipos_conceptos_economicos.descripcion , ivamin = '0' , irpfmin ")
            ' The raw cobros_pagos.fecha is selected alongside the dd/mm/yyyy text. That lets the
            ' final ORDER BY sort by the real date rather than by text, where '02/01' would sort
            ' before '10/12' of an earlier year. The Chr(9) tabs are ordinary whitespace in SQL.
            oStringBuilder.Append("= '0' , cobros_pagos.id_cobro_pago AS nrocobro , " & Chr(9) & Chr(9) & Chr(9) & "cobros_pagos.fecha ")
            oStringBuilder.Append("")
            oStringBuilder.Append("FROM expedientes ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON expedientes.id_expediente ")
            oStringBuilder.Append("= conceptos_economicos_visado.id_expediente right OUTER JOIN ")
            oStringBuilder.Append("conceptos_economicos conceptos_economicos ")
            oStringBuilder.Append("INNER JOIN resumenes_conceptos_economicos ON conceptos_economicos.id_concepto ")
            oStringBuilder.Append("= resumenes_conceptos_economicos.id_concepto ")
            oStringBuilder.Append("INNER JOIN resumenes_economicos ON resumenes_conceptos_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_economicos.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_tortafen_liquidaciones ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_tortafen_liquidaciones.id_resumen_tortafen ")
            oStringBuilder.Append("INNER JOIN resumenes_cobros_pagos ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_cobros_pagos.id_resumen ")
            oStringBuilder.Append("INNER JOIN cobros_pagos ON resumenes_cobros_pagos.id_cobro_pago ")
            oStringBuilder.Append("= cobros_pagos.id_cobro_pago ON conceptos_economicos_visado.id_concepto ")
            oStringBuilder.Append("= conceptos_economicos.id_concepto ")
            oStringBuilder.Append("LEFT OUTER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("LEFT OUTER JOIN conceptos_economicos conceptos_economicos_1 ")
            oStringBuilder.Append("ON conceptos_economicos.id_concepto_relacionado ")
            oStringBuilder.Append("= conceptos_economicos_1.id_concepto ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas right ")
            oStringBuilder.Append("OUTER JOIN datos_entidades_entidades datos_entidades_entidades_1 ")
            oStringBuilder.Append("ON datos_entidades_personas.id_entidad = datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos ON datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("= datos_entidades_organismos.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN arq_colegiados ON datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ON conceptos_economicos.id_entidad_destino ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas datos_entidades_personas_1 ")
            oStringBuilder.Append("RIGHT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_1 ")
            oStringBuilder.Append("RIGHT OUTER JOIN datos_entidades_entidades datos_entidades_entidades_2 ")
            oStringBuilder.Append("ON datos_entidades_organismos_1.id_entidad = ")
            oStringBuilder.Append("datos_entidades_entidades_2.id_entidad ON datos_entidades_personas_1.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades_2.id_entidad ON ")
            oStringBuilder.Append("CONCEPTOS_ECONOMICOS_1.ID_ENTIDAD_DESTINO = datos_entidades_entidades_2.id_entidad ")
            oStringBuilder.Append("")
            ' First-branch filters: inclusive date range, summary of this delegation, and summary
            ' status 'Z' or 'T'.
            oStringBuilder.Append("WHERE " & " cobros_pagos.fecha" & " > =  " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            oStringBuilder.Append(" AND " & " cobros_pagos.fecha" & " < = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            oStringBuilder.Append(" AND " & " resumenes_economicos.id_delegacion" & "  =  " & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            oStringBuilder.Append(" AND ( resumenes_economicos.estatus_resumen ='Z' OR resumenes_economicos.estatus_resumen = 'T' ) ")
            ' Concepts whose type identificador is 7, 9, 10 or 11 are left out of the first
            ' branch; the older method excludes only 10.
            oStringBuilder.Append(" AND tipos_conceptos_economicos.identificador<>10 ")
            oStringBuilder.Append(" AND tipos_conceptos_economicos.identificador<>7 AND tipos_conceptos_economicos.identificador<>9 ")
            oStringBuilder.Append(" AND tipos_conceptos_economicos.identificador<>11 ")
            ' The second branch lists concepts issued by a colegiado, as in the older method. Its
            ' column list ends with the collection number and date to match the first branch.
            oStringBuilder.Append("UNION ")
            oStringBuilder.Append("SELECT DISTINCT expedientes.expediente_codigo AS exp , conceptos_economicos_visado.id_documento ")
            oStringBuilder.Append("AS doc , arq_colegiados.id_colegiado AS col , coalesce ( datos_entidades_personas_1.apellido1 ")
            oStringBuilder.Append("+ ' ' + datos_entidades_personas_1.apellido2 + ' ' + datos_entidades_personas_1.nombre ")
            oStringBuilder.Append(", datos_entidades_organismos_1.nombre ) AS nombre , isnull ( datos_entidades_entidades.nif ")
            oStringBuilder.Append(", '' ) AS nif , coalesce ( datos_entidades_personas.apellido1 + ' ")
            oStringBuilder.Append("' + datos_entidades_personas.apellido2 + ' ' + datos_entidades_personas.nombre ")
            oStringBuilder.Append(", datos_entidades_organismos.nombre ) AS cliente , tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append(", CONVERT ( varchar , cobros_pagos.fecha , 103 ) AS fechacobro , ")
            oStringBuilder.Append("resumenes_tortafen_liquidaciones.liquidacion_num ")
            oStringBuilder.Append("AS liq , conceptos_economicos.descripcion AS tipodto , ")
            oStringBuilder.Append("importe = case conceptos_economicos.estatus_concepto ")
            oStringBuilder.Append("WHEN 'Z' THEN '' ELSE replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("conceptos_economicos.importe ) , '.' , ',' ) ")
            oStringBuilder.Append("end , dtosede = '0' , ivadtosede = '0' , ")
            oStringBuilder.Append("DTODEL = '0' , ivadtodel = '0' , asemas = '0' , fav = '0' , ")
            oStringBuilder.Append("replace ( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe ")
            oStringBuilder.Append("+ conceptos_economicos.iva - conceptos_economicos.importe_irpf ) , '.' ")
            oStringBuilder.Append(", ' , ' ) AS totalcobrado , " & Chr(9) & " isnull ( conceptos_economicos.estatus_concepto ")
            oStringBuilder.Append(", '' ) AS estatusc , resumenes_economicos.estatus_resumen AS estatusr ")
            oStringBuilder.Append(", resumenes_economicos.id_delegacion AS del , ")
            oStringBuilder.Append("isnull ( conceptos_economicos.descripcion , '' ) AS concepto , isnull ")
            oStringBuilder.Append("( replace ( CONVERT ( decimal ( 12 , 2 ) , ")
            oStringBuilder.Append("CONCEPTOS_ECONOMICOS.IMPORTE ) , '.' , ',' ) , 0 ) AS importemin ")
            oStringBuilder.Append(", tipos_conceptos_economicos.descripcion AS descripcion , ivamin = replace ")
            oStringBuilder.Append("( CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.iva ) , '.' ")
            oStringBuilder.Append(", ' , ' ) , irpfmin = isnull ( replace ( ")
            oStringBuilder.Append("CONVERT ( decimal ( 12 , 2 ) , conceptos_economicos.importe_irpf ) ")
            oStringBuilder.Append(", '.' , ',' ) , 0 ) , cobros_pagos.id_cobro_pago AS nrocobro , ")
            oStringBuilder.Append("COBROS_PAGOS.FECHA ")
            oStringBuilder.Append("FROM datos_entidades_organismos right OUTER JOIN ")
            oStringBuilder.Append("datos_entidades_personas datos_entidades_personas_1 right OUTER ")
            oStringBuilder.Append("JOIN datos_entidades_entidades datos_entidades_entidades_1 ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos conceptos_economicos_1 ")
            oStringBuilder.Append("INNER JOIN datos_entidades_entidades ")
            oStringBuilder.Append("INNER JOIN arq_colegiados ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos conceptos_economicos ")
            oStringBuilder.Append("INNER JOIN resumenes_conceptos_economicos resumenes_conceptos_economicos_3 ")
            oStringBuilder.Append("ON conceptos_economicos.id_concepto = resumenes_conceptos_economicos_3.id_concepto ")
            oStringBuilder.Append("INNER JOIN resumenes_economicos ON resumenes_conceptos_economicos_3.id_resumen ")
            oStringBuilder.Append("= resumenes_economicos.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_cobros_pagos ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_cobros_pagos.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_externos ON resumenes_economicos.id_resumen ")
            oStringBuilder.Append("= resumenes_externos.id_resumen_externo ")
            oStringBuilder.Append("INNER JOIN cobros_pagos ON resumenes_cobros_pagos.id_cobro_pago ")
            oStringBuilder.Append("= cobros_pagos.id_cobro_pago ON arq_colegiados.id_entidad ")
            oStringBuilder.Append("= conceptos_economicos.id_entidad_emisora ")
            oStringBuilder.Append("INNER JOIN expedientes ")
            oStringBuilder.Append("INNER JOIN conceptos_economicos_visado ON expedientes.id_expediente ")
            oStringBuilder.Append("= conceptos_economicos_visado.id_expediente ON ")
            oStringBuilder.Append("conceptos_economicos.id_concepto = conceptos_economicos_visado.id_concepto ")
            oStringBuilder.Append("ON datos_entidades_entidades.id_entidad = conceptos_economicos.id_entidad_destino ")
            oStringBuilder.Append("ON conceptos_economicos_1.id_concepto_relacionado ")
            oStringBuilder.Append("= conceptos_economicos.id_concepto ON datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("= arq_colegiados.id_entidad ON datos_entidades_personas_1.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades_1.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_organismos datos_entidades_organismos_1 ")
            oStringBuilder.Append("ON datos_entidades_entidades_1.id_entidad = ")
            oStringBuilder.Append("DATOS_ENTIDADES_ORGANISMOS_1.ID_ENTIDAD ON datos_entidades_organismos.id_entidad ")
            oStringBuilder.Append("= datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN resumenes_conceptos_economicos ")
            oStringBuilder.Append("RESUMENES_CONCEPTOS_ECONOMICOS_1 ")
            oStringBuilder.Append("INNER JOIN resumenes_economicos resumenes_economicos_1 ")
            oStringBuilder.Append("ON resumenes_conceptos_economicos_1.id_resumen ")
            oStringBuilder.Append("= resumenes_economicos_1.id_resumen ")
            oStringBuilder.Append("INNER JOIN resumenes_tortafen_liquidaciones ON resumenes_economicos_1.id_resumen ")
            oStringBuilder.Append("= resumenes_tortafen_liquidaciones.id_resumen_tortafen ON ")
            oStringBuilder.Append("conceptos_economicos_1.id_concepto = resumenes_conceptos_economicos_1.id_concepto ")
            oStringBuilder.Append("LEFT OUTER JOIN datos_entidades_personas ON datos_entidades_entidades.id_entidad ")
            oStringBuilder.Append("= datos_entidades_personas.id_entidad ")
            oStringBuilder.Append("LEFT OUTER JOIN tipos_conceptos_economicos ON conceptos_economicos.id_tipo_concepto ")
            oStringBuilder.Append("= tipos_conceptos_economicos.id_tipo_concepto ")
            ' Unlike the older method, this branch accepts summaries in status 'T' as well as 'Z'.
            oStringBuilder.Append("WHERE " & " cobros_pagos.fecha" & " > =  " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
            oStringBuilder.Append(" AND " & " cobros_pagos.fecha" & " < = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            oStringBuilder.Append(" AND " & " resumenes_economicos.id_delegacion" & "  =  " & Database("DBCentral").QueryLiteral.FromNumber(iIdDelegacion))
            oStringBuilder.Append(" AND ( resumenes_economicos.estatus_resumen ='Z' OR resumenes_economicos.estatus_resumen = 'T' ) ")

            ' Rows sort by expediente, document, colegiado, concept type and then the real
            ' collection date. Entries of one document are grouped, with their collections in date
            ' order.
            oStringBuilder.Append("ORDER BY expedientes.expediente_codigo , conceptos_economicos_visado.id_documento ")
            oStringBuilder.Append(", arq_colegiados.id_colegiado , tipos_conceptos_economicos.identificador ")
            oStringBuilder.Append(", cobros_pagos.fecha ")


            dbCmdSelectMinutasCobradasEntreFechas = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectMinutasCobradasEntreFechas Is Nothing Then
                dbCmdSelectMinutasCobradasEntreFechas.Dispose()
                dbCmdSelectMinutasCobradasEntreFechas = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try


    End Function

    ''' <summary>
    ''' Returns a command listing one colegiado's projects from vista_proxectos_colexiado whose
    ''' entry date lies in the inclusive range. Each row has number, name, expediente and document
    ''' with titles, site, municipality, province, entry and visado dates, formatted percentage, PEM
    ''' and PMB, encargante NIF and name, ids, and the LO and LI data. Rows are ordered by
    ''' expediente entry date, code and document.
    ''' </summary>
    Public Function dbCmdSelectColegiadoProyectos( _
      ByVal iIdColegiado As Integer _
      , ByVal dtFechaEntradaIni As Date _
      , ByVal dtFechaEntradaFin As Date _
      ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(2308)

            oStringBuilder.Append("SELECT DISTINCT    vista_proxectos_colexiado.colexiado_cod AS num_col ")
            oStringBuilder.Append(", vista_proxectos_colexiado.colexiado AS colegiado , ")
            oStringBuilder.Append("vista_proxectos_colexiado.expediente_codigo AS expe , vista_proxectos_colexiado.documento ")
            oStringBuilder.Append(", vista_proxectos_colexiado.titulo_expediente  ")
            oStringBuilder.Append("AS titexpe , vista_proxectos_colexiado.titulo_documento AS titdoc ")
            oStringBuilder.Append(" , vista_proxectos_colexiado.emprazamento_exp ")
            oStringBuilder.Append("AS direccion , vista_proxectos_colexiado.concello_exp AS municipio , ")
            oStringBuilder.Append("vista_proxectos_colexiado.provincia_exp AS provincia ")
            ' Entry and visado dates are returned as dd/mm/yyyy text through style 103. Sorting by
            ' these columns would be textual, which is why the ORDER BY uses the view's date
            ' column instead.
            oStringBuilder.Append(", " & Chr(9) & Chr(9) & " CONVERT ( varchar , vista_proxectos_colexiado.fecha_entrada ")
            oStringBuilder.Append(", 103 ) AS entrada , CONVERT ( varchar ")
            oStringBuilder.Append(", vista_proxectos_colexiado.fecha_visado , 103 ) AS visado , ")
            ' Percentage, PEM and PMB pass through the database function dbo.moneda, with second
            ' argument 0 for the percentage and 1 for the two amounts. honorarios is always an
            ' empty string.
            oStringBuilder.Append(Chr(9) & Chr(9) & " dbo.moneda(vista_proxectos_colexiado.porcentaje,0) as porcen , ")
            oStringBuilder.Append(" dbo.moneda( vista_proxectos_colexiado.pem ,1) ")
            oStringBuilder.Append(" AS PEM , " & Chr(9) & " dbo.moneda( vista_proxectos_colexiado.pmb,1) as pmb,")
            oStringBuilder.Append(" '' AS honorarios ")
            oStringBuilder.Append(" , vista_proxectos_colexiado.nifencargante as nif_enc")
            ' The encargante's name is followed by its type in parentheses; name 'X' and type 'T'
            ' give 'X (T)'. A null type makes the whole column null.
            oStringBuilder.Append(" , vista_proxectos_colexiado.encargante + ' (' + tipo_encargante +')'  as nombre ,vista_proxectos_colexiado.fecha_entrada_Expediente as Fecha_Listado ")
            oStringBuilder.Append(" ,vista_proxectos_colexiado.id_Expediente,id_objeto_unico_workflow,vista_proxectos_colexiado.id_encargante, vista_proxectos_colexiado.id_entidad,vista_proxectos_colexiado.id_domicilio,  vista_proxectos_colexiado.id_documento_incluido ")
            oStringBuilder.Append(" ,LO, LI,  Fecha_Expedicion_LO, Fecha_Presentacion_LI, Titulo_Documento_Prefijo ")
            oStringBuilder.Append(" FROM vista_proxectos_colexiado ")
            ' The colegiado number is concatenated from Integer.ToString, so only digits and an
            ' optional sign enter the text.
            oStringBuilder.Append("WHERE ( vista_proxectos_colexiado.colexiado_cod = " + iIdColegiado.ToString() + " ) AND ")
            oStringBuilder.Append("( vista_proxectos_colexiado.fecha_entrada > = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaIni))
            oStringBuilder.Append(" ) AND ")
            oStringBuilder.Append(" (vista_proxectos_colexiado.fecha_entrada < = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaFin))
            oStringBuilder.Append(" ) AND ")
            ' Rows whose Mostrar_En_Certificado_Obras_Tramitadas is 1 or null are included; any
            ' other value hides the project.
            oStringBuilder.Append(" (vista_proxectos_colexiado.Mostrar_En_Certificado_Obras_Tramitadas = 1 or vista_proxectos_colexiado.Mostrar_En_Certificado_Obras_Tramitadas is null) ")
            oStringBuilder.Append(" order by vista_proxectos_colexiado.fecha_entrada_Expediente,vista_proxectos_colexiado.expediente_codigo,vista_proxectos_colexiado.documento  ")

            dbCmdSelectColegiadoProyectos = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectColegiadoProyectos Is Nothing Then
                dbCmdSelectColegiadoProyectos.Dispose()
                dbCmdSelectColegiadoProyectos = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Returns the same columns and ordering as dbCmdSelectColegiadoProyectos, restricted to the
    ''' listed document-title ids. Unlike that method it does not test
    ''' Mostrar_En_Certificado_Obras_Tramitadas, so projects hidden there still appear when their
    ''' title matches.
    ''' </summary>
    Public Function dbCmdSelectColegiadoProyectosSegunTitulo( _
     ByVal iIdColegiado As Integer _
     , ByVal dtFechaEntradaIni As Date _
     , ByVal dtFechaEntradaFin As Date _
     , ByVal sIdsTitulos As String _
     ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(2308)

            oStringBuilder.Append("SELECT DISTINCT vista_proxectos_colexiado.colexiado_cod AS num_col ")
            oStringBuilder.Append(", vista_proxectos_colexiado.colexiado AS colegiado , ")
            oStringBuilder.Append("vista_proxectos_colexiado.expediente_codigo AS expe , vista_proxectos_colexiado.documento ")
            oStringBuilder.Append(", vista_proxectos_colexiado.titulo_expediente  ")
            oStringBuilder.Append("AS titexpe , vista_proxectos_colexiado.titulo_documento AS titdoc ")
            oStringBuilder.Append(" , vista_proxectos_colexiado.emprazamento_exp ")
            oStringBuilder.Append("AS direccion , vista_proxectos_colexiado.concello_exp AS municipio , ")
            oStringBuilder.Append("vista_proxectos_colexiado.provincia_exp AS provincia ")
            oStringBuilder.Append(", " & Chr(9) & Chr(9) & " CONVERT ( varchar , vista_proxectos_colexiado.fecha_entrada ")
            oStringBuilder.Append(", 103 ) AS entrada , CONVERT ( varchar ")
            oStringBuilder.Append(", vista_proxectos_colexiado.fecha_visado , 103 ) AS visado , ")
            oStringBuilder.Append(Chr(9) & Chr(9) & " dbo.moneda(vista_proxectos_colexiado.porcentaje,0) as porcen , ")
            oStringBuilder.Append(" dbo.moneda( vista_proxectos_colexiado.pem ,1) ")
            oStringBuilder.Append(" AS PEM , " & Chr(9) & " dbo.moneda( vista_proxectos_colexiado.pmb,1) as pmb,")
            oStringBuilder.Append(" '' AS honorarios ")
            oStringBuilder.Append(" , vista_proxectos_colexiado.nifencargante as nif_enc")
            oStringBuilder.Append(" , vista_proxectos_colexiado.encargante + ' (' + tipo_encargante +')'  as nombre ,vista_proxectos_colexiado.fecha_entrada_Expediente as Fecha_Listado ")
            oStringBuilder.Append(" ,vista_proxectos_colexiado.id_Expediente,id_objeto_unico_workflow,vista_proxectos_colexiado.id_encargante, vista_proxectos_colexiado.id_entidad,vista_proxectos_colexiado.id_domicilio, vista_proxectos_colexiado.id_documento_incluido  ")
            oStringBuilder.Append(" ,LO, LI,  Fecha_Expedicion_LO, Fecha_Presentacion_LI, Titulo_Documento_Prefijo ")
            oStringBuilder.Append(" FROM vista_proxectos_colexiado ")
            oStringBuilder.Append("WHERE ( vista_proxectos_colexiado.colexiado_cod = " + iIdColegiado.ToString() + " ) AND ")
            oStringBuilder.Append("( vista_proxectos_colexiado.fecha_entrada > = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaIni))
            oStringBuilder.Append(" ) AND ")
            oStringBuilder.Append(" (vista_proxectos_colexiado.fecha_entrada < = " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaEntradaFin))
            oStringBuilder.Append(" ) ")
            ' The title ids are rebuilt by ListaDeIdentificadores before being placed in the IN
            ' list. A non-numeric item raises ArgumentException, which is logged here and surfaces
            ' as LogSavedException. An empty list leaves nothing between the parentheses.
            oStringBuilder.Append(" AND vista_proxectos_colexiado.Id_tipo_documento_titulo in ( " & ListaDeIdentificadores(sIdsTitulos) & ")")
            oStringBuilder.Append(" order by vista_proxectos_colexiado.fecha_entrada_Expediente,vista_proxectos_colexiado.expediente_codigo,vista_proxectos_colexiado.documento  ")

            dbCmdSelectColegiadoProyectosSegunTitulo = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectColegiadoProyectosSegunTitulo Is Nothing Then
                dbCmdSelectColegiadoProyectosSegunTitulo.Dispose()
                dbCmdSelectColegiadoProyectosSegunTitulo = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function


    ''' <summary>
    ''' Returns a command that reads one colegiado by current number, together with its open status
    ''' ids, entity id, NIF, name, origin college name and sexo. id_colegiado_actual is returned
    ''' under the name id_colegiado.
    ''' </summary>
    Public Function dbCmdSelectColegiado( _
      ByVal iIdColegiado As Integer _
      ) As System.Data.IDbCommand

        Try

            Dim oStringBuilder As New System.Text.StringBuilder(815)

            oStringBuilder.Append("SELECT id_colegiado_actual as id_colegiado , id_tipo_colegiado , id_ultima_residencia ")
            oStringBuilder.Append(", fecha_primera_alta , numconsejosup , id_colegio_origen ")
            oStringBuilder.Append(", codigo_origen , id_gestion_cobro , ")
            oStringBuilder.Append(" extranjero , id_estatus_habilitado , id_estatus_laboral , ")
            oStringBuilder.Append(" id_estatus_colegial ,  ARQ_Colegiados.id_entidad, NIf as nif_colegiado,  ")
            ' The name is nombre apellido1 apellido2 when a person row exists and all parts are
            ' present. Otherwise it is the organisation name of the same entity.
            oStringBuilder.Append(" coalesce(DATOS_ENTIDADES_personas.nombre+ ' '+ apellido1 + ' ' + apellido2 , DATOS_ENTIDADES_Organismos_1.nombre) as colegiado, ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos.Nombre as colegio_origen,DATOS_ENTIDADES_Personas.sexo ")
            oStringBuilder.Append(" FROM         ARQ_Colegiados INNER JOIN ")
            ' The three status tables are inner joins filtered to Fecha_Final null. A colegiado
            ' lacks a row here unless it has an open colegial, habilitado and laboral status, and
            ' has one row per combination when several are open.
            oStringBuilder.Append(" ARQ_Estatus_Colegial ON ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Colegial.Id_Colegiado INNER JOIN ")
            oStringBuilder.Append(" ARQ_Estatus_Habilitado ON ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Habilitado.Id_Colegiado INNER JOIN ")
            oStringBuilder.Append(" ARQ_Estatus_Laboral ON ARQ_Colegiados.Id_Colegiado = ARQ_Estatus_Laboral.Id_Colegiado INNER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad LEFT OUTER JOIN ")
            ' The origin college is a left join on Id_Colegio_Origen, so colegio_origen is null
            ' when no college is recorded.
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Colegio_Origen = DATOS_ENTIDADES_Organismos.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_1 ON  ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos_1.Id_Entidad LEFT OUTER JOIN ")
            oStringBuilder.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            oStringBuilder.Append(" WHERE     (ARQ_Estatus_Laboral.Fecha_Final IS NULL) AND (ARQ_Estatus_Habilitado.Fecha_Final IS NULL) AND (ARQ_Estatus_Colegial.Fecha_Final IS NULL) ")
            ' The number is compared with id_colegiado_actual, and the next condition requires
            ' that column to equal id_colegiado as well. Only the row whose current number is its
            ' own qualifies, not older rows that point to the same current number.
            oStringBuilder.Append(" AND     ARQ_colegiados.id_colegiado_Actual" & "=" & iIdColegiado.ToString() & "")
            oStringBuilder.Append(" AND     ARQ_colegiados.id_colegiado_Actual" & "= ARQ_colegiados.id_colegiado ")

            dbCmdSelectColegiado = Database("DBCentral").NewCommand(oStringBuilder.ToString)

        Catch oEx As Exception

            If Not dbCmdSelectColegiado Is Nothing Then
                dbCmdSelectColegiado.Dispose()
                dbCmdSelectColegiado = Nothing
            End If
            Call SaveErrorInLogFile(oEx)

            Throw New Generic.Log.LogSavedException

        End Try

    End Function

    ''' <summary>
    ''' Turns a comma-separated string into a normalized list of whole numbers separated by " , "
    ''' for use inside an IN clause. Any item that is not an integer raises ArgumentException.
    ''' Example: " 7, +3,,007 " becomes "7 , 3 , 7".
    ''' </summary>
    Private Function ListaDeIdentificadores(ByVal sLista As String) As String
        'Recompone una lista de identificadores numéricos separados por comas.
        Dim oPartes As New System.Collections.Generic.List(Of String)
        ' Nothing is treated like an empty list, giving an empty result rather than an exception.
        If sLista IsNot Nothing Then
            ' Only the comma separates items. Other characters, such as semicolons, make the item
            ' fail to parse.
            For Each sParte As String In sLista.Split(","c)
                Dim sValor As String = sParte.Trim()
                ' Blank items from doubled or trailing commas are skipped. "1,,2," yields the two
                ' ids 1 and 2.
                If sValor.Length = 0 Then Continue For
                Dim lValor As Long
                ' Only digits with an optional leading sign are accepted, read with the invariant
                ' culture. Spaces inside a number, decimals, thousands separators and values
                ' beyond the Long range all fail here and raise the exception.
                If Not Long.TryParse(sValor, System.Globalization.NumberStyles.AllowLeadingSign, System.Globalization.CultureInfo.InvariantCulture, lValor) Then
                    Throw New System.ArgumentException("Identificador no numérico en la lista.")
                End If
                ' The parsed value is written back in invariant form, so leading zeros and a plus
                ' sign disappear: "007" becomes "7" and "+3" becomes "3". Duplicates are kept as
                ' given.
                oPartes.Add(lValor.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Next
        End If
        ' The separator matches the spacing used elsewhere in these statements. With no valid
        ' items the result is an empty string.
        Return String.Join(" , ", oPartes.ToArray())
    End Function

#End Region

End Module
