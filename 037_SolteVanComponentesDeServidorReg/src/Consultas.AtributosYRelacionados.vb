' Builds the SQL commands, against the database registered as "DBCentral", that read the
' professionals tied to a document and several language-dependent catalogues (work types, folders,
' relation types, procedure types, attributes, building phases, member functions), and that add or
' remove links between documents. Every function assembles the statement text in a StringBuilder,
' embeds its arguments as literals (through QueryLiteral or by plain integer formatting) and
' passes the text to NewCommand. No function opens a connection or executes anything, so the
' caller receives an unexecuted IDbCommand to run and dispose. Where SQL Server and the other
' provider need different syntax there are paired builders, and
' dbCmdSelectAtributosDocumentoVigentes picks one from CurrentDBProvider. A failure while building
' is written with SaveErrorInLogFile and surfaced as Generic.Log.LogSavedException.
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.GestionEconomica
Imports Generic.Log.Server.LogServer

Imports Generic.Databases.Database
Imports System.Data
Imports System.Text
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor


Partial Public Module Consultas

    ''' <summary>
    ''' Builds the SQL Server query listing the professionals attached to an expediente's documents,
    ''' with type description, registration id, share, signature and several forms of the name.
    ''' Passing 0 as iIdDocumento drops the document filter, so the rows then cover every document
    ''' of the expediente. The rows come back in no defined order.
    ''' </summary>
    Friend Function dbCmdSelectProfesionalesDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            ' The capacity is only a starting size; the builder grows if the text turns out
            ' longer.
            sSQL = New StringBuilder(2000)


            sSQL.Append("SELECT     Documentos_Profesionales.Id_Profesional,DATOS_ENTIDADES_entidades.Nif,TIPOS_Profesionales.Descripcion as Tipo, Id_Colegiado,")
            ' In SQL Server a + that meets NULL yields NULL under the default
            ' CONCAT_NULL_YIELDS_NULL setting, so when no Personas row joins, or any of its three
            ' name parts is NULL, the whole "Apellido1 Apellido2, Nombre" string is NULL and
            ' COALESCE falls back to the organism name. For example Apellido1 'X', Apellido2 'Y',
            ' Nombre 'Z' gives 'X Y, Z'.
            sSQL.Append(" coalesce(DATOS_ENTIDADES_Personas.Apellido1+ ' '+DATOS_ENTIDADES_Personas.Apellido2+', '+DATOS_ENTIDADES_Personas.Nombre,DATOS_ENTIDADES_Organismos.Nombre) as Nombre,")
            sSQL.Append(" Documentos_Profesionales.Porcentaje,    Firma, DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo, Documentos_Profesionales.id_Expediente, Documentos_Profesionales.id_documento, profesionales.Id_Tipo_Profesional  ")
            ' Nombre_Completo orders the same parts given-name first and trims trailing blanks
            ' from each, so 'Z  ', 'X ', 'Y' gives 'Z X Y'. NombreSolo, Apellido1 and Apellido2
            ' are also returned separately.
            sSQL.Append(" ,cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo, DATOS_ENTIDADES_Personas.Nombre as NombreSolo,DATOS_ENTIDADES_Personas.Apellido1, DATOS_ENTIDADES_Personas.Apellido2 ")
            ' Entidades, Profesionales and TIPOS_Profesionales are inner joins, so a professional
            ' missing from any of them is left out; Organismos and Personas are left joins, so an
            ' entity may be either kind. Each join closes its own pair of parentheses.
            sSQL.Append(" FROM ((((Documentos_Profesionales INNER JOIN DATOS_ENTIDADES_Entidades ON Documentos_Profesionales.Id_Profesional = DATOS_ENTIDADES_Entidades.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN Datos_Entidades_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = Datos_Entidades_Organismos.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sSQL.Append(" INNER JOIN Profesionales ON Documentos_Profesionales.Id_Profesional = Profesionales.Id_Profesional) INNER JOIN TIPOS_Profesionales ")
            sSQL.Append(" ON Profesionales.Id_Tipo_Profesional = TIPOS_Profesionales.Id_Tipo_Profesional ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" Documentos_Profesionales.Id_Expediente = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Zero is the "all documents" marker, so a document numbered 0 cannot be selected on
            ' its own.
            If iIdDocumento <> 0 Then
                sSQL.Append(" AND Documentos_Profesionales.Id_Documento = ")
                sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            End If

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' The exception is logged and then replaced by a LogSavedException created without
            ' arguments, so the original exception is not attached to what the caller receives.
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function


    ''' <summary>
    ''' OleDb counterpart of the SQL Server builder, with the same joins and filter but Access-style
    ''' IIF/IsNull expressions, fewer columns and a sort by professional id. Nombre_Completo,
    ''' NombreSolo, Apellido1 and Apellido2 exist only in the SQL Server variant's rows.
    ''' </summary>
    Friend Function dbCmdSelectProfesionalesDocumentoOleDb(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(2000)


            sSQL.Append("SELECT Documentos_Profesionales.id_profesional, ")
            ' A NULL NIF is replaced by a single space, so the nif column is never NULL in this
            ' variant.
            sSQL.Append(" IIF(IsNull(Datos_Entidades_Entidades.NIF), ' ', Datos_Entidades_Entidades.NIF) as nif, TIPOS_Profesionales.Descripcion as Tipo, Profesionales.Id_colegiado as Id_Colegiado, ")
            ' Unlike the SQL Server version, the organism name takes precedence here: the person
            ' name is used only when Organismos.Nombre is NULL, and it is built as given name,
            ' first surname, two spaces, second surname.
            sSQL.Append(" IIf(IsNull(Datos_Entidades_Organismos.Nombre),DATOS_ENTIDADES_Personas.Nombre+' '+DATOS_ENTIDADES_Personas.Apellido1+'  '+DATOS_ENTIDADES_Personas.Apellido2,Datos_Entidades_Organismos.Nombre) as Nombre, ")
            sSQL.Append("  Documentos_Profesionales.porcentaje, Firma, ")
            sSQL.Append("  DATOS_ENTIDADES_Organismos.id_tipo_organismo as TipoOrganismo,     Documentos_Profesionales.id_Expediente, Documentos_Profesionales.id_documento, profesionales.id_tipo_profesional   ")

            ' Jet/Access requires multiple joins to be nested in parentheses, which is why there
            ' are four opening ones at the front; adding a join means adding one more there and
            ' closing it after the new ON clause.
            sSQL.Append(" FROM ((((Documentos_Profesionales INNER JOIN DATOS_ENTIDADES_Entidades ON Documentos_Profesionales.Id_Profesional = DATOS_ENTIDADES_Entidades.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN Datos_Entidades_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = Datos_Entidades_Organismos.Id_Entidad) ")
            sSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sSQL.Append(" INNER JOIN Profesionales ON Documentos_Profesionales.Id_Profesional = Profesionales.Id_Profesional) INNER JOIN TIPOS_Profesionales ")
            sSQL.Append(" ON Profesionales.Id_Tipo_Profesional = TIPOS_Profesionales.Id_Tipo_Profesional ")
            sSQL.Append("WHERE ")
            sSQL.Append("Documentos_Profesionales.Id_Expediente = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            If iIdDocumento <> 0 Then
                sSQL.Append(" AND Documentos_Profesionales.Id_Documento = ")
                sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            End If
            ' The ORDER BY is appended after the optional document filter so it stays the last
            ' clause.
            sSQL.Append(" order by Documentos_Profesionales.id_profesional ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())


        Catch e As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Lists work types with their names in language iIdIdioma; a type without a name row in that
    ''' language is dropped by the inner join. The integer is appended straight into the text rather
    ''' than through QueryLiteral.
    ''' </summary>
    Friend Function dbCmdSelectTiposTrabajos(ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(602)

            sSQL.Append("SELECT tipos_documentos_trabajos_idiomas.nombre , tipos_documentos_trabajos_idiomas.id_tipo_trabajo ")
            sSQL.Append("FROM tipos_documentos_trabajos ")
            sSQL.Append("INNER JOIN tipos_documentos_trabajos_idiomas ON ")
            sSQL.Append("tipos_documentos_trabajos.id_tipo_trabajo = tipos_documentos_trabajos_idiomas.id_tipo_trabajo ")
            sSQL.Append("WHERE ( tipos_documentos_trabajos_idiomas.id_idioma = ")
            sSQL.Append(iIdIdioma)
            sSQL.Append(" ")
            sSQL.Append(") ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd


    End Function

    ''' <summary>
    ''' Returns the ids of the work types whose id_tipo_trabajo_grupo equals the argument, with the
    ''' integer formatted by CStr.
    ''' </summary>
    Friend Function dbCmdSelectTiposTrabajosDeGrupo(ByVal iIdTipoTrabajoGrupo As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(602)

            sSQL.Append("SELECT id_tipo_trabajo ")
            sSQL.Append("FROM tipos_documentos_trabajos ")
            sSQL.Append("WHERE id_tipo_trabajo_grupo = " & CStr(iIdTipoTrabajoGrupo))
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Produces the folder list for an expediente: the folders already stored for it with their own
    ''' ids, plus each folder type name in language iIdIdioma that no stored folder uses yet, tagged
    ''' with id -1 instead of a stored id.
    ''' </summary>
    Friend Function dbCmdSelectCarpetas(ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(602)

            ' DISTINCT applies to the whole selected row, not only to id_carpeta, despite the
            ' parentheses.
            sSQL.Append("SELECT DISTINCT(id_carpeta) as id_carpeta, descripcion ")
            sSQL.Append("FROM Carpetas ")
            sSQL.Append("WHERE ( id_expediente = ")
            sSQL.Append(iIdExpediente)
            sSQL.Append(" ) ")

            ' UNION also removes duplicate rows across both halves. Example: a stored folder 5
            ' described 'P' and type names 'P' and 'M' give (5,'P') and (-1,'M'), because 'P' is
            ' excluded from the second half by the NOT IN.
            sSQL.Append(" UNION ")

            sSQL.Append(" SELECT -1 as id_carpeta, nombre as descripcion ")
            sSQL.Append(" FROM TIPOS_Carpetas_Idiomas ")
            sSQL.Append(" WHERE id_idioma = ")
            sSQL.Append(iIdIdioma)
            ' The match is by descripcion text equal to nombre under the database's comparison
            ' rules, not by any id, so a stored folder hides only the type name that equals its
            ' description.
            sSQL.Append(" AND nombre NOT IN (SELECT DISTINCT")
            sSQL.Append("(descripcion) FROM Carpetas ")
            sSQL.Append("WHERE ( id_expediente = ")
            sSQL.Append(iIdExpediente)
            sSQL.Append("))")


            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists relation types with their names in language iIdIdioma, keeping only types whose
    ''' fecha_final is NULL, that is, with no end date set.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosRelaciones(ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(439)

            sSQL.Append("SELECT tipos_documentos_relaciones_idiomas.nombre, tipos_documentos_relaciones.id_tipo_relacion ")
            sSQL.Append("FROM tipos_documentos_relaciones ")
            sSQL.Append("INNER JOIN tipos_documentos_relaciones_idiomas ON tipos_documentos_relaciones.id_tipo_relacion ")
            sSQL.Append("= tipos_documentos_relaciones_idiomas.id_tipo_relacion ")
            sSQL.Append("WHERE ( tipos_documentos_relaciones_idiomas.id_idioma = ")
            sSQL.Append(iIdIdioma)
            sSQL.Append(" ")
            sSQL.Append(") AND ( tipos_documentos_relaciones.fecha_final IS NULL ) ")
            sSQL.Append("")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Lists the id and description of each procedure type whose fecha_final is NULL.
    ''' </summary>
    Friend Function dbCmdSelectTipoTramite(ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(388)

            sSQL.Append("SELECT tipos_documentos_visadotramite.id_visado_tramite, tipos_documentos_visadotramite.descripcion ")
            sSQL.Append("FROM tipos_documentos_visadotramite ")
            sSQL.Append("WHERE (tipos_documentos_visadotramite.fecha_final IS NULL ) ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the attributes stored for one document of one expediente, each with its name in
    ''' language iIdIdioma, sorted by that name. An attribute without a name row in that language is
    ''' dropped by the inner joins.
    ''' </summary>
    Friend Function dbCmdSelectAtributosDocumento(ByVal iIdIdioma As Integer, ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(738)

            sSQL.Append("SELECT documentos_atributos.id_Expediente,documentos_atributos.id_documento, documentos_atributos.id_atributo, tipos_documentos_atributos_idiomas.nombre as Atributo, documentos_atributos.valor  ")
            sSQL.Append("FROM ( documentos_atributos ")
            sSQL.Append("INNER JOIN tipos_documentos_atributos ON documentos_atributos.id_atributo ")
            sSQL.Append("= tipos_documentos_atributos.id_atributo ) ")
            sSQL.Append("INNER JOIN tipos_documentos_atributos_idiomas ON tipos_documentos_atributos.id_atributo ")
            sSQL.Append("= tipos_documentos_atributos_idiomas.id_atributo ")
            sSQL.Append("WHERE ( tipos_documentos_atributos_idiomas.id_idioma = ")
            sSQL.Append(iIdIdioma)
            sSQL.Append(" ) ")
            sSQL.Append("AND ( documentos_atributos.id_documento = ")
            sSQL.Append(iIdDocumento)
            sSQL.Append(" ) AND ( ")
            sSQL.Append("DOCUMENTOS_ATRIBUTOS.ID_EXPEDIENTE = ")
            sSQL.Append(iIdExpediente)
            sSQL.Append(" ) ")

            sSQL.Append(" order by tipos_documentos_atributos_idiomas.nombre ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Reads the stored Valor of a single attribute of one document; iIdAtributo arrives as a
    ''' string and is embedded as a number or as a quoted string depending on its content.
    ''' </summary>
    Friend Function dbCmdSelectValorAtributoDocumento(ByVal iIdAtributo As String, ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(738)

            ' The join with tipos_documentos_atributos adds no column; it keeps only values whose
            ' attribute id exists in that table.
            sSQL.Append("SELECT Valor  ")
            sSQL.Append("FROM ( documentos_atributos ")
            sSQL.Append("INNER JOIN tipos_documentos_atributos ON documentos_atributos.id_atributo ")
            sSQL.Append("= tipos_documentos_atributos.id_atributo ) ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" ( documentos_atributos.id_documento = ")
            sSQL.Append(iIdDocumento)
            sSQL.Append(" ) AND ( ")
            sSQL.Append(" documentos_atributos.id_expediente = ")
            sSQL.Append(iIdExpediente)
            sSQL.Append(" ) ")
            ' IsNumeric decides the literal form: "12" becomes a numeric literal from CDbl, while
            ' "AB" goes through FromString and is quoted. A Nothing argument is not numeric and is
            ' passed to FromString as the empty string.
            If IsNumeric(iIdAtributo) Then
                sSQL.Append(" AND documentos_atributos.id_atributo = " & Database("DBCentral").QueryLiteral.FromNumber(CDbl(iIdAtributo)) & "")
            Else
                sSQL.Append(" AND documentos_atributos.id_atributo = " & Database("DBCentral").QueryLiteral.FromString(If(iIdAtributo, "")) & "")
            End If
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Builds the query for the attribute types in force now, using the SQL Server text when
    ''' CurrentDBProvider is SqlServer and the Access-style text for any other provider. An
    ''' exception from either builder, already logged and wrapped there, is caught here as well,
    ''' logged again and replaced by a new LogSavedException.
    ''' </summary>
    Friend Function dbCmdSelectAtributosDocumentoVigentes() As IDbCommand

        Dim dbCmd As IDbCommand

        Try

            If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                dbCmd = dbCmdSelectAtributosDocumentoVigentesSqlServer()
            Else
                dbCmd = dbCmdSelectAtributosDocumentoVigentesOleDb()
            End If

        Catch e As Exception
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' An attribute type counts as in force when it has no end date, or when the current date lies
    ''' between fecha_inicial and fecha_final, both bounds inclusive. Each row carries an empty
    ''' Valor column next to id_atributo and Ids_Tipos_Titulos_Documentos_Afectados.
    ''' </summary>
    Private Function dbCmdSelectAtributosDocumentoVigentesSqlServer() As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            ' The current moment is converted once and the same literal is used for both bounds.
            Dim sFechaDesde As String = Database("DBCentral").QueryLiteral.FromDate(Now)

            sSQL = New StringBuilder(138)

            sSQL.Append(" SELECT id_atributo,  '' as Valor, Ids_Tipos_Titulos_Documentos_Afectados ")
            sSQL.Append(" FROM tipos_documentos_atributos  ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" (Fecha_final Is Null Or (fecha_inicial<=" & sFechaDesde & " and fecha_final>=" & sFechaDesde & " ))")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Same filter as the SQL Server builder, written with Jet's IsNull() function and extra
    ''' parentheses; the result columns are identical.
    ''' </summary>
    Private Function dbCmdSelectAtributosDocumentoVigentesOleDb() As IDbCommand

        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            Dim sFechaDesde As String = Database("DBCentral").QueryLiteral.FromDate(Now)

            sSQL = New StringBuilder(138)

            sSQL.Append(" SELECT id_atributo,  '' as Valor, Ids_Tipos_Titulos_Documentos_Afectados ")
            sSQL.Append(" FROM tipos_documentos_atributos  ")
            sSQL.Append(" WHERE ")
            sSQL.Append(" ((IsNull(Fecha_final)) Or ((fecha_inicial<=" & sFechaDesde & ") and (fecha_final>=" & sFechaDesde & " )))")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function


    ''' <summary>
    ''' Returns the building phases recorded for one document, each with its full and short name and
    ''' the full and short name of its group, plus Porcentaje and Instalacion. The grupo value is
    ''' itself a phase id whose names come from a second copy of the name table, and both copies are
    ''' filtered on iIdioma, so a row is dropped when either the phase or its group lacks a name in
    ''' that language.
    ''' </summary>
    Public Function dbCmdSelectFasesDocumento(ByVal iIdioma As Integer, ByVal iExpediente As Integer, ByVal iDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(1185)

            sSQL.Append("SELECT documentos_fases_edificacion.id_fase , documentos_fases_edificacion.grupo ")
            sSQL.Append(", tipos_fases_edificacion_idiomas.nombre AS nombre_fase , tipos_fases_edificacion_idiomas.nombre_corto ")
            sSQL.Append("AS nombre_corto_fase , tipos_fases_edificacion_idiomas_1.nombre AS nombre_grupo ")
            sSQL.Append(", tipos_fases_edificacion_idiomas_1.nombre_corto AS nombre_corto_grupo, ")
            sSQL.Append("Documentos_Fases_Edificacion.Porcentaje, ")
            sSQL.Append("Documentos_Fases_Edificacion.Instalacion ")
            sSQL.Append("FROM (( documentos_fases_edificacion ")
            sSQL.Append("INNER JOIN tipos_fases_edificacion ON documentos_fases_edificacion.id_fase ")
            sSQL.Append("= tipos_fases_edificacion.id_fase ")
            sSQL.Append(")INNER JOIN tipos_fases_edificacion_idiomas ON tipos_fases_edificacion.id_fase ")
            sSQL.Append("= tipos_fases_edificacion_idiomas.id_fase ")
            ' The alias tipos_fases_edificacion_idiomas_1 lets the SELECT and WHERE tell the
            ' group's name row apart from the phase's own.
            sSQL.Append(")INNER JOIN tipos_fases_edificacion_idiomas tipos_fases_edificacion_idiomas_1 ")
            sSQL.Append("ON documentos_fases_edificacion.grupo = tipos_fases_edificacion_idiomas_1.id_fase ")
            sSQL.Append("WHERE ( tipos_fases_edificacion_idiomas.id_idioma = ")
            sSQL.Append(iIdioma)
            sSQL.Append(" ) AND ")
            sSQL.Append("( tipos_fases_edificacion_idiomas_1.id_idioma = ")
            sSQL.Append(iIdioma)
            sSQL.Append(" ) AND ( ")
            sSQL.Append("DOCUMENTOS_FASES_EDIFICACION.ID_EXPEDIENTE = ")
            sSQL.Append(iExpediente)
            sSQL.Append(" ) AND ( ")
            sSQL.Append("DOCUMENTOS_FASES_EDIFICACION.ID_DOCUMENTO = ")
            sSQL.Append(iDocumento)
            sSQL.Append(" ) ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Lists the id and name of each member function in language iIdIdioma.
    ''' </summary>
    Friend Function dbCmdSelectFuncionesColegiados(ByVal iIdIdioma As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(250)

            sSQL.Append("SELECT id_funcion, nombre ")
            sSQL.Append("FROM tipos_documentos_funciones_colegiados_idiomas ")
            sSQL.Append("WHERE ")
            sSQL.Append(" (tipos_documentos_funciones_colegiados_idiomas.id_idioma = ")
            sSQL.Append(iIdIdioma)
            sSQL.Append(" ) ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Returns the documents related to one document, with the relation type id and its name in
    ''' language iIdIdioma, keeping only relation types currently in force. Columns such as
    ''' id_expediente, fecha_inicial and id_idioma carry no table prefix, so the database resolves
    ''' each against the joined tables.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosRelacionados(ByVal iIdIdioma As Integer, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(720)

            sSQL.Append("SELECT id_documento_rel , documentos_relacionados.id_tipo_relacion , nombre ")
            sSQL.Append("FROM (documentos_relacionados ")
            sSQL.Append("INNER JOIN tipos_documentos_relaciones ON documentos_relacionados.id_tipo_relacion ")
            sSQL.Append("= tipos_documentos_relaciones.id_tipo_relacion ")
            sSQL.Append(")INNER JOIN tipos_documentos_relaciones_idiomas ON tipos_documentos_relaciones.id_tipo_relacion ")
            sSQL.Append("= tipos_documentos_relaciones_idiomas.id_tipo_relacion ")
            sSQL.Append("WHERE id_expediente = ")
            sSQL.Append(iIdExpediente)
            sSQL.Append(" AND id_documento = ")
            sSQL.Append(iIdDocumento)
            sSQL.Append(" ")
            ' Validity is strict on both ends: a NULL bound is open, otherwise fecha_inicial must
            ' be before now and fecha_final after now, so a type whose bound equals the current
            ' instant is excluded. Now is read separately for each bound.
            sSQL.Append("AND ((fecha_inicial IS NULL) OR (fecha_inicial < ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sSQL.Append(")) AND ")
            sSQL.Append("((fecha_final IS NULL) OR (fecha_final > ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sSQL.Append(")) ")
            sSQL.Append(" AND id_idioma = ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdIdioma))
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Builds the INSERT that links iIdDocumentoRel to iIdDocumento within an expediente under
    ''' relation type iIdRelacion and records the modifying user. The command adds the row without
    ''' checking for an existing link.
    ''' </summary>
    Friend Function dbCmdInsertDocumentoRelacionado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentoRel As Integer, ByVal iIdRelacion As Integer, ByVal sUsuario As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(510)

            sSQL.Append("INSERT INTO documentos_relacionados ( id_expediente , id_documento , id_documento_rel ")
            sSQL.Append(", id_tipo_relacion , ultima_modificacion_fecha , ultima_modificacion_usuario ")
            sSQL.Append(") VALUES ( ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sSQL.Append(" , ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sSQL.Append(" ")
            sSQL.Append(", ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdDocumentoRel))
            sSQL.Append(" , ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromNumber(iIdRelacion))
            sSQL.Append(" ")
            sSQL.Append(", ")
            ' The timestamp is taken when the command is built, not when it runs, so a command
            ' kept for later records the earlier time.
            sSQL.Append(Database("DBCentral").QueryLiteral.FromDateTime(Now))
            sSQL.Append(" , ")
            sSQL.Append(Database("DBCentral").QueryLiteral.FromString(sUsuario))
            sSQL.Append(" ) ")

            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Deletes the link between a document and a related document within an expediente. The
    ''' relation type is not part of the filter, so each row for that pair is removed, whatever its
    ''' type.
    ''' </summary>
    Friend Function dbCmdDeleteDocumentoRelacionado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdDocumentoRel As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sSQL As StringBuilder

        Try
            sSQL = New StringBuilder(324)

            sSQL.Append("DELETE ")
            sSQL.Append("FROM documentos_relacionados ")
            sSQL.Append("WHERE id_expediente = " & Database("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            sSQL.Append("AND id_documento = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " AND ")
            sSQL.Append("id_documento_rel = " & Database("DBCentral").QueryLiteral.FromNumber(iIdDocumentoRel) & " ")
            dbCmd = Database("DBCentral").NewCommand(sSQL.ToString())

        Catch e As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            SaveErrorInLogFile(e)
            Throw New Generic.Log.LogSavedException
        Finally
            sSQL = Nothing
        End Try

        Return dbCmd
    End Function

End Module
