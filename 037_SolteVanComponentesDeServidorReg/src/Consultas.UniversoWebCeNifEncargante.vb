' Builds, without running it, a SQL command listing expedientes tied to a given owning entity and
' to an encargante whose entity NIF equals the given text. The same SELECT is written twice and
' joined by UNION. The first half reaches the owner through Documentos_Colegiados and the second
' through Documentos_Colegiados_Sociedades, and one ORDER BY sorts the combined rows. A Boolean
' switch picks a per-document or a per-expediente column set, and both halves read the same flag
' so their column lists line up. Any failure while building is logged and rethrown as
' Log.LogSavedException.
Imports Generic

Partial Public Module Consultas

    ''' <summary>
    ''' Returns a command created on the "DBCentral" database with every value inlined into the SQL
    ''' text, so no parameters have to be added before it runs. Executing and disposing the command
    ''' are left to the caller. iIdEntidadPropietario is matched against arq_colegiados.id_entidad
    ''' and sNif against the encargante entity's NIF.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesConTrabajosUniversoWebCeConNifDeEncargante(ByVal iIdEntidadPropietario As Integer _
                                                                            , ByVal sNif As String, Optional ByVal bMostrarDatosDeTrabajos As Boolean = True) As System.Data.IDbCommand

        Dim dbCmd As IDbCommand
        Dim sCommand As System.Text.StringBuilder
        ' Holds the works table that is spliced into the FROM text. It is joined to ARQ_Colegiados
        ' by Id_Colegiado and to Documentos by expediente and document id. Its value is swapped
        ' before the second half is built, and that swap is the only thing distinguishing the two
        ' halves.
        Dim sTablaTrabajos As String = "Documentos_Colegiados"
        Try

            sTablaTrabajos = "Documentos_Colegiados"

#Region "Montamos el Command"
            ' 384 is only the starting capacity; the builder grows as the much longer query text
            ' is appended.
            sCommand = New System.Text.StringBuilder(384)


            ' With the flag on, each row describes one document (trabajo), and its id is appended
            ' to the code. With it off, rows describe the expediente and carry no document
            ' columns. The second half repeats the same test, so both SELECTs in the UNION always
            ' have matching column counts.
            If (bMostrarDatosDeTrabajos) Then
                sCommand.Append(" Select  DISTINCT ")
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio)  + ',' +convert(varchar,documentos.id_documento) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,  documentos.id_documento as Id_Trabajo,replace(isnull(convert(varchar,documentos.Fecha_entrada,102),''),'.','-') as Fecha_Entrada,replace(isnull(convert(varchar,documentos.Fecha_visado,102),''),'.','-') as Fecha_Tramitacion,Expedientes.Titulo AS Titulo_Expediente, documentos.Titulo as Titulo, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor,   ")
                ' Emplazamiento joins street, number, floor and postal code, and each optional
                ' part adds its trailing space only when present. Street 'Rua Nova', number '5',
                ' no floor and postal code '15001' give 'Rua Nova 5 15001'.
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, Enviocompleto as Entrega_Cerrada,")
                ' Fecha repeats the unformatted documentos.Fecha_Entrada value next to the text
                ' version produced in Fecha_Entrada.
                sCommand.Append(" id_visado_tramite as Id_Tipo_Tramite,id_tipo_documento_titulo as id_tipo_Trabajo,documentos.id_objeto_unico_workflow, En_Revision,documentos.Fecha_Entrada as Fecha   ")
            Else
                sCommand.Append(" Select  DISTINCT ")
                ' Per-expediente mode drops the document id from the code and takes its entry date
                ' from expedientes instead of documentos.
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Antecedente, replace(isnull(convert(varchar,expedientes.Fecha_entrada,102),''),'.','-') as Fecha_Entrada,Expedientes.Titulo AS Titulo,  ")
                ' Expediente_Codigo_Delegacion is the first two characters of
                ' expediente_codigo_archivo, so 'AB123' gives 'AB', and a NULL value gives ''.
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor, substring(isnull(expediente_codigo_archivo,''),1,2) as Expediente_Codigo_Delegacion  ")
            End If

            ' The FROM clause uses nested joins. Several ON clauses appear after later tables and
            ' close JOIN keywords opened earlier, so moving any fragment changes which tables each
            ' ON pairs. The second half repeats this text exactly, so any edit must be made in
            ' both copies.
            sCommand.Append(" From DATOS_Domicilios INNER Join ")
            sCommand.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")
            sCommand.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")
            sCommand.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")
            sCommand.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")
            sCommand.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad ON  ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_encargantes RIGHT OUTER JOIN ")
            ' The works table is spliced in here and again in the ON clauses of the following
            ' lines.
            sCommand.Append(" " & sTablaTrabajos & " INNER JOIN ")
            sCommand.Append(" ARQ_Colegiados ON " & sTablaTrabajos & ".Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")
            sCommand.Append(" Documentos_Colegiados AS Documentos_Colegiados_Colaboradores INNER JOIN ")
            sCommand.Append(" encargantes INNER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_encargantes ON encargantes.id_encargante = DATOS_ENTIDADES_Entidades_encargantes.Id_Entidad INNER JOIN ")
            sCommand.Append(" Documentos_encargantes ON encargantes.id_encargante = Documentos_encargantes.id_encargante INNER JOIN ")
            ' Documentos_encargantes ties each encargante to documents by both expediente and
            ' document id. This is how the NIF filter reaches documents and, from there,
            ' expedientes.
            sCommand.Append(" Documentos ON Documentos_encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_encargantes.Id_Documento = Documentos.Id_Documento ON  ")
            sCommand.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sCommand.Append(" ARQ_Colegiados AS ARQ_Colegiados_colaboradores ON Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On " & sTablaTrabajos & ".Id_Expediente = Documentos.Id_Expediente And  ")
            sCommand.Append(" " & sTablaTrabajos & ".Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sCommand.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
            ' The expediente's address comes through DATOS_Objetos_Domicilios, which is keyed by
            ' the expediente id.
            sCommand.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Personas_encargantes.Id_Entidad = DATOS_ENTIDADES_Entidades_encargantes.Id_Entidad LEFT OUTER JOIN ")
            sCommand.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")
            ' Organism encargantes come in through a left join, so an encargante that is a person
            ' still yields a row, and Promotor then falls back as described in the column list.
            sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_encargantes ON TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_encargantes.Id_Tipo_Organismo ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades_encargantes.Id_Entidad = DATOS_ENTIDADES_Organismos_encargantes.Id_Entidad LEFT OUTER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Colaboradores ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Colaboradores ON DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad ON ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")
            ' Fecha_Final IS NULL keeps only address links with no end date. The municipality name
            ' is taken only from the row whose language id is 2.
            sCommand.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")
            ' The integer is converted to its digit text and placed in the SQL without quotes.
            sCommand.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")
            ' The NIF is compared for equality inside a quoted literal, with each single quote
            ' doubled, so O'X is written as 'O''X'. A Nothing sNif makes ToString throw, which
            ' lands in the Catch below.
            sCommand.Append(" AND  DATOS_ENTIDADES_Entidades_encargantes.NIF =   '" & sNif.ToString.Replace("'", "''") & "'")

            ' UNION merges the two halves and removes rows duplicated between them, on top of each
            ' half's own DISTINCT.
            sCommand.Append(" union ")

            ' Every later splice of sTablaTrabajos now names the societies table, so the second
            ' half finds the owner through society works rather than personal ones.
            sTablaTrabajos = "Documentos_Colegiados_Sociedades"
            If (bMostrarDatosDeTrabajos) Then
                sCommand.Append(" Select  DISTINCT ")
                ' This mirrors the first half's column list. In a UNION the result column names
                ' come from the first SELECT, so the differently cased Id_Tipo_Trabajo alias here
                ' does not change what callers see.
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio)  + ',' +convert(varchar,documentos.id_documento) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,  documentos.id_documento as Id_Trabajo,replace(isnull(convert(varchar,documentos.Fecha_entrada,102),''),'.','-') as Fecha_Entrada, replace(isnull(convert(varchar,documentos.Fecha_visado,102),''),'.','-') as Fecha_Tramitacion,Expedientes.Titulo AS Titulo_Expediente, documentos.Titulo as Titulo, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor,   ")
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, Enviocompleto as Entrega_Cerrada,")
                sCommand.Append(" id_visado_tramite as Id_Tipo_Tramite,id_tipo_documento_titulo as Id_Tipo_Trabajo,documentos.id_objeto_unico_workflow, En_Revision, documentos.fecha_entrada as fecha ")
            Else

                sCommand.Append(" Select  DISTINCT ")
                sCommand.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio) as Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Antecedente,replace(isnull(convert(varchar,expedientes.Fecha_entrada,102),''),'.','-')  as Fecha_Entrada,Expedientes.Titulo AS Titulo,  ")
                sCommand.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor, substring(isnull(expediente_codigo_archivo,''),1,2) as Expediente_Codigo_Delegacion ")
            End If


            sCommand.Append(" From DATOS_Domicilios INNER Join ")
            sCommand.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")
            sCommand.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")
            sCommand.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")
            sCommand.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")
            sCommand.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad ON  ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_encargantes RIGHT OUTER JOIN ")
            ' From here on, the splices insert Documentos_Colegiados_Sociedades in place of
            ' Documentos_Colegiados.
            sCommand.Append(" " & sTablaTrabajos & " INNER JOIN ")
            sCommand.Append(" ARQ_Colegiados ON " & sTablaTrabajos & ".Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")
            sCommand.Append(" Documentos_Colegiados AS Documentos_Colegiados_Colaboradores INNER JOIN ")
            sCommand.Append(" encargantes INNER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_encargantes ON encargantes.id_encargante = DATOS_ENTIDADES_Entidades_encargantes.Id_Entidad INNER JOIN ")
            sCommand.Append(" Documentos_encargantes ON encargantes.id_encargante = Documentos_encargantes.id_encargante INNER JOIN ")
            sCommand.Append(" Documentos ON Documentos_encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_encargantes.Id_Documento = Documentos.Id_Documento ON  ")
            sCommand.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sCommand.Append(" ARQ_Colegiados AS ARQ_Colegiados_colaboradores ON Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On " & sTablaTrabajos & ".Id_Expediente = Documentos.Id_Expediente And  ")
            sCommand.Append(" " & sTablaTrabajos & ".Id_Documento = Documentos.Id_Documento INNER JOIN ")
            sCommand.Append(" DATOS_Objetos_Domicilios INNER JOIN ")
            sCommand.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Personas_encargantes.Id_Entidad = DATOS_ENTIDADES_Entidades_encargantes.Id_Entidad LEFT OUTER JOIN ")
            sCommand.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_encargantes ON TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_encargantes.Id_Tipo_Organismo ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades_encargantes.Id_Entidad = DATOS_ENTIDADES_Organismos_encargantes.Id_Entidad LEFT OUTER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Colaboradores ON  ")
            sCommand.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")
            sCommand.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Colaboradores ON DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad ON ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")
            sCommand.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")
            sCommand.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")
            sCommand.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")
            sCommand.Append(" AND  DATOS_ENTIDADES_Entidades_encargantes.NIF =   '" & sNif.ToString.Replace("'", "''") & "'")


            ' The ORDER BY applies to the combined UNION result and follows the same flag: newest
            ' document entry first, or highest expediente id first.
            If (bMostrarDatosDeTrabajos) Then
                sCommand.Append(" order by documentos.fecha_entrada desc ")
            Else
                sCommand.Append(" order by expedientes.id_expediente desc ")
            End If
            ' The full text is handed to the database object registered as "DBCentral". Nothing is
            ' executed here.
            dbCmd = Databases.Database.Item("DBCentral").NewCommand(sCommand.ToString)

#End Region
        Catch ex As Exception
            ' Releases any command that already exists before the error is reported.
            If dbCmd IsNot Nothing Then dbCmd.Dispose()
            dbCmd = Nothing
            ' The original exception is written to the server log, and callers receive only
            ' Log.LogSavedException.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' This only drops the builder reference. It runs on both the success and the failure
            ' path.
            sCommand = Nothing
        End Try
        ' On success this is the built command; a failure never reaches here because the Catch
        ' rethrows.
        Return dbCmd
    End Function

End Module
