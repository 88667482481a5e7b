' Builds SQL SELECT commands against the "DBCentral" database that read document, expediente,
' address, encargante, colegiado and professional data, mostly keyed by an
' id_objeto_unico_avisable value or an entity id. Each function concatenates the SQL text in a
' StringBuilder, renders every numeric value through the DBCentral QueryLiteral.FromNumber helper,
' and returns an unexecuted IDbCommand from NewCommand. Nothing is executed or disposed on
' success, so the caller owns the command. The functions share no state and may be called in any
' order. Every failure is logged and replaced by LogSavedException.
#Region "Imports"

Imports System.Text

#End Region

Partial Public Module Consultas

#Region "Methods"

#Region "XML"

    ''' <summary>
    ''' Returns a command listing one row per encargante of the document whose
    ''' id_objeto_unico_avisable matches, with its NIF, display name, Porcentaje and IRPF. The key
    ''' arrives as a String and is converted with CDbl before being rendered, so a non-numeric value
    ''' throws inside the Try and ends as a logged LogSavedException.
    ''' </summary>
    Friend Function dbCmdSelectXMLEncargantesDocumento(ByVal iObjetoUnico As String) As IDbCommand
        Dim sbSQL As StringBuilder

        Try
            sbSQL = New StringBuilder(470)

            sbSQL.Append("Select d.id_expediente , d.id_documento, de.id_encargante, e.Nif, ")
            ' Concatenating with + yields NULL in SQL Server when any part is NULL (under the
            ' default CONCAT_NULL_YIELDS_NULL setting), so coalesce falls back to the organismo
            ' name. For example, nombre 'Ana', apellido1 'Ruiz', apellido2 NULL gives the
            ' organismo name, or NULL if the entity has no organismo row either.
            sbSQL.Append(" coalesce(p.nombre+ ' '+ p.apellido1+' '+p.apellido2,o.nombre) as Nombre,")
            sbSQL.Append(" Porcentaje,IRPF  ")
            sbSQL.Append(" From DATOS_ENTIDADES_Entidades As e INNER Join ")
            ' The inner join keeps only entities that are encargantes. The two outer joins let an
            ' entity with only a persona row or only an organismo row still appear, with NULLs
            ' from the missing side.
            sbSQL.Append("    Documentos_Encargantes As de On e.Id_Entidad = de.id_Encargante LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos As o On de.id_Encargante = o.Id_Entidad LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas As p On de.id_Encargante = p.Id_Entidad INNER Join ")
            ' The join uses the expediente and document pair, so an id_documento value repeated
            ' under another expediente does not match.
            sbSQL.Append(" Documentos As d On de.Id_Expediente = d.Id_Expediente And de.Id_Documento = d.Id_Documento ")
            sbSQL.Append(" Where d.id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(CDbl(iObjetoUnico)))

            dbCmdSelectXMLEncargantesDocumento = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            ' Disposes a command already assigned to the return value before clearing it, so a
            ' failed call never hands back a command.
            If Not (dbCmdSelectXMLEncargantesDocumento Is Nothing) Then

                dbCmdSelectXMLEncargantesDocumento.Dispose()
                dbCmdSelectXMLEncargantesDocumento = Nothing

            End If

            ' The original exception is written to the log file and replaced by a
            ' LogSavedException built without arguments. Callers therefore receive a marker that
            ' the error is already logged, not the original exception.
            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            ' Only clears the local reference; a StringBuilder holds no unmanaged resources to
            ' release.
            sbSQL = Nothing

        End Try

    End Function

    'Esta consulta es para los documentos y expedientes
    Friend Function dbCmdSelectXMLSituacionExpediente(ByVal iObjetoUnicoDocumento As Integer) As IDbCommand

        ' Returns a command with the current address of the expediente that owns the document
        ' identified by id_objeto_unico_avisable: street line, municipality and locality names, a
        ' combined Situacion, postal code and the municipality's id_area. The address is reached
        ' through DATOS_OBJETOS_DOMICILIOS, whose id_objeto_con_domicilio is matched to the
        ' expediente id. Only links with fecha_final NULL count as current.
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(928)

            'completamos la situacion del expediente sin el codigo postal
            sbSQL.Append("SELECT rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,''))+' ' AS Calle, ")
            sbSQL.Append(" tagi_mun.nombre AS Municipio , tagi_loc.nombre AS Localidad ,  ")
            ' Situacion repeats the Calle expression and appends ', ' plus the municipality. With
            ' calle 'Mayor', numero '5' and piso NULL, the parts are 'Mayor' + ', 5' + rtrim(' ')
            ' + ' ', so Calle is 'Mayor, 5 ', and with municipality 'Villa' Situacion is 'Mayor, 5
            ' , Villa'. With a blank numero, rtrim leaves ',', which SQL Server compares equal to
            ' ', ' because trailing spaces are ignored, so the CASE drops the lone comma.
            sbSQL.Append(" rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,''))+' ' + ', '+tagi_mun.nombre AS Situacion, ")
            ' Only this document-keyed variant returns the municipality id_area; the
            ' expediente-keyed variant below stops at Cp.
            sbSQL.Append(" ded.codigo_postal AS Cp , tagi_mun.id_area ")

            ' These are comma joins with every link condition in the WHERE clause. A missing
            ' locality, municipality or address-type row in the requested language therefore drops
            ' the whole address rather than returning NULL names.
            sbSQL.Append(" FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS ")

            sbSQL.Append("AS deed , tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")

            sbSQL.Append("AS tagi_loc , tipos_domicilios_idiomas AS tdi, documentos d, expedientes e ")

            sbSQL.Append(" WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS NULL ")

            sbSQL.Append(" AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
            ' All three translated tables are filtered by the same fixed language id 2, so names
            ' and address type come from one language. Here the language is not a parameter,
            ' unlike in dbCmdSelectXMLDomiciliosEntidad.
            sbSQL.Append(" AND tagi_mun.id_idioma = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(2))
            sbSQL.Append(" AND TAGI_LOC.ID_IDIOMA = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(2))
            sbSQL.Append(" AND deed.id_tipo_domicilio= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(2) & " ")
            ' Joining expedientes to documentos lets the document key select the expediente whose
            ' addresses are read. An expediente with several current addresses yields one row per
            ' address.
            sbSQL.Append(" AND e.id_Expediente=d.id_Expediente ")
            sbSQL.Append(" AND e.id_expediente=deed.id_objeto_con_domicilio ")
            sbSQL.Append(" AND d.id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnicoDocumento))

            dbCmdSelectXMLSituacionExpediente = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLSituacionExpediente Is Nothing) Then dbCmdSelectXMLSituacionExpediente.Dispose()
            dbCmdSelectXMLSituacionExpediente = Nothing

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    'Esta consulta es para cuando emite el expediente
    Friend Function dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente(ByVal iObjetoUnicoExpediente As Integer) As IDbCommand

        ' Runs the same address query as dbCmdSelectXMLSituacionExpediente, but keyed by the
        ' expediente's own id_objeto_unico_avisable, so documentos is not joined and no id_area
        ' column is returned. Callers reading columns by position cannot treat the two result
        ' shapes as identical.
        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(928)

            'completamos la situacion del expediente sin el codigo postal
            sbSQL.Append("SELECT rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,''))+' ' AS Calle, ")
            sbSQL.Append(" tagi_mun.nombre AS Municipio , tagi_loc.nombre AS Localidad , ")
            sbSQL.Append(" rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,''))+' ' + ', '+tagi_mun.nombre AS Situacion, ")
            sbSQL.Append(" ded.codigo_postal AS Cp ")

            sbSQL.Append("FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS ")

            sbSQL.Append("AS deed , tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")

            sbSQL.Append("AS tagi_loc , tipos_domicilios_idiomas AS tdi,  expedientes e ")

            sbSQL.Append(" WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS NULL ")

            sbSQL.Append(" AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
            sbSQL.Append(" AND tagi_mun.id_idioma = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(2))
            sbSQL.Append(" AND TAGI_LOC.ID_IDIOMA = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(2))
            sbSQL.Append(" AND deed.id_tipo_domicilio= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(2) & " ")
            sbSQL.Append(" AND e.id_expediente=deed.id_objeto_con_domicilio ")
            ' The key is compared with the expedientes column, not with the documentos one used by
            ' the document variant.
            sbSQL.Append(" AND e.id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnicoExpediente))

            dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente Is Nothing) Then dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente.Dispose()
            dbCmdSelectXMLSituacionExpedienteDeObjetoUnicoAvisableEnExpediente = Nothing

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command yielding NIF and display name for one entity id. Personas is right-joined
    ''' to Entidades, so the entity row is kept even without a persona row, and the organismo name
    ''' then fills Nombre through coalesce. An id with no Entidades row gives an empty result.
    ''' </summary>
    Friend Function dbCmdSelectXMLNifEntidad(ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(482)

            sbSQL.Append(" SELECT Nif,")
            sbSQL.Append(" coalesce(p1.nombre+ ' '+p1.apellido1+' '+p1.apellido2,o1.nombre) as Nombre")


            sbSQL.Append(" From DATOS_ENTIDADES_Personas As p1 RIGHT OUTER Join ")
            sbSQL.Append("   DATOS_ENTIDADES_Entidades As de1 On p1.Id_Entidad = de1.Id_Entidad LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos As o1 On de1.Id_Entidad = o1.Id_Entidad ")

            sbSQL.Append(" WHERE ")
            sbSQL.Append("  de1.Id_Entidad = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad) & " ")

            dbCmdSelectXMLNifEntidad = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLNifEntidad Is Nothing) Then

                dbCmdSelectXMLNifEntidad.Dispose()
                dbCmdSelectXMLNifEntidad = Nothing

            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command listing the current addresses of the object whose id is passed as
    ''' iIdEntidad, with address-type name, street line, municipality, locality and postal code in
    ''' language iIdioma. For example, iTipoDomicilio 3 with bMandarFactura True adds both optional
    ''' filters, while the defaults -1 and False add neither and return every current address.
    ''' </summary>
    Friend Function dbCmdSelectXMLDomiciliosEntidad(ByVal iIdEntidad As Integer, _
            ByVal iIdioma As Integer, Optional ByVal iTipoDomicilio As Integer = -1, Optional ByVal bMandarFactura As Boolean = False) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(928)

            ' Unlike the expediente queries, this uses no trimming or CASE. With calle 'Mayor',
            ' numero NULL and piso NULL, the result is 'Mayor, ' + '' + ' ' + '' = 'Mayor,  ',
            ' keeping the comma and spaces.
            sbSQL.Append("Select tdi.nombre As TD , Isnull(ded.calle,'') + ', ' + Isnull(ded.numero,'') + ' ' + Isnull(ded.piso,'') AS Calle ")
            sbSQL.Append(", tagi_mun.nombre AS Municipio , tagi_loc.nombre AS Localidad ")
            ' Isnull keeps Cp non-NULL for addresses without a postal code.
            sbSQL.Append(", Isnull(ded.codigo_postal,'') AS Cp ")

            sbSQL.Append("FROM DATOS_DOMICILIOS AS ded , DATOS_OBJETOS_DOMICILIOS ")

            sbSQL.Append("AS deed , tipos_areas_geograficas_idiomas AS tagi_mun , tipos_areas_geograficas_idiomas ")

            sbSQL.Append("AS tagi_loc , tipos_domicilios_idiomas AS tdi ")

            sbSQL.Append(" WHERE deed.id_domicilio = ded.id_domicilio AND deed.fecha_final IS NULL ")

            sbSQL.Append(" AND tagi_mun.id_area = ded.id_municipio AND tagi_loc.id_area = ded.id_localidad ")
            sbSQL.Append(" AND tagi_mun.id_idioma = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            sbSQL.Append(" AND TAGI_LOC.ID_IDIOMA = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma))
            sbSQL.Append(" AND deed.id_tipo_domicilio= tdi.id_tipo_domicilio AND tdi.id_idioma = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdioma) & " ")

            ' -1 is the sentinel for no type filter, so an address type whose id is -1 cannot be
            ' requested.
            If iTipoDomicilio <> -1 Then
                sbSQL.Append(" AND tdi.Id_Tipo_Domicilio = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iTipoDomicilio))
            End If

            If bMandarFactura Then
                sbSQL.Append(" AND deed.mandarfactura =1 ")

            End If

            ' iIdEntidad is compared with id_objeto_con_domicilio, the same column the expediente
            ' queries match against an expediente id.
            sbSQL.Append(" AND deed.id_objeto_con_domicilio= " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            dbCmdSelectXMLDomiciliosEntidad = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLDomiciliosEntidad Is Nothing) Then dbCmdSelectXMLDomiciliosEntidad.Dispose()
            dbCmdSelectXMLDomiciliosEntidad = Nothing

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command with the identifying data of the document found by its key and of its
    ''' expediente: codes, titles, delegations, formatting, study code, title type, visado, entry
    ''' date and source application ids.
    ''' </summary>
    Friend Function dbCmdSelectXMLDocumento(ByVal iObjetoUnico As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(384)

            'codigo_expediente,titulo_expediente,titulo_documento,codigo_documento,delegacion_economica,
            'delegacion_tramite,visado

            sbSQL.Append("SELECT d.id_expediente , d.Id_Documento ,  Expediente_Codigo , e.titulo as Expediente_Titulo, ")
            ' Documento_Codigo is built in SQL. Expediente_Codigo 'A12' with id_documento 3 gives
            ' 'A12, 3', and a NULL Expediente_Codigo makes the whole code NULL.
            sbSQL.Append(" d.titulo  as Documento_Titulo, Expediente_Codigo+', '+convert(varchar,id_documento) as Documento_Codigo, ")
            sbSQL.Append(" d.Id_Delegacion_Economica,d.Id_Delegacion_Tramite,d.Id_Tratamiento_Formato,e.Expediente_Codigo_Estudio, d.Id_Tipo_Documento_Titulo, d.Id_Visado_Tramite,d.Fecha_Entrada,d.Id_Aplicacion_Origen ")

            ' This is an inner comma join, so a document whose expediente row is missing returns
            ' no row.
            sbSQL.Append(" FROM documentos d, expedientes e  ")

            sbSQL.Append("WHERE e.id_expediente=d.id_expediente ")

            sbSQL.Append(" AND d.id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))

            dbCmdSelectXMLDocumento = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLDocumento Is Nothing) Then dbCmdSelectXMLDocumento.Dispose()
            dbCmdSelectXMLDocumento = Nothing

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command with the expediente's id, code, title, study code, archive code and entry
    ''' date. It looks the expediente up directly by its own id_objeto_unico_avisable, with no
    ''' joins.
    ''' </summary>
    Friend Function dbCmdSelectXMLExpediente(ByVal iObjetoUnico As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(384)

            sbSQL.Append("SELECT e.id_expediente ,  Expediente_Codigo , e.titulo as Expediente_Titulo,e.Expediente_Codigo_Estudio, e.expediente_codigo_archivo, fecha_entrada  ")

            sbSQL.Append(" FROM expedientes e  ")

            sbSQL.Append("WHERE  ")

            sbSQL.Append(" e.id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))

            dbCmdSelectXMLExpediente = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLExpediente Is Nothing) Then dbCmdSelectXMLExpediente.Dispose()
            dbCmdSelectXMLExpediente = Nothing

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command for one colegiado entity's participation in one document; both the
    ''' document key and the entity id must match. id_colegiado comes back as varchar and Porcentaje
    ''' as the output of dbo.moneda, not as the raw columns, together with the cobro management type
    ''' and Id_Canal.
    ''' </summary>
    Friend Function dbCmdSelectXMLColegiadoDocumento(ByVal iObjetoUnico As Integer, ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(1100)

            sbSQL.Append("SELECT  d.id_Expediente,d.id_documento,c.id_entidad, c.id_tipo_colegiado, convert(varchar,dc.id_colegiado) as id_colegiado, ")
            sbSQL.Append(" coalesce(e.Nombre+ ' '+e.apellido1+' '+e.apellido2,o.nombre) as Nombre, ")
            sbSQL.Append(" dbo.moneda(Porcentaje,0) as Porcentaje, dc.id_gestion_cobro as Tipo_Gestion_Cobro ,dc.id_canal as Id_Canal")

            sbSQL.Append(" From Documentos_Colegiados As dc INNER Join ")
            sbSQL.Append("   ARQ_Colegiados As c On dc.Id_Colegiado = c.Id_Colegiado LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas As e On c.Id_Entidad = e.Id_Entidad LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos As o On c.Id_Entidad = o.Id_Entidad INNER Join ")
            sbSQL.Append(" Documentos As d On dc.Id_Expediente = d.Id_Expediente And dc.Id_Documento = d.Id_Documento ")

            ' The filter is on c.id_entidad rather than on a colegiado id, so every colegiado
            ' registration of that entity on the document matches, each as its own row.
            sbSQL.Append(" where c.id_entidad = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sbSQL.Append(" And d.id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))

            dbCmdSelectXMLColegiadoDocumento = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLColegiadoDocumento Is Nothing) Then

                dbCmdSelectXMLColegiadoDocumento.Dispose()
                dbCmdSelectXMLColegiadoDocumento = Nothing

            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command with the same nine column aliases as dbCmdSelectXMLColegiadoDocumento,
    ''' except Id_Tipo_Profesional in fourth place, so the same reader can consume both.
    ''' Id_Profesional is exposed as id_entidad and is also the id used to fetch persona and
    ''' organismo names.
    ''' </summary>
    Friend Function dbCmdSelectXMLProfesionalDocumento(ByVal iObjetoUnico As Integer, ByVal iIdEntidad As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(600)

            '----- Código añadido por la peculiaridad de tener en el XML de Versat los profesionales de Autocad en una nueva cláusula - Estudio --------
            sbSQL.Append(" Select     d.Id_Expediente, d.Id_Documento, Documentos_Profesionales.Id_Profesional As id_entidad, Profesionales.Id_Tipo_Profesional, id_colegiado, ")
            sbSQL.Append(" COALESCE (e.Nombre + ' ' + e.Apellido1 + ' ' + e.Apellido2, o.Nombre) AS Nombre, dbo.Moneda(Documentos_Profesionales.Porcentaje, 0)  ")
            ' The query reads no per-document value for these two columns, so every professional
            ' row reports 1 for both Tipo_Gestion_Cobro and Id_Canal.
            sbSQL.Append(" AS Porcentaje, 1 AS Tipo_Gestion_Cobro, 1 AS Id_Canal ")
            sbSQL.Append(" FROM         Profesionales INNER JOIN ")
            sbSQL.Append(" Documentos_Profesionales ON Profesionales.Id_Profesional = Documentos_Profesionales.Id_Profesional INNER JOIN ")
            sbSQL.Append(" Documentos AS d ON Documentos_Profesionales.Id_Expediente = d.Id_Expediente AND  ")
            sbSQL.Append(" Documentos_Profesionales.Id_Documento = d.Id_Documento LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas AS e ON Profesionales.Id_Profesional = e.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos AS o ON Profesionales.Id_Profesional = o.Id_Entidad ")
            sbSQL.Append(" WHERE d.Id_Objeto_Unico_Avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            ' Both conditions must hold, so the result is only this professional's row or rows for
            ' the given document.
            sbSQL.Append(" AND Profesionales.id_profesional = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            dbCmdSelectXMLProfesionalDocumento = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLProfesionalDocumento Is Nothing) Then

                dbCmdSelectXMLProfesionalDocumento.Dispose()
                dbCmdSelectXMLProfesionalDocumento = Nothing

            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command with entity id, NIF and display name for one colegiado id. Entidades is
    ''' inner joined, so a colegiado whose entity row is missing returns nothing, while persona and
    ''' organismo rows are optional.
    ''' </summary>
    Friend Function dbCmdSelectXmlColegiado(ByVal IdColegiado As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(470)

            sbSQL.Append(" SELECT     d.id_Entidad, e.NIF, COALESCE (p.Nombre+' '+p.Apellido1 + ' ' + p.Apellido2, o.Nombre) AS Nombre  ")
            sbSQL.Append(" FROM         arq_colegiados d INNER JOIN ")
            sbSQL.Append("  DATOS_ENTIDADES_Entidades e ON d.id_entidad = e.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos o ON d.id_Entidad = o.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas p ON d.id_entidad = p.Id_Entidad AND d.id_entidad = p.Id_Entidad ")
            sbSQL.Append(" WHERE id_colegiado = " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(IdColegiado) & "")

            dbCmdSelectXmlColegiado = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXmlColegiado Is Nothing) Then

                dbCmdSelectXmlColegiado.Dispose()
                dbCmdSelectXmlColegiado = Nothing

            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

    ''' <summary>
    ''' Returns a command listing every colegiado on the document found by its key, with entity,
    ''' type, percentage, cobro management type and NIF. Unlike dbCmdSelectXMLColegiadoDocumento, it
    ''' applies no entity filter, returns id_colegiado and Porcentaje unconverted, and has no
    ''' Id_Canal column.
    ''' </summary>
    Friend Function dbCmdSelectXMLColegiadosDocumento(ByVal iObjetoUnico As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(1100)

            sbSQL.Append("SELECT  d.id_Expediente,d.id_documento,c.id_entidad, c. id_tipo_colegiado, dc.id_colegiado, ")
            sbSQL.Append(" coalesce(e.Nombre+' '+e.apellido1+' '+e.apellido2,o.nombre) as Nombre, ")
            sbSQL.Append(" Porcentaje, dc.id_gestion_cobro as Tipo_Gestion_Cobro , Nif ")
            sbSQL.Append(" From Documentos_Colegiados As dc INNER Join ")
            sbSQL.Append(" ARQ_Colegiados As c On dc.Id_Colegiado = c.Id_Colegiado INNER Join ")
            ' The inner join to Entidades drops colegiados whose entity row is missing; the
            ' single-entity colegiado query does not join Entidades at all.
            sbSQL.Append(" DATOS_ENTIDADES_Entidades As de On c.Id_Entidad = de.Id_Entidad LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Personas As e On de.Id_Entidad = e.Id_Entidad LEFT OUTER Join ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos As o On de.Id_Entidad = o.Id_Entidad INNER Join ")
            sbSQL.Append(" Documentos As d On dc.Id_Expediente = d.Id_Expediente And dc.Id_Documento = d.Id_Documento ")
            sbSQL.Append(" WHERE ")
            sbSQL.Append(" d.id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))

            dbCmdSelectXMLColegiadosDocumento = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLColegiadosDocumento Is Nothing) Then

                dbCmdSelectXMLColegiadosDocumento.Dispose()
                dbCmdSelectXMLColegiadosDocumento = Nothing

            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns a command listing the colegiados on a document plus, for each colegiado that acts as
    ''' a sociedad, its members whose Firma flag is 1, all in one ordered result. The first SELECT
    ''' gives each linked colegiado, with id_colegiado_sociedad equal to its own id. The second
    ''' reaches members through Documentos_Colegiados_Sociedades, which links a sociedad colegiado
    ''' on the document to a member colegiado.
    ''' </summary>
    Friend Function dbCmdSelectXMLColegiadosSociedadesDocumento(ByVal iObjetoUnico As Integer) As IDbCommand

        Dim sbSQL As StringBuilder

        Try

            sbSQL = New StringBuilder(1100)

            sbSQL.Append(" Select  documentos.id_Expediente, documentos.id_documento, arq_colegiados.id_entidad, arq_colegiados.id_tipo_colegiado, arq_colegiados.id_colegiado As id_colegiado, coalesce(datos_entidades_personas.Nombre +' '+datos_entidades_personas.apellido1+' '+datos_entidades_personas.apellido2,datos_entidades_organismos.nombre) as Nombre,  ")
            sbSQL.Append(" Porcentaje, documentos_colegiados.id_gestion_cobro as Tipo_Gestion_Cobro , Nif  ,arq_colegiados.id_colegiado as id_colegiado_sociedad, Firma ")
            ' The nested joins bind inside out. ARQ_Colegiados joins Documentos_Colegiados, that
            ' result joins Documentos on the expediente and document pair, and the whole then
            ' joins Entidades on the entity id; the three ON clauses close in that order.
            sbSQL.Append(" FROM         DATOS_ENTIDADES_Entidades INNER JOIN ")
            sbSQL.Append(" Documentos INNER JOIN ")
            sbSQL.Append(" ARQ_Colegiados INNER JOIN ")
            sbSQL.Append(" Documentos_Colegiados ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado ON  ")
            sbSQL.Append(" Documentos.Id_Documento = Documentos_Colegiados.Id_Documento AND Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente ON  ")
            sbSQL.Append(" DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append(" DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad LEFT OUTER JOIN ")
            sbSQL.Append("  DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            sbSQL.Append(" where id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))

            ' UNION rather than UNION ALL, so a row identical in every column across both branches
            ' is returned once.
            sbSQL.Append(" union ")

            sbSQL.Append("SELECT  documentos.id_Expediente,documentos.id_documento,arq_colegiados.id_entidad, arq_colegiados. id_tipo_colegiado, arq_colegiados.id_colegiado as id_colegiado, ")
            ' Member names are prefixed with the sociedad's colegiado id. Sociedad 50 with member
            ' 'Ana Ruiz Gil' gives 'Soc. 50 Ana Ruiz Gil'. If the member's name parts and
            ' organismo name are all NULL, the whole Nombre is NULL.
            sbSQL.Append(" 'Soc. '+convert(varchar,documentos_colegiados_sociedades.id_colegiado_sociedad)+' '+coalesce(datos_entidades_personas.Nombre+' '+datos_entidades_personas.apellido1+' '+datos_entidades_personas.apellido2,datos_entidades_organismos.nombre) as Nombre, ")
            ' Porcentaje and id_gestion_cobro come from the sociedad's Documentos_Colegiados row,
            ' so each member row repeats the sociedad's values rather than any of its own.
            sbSQL.Append(" documentos_colegiados.Porcentaje, documentos_colegiados.id_gestion_cobro as Tipo_Gestion_Cobro , Nif , id_colegiado_sociedad, Documentos_Colegiados_Sociedades.Firma as Firma ")
            sbSQL.Append(" FROM (Documentos INNER JOIN Documentos_Colegiados ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND ")
            sbSQL.Append(" (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) INNER JOIN ((((DATOS_ENTIDADES_Entidades INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sbSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sbSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sbSQL.Append(" INNER JOIN Documentos_Colegiados_Sociedades ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado) ")
            ' The member link must match the sociedad's colegiado id and the same expediente and
            ' document pair, so membership recorded for another document is ignored.
            sbSQL.Append(" ON (Documentos_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado_Sociedad) AND ")
            sbSQL.Append(" (Documentos_Colegiados.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento) AND (Documentos_Colegiados.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente) ")
            sbSQL.Append(" where id_objeto_unico_avisable = ")
            sbSQL.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            ' Only members with Firma = 1 are listed; the first branch has no Firma filter.
            sbSQL.Append(" And Documentos_Colegiados_Sociedades.Firma=1 ")
            ' The ORDER BY applies to the whole union. Sociedad 50's own row
            ' (id_colegiado_sociedad 50) and its members' rows (also 50) sort together, then by
            ' id_tipo_colegiado descending within that group. The sociedad row therefore precedes
            ' its members only when its type id is the higher one.
            sbSQL.Append(" order by id_colegiado_sociedad,id_tipo_colegiado desc ")

            dbCmdSelectXMLColegiadosSociedadesDocumento = Generic.Databases.Database.Item("DBCentral").NewCommand(sbSQL.ToString)

        Catch excepcion As Exception

            If Not (dbCmdSelectXMLColegiadosSociedadesDocumento Is Nothing) Then

                dbCmdSelectXMLColegiadosSociedadesDocumento.Dispose()
                dbCmdSelectXMLColegiadosSociedadesDocumento = Nothing

            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(excepcion)
            Throw New Generic.Log.LogSavedException

        Finally

            sbSQL = Nothing

        End Try

    End Function

#End Region

#End Region

End Module
