' Builds, without executing, SQL SELECT commands on the "DBCentral" database that search
' expedientes with a free-text filter. Each function assembles the query in a StringBuilder,
' inserts the entity id and the filter, and returns the command from
' Database.Item("DBCentral").NewCommand for the caller to run. Every query keeps only address
' links with a null Fecha_Final and municipality names with Id_Idioma 2. The first function
' searches by owner through Expedientes_Propietarios. The other two search through the colegiados
' linked to each document. On any exception the error is logged and a LogSavedException is thrown
' instead.
Imports SolteVan.ComponentesDeServidor
Imports System.Text
Imports System.Reflection
Imports Generic.Databases
Imports Generic.Log
Imports Generic
Imports SolteVan.ComponentesDeServidor.Arquitectos
Partial Public Module Consultas


#Region "    Select"
#Region "            Universo WEB"


    ''' <summary>
    ''' Returns a command listing the distinct expedientes of owner iIdEntidadPropietario whose
    ''' address, title, code or study code matches sFiltro. A numeric filter adds one more term
    ''' through the colegiado lookup. Each row carries a formatted entry date, the composed address,
    ''' the municipality name, an always-empty Promotor and a count of non-annulled documents. Rows
    ''' are ordered by Id_Expediente, highest first.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesDePropietarioUniversoWebCe(ByVal iIdEntidadPropietario As Integer, ByVal sFiltro As String, Optional ByVal bIncluirCodigoEstudio As Boolean = False) As IDbCommand
        Dim sbTexto As StringBuilder
        ' objArua is used only to map a numeric filter to an entity id.
        Dim objArua As New Arquitecto
        ' Stays 0 when sFiltro is not an integer, because TryParse writes 0 on failure.
        Dim iNumeroColegiado As Integer = 0

        Try

            ' 384 is only the starting capacity; the builder grows as the clauses are appended.
            sbTexto = New StringBuilder(384)

            sbTexto.Append(" Select  DISTINCT ")
            ' Without the flag, Expediente_Codigo falls back to the study code when the code is
            ' null. With the flag, it becomes the study code, a dash and the code. For example,
            ' "E1" and "A5" give "E1-A5". When the code is null, '-'+NULL is null under SQL
            ' Server's default null concatenation, so ISNULL leaves just "E1".
            If Not bIncluirCodigoEstudio Then

                sbTexto.Append(" Expedientes.Id_Expediente,Isnull(Expedientes.Expediente_Codigo,Expedientes.Expediente_Codigo_Estudio) as Expediente_Codigo, ")
            Else
                ' The COLLATE clause fixes the collation of the code part of this concatenation.
                sbTexto.Append(" Expedientes.Id_Expediente,Expedientes.Expediente_Codigo_Estudio+Isnull('-'+Expedientes.Expediente_Codigo collate Latin1_General_CI_AI ,'') as Expediente_Codigo, ")

            End If


            ' Style 102 renders the date as yyyy.mm.dd, and Replace turns the dots into dashes,
            ' giving yyyy-mm-dd text. A null date becomes an empty string rather than NULL.
            sbTexto.Append(" Expedientes.Expediente_Codigo_Estudio, Antecedente, Replace(isnull(Convert(varchar, expedientes.Fecha_entrada, 102),''),'.','-') as Fecha_Entrada ,Expedientes.Titulo AS Titulo,    ")


            ' The address reads Calle, then Numero and Piso each followed by a space when present,
            ' then the postal code. ISNULL drops a missing part, and ltrim strips leading spaces
            ' from the number and floor parts. A null Calle makes the whole Emplazamiento null.
            sbTexto.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento, TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello,'' as Promotor ")

            ' The correlated subquery counts, per expediente, the documents whose anulado is null.
            ' Expediente_Codigo_Delegacion is the first two characters of
            ' expediente_codigo_archivo, or '' when that is null.
            sbTexto.Append(", (select count(id_documento) from Documentos where expedientes.id_expediente = documentos.id_expediente and anulado is null) as Numero_Trabajos, substring(isnull(expediente_codigo_archivo,''),1,2) as Expediente_Codigo_Delegacion  ")


            ' The inner joins drop any expediente that has no address-link row or no owner row.
            sbTexto.Append(" From DATOS_Objetos_Domicilios INNER Join ")


            sbTexto.Append(" Expedientes On DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente INNER Join ")


            sbTexto.Append(" Expedientes_Propietarios On Expedientes.Id_Expediente = Expedientes_Propietarios.Id_Expediente LEFT OUTER Join ")


            ' Nested join: DATOS_Domicilios is first joined to the municipality names. The ON
            ' clause at the end of the next line then attaches that pair to the address link as
            ' the LEFT OUTER join.
            sbTexto.Append(" DATOS_Domicilios INNER Join ")

            sbTexto.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio ")


            ' The filter on TIPOS_Areas_Geograficas_Idiomas.Id_Idioma discards any row without a
            ' municipality name, even though that table sits on the outer side of the join.
            sbTexto.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")
            ' The id is written as an Integer, so only digits and a possible minus sign reach the
            ' SQL text.
            sbTexto.Append(" And id_entidad_propietario = " & iIdEntidadPropietario.ToString & "")

            ' Every filter term below is ORed inside this parenthesis, and the whole group is
            ' ANDed with the owner condition.
            sbTexto.Append(" And (")

            ' The filter becomes a LIKE literal through the DBCentral QueryLiteral helper, with
            ' WildCard.After passed as both wildcard arguments. The searched text differs from
            ' Emplazamiento: the municipality comes first, and no space separates street and
            ' number. So "Lugo", "Rua Nova" and "3" give "Lugo Rua Nova3 " followed by floor and
            ' postal code.
            sbTexto.Append(" TIPOS_Areas_Geograficas_Idiomas.Nombre + ' ' + DATOS_Domicilios.Calle + ISNULL(DATOS_Domicilios.Numero, '')  + ' ' + ISNULL(DATOS_Domicilios.Piso, '') + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            ' The same literal is reused for the title and both code columns.
            sbTexto.Append(" Or eXPEDIENTES.TITULO  LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or EXPEDIENTE_CODIGO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or EXPEDIENTE_CODIGO_eSTUDIO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")


            ' The Boolean result is ignored; a failed parse leaves 0, which the next test treats
            ' as no number.
            Int32.TryParse(sFiltro, iNumeroColegiado)


            If iNumeroColegiado > 0 Then


                ' Only a positive result from the lookup is used.
                Dim iIdEntidad As Integer = objArua.GetIdEntidadFromIdColegiado(iNumeroColegiado)


                If iIdEntidad > 0 Then
                    ' A row passes this term only when its id_entidad_propietario equals the
                    ' resolved entity. Because the group is ANDed with the owner condition, this
                    ' adds rows only when the number resolves to the owner's own entity. In that
                    ' case every expediente of the owner passes.
                    sbTexto.Append(" Or id_entidad_propietario= " & iIdEntidad.ToString & "")
                End If

            End If

            ' Closes the OR group; it must follow the optional term so that term stays inside the
            ' group.
            sbTexto.Append(" ) ")

            sbTexto.Append(" order by id_expediente desc ")

            ' The command is only created here, and the caller executes and disposes it.
            Return Database.Item("DBCentral").NewCommand(sbTexto.ToString)
        Catch ex As Exception


            If Not dbCmdSelectExpedientesDePropietarioUniversoWebCe Is Nothing Then dbCmdSelectExpedientesDePropietarioUniversoWebCe.Dispose()
            dbCmdSelectExpedientesDePropietarioUniversoWebCe = Nothing


            ' The original exception is written to the log, and callers receive a
            ' LogSavedException in its place.
            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sbTexto = Nothing


        End Try

    End Function

    ''' <summary>
    ''' Returns a command listing the distinct expedientes that have at least one document in which
    ''' iIdEntidadPropietario is the colegiado. Only documents with id_tratamiento_formato 2 and a
    ''' null anulado count. sFiltro may match collaborator, society member or promoter names, a
    ''' collaborator's colegiado id, the promoter NIF, the address, either title, or a code. Rows
    ''' come newest entry date first.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesUniversoWebCe(ByVal iIdEntidadPropietario As Integer, ByVal sFiltro As String) As IDbCommand
        Dim sbTexto As StringBuilder

        Try

            sbTexto = New StringBuilder(384)

            sbTexto.Append(" Select  DISTINCT ")
            ' Fecha_Entrada is returned as a raw date here, not as the formatted text of the owner
            ' query.
            sbTexto.Append(" Expedientes.Id_Expediente,Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Antecedente, Expedientes.Fecha_Entrada,Expedientes.Titulo AS Titulo,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello,  ")
            ' Promotor is "A1 A2, N" for a person promoter, and rtrim removes the trailing space
            ' when Apellido2 is empty. A null surname or name makes the person part null, so
            ' COALESCE falls back to the organism name.
            sbTexto.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor ")

            ' The core of this join chain is an inner path: Documentos_Colegiados, ARQ_Colegiados,
            ' the document, its promoters, its collaborator colegiados and the expediente with its
            ' address link. Society collaborators, promoter person and organism, and the address
            ' and municipality hang off it through outer joins. Missing rows there yield NULL
            ' columns instead of dropping the document.
            sbTexto.Append("  From DATOS_Domicilios INNER Join ")

            sbTexto.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")

            ' This alias of Documentos_Colegiados_Sociedades holds society collaborators per
            ' document and is matched on expediente and document in the final ON clause.
            sbTexto.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")

            sbTexto.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")

            sbTexto.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")

            sbTexto.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad On  ")

            sbTexto.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")

            ' The person and organism versions of the promoter are both joined on the same entity
            ' id, so whichever exists supplies Promotor.
            sbTexto.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_encargantes RIGHT OUTER JOIN ")

            sbTexto.Append(" Documentos_Colegiados INNER JOIN ")

            sbTexto.Append(" ARQ_Colegiados On Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades As DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")

            sbTexto.Append(" Documentos_Colegiados As Documentos_Colegiados_Colaboradores INNER JOIN ")

            sbTexto.Append(" Encargantes INNER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades As DATOS_ENTIDADES_Entidades_Encargantes On Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad INNER JOIN ")

            sbTexto.Append(" Documentos_Encargantes On Encargantes.id_Encargante = Documentos_Encargantes.id_Encargante INNER JOIN ")

            ' Documents are matched to promoters by both Id_Expediente and Id_Documento.
            sbTexto.Append(" Documentos On Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_Encargantes.Id_Documento = Documentos.Id_Documento On  ")

            sbTexto.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")

            sbTexto.Append(" ARQ_Colegiados As ARQ_Colegiados_colaboradores On Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado On  ")

            ' The main Documentos_Colegiados row must belong to the same document, which ties the
            ' entity filter below to that document.
            sbTexto.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente And  ")

            sbTexto.Append(" Documentos_Colegiados.Id_Documento = Documentos.Id_Documento INNER JOIN ")

            sbTexto.Append(" DATOS_Objetos_Domicilios INNER JOIN ")

            sbTexto.Append(" Expedientes On DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente On Documentos.Id_Expediente = Expedientes.Id_Expediente On  ")

            ' DISTINCT collapses duplicates from multiple collaborator rows. An expediente with
            ' several promoters or addresses still appears once per distinct combination of the
            ' selected columns.
            sbTexto.Append(" DATOS_ENTIDADES_Personas_encargantes.Id_Entidad = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad LEFT OUTER JOIN ")

            sbTexto.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Organismos As DATOS_ENTIDADES_Organismos_encargantes On TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_encargantes.Id_Tipo_Organismo On  ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad = DATOS_ENTIDADES_Organismos_encargantes.Id_Entidad LEFT OUTER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Organismos As DATOS_ENTIDADES_Organismos_Colaboradores On  ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores On DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad On  ")

            sbTexto.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")

            sbTexto.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")

            ' As in the owner query, this WHERE drops rows without a municipality name, and only
            ' current address links count.
            sbTexto.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")
            ' The id is compared with the entity of the colegiado in Documentos_Colegiados, not
            ' with an owner.
            sbTexto.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")

            sbTexto.Append(" And Documentos.id_tratamiento_formato=2 ")
            sbTexto.Append(" And Documentos.anulado Is null ")

            sbTexto.Append(" And (")

            ' This collaborator name has no rtrim, so a null Apellido2 makes it null and only the
            ' organism name can match.
            sbTexto.Append("  COALESCE(DATOS_ENTIDADES_Personas_colaboradores.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_colaboradores.Nombre,   DATOS_ENTIDADES_Organismos_colaboradores.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            ' Exact text match against the collaborator's colegiado id, with single quotes doubled
            ' to keep the filter inside the literal. For example, "1234" matches id 1234, but
            ' "01234" does not, because Convert writes no leading zeros.
            sbTexto.Append(" Or Convert(varchar, documentos_colegiados_colaboradores.id_colegiado) ='" & Replace(sFiltro, "'", "''") & "'")
            sbTexto.Append(" Or convert(varchar,documentos_colegiados_sociedades_colaboradores.id_colegiado)='" & Replace(sFiltro, "'", "''") & "'")
            ' The society member's name has no COALESCE, so any null part makes it null and the
            ' term fails for that row.
            sbTexto.Append(" Or (DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or COALESCE(DATOS_ENTIDADES_Personas_Encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Encargantes.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_Encargantes.Nombre,   DATOS_ENTIDADES_Organismos_Encargantes.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")

            ' The promoter NIF is searched with the same literal as the names.
            sbTexto.Append(" Or  DATOS_ENTIDADES_Entidades_encargantes.NIF LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")

            sbTexto.Append(" Or (TIPOS_Areas_Geograficas_Idiomas.Nombre + ' ' + DATOS_Domicilios.Calle + ISNULL(DATOS_Domicilios.Numero, '')  + ' ' + ISNULL(DATOS_Domicilios.Piso, '') + ISNULL(DATOS_Domicilios.Codigo_Postal, '') ) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or eXPEDIENTES.TITULO  LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or DOCUMENTOS.TITULO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or EXPEDIENTE_CODIGO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or EXPEDIENTE_CODIGO_eSTUDIO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")

            sbTexto.Append(" ) ")

            ' Newest entry date first; rows with the same date keep no defined order.
            sbTexto.Append(" order by expedientes.fecha_entrada desc ")


            ' Command creation and error handling match the owner query.
            Return Database.Item("DBCentral").NewCommand(sbTexto.ToString)
        Catch ex As Exception


            If Not dbCmdSelectExpedientesUniversoWebCe Is Nothing Then dbCmdSelectExpedientesUniversoWebCe.Dispose()
            dbCmdSelectExpedientesUniversoWebCe = Nothing


            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sbTexto = Nothing


        End Try

    End Function
    ''' <summary>
    ''' Generalises the colegiado search with two switches. bBuscarColegiadoComoMiembroDeSociedad
    ''' puts Documentos_Colegiados_Sociedades in place of Documentos_Colegiados, so the entity
    ''' condition applies to the colegiado linked through a society. bMostrarDatosDeTrabajos returns
    ''' document-level rows in place of one row per expediente. With both false, the text equals
    ''' dbCmdSelectExpedientesUniversoWebCe apart from letter case and spacing.
    ''' </summary>
    Friend Function dbCmdSelectExpedientesTrabajosUniversoWebCe(ByVal iIdEntidadPropietario As Integer, ByVal sFiltro As String, ByVal bBuscarColegiadoComoMiembroDeSociedad As Boolean, ByVal bMostrarDatosDeTrabajos As Boolean) As IDbCommand
        Dim sbTexto As StringBuilder

        ' The table name only ever takes one of two fixed values, never anything from the filter.
        Dim sTablaDocumentosColegiados As String = "Documentos_Colegiados"
        Try

            If bBuscarColegiadoComoMiembroDeSociedad Then
                sTablaDocumentosColegiados = "Documentos_Colegiados_Sociedades"

            End If

            sbTexto = New StringBuilder(384)
            ' In document mode, Titulo is the document's title and the expediente's title moves to
            ' Titulo_Expediente. Id_Trabajo holds the document id.
            If bMostrarDatosDeTrabajos Then

                sbTexto.Append(" Select  DISTINCT ")
                sbTexto.Append(" Expedientes.Id_Expediente,Documentos.Id_Objeto_Unico_Workflow,Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio,  documentos.id_documento as Id_Trabajo,documentos.Fecha_Entrada,Fecha_Visado,documentos.Titulo as Titulo,Expedientes.Titulo AS Titulo_Expediente,  COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello, ")

                sbTexto.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento ")

            Else
                sbTexto.Append(" Select  DISTINCT ")
                sbTexto.Append(" Expedientes.Id_Expediente,Expedientes.Expediente_Codigo, Expedientes.Expediente_Codigo_Estudio, Antecedente, Expedientes.Fecha_Entrada,Expedientes.Titulo AS Titulo,  TIPOS_Areas_Geograficas_Idiomas.Nombre as Concello,  ")
                sbTexto.Append(" DATOS_Domicilios.Calle + ' ' +ltrim(ISNULL(DATOS_Domicilios.Numero + ' ', ''))  + ltrim(ISNULL(DATOS_Domicilios.Piso+ ' ','')) + ISNULL(DATOS_Domicilios.Codigo_Postal, '')  AS Emplazamiento, COALESCE(rtrim(DATOS_ENTIDADES_Personas_encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_encargantes.Apellido2) + ', ' + DATOS_ENTIDADES_Personas_encargantes.Nombre,   DATOS_ENTIDADES_Organismos_encargantes.Nombre) as Promotor ")

            End If
            sbTexto.Append(" From DATOS_Domicilios INNER Join ")

            sbTexto.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area RIGHT OUTER Join ")

            sbTexto.Append(" Documentos_Colegiados_Sociedades As Documentos_Colegiados_Sociedades_Colaboradores LEFT OUTER Join ")

            sbTexto.Append(" ARQ_Colegiados As ARQ_Colegiados_Colabores_En_Sociedad LEFT OUTER Join ")

            sbTexto.Append(" DATOS_ENTIDADES_Personas As DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad On ")

            sbTexto.Append(" ARQ_Colegiados_Colabores_En_Sociedad.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores_En_Sociedad.Id_Entidad ON  ")

            sbTexto.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Colegiado = ARQ_Colegiados_Colabores_En_Sociedad.Id_Colegiado RIGHT OUTER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_encargantes RIGHT OUTER JOIN ")

            ' The chosen table is used unaliased, so its name also qualifies the columns in three
            ' later clauses. All four places must use the same variable. In society mode this
            ' table appears a second time under the Documentos_Colegiados_Sociedades_Colaboradores
            ' alias, as a separate instance.
            sbTexto.Append(" " & sTablaDocumentosColegiados & " INNER JOIN ")

            sbTexto.Append(" ARQ_Colegiados ON " & sTablaDocumentosColegiados & ".Id_Colegiado = ARQ_Colegiados.Id_Colegiado INNER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Colaboradores INNER JOIN ")

            sbTexto.Append(" Documentos_Colegiados AS Documentos_Colegiados_Colaboradores INNER JOIN ")

            sbTexto.Append(" Encargantes INNER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades AS DATOS_ENTIDADES_Entidades_Encargantes ON Encargantes.id_Encargante = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad INNER JOIN ")

            sbTexto.Append(" Documentos_Encargantes ON Encargantes.id_Encargante = Documentos_Encargantes.id_Encargante INNER JOIN ")

            sbTexto.Append(" Documentos ON Documentos_Encargantes.Id_Expediente = Documentos.Id_Expediente And Documentos_Encargantes.Id_Documento = Documentos.Id_Documento ON  ")

            sbTexto.Append(" Documentos_Colegiados_Colaboradores.Id_Expediente = Documentos.Id_Expediente And Documentos_Colegiados_Colaboradores.Id_Documento = Documentos.Id_Documento INNER JOIN ")

            sbTexto.Append(" ARQ_Colegiados AS ARQ_Colegiados_colaboradores ON Documentos_Colegiados_Colaboradores.Id_Colegiado = ARQ_Colegiados_colaboradores.Id_Colegiado ON  ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = ARQ_Colegiados_colaboradores.Id_Entidad On " & sTablaDocumentosColegiados & ".Id_Expediente = Documentos.Id_Expediente And  ")

            sbTexto.Append(" " & sTablaDocumentosColegiados & ".Id_Documento = Documentos.Id_Documento INNER JOIN ")

            sbTexto.Append(" DATOS_Objetos_Domicilios INNER JOIN ")

            sbTexto.Append(" Expedientes ON DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio = Expedientes.Id_Expediente ON Documentos.Id_Expediente = Expedientes.Id_Expediente ON  ")

            sbTexto.Append(" DATOS_ENTIDADES_Personas_encargantes.Id_Entidad = DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad LEFT OUTER JOIN ")

            sbTexto.Append(" TIPOS_Organismos_Idiomas INNER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_encargantes ON TIPOS_Organismos_Idiomas.Id_Tipo_Organismo = DATOS_ENTIDADES_Organismos_encargantes.Id_Tipo_Organismo ON  ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades_Encargantes.Id_Entidad = DATOS_ENTIDADES_Organismos_encargantes.Id_Entidad LEFT OUTER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Organismos AS DATOS_ENTIDADES_Organismos_Colaboradores ON  ")

            sbTexto.Append(" DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Organismos_Colaboradores.Id_Entidad LEFT OUTER JOIN ")

            sbTexto.Append(" DATOS_ENTIDADES_Personas AS DATOS_ENTIDADES_Personas_Colaboradores ON DATOS_ENTIDADES_Entidades_Colaboradores.Id_Entidad = DATOS_ENTIDADES_Personas_Colaboradores.Id_Entidad ON ")

            sbTexto.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Expediente = Documentos_Colegiados_Colaboradores.Id_Expediente And ")

            sbTexto.Append(" Documentos_Colegiados_Sociedades_Colaboradores.Id_Documento = Documentos_Colegiados_Colaboradores.Id_Documento On DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio ")

            sbTexto.Append(" WHERE        (DATOS_Objetos_Domicilios.Fecha_Final Is NULL) And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = 2)  ")
            ' Matched against the colegiado reached through the chosen table, so in society mode
            ' the entity must be a society member on the document.
            sbTexto.Append(" And arq_colegiados.id_entidad = " & iIdEntidadPropietario.ToString & "")

            sbTexto.Append(" And Documentos.id_tratamiento_formato=2 ")
            sbTexto.Append(" And Documentos.anulado Is null ")

            sbTexto.Append(" And (")

            sbTexto.Append("  COALESCE(DATOS_ENTIDADES_Personas_colaboradores.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_colaboradores.Nombre,   DATOS_ENTIDADES_Organismos_colaboradores.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or Convert(varchar, documentos_colegiados_colaboradores.id_colegiado) ='" & Replace(sFiltro, "'", "''") & "'")
            sbTexto.Append(" Or convert(varchar,documentos_colegiados_sociedades_colaboradores.id_colegiado)='" & Replace(sFiltro, "'", "''") & "'")
            sbTexto.Append(" Or (DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_colaboradores_en_sociedad.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or COALESCE(DATOS_ENTIDADES_Personas_Encargantes.Apellido1 + ' ' + DATOS_ENTIDADES_Personas_Encargantes.Apellido2 + ', ' + DATOS_ENTIDADES_Personas_Encargantes.Nombre,   DATOS_ENTIDADES_Organismos_Encargantes.Nombre) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")

            sbTexto.Append(" Or  DATOS_ENTIDADES_Entidades_encargantes.NIF LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")

            sbTexto.Append(" Or (TIPOS_Areas_Geograficas_Idiomas.Nombre + ' ' + DATOS_Domicilios.Calle + ISNULL(DATOS_Domicilios.Numero, '')  + ' ' + ISNULL(DATOS_Domicilios.Piso, '') + ISNULL(DATOS_Domicilios.Codigo_Postal, '') ) LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or eXPEDIENTES.TITULO  LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or DOCUMENTOS.TITULO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or EXPEDIENTE_CODIGO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")
            sbTexto.Append(" Or EXPEDIENTE_CODIGO_eSTUDIO LIKE " & Database.Item("DBCentral").QueryLiteral.FromStringWithWildcards(QueryLiteral.WildCard.After, sFiltro, QueryLiteral.WildCard.After) & " ")

            sbTexto.Append(" ) ")
            ' Document mode groups rows by expediente, highest id first, then by document entry
            ' date oldest first. Otherwise the newest expediente entry date comes first.
            If bMostrarDatosDeTrabajos Then
                sbTexto.Append(" order by expedientes.id_expediente desc,documentos.fecha_entrada ")

            Else
                sbTexto.Append(" order by expedientes.fecha_entrada desc ")

            End If

            ' The command is only created here, and the caller executes and disposes it.
            Return Database.Item("DBCentral").NewCommand(sbTexto.ToString)
        Catch ex As Exception


            If Not dbCmdSelectExpedientesTrabajosUniversoWebCe Is Nothing Then dbCmdSelectExpedientesTrabajosUniversoWebCe.Dispose()
            dbCmdSelectExpedientesTrabajosUniversoWebCe = Nothing


            Server.LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            sbTexto = Nothing


        End Try

    End Function


#End Region
#End Region
End Module
