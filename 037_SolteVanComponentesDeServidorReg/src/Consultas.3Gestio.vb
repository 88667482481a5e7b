' Builds SQL Server query text as strings and wraps it in IDbCommand objects from the "DBCentral"
' database, for expedientes and trabajos tied to an owning entity. One function returns rows for a
' given professional NIF, either one row per document or one per expediente. The other returns
' documents of that owner whose client, address, titles or codes match a free-text filter. Neither
' function runs the query; each returns a new command for the caller to execute and dispose. Both
' log any build error and rethrow it as Log.LogSavedException.
Imports System.Text
Imports System.Data.SqlClient
Imports Generic
Imports Generic.Databases

Partial Public Module Consultas


#Region "Select | Universo Web | clase Entidad"

    ''' <summary>
    ''' Returns a command whose SQL is two SELECT DISTINCT blocks joined by UNION, ordered once at
    ''' the end. The blocks differ only in the table joined to ARQ_Colegiados, so matches through
    ''' either table are merged into one result. bMostrarDatosDeTrabajos = True gives one row per
    ''' document with formatted entry and processing dates, ordered newest entry first. False gives
    ''' one row per expediente with its antecedent and a two-character delegation code, ordered by
    ''' descending Id_Expediente.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesConTrabajosUniversoWebCeConNifDeProfesional( _
                                                                            ByVal iIdEntidadPropietario As Integer, ByVal sNif As String, _
                                                                            Optional ByVal bMostrarDatosDeTrabajos As Boolean = True _
                                                                                    ) As IDbCommand

        Dim sCommand As StringBuilder
        Dim dbCmd As IDbCommand


        ' sDocumentosColegiados holds the table name spliced into the join text of each block; it
        ' is changed between the two blocks, so every later append that uses it depends on where
        ' it sits in the code.
        Const k_Documentos_Colegiados = "Documentos_Colegiados"
        Dim sDocumentosColegiados As String = k_Documentos_Colegiados

        Try

            ' Sets the first block's table before any SQL is appended; the value is reassigned
            ' after the UNION keyword.
            sDocumentosColegiados = k_Documentos_Colegiados


            ' 384 is only the starting capacity; the builder grows as the much longer join text is
            ' appended.
            sCommand = New StringBuilder(384)


            ' Both UNION blocks must pick the same branch, and the second must list the same
            ' number of columns in the same order. UNION pairs columns by position and takes the
            ' column names from the first block.
            If bMostrarDatosDeTrabajos Then
                sCommand.Append(" Select  DISTINCT ")
                ' Expediente_Codigo uses the expediente code, or the study code when that is NULL,
                ' then appends a comma and the document id: study code 'E1' with document 3 gives
                ' 'E1,3'. Style 102 renders dates as yyyy.mm.dd, and the REPLACE turns that into
                ' yyyy-mm-dd; a NULL date becomes ''. Promotor is 'Apellido1 Apellido2, Nombre' of
                ' the professional person, or the organism name when any of those parts is NULL.
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio)  + ',' +convert(varchar,documentos.id_documento) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,  documentos.id_documento as Id_Trabajo,replace(isnull(convert(varchar,documentos.Fecha_entrada,102),''),'.','-') as Fecha_Entrada,replace(isnull(convert(varchar,documentos.Fecha_visado,102),''),'.','-') as Fecha_Tramitacion,Expedientes.Titulo AS Titulo_Expediente, documentos.Titulo as Titulo, COALESCE(rtrim(DATOS_ENTIDADES_Personas_Profesionales.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Profesionales.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_Profesionales.Nombre,   DATOS_ENTIDADES_Organismos_Profesionales.Nombre) as Promotor,   ")
                ' Emplazamiento adds Numero and Piso each with a trailing space only when they are
                ' not NULL. For example, Calle 'Mayor', Numero '5', Piso NULL and Codigo_Postal
                ' '15001' give 'Mayor 5 15001'. A NULL Calle makes the whole value NULL under SQL
                ' Server's default NULL concatenation.
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, Enviocompleto as Entrega_Cerrada,")
                ' The raw documentos.Fecha_Entrada is selected as Fecha. The final ORDER BY sorts
                ' the whole UNION by this column, and SQL Server requires ORDER BY items of a
                ' UNION to appear in the select list.
                sCommand.Append(" id_visado_tramite as Id_Tipo_Tramite,id_tipo_documento_titulo as id_tipo_Trabajo,documentos.id_objeto_unico_workflow, En_Revision,documentos.Fecha_Entrada as Fecha   ")
            Else
            sCommand.Append(" Select  DISTINCT ")
                ' Dates here come from the expediente rather than the document, using the same
                ' yyyy-mm-dd conversion. Because no document columns are selected, DISTINCT
                ' collapses the document rows of one expediente into a single row.
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Antecedente, replace(isnull(convert(varchar,expedientes.Fecha_entrada,102),''),'.','-') as Fecha_Entrada,Expedientes.Titulo AS Titulo,  ")
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, COALESCE(rtrim(DATOS_ENTIDADES_Personas_Profesionales.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Profesionales.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_Profesionales.Nombre,   DATOS_ENTIDADES_Organismos_Profesionales.Nombre) as Promotor, substring(isnull(expediente_codigo_archivo,''),1,2) as Expediente_Codigo_Delegacion  ")
            End If

            ' The join chain nests its ON clauses, so ON conditions close joins opened several
            ' appends earlier. For example, the ON at the end of the Documentos line closes the
            ' Documentos_Colegiados_Colaboradores join. Edit the appends as a whole; reordering
            ' single lines changes which tables each ON applies to.
            sCommand.Append(" From DATOS_Domicilios INNER Join ")
                sCommand.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")
                sCommand.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")
                    sCommand.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")
                        sCommand.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")
                            sCommand.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad ON  ")
                            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")
                        sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Profesionales RIGHT OUTER JOIN ")
                        ' The swappable table name appears four times in each block: here, in the
                        ' ARQ_Colegiados join, and in the two ON conditions that tie it to
                        ' Documentos.
                        sCommand.Append(" " & sDocumentosColegiados & " INNER JOIN ")
                            sCommand.Append(" ARQ_Colegiados ON " & sDocumentosColegiados & ".Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")
                            sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")
                                sCommand.Append(" Documentos_Colegiados AS Documentos_Colegiados_Colaboradores INNER JOIN ")
                            sCommand.Append(" Profesionales INNER JOIN ")
                    sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Profesionales ON Profesionales.id_Profesional = DATOS_ENTIDADES_Entidades_Profesionales.Id_Entidad INNER JOIN ")
                    sCommand.Append(" Documentos_Profesionales ON Profesionales.id_Profesional = Documentos_Profesionales.id_Profesional INNER JOIN ")
                                sCommand.Append(" Documentos ON Documentos_Profesionales.Id_Expediente = Documentos.Id_Expediente And Documentos_Profesionales.Id_Documento = Documentos.Id_Documento ON  ")
                                sCommand.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")
                                sCommand.Append(" ARQ_Colegiados AS ARQ_Colegiados_colaboradores ON Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado ON  ")
                            sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On " & sDocumentosColegiados & ".Id_Expediente = Documentos.Id_Expediente And  ")
                            sCommand.Append(" " & sDocumentosColegiados & ".Id_Documento = Documentos.Id_Documento INNER JOIN ")
                    sCommand.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
                    sCommand.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
                sCommand.Append(" DATOS_ENTIDADES_Personas_Profesionales.Id_Entidad = DATOS_ENTIDADES_Entidades_Profesionales.Id_Entidad LEFT OUTER JOIN ")
                        sCommand.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")
                        sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Profesionales ON TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_Profesionales.Id_Tipo_Organismo ON  ")
                    sCommand.Append(" DATOS_ENTIDADES_Entidades_Profesionales.Id_Entidad = DATOS_ENTIDADES_Organismos_Profesionales.Id_Entidad LEFT OUTER JOIN ")
                    sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Colaboradores ON  ")
                sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")
                sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Colaboradores ON DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad ON ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")
            ' Fecha_Final Is NULL keeps only address links with no end date. Id_Idioma = 2 takes
            ' the municipality name in one language. Rows without such an address and name are
            ' dropped, because the WHERE tests columns from the outer-joined side.
            sCommand.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")

            'Filtros
            sCommand.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")


            ' Before this, the owner id is appended as a bare integer, which needs no quoting. The
            ' NIF is put inside quotes with each single quote doubled, so O'X becomes 'O''X'. A
            ' Nothing sNif throws on .ToString, which the Catch turns into Log.LogSavedException.
            sCommand.Append(" AND  DATOS_ENTIDADES_Entidades_Profesionales.NIF =   '" & sNif.ToString.Replace("'", "''") & "'")

            
            
            ' UNION also drops rows that are exact duplicates across the two blocks, so a document
            ' reached through both tables appears once.
            sCommand.Append(" union ")

            ' From here on the second block joins Documentos_Colegiados_Sociedades where the first
            ' used Documentos_Colegiados. The aliased
            ' Documentos_Colegiados_Sociedades_Colaboradores join is unchanged.
            sDocumentosColegiados = "Documentos_Colegiados_Sociedades"


            ' Keep these column lists aligned with the first block's. A column added or moved in
            ' only one block breaks the UNION or pairs the wrong columns.
            If bMostrarDatosDeTrabajos Then
                sCommand.Append(" Select  DISTINCT ")
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio)  + ',' +convert(varchar,documentos.id_documento) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,  documentos.id_documento as Id_Trabajo,replace(isnull(convert(varchar,documentos.Fecha_entrada,102),''),'.','-') as Fecha_Entrada, replace(isnull(convert(varchar,documentos.Fecha_visado,102),''),'.','-') as Fecha_Tramitacion,Expedientes.Titulo AS Titulo_Expediente, documentos.Titulo as Titulo, COALESCE(rtrim(DATOS_ENTIDADES_Personas_Profesionales.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Profesionales.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_Profesionales.Nombre,   DATOS_ENTIDADES_Organismos_Profesionales.Nombre) as Promotor,   ")
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, Enviocompleto as Entrega_Cerrada,")
                sCommand.Append(" id_visado_tramite as Id_Tipo_Tramite,id_tipo_documento_titulo as Id_Tipo_Trabajo,documentos.id_objeto_unico_workflow, En_Revision, documentos.fecha_entrada as fecha ")
            Else
            sCommand.Append(" Select  DISTINCT ")
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Antecedente,replace(isnull(convert(varchar,expedientes.Fecha_entrada,102),''),'.','-')  as Fecha_Entrada,Expedientes.Titulo AS Titulo,  ")
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, COALESCE(rtrim(DATOS_ENTIDADES_Personas_Profesionales.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Profesionales.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_Profesionales.Nombre,   DATOS_ENTIDADES_Organismos_Profesionales.Nombre) as Promotor, substring(isnull(expediente_codigo_archivo,''),1,2) as Expediente_Codigo_Delegacion ")
            End If

            ' This join text repeats the first block's join text exactly, except for the table
            ' name spliced in through sDocumentosColegiados.
            sCommand.Append(" From DATOS_Domicilios INNER Join ")
                sCommand.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")
                sCommand.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")
                    sCommand.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")
                        sCommand.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")
                        sCommand.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad ON  ")
                        sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")
                        sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Profesionales RIGHT OUTER JOIN ")
                        sCommand.Append(" " & sDocumentosColegiados & " INNER JOIN ")
                            sCommand.Append(" ARQ_Colegiados ON " & sDocumentosColegiados & ".Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")
                            sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")
                                sCommand.Append(" Documentos_Colegiados AS Documentos_Colegiados_Colaboradores INNER JOIN ")
                            sCommand.Append(" Profesionales INNER JOIN ")
                    sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Profesionales ON Profesionales.id_Profesional = DATOS_ENTIDADES_Entidades_Profesionales.Id_Entidad INNER JOIN ")
                    sCommand.Append(" Documentos_Profesionales ON Profesionales.id_Profesional = Documentos_Profesionales.id_Profesional INNER JOIN ")
                                sCommand.Append(" Documentos ON Documentos_Profesionales.Id_Expediente = Documentos.Id_Expediente And Documentos_Profesionales.Id_Documento = Documentos.Id_Documento ON  ")
                                sCommand.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")
                                sCommand.Append(" ARQ_Colegiados AS ARQ_Colegiados_colaboradores ON Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado ON  ")
                                sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On " & sDocumentosColegiados & ".Id_Expediente = Documentos.Id_Expediente And  ")
                                sCommand.Append(" " & sDocumentosColegiados & ".Id_Documento = Documentos.Id_Documento INNER JOIN ")
                        sCommand.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
                        sCommand.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
                   sCommand.Append(" DATOS_ENTIDADES_Personas_Profesionales.Id_Entidad = DATOS_ENTIDADES_Entidades_Profesionales.Id_Entidad LEFT OUTER JOIN ")
                        sCommand.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")
                        sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Profesionales ON TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_Profesionales.Id_Tipo_Organismo ON  ")
                        sCommand.Append(" DATOS_ENTIDADES_Entidades_Profesionales.Id_Entidad = DATOS_ENTIDADES_Organismos_Profesionales.Id_Entidad LEFT OUTER JOIN ")
                        sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Colaboradores ON  ")
                        sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")
                        sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Colaboradores ON DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad ON ")
                        sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")
                        sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")
                        ' Same address and language conditions as the first block, applied to this
                        ' block's rows.
                        sCommand.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")


            'Filtros
            sCommand.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")




            ' Same owner and NIF filters as the first block, so both halves of the UNION are
            ' limited to the same professional.
            sCommand.Append(" AND  DATOS_ENTIDADES_Entidades_Profesionales.NIF =   '" & sNif.ToString.Replace("'", "''") & "'")


            ' This ORDER BY comes after the last block but sorts the combined UNION result, using
            ' the raw date for trabajos and the expediente id otherwise.
            If bMostrarDatosDeTrabajos Then
                sCommand.Append(" order by documentos.fecha_entrada desc ")
            Else
                sCommand.Append(" order by expedientes.id_expediente desc ")
            End If


            ' The command is only created here, not run; the caller owns it and must dispose it.
            dbCmd = Database.Item("DBCentral").NewCommand(sCommand.ToString)

        Catch ex As Exception
            ' Any failure while building is written to the server log file and replaced by
            ' Log.LogSavedException, so callers see that type instead of the original exception.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' Clears the builder reference whether or not building succeeded.
            sCommand = Nothing

        End Try

        ' Reached only on success, because the Catch always throws.
        Return dbCmd

    End Function


    ''' <summary>
    ''' Returns a command for one SELECT DISTINCT over documents of the owning entity. Promotor here
    ''' comes from the document's client (Encargantes), not from a professional. sFiltro is matched
    ''' with LIKE against seven name, NIF, address, title and code expressions, and any one match
    ''' keeps the row. Results are ordered by document entry date, oldest first.
    ''' </summary>
    Friend Function dbCmdSelectTrabajosUniversoWebCe( _
                                                    ByVal iIdEntidadPropietario As Integer, ByVal sFiltro As String _
                                                    ) As IDbCommand


        Dim sCommand As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sCommand = New StringBuilder(384)


            sCommand.Append(" Select  DISTINCT ")
            ' Unlike the NIF query, Fecha_Entrada and Fecha_Visado are returned as raw column
            ' values rather than yyyy-mm-dd strings. Expediente_Codigo is returned without the
            ' study-code fallback.
            sCommand.Append(" Expedientes.Id_Expediente, Documentos.Id_Objeto_Unico_Workflow,Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,  documentos.id_documento as Id_Trabajo,documentos.Fecha_Entrada,Fecha_Visado,documentos.Titulo as Titulo_Documento,Expedientes.Titulo AS Titulo_Expediente,   COALESCE(rtrim(DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2) + ', ' + DATOS_ENTIDADES_Personas.Nombre,   DATOS_ENTIDADES_Organismos.Nombre) as Promotor, TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, ")
            sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento ")
            ' The address and organism tables are attached with RIGHT and FULL OUTER joins around
            ' the document chain. The WHERE below then requires a current address link, a name in
            ' the selected language and a matching colegiado, which limits the rows that can come
            ' back.
            sCommand.Append(" From DATOS_Domicilios INNER Join ")
            sCommand.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")

            sCommand.Append("  DATOS_Objetos_Domicilios INNER Join ")
            sCommand.Append(" Expedientes On DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio FULL OUTER Join ")

            sCommand.Append(" TIPOS_Organismos_Idiomas INNER Join ")
            sCommand.Append(" DATOS_ENTIDADES_Organismos On TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos.Id_Tipo_Organismo FULL OUTER Join ")

            sCommand.Append(" Documentos_Colegiados INNER Join ")
            sCommand.Append(" ARQ_Colegiados On Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado RIGHT OUTER Join ")


            ' Documents are reached through their clients: Encargantes to their entity, then
            ' Documentos_Encargantes to the document. The person and organism tables attached to
            ' that entity give the Promotor name.
            sCommand.Append(" Encargantes INNER Join ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades  On Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades.Id_Entidad INNER Join ")
            sCommand.Append(" Documentos_Encargantes On Encargantes.id_Encargante = Documentos_Encargantes.id_Encargante INNER Join ")
            sCommand.Append(" Documentos On Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_Encargantes.Id_Documento = Documentos.Id_Documento ON  ")
            sCommand.Append(" Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados.Id_Documento = Documentos.Id_Documento On  ")
            sCommand.Append(" DATOS_ENTIDADES_Organismos.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad On Expedientes.Id_Expediente = Documentos.Id_Expediente FULL OUTER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")

            ' Same current-address and language conditions as the NIF query.
            sCommand.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")


            'Filtros
            sCommand.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")
            ' Besides the owner entity, only documents with id_tratamiento_formato = 2 are kept,
            ' and only those whose anulado column is NULL.
            sCommand.Append(" And Documentos.id_tratamiento_formato=2 ")
            sCommand.Append(" And Documentos.anulado is null ")


            'Filtro dos
            sCommand.Append(" And (")
            ' Each of the seven literals comes from the same QueryLiteral.FromStringWithWildcards
            ' call with WildCard.Both on both sides, so sFiltro is never spliced in raw. A change
            ' in how the filter is matched should go through that helper. This name test has no
            ' RTRIM, so a NULL surname or first name falls back to the organism name.
            sCommand.Append(" COALESCE(DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre,   DATOS_ENTIDADES_Organismos.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            sCommand.Append(" Or  DATOS_ENTIDADES_Entidades.NIF LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            ' The searched address text is municipality, a space, street, number, a space, floor
            ' and postal code. Municipality 'Town', Calle 'Mayor', Numero '5', Piso NULL and
            ' Codigo_Postal '15001' give 'Town Mayor5 15001', and the filter is matched against
            ' that exact run of characters.
            sCommand.Append(" Or (TIPOS_Areas_Geograficas_Idiomas.Nombre + ' ' + DATOS_Domicilios.Calle + ISNULL(DATOS_Domicilios.Numero, '')  + ' ' + ISNULL(DATOS_Domicilios.Piso, '') + ISNULL(DATOS_Domicilios.Codigo_Postal, '') ) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            sCommand.Append(" Or eXPEDIENTES.TITULO  LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            sCommand.Append(" Or DOCUMENTOS.TITULO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            ' The filter is tested against both the expediente code and the study code, so a study
            ' code matches even when an expediente code exists.
            sCommand.Append(" Or EXPEDIENTE_CODIGO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            sCommand.Append(" Or EXPEDIENTE_CODIGO_eSTUDIO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.Both, sFiltro, QueryLiteral.WildCard.Both) & " ")
            sCommand.Append(" ) ")


            ' No DESC is given, so rows come oldest entry first, the reverse of the trabajo
            ' ordering in the NIF query.
            sCommand.Append(" order by documentos.fecha_entrada ")

            ' As in the NIF query, the command is only created here; the caller executes and
            ' disposes it.
            dbCmd = Database.Item("DBCentral").NewCommand(sCommand.ToString)

        Catch ex As Exception
            ' Build errors are logged to the server log file and rethrown as
            ' Log.LogSavedException; no partially built command is returned.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sCommand = Nothing
        End Try

        Return dbCmd

    End Function

#End Region


End Module
