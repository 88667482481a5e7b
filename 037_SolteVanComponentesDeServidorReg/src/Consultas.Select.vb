' Builds, without running it, a SQL Server command that searches expedientes and their documents
' for one owning entity and a free-text filter. The SQL is a UNION of two SELECTs that share one
' column list and one join tree. The two halves differ only in which table fills the principal
' slot held in sNombreTablaPrincipal: first Documentos_Colegiados, then
' Documentos_Colegiados_Sociedades. Two flags choose the column set, either one row per expediente
' or one row per document, and the same choice picks the final ORDER BY. The text goes to the
' "DBCentral" database object, and any failure is logged and replaced by a LogSavedException.
Imports Generic.Databases

Partial Public Module Consultas
    ''' <summary>
    ''' Returns a command that has not been executed; the caller must run it and dispose it.
    ''' bMostrarDatosDeTrabajos selects per-document columns and ordering, and bIncluirCodigoEstudio
    ''' only matters when that flag is False. sFiltro is searched as a substring in names, NIF,
    ''' address, titles and codes, and is compared exactly with colegiado ids. The value "-999"
    ''' instead replaces every condition with a single test on the expediente id.
    ''' iIdEntidadPropietario is written into both halves as the ARQ_Colegiados entity that must own
    ''' the row.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesConTrabajosUniversoWebCe(ByVal iIdEntidadPropietario As Integer, ByVal sFiltro As String, ByVal bMostrarDatosDeTrabajos As Boolean, Optional ByVal bIncluirCodigoEstudio As Boolean = False) As IDbCommand
        Dim sbSql As Text.StringBuilder

        ' Stays Nothing until NewCommand succeeds, so the Catch block disposes only a command that
        ' was actually created.
        Dim dbCmd As IDbCommand = Nothing

        ' Table name inserted into the FROM clause at the principal slot. It changes between the
        ' two halves of the UNION, so each half must be appended after the variable holds that
        ' half's value.
        Dim sNombreTablaPrincipal As String = "Documentos_Colegiados"
        Try

            sNombreTablaPrincipal = "Documentos_Colegiados"
            ' 384 is only the starting capacity; the builder grows as the long text is appended.
            sbSql = New Text.StringBuilder(384)

            ' Per-document shape: one row per matching document, so the same expediente can appear
            ' several times. This column list must keep the same count and order as the second
            ' half's list, because UNION pairs columns by position and takes the output names from
            ' this first SELECT.
            If bMostrarDatosDeTrabajos Then
                sbSql.Append(" Select  DISTINCT ")
                ' Expediente_Codigo falls back to the study code and then gets the document id
                ' appended. For example, Expediente_Codigo NULL, Expediente_Codigo_Estudio 'E12'
                ' and id_documento 7 give 'E12,7', so each document gets its own code.
                sbSql.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio)  + ',' +convert(varchar,documentos.id_documento) as Expediente_Codigo, ")
                ' Style 102 renders dates as yyyy.mm.dd, and Replace turns that into yyyy-mm-dd; a
                ' NULL date becomes an empty string rather than NULL. Promotor prefers a person's
                ' 'Apellido1 Apellido2, Nombre' and otherwise uses the organism name. Under the
                ' default null-concatenation setting, any NULL name part makes the person
                ' expression NULL, so COALESCE moves on to the organism name.
                sbSql.Append(" Expedientes.Expediente_Codigo_Estudio, documentos.id_documento As Id_Trabajo, Replace(isnull(Convert(varchar, documentos.Fecha_entrada, 102),''),'.','-') as Fecha_Entrada,replace(isnull(convert(varchar,documentos.Fecha_visado,102),''),'.','-') as Fecha_Tramitacion,Expedientes.Titulo AS Titulo_Expediente, documentos.Titulo as Titulo, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor,   ")
                ' The address is built with optional parts trimmed in. For example, Calle 'Mayor',
                ' Numero '4', Piso NULL and Codigo_Postal '15001' give 'Mayor 4 15001'. A NULL
                ' Calle makes the whole Emplazamiento NULL.
                sbSql.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, Enviocompleto as Entrega_Cerrada,")
                sbSql.Append(" '' as Estado,   ")
                ' Correlated subquery on the document's workflow object. It keeps state rows that
                ' are open (fecha_final NULL), whose id is in the fixed list and that have a
                ' language row for id_idioma 2. It returns the highest such state id, or NULL when
                ' none qualify, so two open states yield only the larger id.
                sbSql.Append(" (SELECT max(estados_documentos.id_Estado_documento) FROM estados_documentos inner join tipos_estados_documento_idiomas on estados_documentos.Id_Estado_Documento = tipos_estados_documento_idiomas.Id_Estado_Documento WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow And estados_documentos.id_estado_documento in (0,1,2,3,4,5,6,7,9,18,20,22  )  And estados_documentos.fecha_final Is NULL And id_idioma=2) AS Id_Estado_Interno, ")
                ' The raw Fecha column keeps the entry date as a datetime next to the formatted
                ' Fecha_Entrada string.
                sbSql.Append(" id_visado_tramite as Id_Tipo_Tramite,id_tipo_documento_titulo as id_tipo_Trabajo,documentos.id_objeto_unico_workflow, En_Revision,documentos.Fecha_Entrada as Fecha   ")

            Else
                sbSql.Append(" Select  DISTINCT ")
                ' Expediente-level shape. The code column is either the plain code with its
                ' fallback, or, when bIncluirCodigoEstudio is True, the study code with the code
                ' appended.
                If Not bIncluirCodigoEstudio Then
                    sbSql.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio) as Expediente_Codigo, ")
                Else
                    ' '-' + NULL is NULL, so ISNULL drops the separator when there is no code:
                    ' 'E12' and 'A5' give 'E12-A5', while 'E12' and NULL give 'E12'. A NULL study
                    ' code makes the whole value NULL.
                    sbSql.Append(" Expedientes.Id_Expediente,Expedientes.Expediente_Codigo_Estudio+Isnull('-'+Expedientes.Expediente_Codigo collate Latin1_General_CI_AI ,'') as Expediente_Codigo, ")
                End If
                sbSql.Append(" Expedientes.Expediente_Codigo_Estudio, Antecedente, replace(isnull(convert(varchar,expedientes.Fecha_entrada,102),''),'.','-') as Fecha_Entrada,Expedientes.Titulo AS Titulo,  ")
                ' Expediente_Codigo_Delegacion is the first two characters of
                ' expediente_codigo_archivo, or '' when that column is NULL.
                sbSql.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor, substring(isnull(expediente_codigo_archivo,''),1,2) as Expediente_Codigo_Delegacion,  ")
                ' Scans every document of the expediente, not only those that passed the joins and
                ' filter. It returns the highest id_tipo_grupo_obra, or NULL when all of them are
                ' NULL.
                sbSql.Append(" (SELECT max(id_tipo_grupo_obra) FROM documentos  WHERE documentos.id_expediente = expedientes.id_expediente) AS Id_Tipo_Grupo_Tematico_Actual ")
            End If


            ' The FROM clause is one nested join tree: each trailing ON closes a JOIN opened
            ' earlier. The ON clauses below are therefore tied to the order of the tables above,
            ' and the two cannot be rearranged separately.
            sbSql.Append(" From DATOS_Domicilios INNER Join ")
            sbSql.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")
            sbSql.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")
            sbSql.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")
            sbSql.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")
            sbSql.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad ON  ")
            sbSql.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_encargantes RIGHT OUTER JOIN ")
            ' Principal slot. In this half the owner is reached through Documentos_Colegiados, and
            ' the ARQ_Colegiados joined here is the one the WHERE restricts to
            ' iIdEntidadPropietario.
            sbSql.Append(" " & sNombreTablaPrincipal & " INNER JOIN ")
            sbSql.Append(" ARQ_Colegiados ON " & sNombreTablaPrincipal & ".Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")

            sbSql.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")
            ' Documentos_Colegiados is joined again under an alias to list every colegiado of each
            ' document, independent of the owner. The search alternatives test these
            ' collaborators, so an owner's document matches when any colleague's name or id
            ' matches.
            sbSql.Append(" Documentos_Colegiados AS Documentos_Colegiados_Colaboradores INNER JOIN ")
            sbSql.Append(" Encargantes INNER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Encargantes ON Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad INNER JOIN ")
            ' Encargantes link to documents on both expediente and document id. A document with
            ' several encargantes produces several rows, which DISTINCT merges only when all
            ' selected columns are equal.
            sbSql.Append(" Documentos_Encargantes ON Encargantes.id_Encargante = Documentos_Encargantes.id_Encargante INNER JOIN ")
            sbSql.Append(" Documentos ON Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_Encargantes.Id_Documento = Documentos.Id_Documento ON  ")
            sbSql.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sbSql.Append(" ARQ_Colegiados AS ARQ_Colegiados_colaboradores ON Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado ON  ")


            ' The principal table is tied to Documentos on both Id_Expediente and Id_Documento, so
            ' ownership is checked per document, not per expediente.
            sbSql.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On " & sNombreTablaPrincipal & ".Id_Expediente = Documentos.Id_Expediente And  ")
            sbSql.Append(" " & sNombreTablaPrincipal & ".Id_Documento = Documentos.Id_Documento INNER JOIN ")

            sbSql.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
            ' Each expediente joins to its DATOS_Objetos_Domicilios rows; in the filtered case the
            ' WHERE keeps only links whose Fecha_Final is NULL.
            sbSql.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
            sbSql.Append(" DATOS_ENTIDADES_Personas_encargantes.Id_Entidad = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_encargantes ON TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_encargantes.Id_Tipo_Organismo ON  ")
            sbSql.Append(" DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad = DATOS_ENTIDADES_Organismos_encargantes.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Colaboradores ON  ")
            sbSql.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Colaboradores ON DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad ON ")
            sbSql.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")
            sbSql.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")

            ' '-999' is compared as exact text. It skips the owner, language, format, anulado and
            ' search conditions and keeps only expediente -999. The same test in the second half
            ' keeps both halves in step.
            If sFiltro = "-999" Then
                sbSql.Append(" WHERE  expedientes.id_expediente=-999")
            Else
                ' Rows must have an open address link, a municipality name in language 2, the
                ' requested owner, id_tratamiento_formato 2 and no anulado value. The search
                ' alternatives below are ORed inside one parenthesis so they only narrow these
                ' ANDed conditions. Because of the Id_Idioma test, rows whose outer-joined address
                ' side came back NULL are dropped.
                sbSql.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")
                sbSql.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")
                sbSql.Append(" And Documentos.id_tratamiento_formato=2 ")
                sbSql.Append(" And Documentos.anulado Is null ")

                sbSql.Append(" And (")

                ' In this half, collaborator names are matched in 'Apellido1 Apellido2, Nombre'
                ' order, so a search text spanning the comma must follow that order.
                sbSql.Append("  COALESCE(DATOS_ENTIDADES_Personas_colaboradores.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_colaboradores.Nombre,   DATOS_ENTIDADES_Organismos_colaboradores.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                ' Id matches use exact string equality, not LIKE: a filter of '123' matches
                ' colegiado 123 but not 1234. Single quotes are doubled so the text stays inside
                ' the literal.
                sbSql.Append(" Or Convert(varchar, documentos_colegiados_colaboradores.id_colegiado) ='" & Replace(sFiltro, "'", "''") & "'")
                sbSql.Append(" Or convert(varchar,documentos_colegiados_sociedades_colaboradores.id_colegiado)='" & Replace(sFiltro, "'", "''") & "'")
                sbSql.Append(" Or (DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                ' Encargantes are matched here as 'Nombre Apellido1 Apellido2', the reverse of the
                ' order used at the same position in the second half.
                sbSql.Append(" Or COALESCE( DATOS_ENTIDADES_Personas_Encargantes.Nombre + ' ' + DATOS_ENTIDADES_Personas_Encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Encargantes.Apellido2,   DATOS_ENTIDADES_Organismos_Encargantes.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or  DATOS_ENTIDADES_Entidades_encargantes.NIF LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                ' The searchable address has no spaces between number, floor and postal code,
                ' unlike Emplazamiento. For example, Nombre 'Villa', Calle 'Mayor', Numero '4',
                ' Piso '2B' and Codigo_Postal '15001' give 'Villa Mayor4 2B15001'.
                sbSql.Append(" Or (TIPOS_Areas_Geograficas_Idiomas.Nombre + ' ' + DATOS_Domicilios.Calle + ISNULL(DATOS_Domicilios.Numero, '')  + ' ' + ISNULL(DATOS_Domicilios.Piso, '') + ISNULL(DATOS_Domicilios.Codigo_Postal, '') ) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or eXPEDIENTES.TITULO  LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or DOCUMENTOS.TITULO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                ' Codes are matched on the stored columns, not on the composed Expediente_Codigo
                ' output, because a WHERE cannot see SELECT aliases. Searching 'E12,7' therefore
                ' does not match through this test.
                sbSql.Append(" Or EXPEDIENTE_CODIGO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or EXPEDIENTE_CODIGO_eSTUDIO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" ) ")
            End If

            ' UNION without ALL also removes rows that are identical across both halves. A
            ' document reached both directly and through a society appears once only when every
            ' selected column agrees.
            sbSql.Append(" union ")

            ' Must run before the second FROM is appended, since that text reads this variable.
            ' The same join tree then restricts owners reached through
            ' Documentos_Colegiados_Sociedades.
            sNombreTablaPrincipal = "Documentos_Colegiados_Sociedades"

            ' Mirrors the first half column for column. Id_Tipo_Trabajo and fecha differ from the
            ' first half only in letter case, and the output names come from the first SELECT in
            ' any case.
            If bMostrarDatosDeTrabajos Then
                sbSql.Append(" Select  DISTINCT ")
                sbSql.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio)  + ',' +convert(varchar,documentos.id_documento) as Expediente_Codigo, ")
                sbSql.Append(" Expedientes.Expediente_Codigo_Estudio, documentos.id_documento As Id_Trabajo, Replace(isnull(Convert(varchar, documentos.Fecha_entrada, 102),''),'.','-') as Fecha_Entrada, replace(isnull(convert(varchar,documentos.Fecha_visado,102),''),'.','-') as Fecha_Tramitacion,Expedientes.Titulo AS Titulo_Expediente, documentos.Titulo as Titulo, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor,   ")
                sbSql.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, Enviocompleto as Entrega_Cerrada,")
                sbSql.Append(" '' as Estado,   ")
                sbSql.Append(" (SELECT max(estados_documentos.id_Estado_documento) FROM estados_documentos inner join tipos_estados_documento_idiomas on estados_documentos.Id_Estado_Documento = tipos_estados_documento_idiomas.Id_Estado_Documento WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow And estados_documentos.id_estado_documento in (0,1,2,3,4,5,6,7,9,18,20,22  )  And estados_documentos.fecha_final Is NULL And id_idioma=2) AS Id_Estado_Interno, ")
                sbSql.Append(" id_visado_tramite as Id_Tipo_Tramite,id_tipo_documento_titulo as Id_Tipo_Trabajo,documentos.id_objeto_unico_workflow, En_Revision, documentos.fecha_entrada as fecha ")
            Else
                sbSql.Append(" Select  DISTINCT ")
                If Not bIncluirCodigoEstudio Then
                    sbSql.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio) as Expediente_Codigo, ")
                Else
                    sbSql.Append(" Expedientes.Id_Expediente,Expedientes.Expediente_Codigo_Estudio+Isnull('-'+Expedientes.Expediente_Codigo collate Latin1_General_CI_AI ,'') as Expediente_Codigo, ")
                End If
                sbSql.Append("  Expedientes.Expediente_Codigo_Estudio, Antecedente,replace(isnull(convert(varchar,expedientes.Fecha_entrada,102),''),'.','-')  as Fecha_Entrada,Expedientes.Titulo AS Titulo,  ")
                sbSql.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor, substring(isnull(expediente_codigo_archivo,''),1,2) as Expediente_Codigo_Delegacion, ")
                sbSql.Append(" (SELECT max(id_tipo_grupo_obra) FROM documentos  WHERE documentos.id_expediente = expedientes.id_expediente) AS Id_Tipo_Grupo_Tematico_Actual ")
            End If

            sbSql.Append(" From DATOS_Domicilios INNER Join ")
            sbSql.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")
            sbSql.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")
            sbSql.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")
            sbSql.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")
            sbSql.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad ON  ")
            sbSql.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_encargantes RIGHT OUTER JOIN ")
            ' Here the principal slot holds Documentos_Colegiados_Sociedades. The alias
            ' Documentos_Colegiados_Sociedades_Colaboradores joined above is a separate instance
            ' of the same table.
            sbSql.Append(" " & sNombreTablaPrincipal & " INNER JOIN ")
            sbSql.Append(" ARQ_Colegiados ON " & sNombreTablaPrincipal & ".Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")

            sbSql.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")
            sbSql.Append(" Documentos_Colegiados AS Documentos_Colegiados_Colaboradores INNER JOIN ")
            sbSql.Append(" Encargantes INNER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Encargantes ON Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad INNER JOIN ")
            sbSql.Append(" Documentos_Encargantes ON Encargantes.id_Encargante = Documentos_Encargantes.id_Encargante INNER JOIN ")
            sbSql.Append(" Documentos ON Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_Encargantes.Id_Documento = Documentos.Id_Documento ON  ")
            sbSql.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sbSql.Append(" ARQ_Colegiados AS ARQ_Colegiados_colaboradores ON Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado ON  ")
            sbSql.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On " & sNombreTablaPrincipal & ".Id_Expediente = Documentos.Id_Expediente And  ")
            sbSql.Append(" " & sNombreTablaPrincipal & ".Id_Documento = Documentos.Id_Documento INNER JOIN ")

            sbSql.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
            sbSql.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
            sbSql.Append(" DATOS_ENTIDADES_Personas_encargantes.Id_Entidad = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_encargantes ON TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_encargantes.Id_Tipo_Organismo ON  ")
            sbSql.Append(" DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad = DATOS_ENTIDADES_Organismos_encargantes.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Colaboradores ON  ")
            sbSql.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")
            sbSql.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Colaboradores ON DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad ON ")
            sbSql.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")
            sbSql.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")
            If sFiltro = "-999" Then
                sbSql.Append(" WHERE  expedientes.id_expediente=-999")
            Else
                sbSql.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")
                sbSql.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")
                sbSql.Append(" And Documentos.id_tratamiento_formato=2 ")
                sbSql.Append(" And Documentos.anulado Is null ")
                sbSql.Append(" And (")

                ' This half matches collaborators as 'Nombre Apellido1 Apellido2' and, at the
                ' encargante test below, as 'Apellido1 Apellido2, Nombre'. That is the opposite of
                ' the first half, so one search text may match rows in only one half.
                sbSql.Append("  COALESCE(DATOS_ENTIDADES_Personas_colaboradores.Nombre+ ' ' + DATOS_ENTIDADES_Personas_colaboradores.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores.Apellido2 ,   DATOS_ENTIDADES_Organismos_colaboradores.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or Convert(varchar, documentos_colegiados_colaboradores.id_colegiado) ='" & Replace(sFiltro, "'", "''") & "'")
                sbSql.Append(" Or convert(varchar,documentos_colegiados_sociedades_colaboradores.id_colegiado)='" & Replace(sFiltro, "'", "''") & "'")
                sbSql.Append(" Or (DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or COALESCE(DATOS_ENTIDADES_Personas_Encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Encargantes.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_Encargantes.Nombre,   DATOS_ENTIDADES_Organismos_Encargantes.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or  DATOS_ENTIDADES_Entidades_encargantes.NIF LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or (TIPOS_Areas_Geograficas_Idiomas.Nombre + ' ' + DATOS_Domicilios.Calle + ISNULL(DATOS_Domicilios.Numero, '')  + ' ' + ISNULL(DATOS_Domicilios.Piso, '') + ISNULL(DATOS_Domicilios.Codigo_Postal, '') ) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or eXPEDIENTES.TITULO  LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or DOCUMENTOS.TITULO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or EXPEDIENTE_CODIGO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
                sbSql.Append(" Or EXPEDIENTE_CODIGO_eSTUDIO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")

                sbSql.Append(" ) ")
            End If
            ' The ORDER BY follows the last SELECT but sorts the whole UNION result. Per-document
            ' rows come newest entry date first, with higher document id breaking ties; expediente
            ' rows come by descending id.
            If bMostrarDatosDeTrabajos Then
                sbSql.Append(" order by documentos.fecha_entrada desc, documentos.id_documento desc ")
            Else
                sbSql.Append(" order by expedientes.id_expediente desc ")
            End If


            ' Only here is the command created. Every value is already inlined in the text, and no
            ' parameters are added.
            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)


        Catch ex As Exception
            ' Any failure, whether while building the text or creating the command, ends here, and
            ' a partly built command is released before it can reach the caller.
            If Not dbCmd Is Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)
            ' The original exception is written to the log file, and callers receive a new
            ' LogSavedException built without it as an argument.
            Throw New Generic.Log.LogSavedException
        Finally

            ' Runs on success and failure alike and only drops the builder reference.
            sbSql = Nothing
        End Try
        ' Reached only on success, since the Catch always throws; from here the caller owns the
        ' command.
        Return dbCmd
    End Function
End Module
