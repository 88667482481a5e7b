' Builds SQL commands against the DBCentral database that read an entity's name and addresses,
' optionally with a mail, and the details of a document and its case found through an avisable
' unique-object id. They also read order-book format, state and number, economic concepts and
' minuta amounts with their totals, and the commissioning parties of a range of documents. Each
' function concatenates a SELECT in a StringBuilder, mostly inserting numeric values through
' QueryLiteral.FromNumber, and returns the command without executing it. On failure each one logs
' the exception through LogServer.SaveErrorInLogFile and throws Generic.Log.LogSavedException
' instead. The caller owns the returned command.
Imports Generic.ServiceComponents

Partial Public Module Consultas

    ''' <summary>
    ''' Returns one row per current address link of the given type for the entity: display name,
    ''' address-type name, one formatted street line, municipality, locality and postal code, with
    ''' every lookup name in Castellano. The municipality, locality and address-type joins are
    ''' INNER, so an address that lacks any of those names in that language produces no row.
    ''' </summary>
    Friend Function dbCmdSelectDatosXMLDirecciones(ByVal iIdEntidad As Number, ByVal iIdTipoDomicilio As ComponentesDeServidor.Constantes.TiposDomicilios) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(1381)

            ' The organisation name wins when present; otherwise the person's name and both
            ' surnames are joined with spaces. Under SQL Server's default null concatenation, a
            ' NULL surname makes the whole person name NULL.
            oSql.Append("SELECT isnull ( organismos.nombre , personas.nombre + ' '+ personas.apellido1 + ' ' + personas.apellido2) ")
            oSql.Append(" AS nombre , tdi.nombre AS td , ")
            ' Worked example: calle 'Mayor', numero '5' and piso '2B' give 'Mayor, 5 2B'. A NULL
            ' numero turns ', ' + NULL into '', and an empty or blank one trims to a value that
            ' compares equal to ', '. In both cases the CASE yields '', so no stray comma appears,
            ' and a NULL piso leaves only a space that rtrim removes.
            oSql.Append("rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,'')) AS calle ")
            oSql.Append(", tagi_mun.nombre AS municipio , tagi_loc.nombre AS localidad , ded.codigo_postal ")
            oSql.Append("AS cp ")
            oSql.Append("FROM datos_domicilios ded ")
            oSql.Append("INNER JOIN datos_objetos_domicilios deed ON ded.id_domicilio ")
            oSql.Append("= deed.id_domicilio ")
            oSql.Append("INNER JOIN tipos_areas_geograficas_idiomas tagi_mun ")
            oSql.Append("ON ded.id_municipio = tagi_mun.id_area ")
            oSql.Append("INNER JOIN tipos_areas_geograficas_idiomas tagi_loc ")
            oSql.Append("ON ded.id_localidad = tagi_loc.id_area ")
            oSql.Append("INNER JOIN tipos_domicilios_idiomas tdi ON deed.id_tipo_domicilio ")
            oSql.Append("= tdi.id_tipo_domicilio ")
            oSql.Append("LEFT OUTER JOIN datos_entidades_personas personas ")
            oSql.Append("ON personas.id_entidad = deed.id_objeto_con_domicilio ")
            oSql.Append("LEFT OUTER JOIN datos_entidades_organismos organismos ")
            oSql.Append("ON organismos.id_entidad = deed.id_objeto_con_domicilio ")
            ' fecha_final IS NULL keeps only address links that are still open, so ended links are
            ' never returned.
            oSql.Append("WHERE ( deed.fecha_final IS NULL ) AND ( tagi_mun.id_idioma = ")
            oSql.Append("")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(Constantes.Idiomas.Castellano))
            oSql.Append(" ) AND ( tagi_loc.id_idioma = ")
            oSql.Append(Constantes.Idiomas.Castellano)
            oSql.Append(" ) AND ( deed.id_objeto_con_domicilio ")
            oSql.Append("= ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            ' This parenthesis opens a group that holds both the address-type language filter and
            ' the address-type filter; the closing parenthesis is appended after the type id.
            oSql.Append(" ) AND ( tdi.id_idioma = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(Constantes.Idiomas.Castellano))
            oSql.Append(" And  deed.Id_Tipo_Domicilio=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDomicilio) & "")
            oSql.Append(") ")

            ' Only the SQL text is prepared here; nothing reaches the database until the caller
            ' executes the command.
            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Returns only the entity's display name. The base table is datos_entidades_entidades with
    ''' both name sources LEFT joined, so an existing entity with neither a person nor an
    ''' organisation row still yields one row whose nombre is NULL. An unknown id yields no rows.
    ''' </summary>
    Friend Function dbCmdSelectDatosXMLNombreEntidad(ByVal iIdEntidad As Number) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(1381)

            oSql.Append("SELECT isnull ( organismos.nombre , personas.nombre + ' '+ personas.apellido1 + ' ' + personas.apellido2) ")
            oSql.Append(" AS nombre  ")
            oSql.Append("FROM ")
            oSql.Append(" datos_entidades_entidades  ")
            oSql.Append("LEFT OUTER JOIN datos_entidades_personas personas ")
            oSql.Append("ON personas.id_entidad = datos_entidades_entidades.id_entidad ")
            oSql.Append("LEFT OUTER JOIN datos_entidades_organismos organismos ")
            oSql.Append("ON organismos.id_entidad = datos_entidades_entidades.id_entidad ")
            oSql.Append("WHERE ")
            oSql.Append(" datos_entidades_entidades.id_entidad ")
            oSql.Append("= ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' This overload fixes the address type to TiposDomicilios.ProfesionalPersonal. A failure
    ''' inside the two-argument version is logged there and surfaces as a LogSavedException, which
    ''' this catch logs again before throwing a new LogSavedException.
    ''' </summary>
    Friend Function dbCmdSelectDatosXMLDirecciones(ByVal iIdEntidad As Number) As IDbCommand
        Try
            Return dbCmdSelectDatosXMLDirecciones(iIdEntidad, ComponentesDeServidor.Constantes.TiposDomicilios.ProfesionalPersonal)
        Catch ex As Exception
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the same address columns and filters as dbCmdSelectDatosXMLDirecciones plus a Mail
    ''' column. The mail pair is joined as a nested INNER JOIN inside a LEFT OUTER JOIN, but the
    ''' mail-type and Fecha_Final conditions sit in WHERE. As a result, an address whose entity has
    ''' no open mail of the filtered type drops out, and an entity with several such mails repeats
    ''' the address once per mail.
    ''' </summary>
    Friend Function dbCmdSelectDatosXMLDireccionesMail(ByVal iIdEntidad As Number, ByVal iIdTipoDomicilio As ComponentesDeServidor.Constantes.TiposDomicilios, ByVal iIdTipoMail As ComponentesDeServidor.Constantes.TiposMail) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(1381)

            oSql.Append("SELECT isnull ( organismos.nombre , personas.nombre + ' '+ personas.apellido1 + ' ' + personas.apellido2) ")
            oSql.Append(" AS nombre , tdi.nombre AS td , ")
            oSql.Append("rtrim(isnull(ded.calle,'')) +   case when rtrim(isnull(', ' +ded.numero,''))=', '  then '' else rtrim(isnull(', ' +ded.numero,'')) end +  rtrim(' '+isnull(ded.piso,'')) AS calle ")
            oSql.Append(", tagi_mun.nombre AS municipio , tagi_loc.nombre AS localidad , ded.codigo_postal as cp,DATOS_ENTIDADES_Mail.Mail as Mail")
            oSql.Append(" FROM         DATOS_Domicilios AS ded INNER JOIN ")
            oSql.Append(" DATOS_Objetos_Domicilios AS deed ON ded.Id_Domicilio = deed.Id_Domicilio INNER JOIN ")
            oSql.Append(" TIPOS_Areas_Geograficas_Idiomas AS tagi_mun ON ded.Id_Municipio = tagi_mun.Id_Area INNER JOIN ")
            oSql.Append(" TIPOS_Areas_Geograficas_Idiomas AS tagi_loc ON ded.Id_Localidad = tagi_loc.Id_Area INNER JOIN ")
            oSql.Append(" TIPOS_Domicilios_Idiomas AS tdi ON deed.Id_Tipo_Domicilio = tdi.Id_Tipo_Domicilio LEFT OUTER JOIN ")
            ' Mail rows attach to the address owner by matching
            ' DATOS_ENTIDADES_Entidades_Mail.Id_Entidad to deed.id_Objeto_Con_Domicilio.
            oSql.Append(" DATOS_ENTIDADES_Entidades_Mail INNER JOIN ")
            oSql.Append(" DATOS_ENTIDADES_Mail ON DATOS_ENTIDADES_Entidades_Mail.Id_Mail = DATOS_ENTIDADES_Mail.id_Mail ON  ")
            oSql.Append(" deed.id_Objeto_Con_Domicilio = DATOS_ENTIDADES_Entidades_Mail.Id_Entidad LEFT OUTER JOIN ")
            oSql.Append(" DATOS_ENTIDADES_Personas AS personas ON deed.id_Objeto_Con_Domicilio = personas.Id_Entidad LEFT OUTER JOIN ")
            oSql.Append(" DATOS_ENTIDADES_Organismos AS organismos ON organismos.Id_Entidad = deed.id_Objeto_Con_Domicilio ")
            oSql.Append("WHERE ( deed.fecha_final IS NULL ) AND ( tagi_mun.id_idioma = ")
            oSql.Append("")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(Constantes.Idiomas.Castellano))
            oSql.Append(" ) AND ( tagi_loc.id_idioma = ")
            oSql.Append(Constantes.Idiomas.Castellano)
            oSql.Append(" ) AND ( deed.id_objeto_con_domicilio ")
            oSql.Append("= ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            oSql.Append(" ) AND ( tdi.id_idioma = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(Constantes.Idiomas.Castellano))
            oSql.Append(" And  deed.Id_Tipo_Domicilio=" & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoDomicilio) & "")
            ' This closes the group opened with the address-type language filter; the mail
            ' conditions that follow are ANDed outside it.
            oSql.Append(") ")
            oSql.Append(" And DATOS_ENTIDADES_Entidades_Mail.Id_Tipo_mail= " & ComponentesDeServidor.Constantes.TiposMail.Trabajo & "")
            oSql.Append(" And DATOS_ENTIDADES_Entidades_Mail.Fecha_Final is null ")
            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Returns the titles, case code, entry date and several document ids for every document whose
    ''' id_objeto_unico_avisable matches, joined to its case by id_expediente. Convert style 103
    ''' renders Fecha_Entrada as dd/mm/yyyy text.
    ''' </summary>
    Friend Function dbCmdSelectDatosXMLRetencion(ByVal iObjetoUnico As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            ' The initial capacity of 260 is smaller than the SELECT list alone; StringBuilder
            ' grows as needed, so the figure only affects the first allocation.
            oSql = New System.Text.StringBuilder(260)


            oSql.Append("SELECT doc.Titulo as Titulo_Documento,exp.titulo as Titulo_Expediente,exp.Expediente_Codigo,convert(varchar,doc.Fecha_Entrada,103) as Fecha_Entrada, doc.id_Tratamiento_formato, doc.id_delegacion_tramite, doc.id_tipo_trabajo, doc.Id_Documento as Id_Documento, exp.id_expediente as Id_Expediente,doc.Id_Tipo_documento_Titulo as Id_Tipo_documento_Titulo, doc.Id_Visado_Tramite, doc.Id_Aplicacion_Origen ")
            oSql.Append("FROM documentos AS doc , Expedientes as exp where doc.id_objeto_unico_avisable ")
            oSql.Append("= ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            oSql.Append(" AND doc.id_expediente = exp.id_expediente  ")

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function
    ''' <summary>
    ''' Reads the order-book format and state for the document that carries the given avisable
    ''' unique-object id, matching Libro_ordenes on both id_expediente and id_documento. A document
    ''' without an order-book entry returns no rows.
    ''' </summary>
    Friend Function dbCmdSelectDatosXMLTipoFormatoLO(ByVal iObjetoUnico As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(260)


            oSql.Append("SELECT  lo.Id_Tipo_Formato as Id_Tipo_Formato_LO, Estado as Id_Estado_LO ")
            oSql.Append("FROM documentos AS doc , Libro_ordenes as lo where doc.id_objeto_unico_avisable ")
            oSql.Append("= ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            oSql.Append(" AND doc.id_expediente = lo.id_expediente  ")
            oSql.Append(" AND doc.id_documento = lo.id_documento ")

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Performs the same order-book format lookup, but is keyed directly by case and document ids
    ''' instead of the avisable unique-object id; the documentos join also requires the document
    ''' itself to exist.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoTipoFormatoLO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(260)


            oSql.Append("SELECT  lo.Id_Tipo_Formato as Id_Tipo_Formato_LO ")
            oSql.Append("FROM documentos AS doc , Libro_ordenes as lo where doc.id_Expediente ")
            oSql.Append("= ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSql.Append(" AND doc.id_documento = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSql.Append(" AND doc.id_expediente = lo.id_expediente  ")
            oSql.Append(" AND doc.id_documento = lo.id_documento ")

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function
    ''' <summary>
    ''' Returns lo.Num_Ord_Anual for a case and document, using the same keys and joins as
    ''' dbCmdSelectDocumentoTipoFormatoLO.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoNumeroLO(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(260)


            oSql.Append("SELECT  lo.Num_Ord_Anual ")
            oSql.Append("FROM documentos AS doc , Libro_ordenes as lo where doc.id_Expediente ")
            oSql.Append("= ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            oSql.Append(" AND doc.id_documento = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            oSql.Append(" AND doc.id_expediente = lo.id_expediente  ")
            oSql.Append(" AND doc.id_documento = lo.id_documento ")

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Lists the economic concepts linked through Conceptos_Economicos_Visado to the document with
    ''' the given avisable unique-object id. The list is limited to automatic or editable concept
    ''' types, to concepts addressed to the given colegiado (who must exist in arq_colegiados) and
    ''' to emitter id 0, and is ordered by description.
    ''' </summary>
    Friend Function dbCmdSelectXMLConceptosEconomicosDocumento(ByVal iObjetoUnico As Integer, ByVal iIdEntidadColegiado As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(1182)
            ' DISTINCT collapses rows that are identical across every selected column.
            oSql.Append(" Select distinct ")
            oSql.Append(" v.Id_Expediente, v.Id_Documento, c.Id_Concepto, Id_Entidad_Emisora,Id_Entidad_Destino,  ")
            oSql.Append(" convert(decimal(12,2),Importe) as Importe,convert(decimal(12,2),Importe_Irpf) as Irpf, convert(decimal(12,2),Iva) as Iva, ")
            ' Each amount is converted to decimal(12,2) before the addition, so Total is the
            ' rounded Importe plus the rounded Iva; Importe 100 and Iva 21 give 121.00.
            ' Importe_Irpf is returned separately as Irpf and is not part of this Total.
            oSql.Append(" convert(decimal(12,2),Importe)+ convert(decimal(12,2),Iva) as Total, ")
            oSql.Append(" UPPER(c.Descripcion) as Descripcion,Fecha , C.Estatus_Concepto as Estatus,T.automatico,T.Id_Tipo_Concepto,t.identificador,c.id_concepto_relacionado,c.id_Delegacion,")
            ' A stored percentage of 0 is returned as NULL; any other value is returned unchanged.
            oSql.Append(" case t.porcentaje ")
            oSql.Append(" when 0 then null ")
            oSql.Append(" else t.porcentaje ")
            oSql.Append(" end as Porcentaje ")
            oSql.Append(" FROM ")
            oSql.Append(" Conceptos_Economicos c, Conceptos_Economicos_Visado v, Tipos_Conceptos_Economicos T , arq_colegiados a, documentos d ")
            oSql.Append(" WHERE ")
            oSql.Append(" c.id_concepto= v.id_concepto ")
            oSql.Append(" AND d.id_expediente= v.id_expediente ")
            oSql.Append(" AND d.id_documento= v.id_documento ")
            oSql.Append(" AND c.id_tipo_concepto= t.id_tipo_concepto ")
            oSql.Append(" AND c.id_entidad_destino= a.id_entidad ")
            oSql.Append(" AND d.id_objeto_unico_avisable = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            oSql.Append(" AND (T.AUTOMATICO = 1 or T.EDITABLE=1) ")
            oSql.Append(" AND a.id_entidad= " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado))
            oSql.Append(" AND c.id_entidad_emisora= " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(0))
            oSql.Append(" Order by Descripcion ")

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Returns a single Total over the concepts selected by
    ''' dbCmdSelectXMLConceptosEconomicosDocumento, with the same filters repeated, so both queries
    ''' must change together to stay consistent.
    ''' </summary>
    Friend Function dbCmdSelectXMLConceptosEconomicosDocumentoImporteTotal(ByVal iObjetoUnico As Integer, ByVal iIdEntidadColegiado As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(1182)
            oSql.Append(" Select ")
            ' SUM(DISTINCT ...) adds each distinct per-row total once, so two concepts of 121.00
            ' each give 121.00, not 242.00. With no matching concepts, SUM returns NULL rather
            ' than 0.
            oSql.Append(" sum( distinct convert(decimal(12,2),Importe)+ convert(decimal(12,2),Iva)) as Total ")
            oSql.Append(" FROM ")
            oSql.Append(" Conceptos_Economicos c, Conceptos_Economicos_Visado v, Tipos_Conceptos_Economicos T , arq_colegiados a, documentos d ")
            oSql.Append(" WHERE ")
            oSql.Append(" c.id_concepto= v.id_concepto ")
            oSql.Append(" AND d.id_expediente= v.id_expediente ")
            oSql.Append(" AND d.id_documento= v.id_documento ")
            oSql.Append(" AND c.id_tipo_concepto= t.id_tipo_concepto ")
            oSql.Append(" AND c.id_entidad_destino= a.id_entidad ")
            oSql.Append(" AND d.id_objeto_unico_avisable = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            oSql.Append(" AND ( T.AUTOMATICO = 1 or T.EDITABLE = 1) ")
            oSql.Append(" AND a.id_entidad= " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadColegiado))
            oSql.Append(" AND c.id_entidad_emisora= " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(0))

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Returns one Total for concepts whose type identificador is Encargante, addressed to the
    ''' given commissioning entity on the document with the given avisable unique-object id. There
    ''' is no arq_colegiados join and no automatic/editable filter here.
    ''' </summary>
    Friend Function dbCmdSelectXMLMinutasEncarganteImporteTotal(ByVal iObjetoUnico As Integer, ByVal iIdEntidadEncargante As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(1182)
            oSql.Append(" Select ")
            ' For each concept the amount is Importe plus Iva minus Importe_Irpf, each converted
            ' to decimal(12,2) first, so 100 + 21 - 15 gives 106.00. The amounts are summed
            ' without DISTINCT, and an empty match yields NULL.
            oSql.Append(" sum(convert(decimal(12,2),Importe)+ convert(decimal(12,2),Iva)-convert(decimal(12,2),Importe_Irpf)) as Total ")
            oSql.Append(" FROM ")
            oSql.Append(" Conceptos_Economicos c, Conceptos_Economicos_Visado v, Tipos_Conceptos_Economicos T ,  documentos d ")
            oSql.Append(" WHERE ")
            oSql.Append(" c.id_concepto= v.id_concepto ")
            oSql.Append(" AND d.id_expediente= v.id_expediente ")
            oSql.Append(" AND d.id_documento= v.id_documento ")
            oSql.Append(" AND c.id_tipo_concepto= t.id_tipo_concepto ")
            oSql.Append(" AND d.id_objeto_unico_avisable = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            oSql.Append(" AND t.identificador=" & TiposConceptosEconomicos.Encargante & "")
            oSql.Append(" AND c.id_entidad_destino= " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadEncargante))

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Lists the minutas for the concepts matched by dbCmdSelectXMLMinutasEncarganteImporteTotal,
    ''' joining minutas by id_concepto. A concept with several minutas gives several rows, and a
    ''' concept with none is left out.
    ''' </summary>
    Friend Function dbCmdSelectXMLMinutasEncargante(ByVal iObjetoUnico As Integer, ByVal iIdEntidadEncargante As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(1182)
            oSql.Append(" Select ")
            oSql.Append(" Minuta_Num, ")
            oSql.Append(" convert(decimal(12,2),Importe) as Importe, ")
            oSql.Append(" convert(decimal(12,2),Importe_Irpf) as Importe_Irpf,")
            oSql.Append(" convert(decimal(12,2),Iva) as Iva ,")
            ' This Total adds Importe, Iva and Importe_Irpf, each converted to decimal(12,2), so
            ' 100, 21 and 15 give 136.00.
            oSql.Append(" convert(decimal(12,2),Importe)+ convert(decimal(12,2),Iva)+convert(decimal(12,2),Importe_Irpf) as Total ")
            oSql.Append(" FROM ")
            oSql.Append(" Conceptos_Economicos c, Conceptos_Economicos_Visado v, Tipos_Conceptos_Economicos T ,  documentos d, minutas m ")
            oSql.Append(" WHERE ")
            oSql.Append(" c.id_concepto= v.id_concepto ")
            oSql.Append(" AND c.id_concepto= m.id_concepto ")
            oSql.Append(" AND d.id_expediente= v.id_expediente ")
            oSql.Append(" AND d.id_documento= v.id_documento ")
            oSql.Append(" AND c.id_tipo_concepto= t.id_tipo_concepto ")
            oSql.Append(" AND d.id_objeto_unico_avisable = ")
            oSql.Append(Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            oSql.Append(" AND t.identificador=" & TiposConceptosEconomicos.Encargante & "")
            oSql.Append(" AND c.id_entidad_destino= " & Generic.Databases.Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadEncargante))

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand
    End Function

    ''' <summary>
    ''' Lists, without duplicates, the commissioning entities of one case's documents whose
    ''' id_documento lies in the inclusive range from iIdDocumentoInicial to iIdDocumentoFinal, with
    ''' Nif and display name. For example, 3 and 5 cover documents 3, 4 and 5, and an initial id
    ''' above the final one returns nothing.
    ''' </summary>
    Friend Function dbCmdSelectXMLEncargantesEnExpedienteDeDocumentos(ByVal iIdExpediente As Integer, ByVal iIdDocumentoInicial As Integer, ByVal iIdDocumentoFinal As Integer) As IDbCommand

        Dim oCommand As IDbCommand
        Dim oSql As System.Text.StringBuilder

        Try

            oSql = New System.Text.StringBuilder(470)

            oSql.Append("SELECT distinct d.id_expediente , de.id_encargante, e.Nif,")
            ' The person's name is tried first and the organisation name is the fallback, the
            ' reverse of the ISNULL order in the address queries; a NULL surname again makes the
            ' person part NULL.
            oSql.Append(" coalesce(p.nombre+ ' '+ p.apellido1+' '+p.apellido2,o.nombre) as Nombre")
            oSql.Append(" From DATOS_ENTIDADES_Entidades As e INNER Join ")
            oSql.Append("  Documentos_Encargantes As de On e.Id_Entidad = de.id_Encargante LEFT OUTER Join ")
            oSql.Append(" DATOS_ENTIDADES_Organismos As o On de.id_Encargante = o.Id_Entidad LEFT OUTER Join ")
            oSql.Append(" DATOS_ENTIDADES_Personas As p On de.id_Encargante = p.Id_Entidad INNER Join ")
            oSql.Append(" Documentos As d On de.Id_Expediente = d.Id_Expediente And de.Id_Documento = d.Id_Documento ")
            oSql.Append(" WHERE d.id_expediente = " & iIdExpediente.ToString())
            oSql.Append(" And d.id_documento >= " & iIdDocumentoInicial.ToString() & "")
            oSql.Append(" And d.id_documento <= " & iIdDocumentoFinal.ToString() & "")

            oCommand = Generic.Databases.Database.Item("DBCentral").NewCommand(oSql.ToString)

        Catch ex As Exception

            If Not (oCommand Is Nothing) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            oSql = Nothing

        End Try

        Return oCommand

    End Function

End Module
