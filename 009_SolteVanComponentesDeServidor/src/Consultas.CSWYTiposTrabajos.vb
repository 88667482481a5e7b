' Builds the SQL for read-only queries against the DBCentral database: entity, person and organism
' data, members and the members of a company, current addresses with their geographic chain,
' geographic areas, functions, work-use types, thematic wizard groups and municipal authorisation
' types. Almost every method assembles the text in a StringBuilder, embeds its arguments as
' literals, and returns an unexecuted IDbCommand from Database("DBCentral").NewCommand, so the
' caller must run and dispose it; sQueryTiposDocumentacionFunciones returns the bare SQL string
' instead. Comma-separated id lists pass through the private sListaNumerica, which re-emits each
' id as a parsed integer before it is spliced into an IN clause. Every Public and Friend method
' shares one failure path: the exception is written to the server log and replaced by a
' Generic.Log.LogSavedException, so callers never receive the original exception type.
Option Explicit On 

Imports System.Data
Imports System.Text.StringBuilder
Imports SolteVan.Constantes
Imports Generic.Log.Server
Imports Generic.Databases




Partial Public Module Consultas


#Region "FUNCIONES PUBLICAS"


    ' **************************************************************************
    ' Descripción: Retorna la consulta necesaria para obtener los datos de una
    '              persona que son necesarios para su emisión al servidor WEB
    ' Parámetros:  iIdEntidad: Identificador de la entidad que se quiere modificar.
    ' Devuelve:    Consulta con los datos de la persona
    ' *************************************************************************
    Public Function dbCmdSelectPersonas(ByVal iIdEntidad As Integer) As IDbCommand
        ' The entity row and its person row are joined through the WHERE clause, not a JOIN
        ' keyword. An entity with no row in datos_entidades_personas therefore gives an empty
        ' result rather than an error. The id is rendered by the DBCentral literal formatter, so
        ' the command carries the value itself and has no parameters.
        Dim sb As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand

        Try
            sb = New Text.StringBuilder(327)
            sb.Append("SELECT dee.Id_Entidad , dee.Nif ,  dep.Nombre , ")
            sb.Append("DEP.Apellido1 , dep.Apellido2 , dep.fecha_nacimiento , dep.sexo , dep.esempleado ")
            sb.Append(", dep.EsArquitecto , dep.esencargante, dee.Observaciones, Id_Tipo_Entidad ")
            sb.Append("FROM datos_entidades_entidades AS dee , datos_entidades_personas AS dep ")
            ' Both conditions are needed. Without the equality with dep.id_entidad, the comma join
            ' would pair the chosen entity with every person row in the table.
            sb.Append("WHERE dee.id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND dee.id_entidad ")
            sb.Append("= dep.id_entidad ")
            dbCmdCommand = Database("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            ' The exception is logged first and then replaced. It is not passed to the new
            ' LogSavedException, so its details remain only in the log file.
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sb = Nothing
        End Try
        Return dbCmdCommand
    End Function


    ' **************************************************************************
    ' Descripción: Retorna la consulta necesaria para obtener los datos
    '              de una organismo que son necesarios para su emisión al
    '              servidor de tracking
    ' Parámetros:   iIdEntidad: Identificador de la entidad que se quiere modificar.
    ' Devuelve:    Consulta con los datos del organismo
    ' *************************************************************************
    Public Function dbCmdSelectOrganismos(ByVal iIdEntidad As Integer) As IDbCommand
        ' Works like dbCmdSelectPersonas but reads from datos_entidades_organismos. It returns the
        ' organism name and Id_Tipo_Organismo instead of the personal fields, and an entity with
        ' no organism row yields zero rows.
        Dim sb As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand

        Try
            sb = New Text.StringBuilder(243)
            sb.Append("SELECT dee.Id_Entidad , dee.Nif ,  deo.Nombre , ")
            sb.Append("deo.Id_Tipo_Organismo, dee.Observaciones , Id_Tipo_Entidad ")
            sb.Append("FROM datos_entidades_entidades AS dee , datos_entidades_organismos AS ")
            sb.Append("DEO ")
            sb.Append("WHERE dee.id_entidad = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " AND dee.id_entidad ")
            sb.Append("= deo.id_entidad ")

            dbCmdCommand = Database("DBCentral").NewCommand(sb.ToString)
        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sb = Nothing

        End Try
        Return dbCmdCommand
    End Function

    ''' <summary>
    ''' Selecciona los organismos pendientes de actualizar en el servidor web
    ''' </summary>
    Friend Function dbCmdSelectOrganismosCSW(ByVal sIdsEntidades As String) As IDbCommand
        ' Builds one batch query for several organisms from a comma-separated id string that may
        ' arrive wrapped in parentheses. For example, " (5, 8)" is cut to "5, 8", and
        ' sListaNumerica turns that into "5,8" for the IN clause. Unlike dbCmdSelectColegiadosCSW
        ' there is no empty-list branch: an empty or Nothing string throws during trimming or
        ' parsing and ends as LogSavedException.
        Dim _commandText As Text.StringBuilder
        Dim _dbCommand As IDbCommand

        Try
            _commandText = New Text.StringBuilder
            _commandText.Append(" Select deo.id_Entidad, deo.Nombre, deo.Id_Tipo_Organismo, dee.NIF, dee.Id_Propietario, dee.Observaciones As Observaciones ")
            _commandText.Append(" FROM datos_entidades_organismos As deo , datos_entidades_entidades As dee ")
            _commandText.Append(" WHERE deo.id_entidad = dee.id_entidad ")
            ' Outer whitespace is trimmed first, then leading '(' and trailing ')' characters.
            ' Spaces left between a parenthesis and a digit, as in "( 5,8 )", are removed later by
            ' the per-item Trim in sListaNumerica.
            _commandText.Append(" And dee.Id_Entidad In (" & sListaNumerica(sIdsEntidades.Trim().TrimStart("("c).TrimEnd(")"c)) & ")")
            _dbCommand = Database("DBCentral").NewCommand(_commandText.ToString)
            Return _dbCommand
        Catch ex As Exception
            If _dbCommand IsNot Nothing Then
                _dbCommand.Dispose()
                _dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            _commandText = Nothing
        End Try
        Return _dbCommand
    End Function

    ''' <summary>
    ''' Selecciona los Colegiados pendientes de actualizar en el servidor web
    ''' </summary>
    Friend Function dbCmdSelectColegiadosCSW(ByVal sIdsEntidades As String) As IDbCommand
        ' Lists current members, each with one display name and a derived entity type, optionally
        ' limited to a set of entity ids. Person and organism data are both LEFT JOINed, so a
        ' member resolves whether its entity is a person or an organism.
        Dim _commandText As New Text.StringBuilder
        Dim _dbCommand As IDbCommand

        Try
            _commandText.Append(" Select ARQ_Colegiados.Id_Colegiado As Id_Colegiado_Actual, datos_entidades_entidades.Id_Entidad, ")
            ' The person name is built as first surname, two spaces, second surname, a comma and
            ' the first name; for example, A1, A2 and N give "A1  A2,N". With SQL Server's default
            ' null handling, + yields NULL when any part is NULL, such as a missing person row or
            ' a NULL second surname. COALESCE then falls back to the organism name.
            _commandText.Append(" COALESCE (datos_entidades_personas.Apellido1 + '  ' + datos_entidades_personas.Apellido2 + ',' + datos_entidades_personas.Nombre, datos_entidades_organismos.Nombre) AS Nombre, datos_entidades_entidades.NIF as NIF, ")
            ' Id_Tipo_Entidad is derived here rather than read from the entity row.
            ' Id_Tipo_Colegiado 1 maps to 3, and any other value maps to 4, including NULL,
            ' because NULL = 1 is not true.
            _commandText.Append(" CASE WHEN ARQ_Colegiados.Id_Tipo_Colegiado = 1 THEN 3 ELSE 4 END AS Id_Tipo_Entidad ")
            _commandText.Append(" FROM datos_entidades_entidades ")
            _commandText.Append(" INNER JOIN ARQ_Colegiados ")
            _commandText.Append(" ON ARQ_Colegiados.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            _commandText.Append(" LEFT JOIN datos_entidades_personas ")
            _commandText.Append(" ON datos_entidades_personas.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            _commandText.Append(" LEFT JOIN datos_entidades_organismos ")
            _commandText.Append(" ON datos_entidades_organismos.Id_Entidad = datos_entidades_entidades.Id_Entidad ")
            ' Only rows whose Id_Colegiado_Actual equals their own Id_Colegiado are kept, so rows
            ' pointing at a different member id are excluded.
            _commandText.Append(" WHERE ARQ_Colegiados.Id_Colegiado_Actual = ARQ_Colegiados.Id_Colegiado ")
            ' An empty string means no id filter, so every current member is returned. Any other
            ' string, even one of only spaces, goes through parenthesis trimming and
            ' sListaNumerica, where an empty item throws. Nothing fails at .Length and is logged
            ' like any other error.
            If sIdsEntidades.Length > 0 Then
                _commandText.Append(" And ARQ_Colegiados.Id_Entidad IN (" & sListaNumerica(sIdsEntidades.Trim().TrimStart("("c).TrimEnd(")"c)) & ")")
            End If

            _dbCommand = Database("DBCentral").NewCommand(_commandText.ToString)
            Return _dbCommand

        Catch ex As Exception
            If _dbCommand IsNot Nothing Then
                _dbCommand.Dispose()
                _dbCommand = Nothing
            End If
            ' This builder also passes ex.Message to the log call; the other builders pass only
            ' the exception.
            LogServer.SaveErrorInLogFile(ex, ex.Message)
            Throw New Generic.Log.LogSavedException
        Finally
            _commandText = Nothing
        End Try
        Return _dbCommand
    End Function

    ''' <summary>
    ''' Selecciona los Colegiados de una sociedad
    ''' </summary>
    ''' <param name="pIdSociedad">ID de la sociedad</param>
    ''' <param name="bSoloActivos">Solo selecciona los colegiados del último ejercicio (fecha_final = null)</param>
    Friend Function dbCmdSelectColegiadosDeSociedadCSW(ByVal pIdSociedad As String, ByVal bSoloActivos As Boolean) As IDbCommand
        ' Lists the person members linked to one company through arq_sociedadescolegiados. Every
        ' join is INNER, so a member without a datos_entidades_personas row is left out. Here
        ' id_tipo_entidad is read from the entity row, not derived as in dbCmdSelectColegiadosCSW.
        Dim _commandText As Text.StringBuilder
        Dim _dbCommand As IDbCommand

        Try
            _commandText = New Text.StringBuilder(1112)
            _commandText.Append("SELECT arq_colegiados.id_colegiado AS Id_Colegiado_Actual , datos_entidades_entidades.id_entidad ")
            _commandText.Append("AS id_entidad , datos_entidades_personas.nombre ")
            _commandText.Append("AS nombre , datos_entidades_personas.apellido1 AS apellido1 , ")
            _commandText.Append("datos_entidades_personas.apellido2 AS apellido2 , datos_entidades_entidades.id_tipo_entidad ")
            _commandText.Append("AS id_tipo_entidad , datos_entidades_entidades.nif ")
            _commandText.Append("AS nif ")
            _commandText.Append("FROM  ((datos_entidades_entidades datos_entidades_entidades ")
            _commandText.Append("INNER JOIN datos_entidades_personas datos_entidades_personas ")
            _commandText.Append("ON datos_entidades_entidades.id_entidad = datos_entidades_personas.id_entidad) ")
            _commandText.Append("INNER JOIN arq_colegiados arq_colegiados ON datos_entidades_personas.id_entidad ")
            _commandText.Append("= arq_colegiados.id_entidad) ")
            _commandText.Append("INNER JOIN arq_sociedadescolegiados arq_sociedadescolegiados ")
            _commandText.Append("ON arq_colegiados.id_colegiado = arq_sociedadescolegiados.id_colegiado")
            ' pIdSociedad arrives as text, and CType converts it to Double using the current
            ' culture before it is formatted as a literal. Text that does not convert raises an
            ' exception that follows the usual log-and-rethrow path.
            _commandText.Append(" WHERE ARQ_SociedadesColegiados.id_colegiado_sociedad = " & Database("DBCentral").QueryLiteral.FromNumber(CType(pIdSociedad, Double)))
            ' When bSoloActivos is False, links with Fecha_Final set are returned too, so a member
            ' appears once for each stored link row to the company.
            If bSoloActivos Then
                _commandText.Append(" AND ARQ_SociedadesColegiados.Fecha_Final is null ")
            End If
            _commandText.Append(" ")

            _dbCommand = Database("DBCentral").NewCommand(_commandText.ToString)
            Return _dbCommand

        Catch ex As Exception
            If _dbCommand IsNot Nothing Then
                _dbCommand.Dispose()
                _dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            _commandText = Nothing
        End Try
        Return _dbCommand
    End Function

    ' **************************************************************************
    ' Descripción: Retorna la consulta necesaria para obtener los domicilios
    '              de una entidad que son necesarios para su emisión al
    '              servidor WEB
    ' Parámetros:  iIdEntidad: Identificador de la entidad que se quiere modificar.
    ' Devuelve:    Consulta con los domicilios de la entidad
    ' *************************************************************************
    Public Function dbCmdSelectDomiciliosCeWeb(ByVal iIdEntidad As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        ' Returns the current addresses of one object, with names and ids of the municipality,
        ' province, region and country. The join is written in nested form. The address, its
        ' object link, the municipality name and the address-type name are joined first, and the
        ' trailing ON clauses attach that block outward to the province, region and country
        ' chains.
        Dim sb As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand


        Try
            sb = New Text.StringBuilder(728)
            sb.Append("SELECT Id_objeto_con_domicilio as Id_Expediente,deed.Id_Domicilio, Calle, Piso,Numero ")
            sb.Append(", ded.codigo_postal AS Codigo_Postal , Alias, tagi_mun.nombre AS  Concello  ")
            sb.Append(" ,ded.Id_Municipio as Id_Concello ")
            sb.Append(" , Provincias.Nombre AS Provincia, Regiones.Nombre As Autonomia, Paises.Nombre As Pais, Provincias.Id_Area As Id_Provincia, Regiones.Id_Area As Id_Autonomia,  Paises.Id_Area AS Id_Pais ")
            sb.Append(" From Tipos_Areas_Geograficas As Tipos_Areas_Geograficas_Regiones INNER Join ")
            sb.Append(" TIPOS_Areas_Geograficas_Idiomas As Regiones On Tipos_Areas_Geograficas_Regiones.Id_Padre_Area = Regiones.Id_Area LEFT OUTER Join ")
            sb.Append(" TIPOS_Areas_Geograficas_Idiomas As Paises INNER Join ")
            sb.Append(" Tipos_Areas_Geograficas As Tipos_Areas_Geograficas_Paises On Paises.Id_Area = Tipos_Areas_Geograficas_Paises.Id_Padre_Area ON  ")
            sb.Append(" Tipos_Areas_Geograficas_Regiones.Id_Padre_Area = Tipos_Areas_Geograficas_Paises.Id_Area RIGHT OUTER JOIN ")
            sb.Append(" Tipos_Areas_Geograficas AS Tipos_Areas_Geograficas_Provincias INNER JOIN ")
            sb.Append(" TIPOS_Areas_Geograficas_Idiomas AS Provincias ON Tipos_Areas_Geograficas_Provincias.Id_Padre_Area = Provincias.Id_Area RIGHT OUTER JOIN ")
            sb.Append(" DATOS_Domicilios AS ded INNER JOIN ")
            sb.Append(" DATOS_Objetos_Domicilios AS deed ON ded.Id_Domicilio = deed.Id_Domicilio INNER JOIN ")
            sb.Append(" TIPOS_Areas_Geograficas_Idiomas AS tagi_mun ON ded.Id_Municipio = tagi_mun.Id_Area INNER JOIN ")
            ' The chain climbs one level per pair of tables. Tipos_Areas_Geograficas_Provincias is
            ' the municipality's own area row, and its parent is named by Provincias.
            ' Tipos_Areas_Geograficas_Regiones is the province's row, and its parent is named by
            ' Regiones. Tipos_Areas_Geograficas_Paises is the region's row, and its parent is
            ' named by Paises. Each area alias therefore holds the row one level below the name it
            ' yields.
            sb.Append(" TIPOS_Domicilios_Idiomas AS tdi ON deed.Id_Tipo_Domicilio = tdi.Id_Tipo_Domicilio ON Tipos_Areas_Geograficas_Provincias.Id_Area = tagi_mun.Id_Area ON  ")
            sb.Append(" Tipos_Areas_Geograficas_Regiones.Id_Area = Tipos_Areas_Geograficas_Provincias.Id_Padre_Area ")
            ' Only object-address links that are still open are kept, so closed addresses of the
            ' object are not returned.
            sb.Append("WHERE deed.Fecha_Final Is NULL ")
            sb.Append("And deed.id_objeto_con_domicilio = " & Database("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")
            ' Both the municipality name and the address-type name are filtered by iIdIdioma.
            ' Without either filter, each address would repeat once for every language row of that
            ' name.
            sb.Append("And tagi_mun.id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            sb.Append("And tdi.id_idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma) & " ")
            ' Province, region and country names use the fixed language id 2, not iIdIdioma.
            ' Because these conditions are in WHERE, an address is returned only when its whole
            ' chain up to the country resolves with names in that language.
            sb.Append(" And (Provincias.Id_Idioma = 2) And (Regiones.Id_Idioma = 2) And (Paises.Id_Idioma = 2) ")
            dbCmdCommand = Database("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception
            If dbCmdCommand IsNot Nothing Then dbCmdCommand.Dispose()
            dbCmdCommand = Nothing
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sb = Nothing

        End Try
        Return dbCmdCommand
    End Function


#End Region

#Region "Consultas que retornan Strings"

    ''' <summary>
    ''' Crea el comando SQL para recuperar todas las areas geográficas de un determinado ámbito en función del id_area al que estén asociadas
    ''' </summary>
    Friend Function sQuerySelectAreasGeograficas(ByVal iIdiomaActual As Integer, ByVal iAmbitoArea As Integer, ByVal iIdArea As Integer) As IDbCommand

        ' Lists the areas of one scope with their parent id and their name in the requested
        ' language, sorted by that name.
        Dim sbCommand As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand

        Try
            sbCommand = New Text.StringBuilder(168)
            sbCommand.Append("Select Tipos_Areas_Geograficas.Id_Area As Id_Area, ID_Padre_area, ")

            sbCommand.Append("Tipos_Areas_Geograficas_Idiomas.Nombre As Nombre ")
            sbCommand.Append(" FROM TIPOS_Areas_Geograficas ")
            sbCommand.Append(" INNER JOIN Tipos_Areas_Geograficas_Idiomas On ")
            sbCommand.Append(" TIPOS_Areas_Geograficas.Id_Area = ")
            sbCommand.Append(" TIPOS_Areas_Geograficas_Idiomas.Id_Area ")
            sbCommand.Append(" WHERE Tipos_Areas_Geograficas.Id_Ambito_Area = " & Database("DBCentral").QueryLiteral.FromNumber(iAmbitoArea))
            sbCommand.Append(" And TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdiomaActual))
            ' A value of -1 turns off the parent filter and returns the whole scope. Any other
            ' value, including 0, keeps only the direct children of that area.
            If iIdArea <> -1 Then
                sbCommand.Append(" And TIPOS_Areas_Geograficas.Id_padre_Area= " & Database("DBCentral").QueryLiteral.FromNumber(iIdArea))
            End If
            ' For scope 4 only, the row with Id_Area 0 is excluded; every other scope keeps it.
            If iAmbitoArea = 4 Then
                sbCommand.Append(" And TIPOS_Areas_Geograficas.Id_Area<>0 ")
            End If
            sbCommand.Append(" Order By Tipos_Areas_Geograficas_Idiomas.Nombre")

            dbCmdCommand = Database("DBCentral").NewCommand(sbCommand.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbCommand = Nothing
        End Try
        Return dbCmdCommand
    End Function

    ''' <summary>
    ''' Carga las funciones actuales
    ''' </summary>
    ''' <param name="sFuncionesPermitidas">Funciones que puede tener el perfil sobre su arquitecto</param>
    Friend Function sQuerySelectFuncionesActuales(ByVal iIdiomaActual As Integer, ByVal sFuncionesPermitidas As String, Optional iMostrarFuncionesOtrosAgentes As Byte = 0) As IDbCommand

        ' Lists current functions (Fecha_Final null) with id 30 or above, with their names in one
        ' language. Exactly one further restriction is added: an explicit id list when
        ' sFuncionesPermitidas is not empty, otherwise a fixed rule chosen by
        ' iMostrarFuncionesOtrosAgentes.
        Dim sbCommand As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand




        Try
            sbCommand = New Text.StringBuilder(168)
            sbCommand.Append(" Select Tipos_Documentos_Funciones_Colegiados.id_Funcion, Tipos_Documentos_Funciones_Colegiados.Descripcion, Tipos_Documentos_Funciones_Colegiados.Codigo, ")
            sbCommand.Append(" Tipos_Documentos_Funciones_Colegiados.DescripicionLarga, TIPOS_Documentos_Funciones_Colegiados_Idiomas.Id_Idioma, TIPOS_Documentos_Funciones_Colegiados_Idiomas.Nombre, ")
            sbCommand.Append(" TIPOS_Documentos_Funciones_Colegiados_Idiomas.Nombre_Corto ")
            sbCommand.Append(" From Tipos_Documentos_Funciones_Colegiados INNER Join ")
            sbCommand.Append(" TIPOS_Documentos_Funciones_Colegiados_Idiomas On Tipos_Documentos_Funciones_Colegiados.id_Funcion = TIPOS_Documentos_Funciones_Colegiados_Idiomas.id_Funcion ")
            ' This lower bound applies before any optional list. For example, id_Funcion 29 is
            ' never returned, even if it appears in sFuncionesPermitidas.
            sbCommand.Append(" Where Tipos_Documentos_Funciones_Colegiados.id_Funcion >= 30 ")
            sbCommand.Append(" And Fecha_Final Is null ")
            sbCommand.Append(" And Id_Idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdiomaActual))
            'Uno con alguna de las funciones que nos pasan por param
            If sFuncionesPermitidas <> "" Then
                ' In VB, Nothing compares equal to "", so a null list takes the Else branch just
                ' as an empty one does. The list reaches sListaNumerica without parenthesis
                ' trimming, so it must be bare ids such as "30,31"; a value like "(30,31)" fails
                ' to parse.
                sbCommand.Append(" And Tipos_Documentos_Funciones_Colegiados.id_Funcion In ( " & sListaNumerica(sFuncionesPermitidas) & ")")
            Else
                'Si se solicita mostrar funciones exclusivas de otros agentes
                If iMostrarFuncionesOtrosAgentes = 0 Then
                    ' When the flag is 0, ids 34 to 37 are removed by number. Any other value does
                    ' not exclude those ids by number; instead it removes every function flagged
                    ' Exclusivo_Arquitecto.
                    sbCommand.Append(" And Tipos_Documentos_Funciones_Colegiados.id_Funcion Not In ( 34,35,36,37 )")
                Else
                    sbCommand.Append(" And Tipos_Documentos_Funciones_Colegiados.Exclusivo_Arquitecto= 0  ")
                End If
            End If
            dbCmdCommand = Database("DBCentral").NewCommand(sbCommand.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbCommand = Nothing
        End Try
        Return dbCmdCommand
    End Function

    ''' <summary>
    ''' Carga las funciones actuales
    ''' </summary>
    Friend Function sQuerySelectFuncionesActualesSegunTipoEncomenda(ByVal iIdTipoGrupoTematico As Byte, ByVal iIdTipoAutorizacionMunicipal As Byte) As IDbCommand

        ' Reads the Funciones_Permitidas value set for one pair of thematic group and municipal
        ' authorisation type. Both ids are Byte, so ToString can only produce digits from 0 to
        ' 255, and they are embedded directly rather than through the literal formatter.
        Dim sbCommand As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand


        Try
            sbCommand = New Text.StringBuilder(168)
            sbCommand.Append(" Select Id_Tipo_Grupo_Tematico, Id_Tipo_Autorizacion_Municipal, Funciones_Permitidas")
            sbCommand.Append(" From       Tipos_Wizard_Documentos_Grupos_Tematicos ")
            sbCommand.Append(" WHERE Id_Tipo_Grupo_Tematico = " & iIdTipoGrupoTematico.ToString() & "")
            sbCommand.Append(" And Id_Tipo_Autorizacion_Municipal =" & iIdTipoAutorizacionMunicipal.ToString() & "")
            dbCmdCommand = Database("DBCentral").NewCommand(sbCommand.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbCommand = Nothing
        End Try
        Return dbCmdCommand
    End Function
    ''' <summary>
    ''' Consulta de los Tipos de trabajos uso edificación actuales
    ''' </summary>
    Friend Function sQuerySelectTiposTrabajosUsosEdificacionActuales(ByVal iIdiomaActual As Integer, ByVal dtFecha As Date) As IDbCommand

        ' Lists work-use types valid on dtFecha, with their names in one language. The window is
        ' half open: a row applies when Fecha_Inicio_Aplicacion <= dtFecha and
        ' fecha_fin_aplicacion > dtFecha. A row ending exactly on dtFecha is therefore excluded,
        ' while one starting on it is included, and a NULL end date never satisfies the
        ' comparison.
        Dim sbCommand As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand


        Try
            sbCommand = New Text.StringBuilder(168)
            ' The type id is aliased Id_Tipo_Uso here.
            ' sQuerySelectTiposTrabajosUsosPlaneamientoUrbanismo keeps the name
            ' Id_Tipo_Trabajo_Uso, so code reading the two results must use different column
            ' names.
            sbCommand.Append(" Select tipos_trabajos_usos.Id_Tipo_Trabajo_Uso As Id_Tipo_Uso, nombre, Tipos_Trabajos_Usos_Idiomas.ID, fu, orden, Visible, fecha_inicio_Aplicacion, fecha_fin_aplicacion ")
            sbCommand.Append(" From tipos_trabajos_usos inner Join tipos_trabajos_usos_idiomas On tipos_trabajos_usos.Id_Tipo_Trabajo_Uso=tipos_trabajos_usos_idiomas.Id_Tipo_Trabajo_Uso  ")
            sbCommand.Append(" where Id_Idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdiomaActual))
            sbCommand.Append(" And Fecha_Inicio_Aplicacion <= " & Database("DBCentral").QueryLiteral.FromDate(dtFecha) & " And fecha_fin_aplicacion > " & Database("DBCentral").QueryLiteral.FromDate(dtFecha))
            dbCmdCommand = Database("DBCentral").NewCommand(sbCommand.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbCommand = Nothing
        End Try
        Return dbCmdCommand
    End Function
    ''' <summary>
    ''' Consulta de los Tipos de trabajos uso planeamiento actuales
    ''' </summary>
    Friend Function sQuerySelectTiposTrabajosUsosPlaneamientoUrbanismo(ByVal iIdiomaActual As Integer, ByVal dtFecha As Date) As IDbCommand

        ' Builds the same filter and date window as
        ' sQuerySelectTiposTrabajosUsosEdificacionActuales. The only difference is the unaliased
        ' id column; the SQL text itself has no condition separating these uses from the others.
        Dim sbCommand As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand


        Try
            sbCommand = New Text.StringBuilder(168)
            sbCommand.Append(" Select tipos_trabajos_usos.Id_Tipo_Trabajo_Uso, nombre, Tipos_Trabajos_Usos_Idiomas.ID, fu, orden, Visible, fecha_inicio_Aplicacion, fecha_fin_aplicacion ")
            sbCommand.Append(" From tipos_trabajos_usos inner Join tipos_trabajos_usos_idiomas On tipos_trabajos_usos.Id_Tipo_Trabajo_Uso=tipos_trabajos_usos_idiomas.Id_Tipo_Trabajo_Uso  ")
            sbCommand.Append(" where Id_Idioma = " & Database("DBCentral").QueryLiteral.FromNumber(iIdiomaActual))
            sbCommand.Append(" And Fecha_Inicio_Aplicacion <= " & Database("DBCentral").QueryLiteral.FromDate(dtFecha) & " And fecha_fin_aplicacion > " & Database("DBCentral").QueryLiteral.FromDate(dtFecha))
            dbCmdCommand = Database("DBCentral").NewCommand(sbCommand.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbCommand = Nothing
        End Try
        Return dbCmdCommand
    End Function
    ''' <summary>
    ''' Consulta los Tipos de Grupos temáticos en función del Id del grupo Raiz recibido
    ''' </summary>
    Friend Function sQueryTiposGruposTematicosSegunGrupoRaiz(ByVal iIdGrupoRaiz As Integer, ByVal iIdIdioma As Integer) As IDbCommand

        ' Lists the open thematic groups (Fecha_Final null) under one root group, with names in
        ' iIdIdioma. Both ids are formatted with Integer.ToString rather than the literal
        ' formatter.
        Dim sbCommand As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand


        Try
            sbCommand = New Text.StringBuilder(168)
            sbCommand.Append(" Select Convert(int,Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Raiz) as Id_Tipo_Grupo_Raiz, Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Tematico, Tipos_Wizard_Grupos_Tematicos_Idiomas.Nombre, Observaciones, Advertencia, ")
            ' The subquery counts the group's configuration rows whose authorisation type is 0. A
            ' count of 0 yields 1 in Debe_Especificar_Tipo_Autorizacion_Municipal, and any other
            ' count yields 0. For example, a group configured only for types 2 and 5 gets 1.
            sbCommand.Append("(Select Case count(id_tipo_autorizacion_municipal) When 0 Then 1 Else 0 End from   Tipos_Wizard_Documentos_Grupos_Tematicos where Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Tematico=Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_grupo_tematico And id_tipo_autorizacion_municipal=0) As Debe_Especificar_Tipo_Autorizacion_Municipal ")

            sbCommand.Append(" From Tipos_Wizard_Grupos_Raiz_Tematicos INNER Join ")
            sbCommand.Append(" Tipos_Wizard_Grupos_Tematicos_Idiomas On Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Tematico = Tipos_Wizard_Grupos_Tematicos_Idiomas.Id_Tipo_Grupo_Tematico")
            sbCommand.Append(" Where  Tipos_Wizard_Grupos_Raiz_Tematicos.Fecha_Final Is null ")
            sbCommand.Append("  And  (Tipos_Wizard_Grupos_Tematicos_Idiomas.Id_Idioma = " & iIdIdioma.ToString & " )  ")
            sbCommand.Append(" And (Tipos_Wizard_Grupos_Raiz_Tematicos.Id_Tipo_Grupo_Raiz= " & iIdGrupoRaiz.ToString & ")")

            dbCmdCommand = Database("DBCentral").NewCommand(sbCommand.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbCommand = Nothing
        End Try
        Return dbCmdCommand
    End Function

    ''' <summary>
    ''' Funcion que nos retorna todos los elementos de documentacion para un grupo de documentación
    ''' </summary>
    ''' <param name="iIdGrupoDocumental">Es el identificador del Grupo de Documentación</param>
    ''' <param name="iModificados">Indica si vienen algun registro nuevo o modificado</param>
    ''' <returns>la sentencia sql</returns>
    Friend Function sQueryTiposDocumentacionFunciones(ByVal iIdGrupoDocumental As Integer, ByVal iModificados As Integer, ByVal iIdIdioma As Integer) As String

        ' Unlike the other builders, this returns raw SQL text, accumulated in the function's own
        ' return variable, so the caller must create the command. Each row pairs a document of the
        ' group with a function, names both in iIdIdioma, and rows are sorted by orden.
        Try
            sQueryTiposDocumentacionFunciones = " Select TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Grupo_Documental, TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Documentacion, TIPOS_Documentacion_Idiomas.Nombre  As Documentacion "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & "  ,TIPOS_Documentos_Funciones_Colegiados_Idiomas.Nombre As Funcion, TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Funcion, Firma  "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & "   ,Aplicacion_Modificados "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " FROM ((TIPOS_Grupos_Documentales_Documentacion INNER JOIN Tipos_Grupos_Documentales_Documentacion_Funciones "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " On (TIPOS_Grupos_Documentales_Documentacion.Id_Documentacion = Tipos_Grupos_Documentales_Documentacion_Funciones.Id_Documentacion)  And (TIPOS_Grupos_Documentales_Documentacion.Id_Grupo_Documental = Tipos_Grupos_Documentales_Documentacion_Funciones.Id_Grupo_Documental)) "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " INNER Join TIPOS_Documentacion_Idiomas On Tipos_Grupos_Documentales_Documentacion_Funciones.Id_Documentacion = TIPOS_Documentacion_Idiomas.Id_Documentacion) "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " INNER Join TIPOS_Documentos_Funciones_Colegiados_Idiomas On Tipos_Grupos_Documentales_Documentacion_Funciones.Id_Funcion = TIPOS_Documentos_Funciones_Colegiados_Idiomas.id_Funcion "
            ' The parenthesis opened here closes after the
            ' TIPOS_Grupos_Documentales_Documentacion.Fecha_Final test on the next line. Every
            ' condition is joined by And, so the grouping does not change which rows match: both
            ' the document-function link and the group document must be open.
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " Where (TIPOS_Grupos_Documentales_Documentacion_Funciones.Fecha_Final Is NULL) And  (TIPOS_Grupos_Documentales_Documentacion_Funciones.Id_Grupo_Documental = " & iIdGrupoDocumental.ToString() & " "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " And TIPOS_Grupos_Documentales_Documentacion.Fecha_Final Is NULL) "
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " And (TIPOS_Documentos_Funciones_Colegiados_Idiomas.Id_Idioma = " & iIdIdioma.ToString() & ")"
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " And (TIPOS_Documentacion_Idiomas.Id_Idioma = " & iIdIdioma.ToString() & ") "

            ' Only 0 restricts the result to rows with aplicacion_modificados = 0. Any other
            ' value, such as 1 or -1, adds no condition on that column.
            If iModificados = 0 Then
                sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " And aplicacion_modificados = 0"
            End If
            sQueryTiposDocumentacionFunciones = sQueryTiposDocumentacionFunciones & " order by orden"


        Catch ex As Exception
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Consulta los Tipos de Autorización Municipal en función del grupo temático recibido
    ''' </summary>
    Friend Function sQueryTiposAutorizacionMunicipalSegunGrupoTematico(ByVal iIdtipoGrupoTematico As Integer, ByVal iIdIdioma As Integer) As IDbCommand

        ' Lists the municipal authorisation types set up in the thematic wizard, named in
        ' iIdIdioma. It covers either one thematic group or, when the group id is 0, all groups.
        Dim sbCommand As Text.StringBuilder
        Dim dbCmdCommand As IDbCommand


        Try
            sbCommand = New Text.StringBuilder(168)
            ' With a group id, both the group and the authorisation type are selected as int, and
            ' DISTINCT gives one row per pair. With 0, the group column is left out, so DISTINCT
            ' collapses a type shared by several groups into a single row.
            If iIdtipoGrupoTematico <> 0 Then
                sbCommand.Append(" Select DISTINCT Convert(int,Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico) as Id_Tipo_Grupo_Tematico, Convert(int,Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Autorizacion_Municipal) as Id_Tipo_Autorizacion_Municipal,  Tipos_Autorizacion_Municipal_Idiomas.Nombre ")
            Else
                sbCommand.Append(" Select DISTINCT Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Autorizacion_Municipal,  Tipos_Autorizacion_Municipal_Idiomas.Nombre ")
            End If
            sbCommand.Append(" FROM Tipos_Wizard_Grupos_Tematicos_Idiomas INNER JOIN ")
            sbCommand.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos On Tipos_Wizard_Grupos_Tematicos_Idiomas.Id_Tipo_Grupo_Tematico = Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico INNER JOIN ")
            ' Tipos_Autorizacion_Municipal_Idiomas is joined to Tipos_Autorizacion_Municipal
            ' first. The second ON, two lines below, then attaches that pair to the wizard
            ' configuration table.
            sbCommand.Append(" Tipos_Autorizacion_Municipal_Idiomas INNER JOIN ")
            sbCommand.Append(" Tipos_Autorizacion_Municipal On Tipos_Autorizacion_Municipal_Idiomas.Id_Tipo_Autorizacion_Municipal = Tipos_Autorizacion_Municipal.Id_Tipo_Autorizacion_Municipal On  ")
            sbCommand.Append(" Tipos_Wizard_Documentos_Grupos_Tematicos.id_tipo_autorizacion_Municipal = Tipos_Autorizacion_Municipal.Id_Tipo_Autorizacion_Municipal ")
            ' None of the group-name table's columns is selected, but it stays in the join. A
            ' configuration row is therefore kept only when its group has a name in iIdIdioma.
            sbCommand.Append(" WHERE (Tipos_Wizard_Grupos_Tematicos_Idiomas.Id_Idioma = " & iIdIdioma.ToString() & ") ")
            sbCommand.Append(" And (Tipos_Autorizacion_Municipal_Idiomas.id_idioma = " & iIdIdioma.ToString() & ") ")
            If iIdtipoGrupoTematico <> 0 Then
                ' The converted column is compared with the integer argument, matching the
                ' Convert(int, ...) used in the select list for this branch.
                sbCommand.Append(" And (convert(int,Tipos_Wizard_Documentos_Grupos_Tematicos.Id_Tipo_Grupo_Tematico) = " & iIdtipoGrupoTematico.ToString() & ")")
            End If

            dbCmdCommand = Database("DBCentral").NewCommand(sbCommand.ToString)

        Catch ex As Exception

            If dbCmdCommand IsNot Nothing Then
                dbCmdCommand.Dispose()
                dbCmdCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbCommand = Nothing
        End Try
        Return dbCmdCommand
    End Function
#End Region

    ''' <summary>
    ''' Devuelve una lista de identificadores numéricos separados por comas
    ''' </summary>
    Private Function sListaNumerica(ByVal sLista As String) As String
        ' Normalises a comma-separated id list before it is spliced into an IN clause. Each item
        ' is trimmed, parsed as a 64-bit integer in the invariant culture and written back; for
        ' example, " 7, 012 ,-3" becomes "7,12,-3". NumberStyles.Integer allows only surrounding
        ' whitespace and a leading sign. Any other character, an empty item such as in "1,,2", a
        ' trailing comma, or a value outside the Long range throws before any SQL is built, and
        ' the callers' catch blocks log it.
        Dim sValores() As String = sLista.Split(","c)
        For i As Integer = 0 To sValores.Length - 1
            sValores(i) = Long.Parse(sValores(i).Trim(), Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture).ToString(Globalization.CultureInfo.InvariantCulture)
        Next
        ' Items are rejoined with bare commas and no spaces. Split always returns at least one
        ' element, so an empty input reaches Long.Parse and throws rather than producing an empty
        ' IN ().
        Return String.Join(",", sValores)
    End Function

End Module
