' Builds SQL commands against the DBCentral database for two document lists (the explorer list and
' the recent-documents list) and for reading, listing and clearing document notices (avisos). Most
' functions assemble the statement in a StringBuilder, pass it to
' Database.Item("DBCentral").NewCommand and return the command unexecuted, so the caller runs and
' disposes it. Every value is written into the SQL text as a literal, and none is sent as a
' parameter. Any failure is written to the log file and reaches the caller as
' Generic.Log.LogSavedException. The notice functions connect through
' Documentos.Id_Objeto_Unico_Avisable: a workflow object id gives an avisable id, and that id keys
' the document row, the notice history and the pending notice queue.
Imports System.Text

Imports System.Data.SqlClient
Imports Generic.ServiceComponents

Imports SolteVan.ComponentesDeServidor

Imports Generic.Databases
Imports Generic.Errors
Imports SolteVan.ComponentesDeServidor.DefinicionTitularidadObjeto
Imports Generic.WorkFlow
Imports SolteVan.ComponentesDeServidor.Constantes
Imports SolteVan.ComponentesDeServidor.Arquitectos
Imports SolteVan.ComponentesDeServidor.Seguridad
Imports SolteVan.ComponentesDeServidor.TiposAuxiliares
Imports SolteVan.ComponentesDeServidor.ConstantesDeCadenas

Partial Public Module Consultas

#Region "Methods: friend, private, protected, protected friend"

#Region "DocumentosVisados"


    ''' <summary>
    ''' Builds the explorer list in one of two modes, chosen by whether iEstadosWorkflowIn contains
    ''' AprobadoTecnico. Without it, the query lists received documents that are still open in the
    ''' given workflow processes and were entered within the date range, which defaults to five
    ''' years back; the visador comes from WORKFLOW_Titularidad_Objetos. With it, the passed states
    ''' are replaced by EstadosWorkflow.Expedientes alone, only visado documents are listed, the
    ''' date filter applies to Fecha_Visado and the visador comes from Documentos.id_visador.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEstadosPesoCacheParaExplorador _
 (ByVal dtFechaInicial As Date, ByVal iIdDelegacionTramite() As Integer, _
 ByVal iEstadosWorkflowIn() As Constantes.EstadosWorkflow, _
 ByVal iIdEntidadvisador As Integer) As IDbCommand

        Dim sb As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer
        Dim bHayAprobadoTecnico As Boolean

        Try
            sb = New StringBuilder(1000)

            'Miro si tengo que in-cluir el AprobadoTecnico
            If iEstadosWorkflowIn IsNot Nothing Then
                ' AprobadoTecnico at any position in the array switches every mode-dependent
                ' clause below. If the array is Nothing, the flag stays False and no process
                ' filter is added later.
                For i = 0 To iEstadosWorkflowIn.Length - 1
                    If iEstadosWorkflowIn(i) = Constantes.EstadosWorkflow.AprobadoTecnico Then
                        bHayAprobadoTecnico = True
                    Else
                    End If
                Next
            End If

            'Montamos el select 
            sb.Append("SELECT DISTINCT Documentos.Id_Expediente, Documentos.Id_Documento, Documentos.Id_Objeto_Unico_WorkFlow")
            sb.Append(", WORKFLOW_Procesos_Objetos.Id_Proceso")
            ' Ultima_Entrega is the title of the document's newest structure row of type 5
            ' (highest id_estructura), skipping rows titled 'ENTREGA'. It is NULL when no such row
            ' exists.
            sb.Append(", (SELECT TOP 1 Estructura_Documental.Titulo FROM Estructura_Documental WHERE Documentos.Id_Expediente = Estructura_Documental.Id_Expediente AND Documentos.Id_Documento = Estructura_Documental.Id_Documento AND id_Tipo_Estructura=5 and Estructura_Documental.titulo <> 'ENTREGA' order by id_estructura desc) as Ultima_Entrega")
            ' Both dates lose their time of day by being converted to text in style 03 (dd/mm/yy)
            ' and back to datetime.
            sb.Append(", convert(datetime,convert(varchar,documentos.fecha_entrada,03)) as Fecha_Entrada,convert(datetime,convert(varchar,Documentos.Fecha_Visado,03)) as Fecha_Visado")
            ' Fecha_correccion is the latest closed fecha_final among the document's rows in state
            ' 7, with the time dropped the same way. It is NULL when no such row is closed.
            sb.Append(", (SELECT convert(datetime,convert(varchar,MAX(estados_documentos.fecha_final),03)) FROM estados_documentos ")
            sb.Append(" WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow")
            sb.Append(" AND estados_documentos.id_estado_documento = ")
            sb.Append(7)
            sb.Append(" AND estados_documentos.fecha_final IS NOT NULL) AS Fecha_correccion")

            sb.Append(" , Expedientes.Expediente_Codigo")
            sb.Append(", Expedientes.Antecedente AS Antecedente")
            sb.Append(", Documentos.Titulo AS Titulo_Documento")
            sb.Append(", Expedientes.Titulo AS Titulo_Expediente")
            sb.Append(", TIPOS_Areas_Geograficas_Idiomas.Nombre  AS Emplazamiento")
            'Colegiado
            sb.Append(", (SELECT     MAX(COALESCE (DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre)) AS Nombre")
            sb.Append(" FROM      Documentos_Colegiados, ARQ_Colegiados")
            sb.Append(" LEFT OUTER JOIN DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad")
            sb.Append(" LEFT OUTER JOIN DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad")
            sb.Append(" WHERE Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente")
            sb.Append(" AND Documentos.Id_Documento = Documentos_Colegiados.Id_Documento")
            sb.Append(" AND Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado) AS Un_colegiado")
            sb.Append(", Documentos_Peso.Peso AS Peso,documentos.Id_Objeto_Unico_workflow")
            'Para saber quien es el visador deberia acceder al WORKFLOW_Titularidad_Objetos lo haecmos por id_obj_unico_wf
            If Not bHayAprobadoTecnico Then
                sb.Append(", WORKFLOW_Titularidad_Objetos.Id_Entidad_Visador ")
            Else
                sb.Append(", documentos.id_visador as Id_Entidad_Visador ")

            End If


            sb.Append(", documentos.envioCompleto ")
            'que tenga incidencias abiertas
            sb.Append(" ,(SELECT count ( num_incidencia ) as NumIncidenciasAbiertas FROM incidencias_documentos  ")
            sb.Append(" WHERE documentos.id_expediente = incidencias_documentos.id_Expediente AND documentos.id_documento = incidencias_documentos.id_documento ")
            sb.Append(" AND Fecha_Baja is null ) As Incidencias,")

            'que tenga el estado de subsanado/ a la espera de respuesta
            If Not bHayAprobadoTecnico Then
                ' In received mode Preparado is the constant 0, so the first ORDER BY key does not
                ' change the order in that mode.
                sb.Append(" 0 as Preparado, ")
            Else
                ' In visado mode Preparado is the higher of the two preparation states the
                ' document has open. It is NULL when neither is open.
                sb.Append(" (SELECT max(id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & Constantes.Estados_Documentos.Documento_Visado_Preparado_Firma_electronica & "," & Constantes.Estados_Documentos.Documento_Corregido_Preparado_Firma_Electronica & " )  AND estados_documentos.fecha_final IS NULL) AS Preparado, ")

            End If
            ' Column positions in this SELECT list matter because the ORDER BY at the end uses
            ' column numbers. Adding or moving any column before position 20 changes the sort.
            sb.Append(" null as Ultima_Modificacion, Prioridad ")
            sb.Append(" , Expedientes.Expediente_Codigo_Archivo,Documentos.id_tipo_documento_titulo, DATOS_Domicilios.id_domicilio, id_visado_tramite  ")
            ' The inner joins drop any document that lacks an expediente, a domicile link, a
            ' municipality name or a title type. Peso and the titularidad visador come through
            ' left joins, so either can be NULL.
            sb.Append(" FROM         WORKFLOW_Procesos_Objetos INNER JOIN  ")
            sb.Append(" Documentos ON WORKFLOW_Procesos_Objetos.Id_Objeto = Documentos.Id_Objeto_Unico_WorkFlow INNER JOIN  ")
            sb.Append(" Expedientes ON Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN  ")
            sb.Append(" DATOS_Objetos_Domicilios ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio INNER JOIN  ")
            sb.Append(" DATOS_Domicilios ON DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER JOIN  ")
            sb.Append(" TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN  ")
            sb.Append(" TIPOS_Documentos_Titulos ON Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo LEFT OUTER JOIN  ")
            sb.Append(" Documentos_Peso ON Documentos.Id_Expediente = Documentos_Peso.Id_Expediente AND   ")
            sb.Append(" Documentos.Id_Documento = Documentos_Peso.Id_Documento LEFT OUTER JOIN  ")
            sb.Append(" WORKFLOW_Titularidad_Objetos ON  ")
            sb.Append(" WORKFLOW_Procesos_Objetos.Id_Objeto = WORKFLOW_Titularidad_Objetos.Id_Objeto_Unico_Workflow ")

            'Delegacion
            sb.Append("WHERE (Documentos.Id_Delegacion_Tramite  IN ( ")
            ' Delegation ids are appended as plain numbers and form the whole IN list, so the
            ' array must not be Nothing and needs at least one id. For example, {3, 8} gives 'IN (
            ' 3, 8)'.
            For i = 0 To iIdDelegacionTramite.Length - 1
                If i <> 0 Then
                    sb.Append(", ")
                End If
                sb.Append(iIdDelegacionTramite(i))
            Next
            sb.Append(")) ")

            'Estado workflow

            If iEstadosWorkflowIn IsNot Nothing Then
                ' Received mode filters processes by the enum values cast to Integer. Visado mode
                ' ignores the passed states and keeps only the Expedientes process.
                If Not bHayAprobadoTecnico Then
                    sb.Append("AND (WORKFLOW_Procesos_Objetos.Id_Proceso IN ( ")
                    For i = 0 To iEstadosWorkflowIn.Length - 1
                        If i <> 0 Then
                            sb.Append(", ")
                        End If
                        sb.Append(CInt(iEstadosWorkflowIn(i)))
                    Next
                    sb.Append(")) ")
                Else

                    sb.Append("AND (WORKFLOW_Procesos_Objetos.Id_Proceso IN ( ")

                    sb.Append(CInt(EstadosWorkflow.Expedientes))

                    sb.Append(")) ")

                End If

            End If


            ' For an Integer, Nothing means 0, so the visador filter is added only for a non-zero
            ' id. In both modes it tests the left-joined WORKFLOW_Titularidad_Objetos, so
            ' documents without a titularidad row are excluded whenever this filter is set.
            If iIdEntidadvisador <> Nothing Then
                sb.Append("AND (WORKFLOW_Titularidad_Objetos.id_entidad_visador = ")
                sb.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadvisador))
                sb.Append(") ")
            End If

            'Fecha
            If bHayAprobadoTecnico Then
                ' Comparing a Date with Nothing tests it against Date.MinValue. Visado mode has no
                ' default lower bound, so an unset date lists every visado document.
                If dtFechaInicial <> Nothing Then
                    sb.Append("AND (Documentos.Fecha_visado>= ")
                    sb.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    sb.Append(") ")
                End If
            Else
                If dtFechaInicial <> Nothing Then
                    sb.Append("AND (Documentos.Fecha_entrada>= ")
                    sb.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    sb.Append(") ")
                Else
                    '5 años.
                    sb.Append("AND (Documentos.Fecha_entrada>= ")
                    ' With no start date, the received list is limited to documents entered in the
                    ' last five years. The limit is taken from the server clock when the command
                    ' is built, not when it runs.
                    sb.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now.AddYears(-5)))
                    sb.Append(") ")
                End If
            End If

            ' Received mode keeps only process rows that are not yet closed. Visado mode instead
            ' requires a Fecha_Visado.
            If Not bHayAprobadoTecnico Then
                'Solo los recibidos - los que no tienen fecha de visado
                sb.Append(" AND (WORKFLOW_Procesos_Objetos.Fecha_Final IS NULL) ")
            Else
                sb.Append(" AND (Documentos.Fecha_Visado is not null) ")
            End If


            ' Only the current domicile link and municipality names in Castellano are joined,
            ' which keeps past addresses and other languages from repeating a document. DISTINCT
            ' removes any duplicates that remain.
            sb.Append("AND (DATOS_OBJETOS_DOMICILIOS.FECHA_FINAL IS NULL ")
            sb.Append(") ")
            sb.Append("AND (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = ")
            sb.Append(constantes.Idiomas.Castellano)
            sb.Append(") ")
            'Ordenamos
            sb.Append(" order by 20 desc,4,8, 6,1,2 ")


            ' The ORDER BY sorts by column number. Column 20 (Preparado) is sorted descending,
            ' then column 4 Id_Proceso, 8 Fecha_correccion, 6 Fecha_Entrada, 1 Id_Expediente and 2
            ' Id_Documento.
            dbCmd = Database.Item("DBCentral").NewCommand(sb.ToString)

        Catch ex As Exception

            'Liberamos el comando por si está creado
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            ' The caller receives a new LogSavedException with no inner exception. The original
            ' error is recorded only in the log file.
            Throw New Generic.Log.LogSavedException
        Finally
            sb = Nothing
        End Try

        Return dbCmd
    End Function


#End Region


    ''' <summary>
    ''' Monta el Select que nos trae los documentos recientes según su fecha de entrada
    ''' </summary>
    ''' <param name="dtFechaInicial">Fecha de entrada inicial</param>
    ''' <param name="dtFechaFinal">Fecha de entrada final</param>
    ''' <param name="iIdDelegacionTramite">delegacionde tramitacion</param>
    Friend Function dbCmdSelectDocumentosRecientesParaInicioTorneRa _
       (ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdDelegacionTramite As Integer, ByVal sDocumentosIn As String) As IDbCommand

        ' Unlike the explorer query, this statement uses IIf, IsNull, CStr, bracketed names and
        ' nested parenthesized joins. It is sent to the same DBCentral database.
        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer
        Dim bQuitarAprobadosTecnicos As Boolean

        Try


            sbSql = New StringBuilder(1000)


            sbSql.Append(" SELECT DISTINCT  ")
            ' Documento_Codigo joins the expediente code and the document id with a comma; for
            ' example, code 'E12' and document 3 give 'E12,3'.
            sbSql.Append("  Expedientes.Expediente_Codigo+','+CStr(Documentos.Id_Documento) AS Documento_Codigo,Expedientes.Antecedente , Expedientes.Expediente_Codigo_estudio, ")
            ' Null dates become empty strings and other dates become text, so both columns come
            ' back as strings, not dates.
            sbSql.Append(" IIf(IsNull(Documentos.Fecha_Entrada),'',Cstr(Documentos.Fecha_Entrada)) as Fecha_Entrada,  IIf(IsNull(Documentos.Fecha_Visado),'',Cstr(Documentos.Fecha_Visado)) as Fecha_Visado, ")
            sbSql.Append(" Documentos.Titulo AS Titulo_Documento,Expedientes.Titulo AS Titulo_Expediente,  TIPOS_Areas_Geograficas_Idiomas.Nombre AS Municipio, ")

            sbSql.Append(" ( ")
            ' Un_encargante is the greatest name among the document's encargantes. The organism
            ' name is used when one exists; otherwise the person is shown as 'Apellido1 Apellido2,
            ' Nombre'.
            sbSql.Append("SELECT Max(IIf(IsNull(datos_entidades_organismos.nombre),datos_entidades_personas.apellido1+' '+datos_entidades_personas.apellido2+', '+datos_entidades_personas.nombre,datos_entidades_organismos.nombre)) AS Nombre ")
            sbSql.Append("FROM (Documentos_Encargantes LEFT JOIN DATOS_ENTIDADES_Personas ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Personas.Id_Entidad) LEFT JOIN DATOS_ENTIDADES_Organismos ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            sbSql.Append("WHERE (((Documentos_Encargantes.Id_Expediente)=[Documentos].[Id_expediente]) AND ((Documentos_Encargantes.Id_Documento)=[Documentos].[Id_documento])); ")
            sbSql.Append(") As Un_encargante, ")

            sbSql.Append(" Documentos.Id_Expediente, Documentos.Id_Documento, Documentos.Id_Objeto_Unico_WorkFlow,documentos.envioCompleto, ")
            'que tenga incidencias abiertas
            sbSql.Append(" (SELECT count ( num_incidencia ) as NumIncidenciasAbiertas FROM incidencias_documentos  ")
            sbSql.Append(" WHERE documentos.id_expediente = incidencias_documentos.id_Expediente AND documentos.id_documento = incidencias_documentos.id_documento ")
            sbSql.Append(" AND Fecha_Baja is null ) As Incidencias,")
            ' EstadoTecnico is the higher of the document's open rows in
            ' Documento_Corregido_Autorizado or state 7. It is NULL when neither state is open.
            sbSql.Append(" (SELECT max(id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & Constantes.Estados_Documentos.Documento_Corregido_Autorizado & "," & 7 & "  )  AND estados_documentos.fecha_final IS NULL) AS EstadoTecnico, ")
            sbSql.Append(" (SELECT max(id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & Constantes.Estados_Documentos.Documento_Visado_Preparado_Firma_electronica & "," & Constantes.Estados_Documentos.Documento_Corregido_Preparado_Firma_Electronica & " )  AND estados_documentos.fecha_final IS NULL) AS Preparado, ")

            ' Ultima_Modificacion is the newest modification date across all the document's
            ' structure rows. It is column 17, which drives the final sort.
            sbSql.Append(" (SELECT max(ultima_modificacion_fecha) FROM Estructura_Documental WHERE Documentos.Id_Expediente = Estructura_Documental.Id_Expediente AND Documentos.Id_Documento = Estructura_Documental.Id_Documento) as Ultima_Modificacion, id_visado_tramite ")
            ' The inner join to Estructura_Documental drops documents that have no structure row
            ' and yields one row per structure entry. Every selected value is per document, so
            ' DISTINCT folds these back to one row per document.
            sbSql.Append(" FROM ((DATOS_Domicilios INNER JOIN TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area) INNER JOIN ((Expedientes INNER JOIN DATOS_Objetos_Domicilios ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio) INNER JOIN Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente) ")

            sbSql.Append(" ON DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio) INNER JOIN Estructura_Documental ON (Documentos.Id_Documento = Estructura_Documental.Id_Documento) AND (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente) ")

            ' Documents whose workflow object id is 0 are never listed.
            sbSql.Append("WHERE ( ((Documentos.Id_Objeto_Unico_WorkFlow)<>0) ")

            If sDocumentosIn <> "" Then
                ' sDocumentosIn is a comma-separated list of workflow object ids. Each item is
                ' trimmed and parsed as a Long with the invariant culture, so '12, 34' becomes 'in
                ' ( 12, 34)'. An empty or non-numeric item throws, and the caller receives
                ' LogSavedException.
                Dim aDocumentosIn() As String = sDocumentosIn.Split(","c)
                sbSql.Append(" AND Documentos.Id_Objeto_Unico_WorkFlow in ( ")
                For i = 0 To aDocumentosIn.Length - 1
                    If i <> 0 Then
                        sbSql.Append(", ")
                    End If
                    sbSql.Append(Long.Parse(aDocumentosIn(i).Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture))
                Next
                sbSql.Append(")")
            Else

            End If


            sbSql.Append("AND ((DATOS_OBJETOS_DOMICILIOS.FECHA_FINAL) IS NULL ")
            sbSql.Append(") ")
            sbSql.Append("AND ((TIPOS_Areas_Geograficas_Idiomas.Id_Idioma) = ")
            sbSql.Append(constantes.Idiomas.Castellano)
            ' This closes the group opened after WHERE. The date and Anulado filters that follow
            ' are joined with AND outside the group, which gives the same result because every
            ' condition is joined by AND.
            sbSql.Append(")  ) ")

            'Fecha de alta
            If dtFechaInicial <> Nothing Then
                ' The dates form a half-open range on Fecha_entrada: the initial date is included
                ' and the final date is excluded. Each bound is skipped when it equals
                ' Date.MinValue. For example, a range ending on day B keeps entries up to just
                ' before midnight starting B.
                sbSql.Append("AND ((Documentos.Fecha_entrada)>= ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                sbSql.Append(") ")
            End If

            If dtFechaFinal <> Nothing Then
                sbSql.Append("AND ((Documentos.Fecha_entrada)< ")
                sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                sbSql.Append(") ")
            End If

            ' Cancelled documents are excluded only when TORNERA is set; otherwise they
            ' are listed too.
            If Constantes.TORNERA Then
                sbSql.Append(" AND  Documentos.Anulado is null ")
            End If

            ' Column 17 is Ultima_Modificacion, so the most recently modified documents come
            ' first.
            sbSql.Append(" order by 17 desc ; ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            'Liberamos la memoria 
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException
        Finally
            sbSql = Nothing
        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns the arq_colegiados.id_entidad of each colegiado linked to the document with this
    ''' workflow object id, one row per link. It returns no rows when the document has no colegiados
    ''' or the id matches no document. The id is appended directly, not through QueryLiteral.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosDeDocumentoParaAvisar( _
        ByVal iIdObjetoWorkflow As Integer) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(529)
            sbSql.Append("SELECT arq_colegiados.id_entidad ")
            sbSql.Append("FROM documentos ")
            sbSql.Append("INNER JOIN documentos_colegiados ON documentos.id_expediente ")
            sbSql.Append("= documentos_colegiados.id_expediente AND documentos.id_documento ")
            sbSql.Append("= documentos_colegiados.id_documento ")
            sbSql.Append("INNER JOIN arq_colegiados ON documentos_colegiados.id_colegiado ")
            sbSql.Append("= arq_colegiados.id_colegiado ")
            sbSql.Append("WHERE ( documentos.id_objeto_unico_workflow = ")
            sbSql.Append(iIdObjetoWorkflow)
            sbSql.Append(" ")
            sbSql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Maps a workflow object id to the document's avisable id. That result can key
    ''' dbCmdSelectDocumentoAvisable, the notice history and the pending notice queue.
    ''' </summary>
    Friend Function dbCmdSelectIdObjetoAvisableDeIdObjetoWorkflow _
        (ByVal iIdObjetoUnicoWorkFlow As Integer) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(163)

            sbSql.Append("SELECT Id_Objeto_Unico_Avisable ")
            sbSql.Append("FROM documentos ")
            sbSql.Append("WHERE id_objeto_unico_Workflow = ")
            sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoWorkFlow))
            sbSql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function

    ''' <summary>
    ''' Returns every column of each documents row whose avisable id matches, or no rows when none
    ''' matches.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoAvisable _
            (ByVal iIdObjetoUnicoAvisable As Integer) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(163)

            sbSql.Append("SELECT * ")
            sbSql.Append("FROM documentos ")
            sbSql.Append(" WHERE  id_objeto_unico_avisable = ")
            sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoAvisable))
            sbSql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Lists one document's notice history by joining documentos and histo_avisos on the avisable
    ''' id. SELECT * returns the columns of both tables.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoAvisosConfirmados _
       (ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer, _
        ByVal aSeries() As ComponentesDeServidor.Constantes.ETipoSerie) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand
        Dim i As Integer

        Try

            sbSql = New StringBuilder(163)

            sbSql.Append("SELECT * ")
            sbSql.Append("FROM documentos , histo_avisos")
            sbSql.Append(" WHERE ")
            sbSql.Append(" Documentos.Id_Objeto_Unico_Avisable = Histo_Avisos.Id_Objeto_Unico_Avisable ")
            sbSql.Append(" AND id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" AND id_documento = ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" ")

            ' Nothing skips the series filter; otherwise each series becomes one OR term. For
            ' example, two series with values a and b give ' AND (( Histo_Avisos.Id_tipo_serie = a
            ' ) OR ( Histo_Avisos.Id_tipo_serie = b ) )'. Pass Nothing rather than an empty array,
            ' because an empty array leaves the parentheses empty.
            If aSeries IsNot Nothing Then
                sbSql.Append(" AND (")
                For i = 0 To aSeries.Length - 1
                    If i > 0 Then
                        sbSql.Append(" OR ")
                    End If
                    sbSql.Append("( Histo_Avisos.Id_tipo_serie = " & CInt(aSeries(i)) & "  ")
                    sbSql.Append(" ) ")
                Next
                sbSql.Append(" )")
            End If


            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Returns the same history query for every series by passing Nothing as the series list.
    ''' </summary>
    Friend Function dbCmdSelectDocumentoAvisosConfirmados _
        (ByVal iIdExpediente As Integer, _
         ByVal iIdDocumento As Integer) As IDbCommand

        Try

            Return dbCmdSelectDocumentoAvisosConfirmados(iIdExpediente, iIdDocumento, Nothing)

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

        End Try

    End Function
    ''' <summary>
    ''' Picks the DELETE syntax by provider: SQL Server gets the 'DELETE table FROM' join form and
    ''' any other provider gets the 'DELETE table.*' form. Both remove the pending notices of the
    ''' given expediente and document, but not their destination rows.
    ''' </summary>
    Friend Function dbCmdDeleteDocumentoAvisosEnEspera _
      (ByVal iIdExpediente As Integer, _
       ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand


        Try

            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                dbCmd = dbCmdDeleteDocumentoAvisosEnEsperaSqlServer(iIdExpediente, iIdDocumento)
            Else
                dbCmd = dbCmdDeleteDocumentoAvisosEnEsperaOleDB(iIdExpediente, iIdDocumento)
            End If

        Catch ex As Exception

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' 'delete cola_avisos_pendientes.*' names the table whose rows are removed. documentos only
    ''' supplies the match on avisable id, expediente and documento.
    ''' </summary>
    Friend Function dbCmdDeleteDocumentoAvisosEnEsperaOleDB _
       (ByVal iIdExpediente As Integer, _
        ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(163)

            sbSql.Append("delete cola_avisos_pendientes.*")
            sbSql.Append(" FROM documentos , cola_avisos_pendientes")
            sbSql.Append(" WHERE ")
            sbSql.Append(" Documentos.Id_Objeto_Unico_Avisable = cola_avisos_pendientes.Id_Objeto_Unico_Avisable ")
            sbSql.Append(" AND id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" AND id_documento = ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)


        Catch ex As Exception

            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Rows are removed only from cola_avisos_pendientes; documentos serves only to match the
    ''' avisable id to the given expediente and documento.
    ''' </summary>
    Friend Function dbCmdDeleteDocumentoAvisosEnEsperaSqlServer _
      (ByVal iIdExpediente As Integer, _
       ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(163)

            sbSql.Append("delete cola_avisos_pendientes")
            sbSql.Append(" FROM documentos , cola_avisos_pendientes")
            sbSql.Append(" WHERE ")
            sbSql.Append(" Documentos.Id_Objeto_Unico_Avisable = cola_avisos_pendientes.Id_Objeto_Unico_Avisable ")
            sbSql.Append(" AND id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" AND id_documento = ")
            sbSql.Append(iIdDocumento)
            sbSql.Append(" ")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)


        Catch ex As Exception

            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Deletes the destination rows of the document's pending notices by joining them to
    ''' cola_avisos_pendientes on Id_aviso. The join finds rows only while those pending notices
    ''' still exist, so this command must run before dbCmdDeleteDocumentoAvisosEnEsperaSqlServer.
    ''' </summary>
    Friend Function dbCmdDeleteDocumentoDestinoAvisosEnEsperaSqlServer _
    (ByVal iIdExpediente As Integer, _
     ByVal iIdDocumento As Integer) As IDbCommand

        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand

        Try

            sbSql = New StringBuilder(163)

            sbSql.Append("delete cola_avisos_destinos_pendientes")
            sbSql.Append(" FROM documentos , cola_avisos_pendientes,cola_avisos_destinos_pendientes")
            sbSql.Append(" WHERE ")
            sbSql.Append(" Documentos.Id_Objeto_Unico_Avisable = cola_avisos_pendientes.Id_Objeto_Unico_Avisable ")
            sbSql.Append(" AND cola_avisos_destinos_pendientes.Id_aviso = cola_avisos_pendientes.Id_aviso ")
            sbSql.Append(" AND id_expediente = ")
            sbSql.Append(iIdExpediente)
            sbSql.Append(" AND id_documento = ")
            sbSql.Append(iIdDocumento)

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)

        Catch ex As Exception

            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException

        Finally

            sbSql = Nothing

        End Try

        Return dbCmd

    End Function
    ''' <summary>
    ''' Lists the active incidences of the document with this avisable id, with their titles in
    ''' language id 2 and fecha_alta as dd/mm/yyyy text (style 103). An incidence counts as active
    ''' when it has no fecha_baja or its fecha_baja is not yet past GETDATE().
    ''' </summary>
    Friend Function dbCmdSelectDatosXMLIncidencias(ByVal iObjetoUnico As Integer, ByVal iRetiene As Integer) As IDbCommand
        Dim sbSql As StringBuilder
        Dim dbCmd As IDbCommand


        Try


            sbSql = New StringBuilder(280)
            sbSql.Append("SELECT id.Id_Incidencia as Id_Incidencia,TII.Titulo as Titulo, id.texto AS texto, convert(varchar,id.fecha_alta,103) as fecha_alta ")
            sbSql.Append(" FROM incidencias_documentos AS id , documentos AS doc,Tipos_Incidencias_Incidencias_Idiomas as TII, Tipos_Incidencias_Incidencias as TI ")
            sbSql.Append("WHERE id.id_documento = doc.id_documento AND id.id_expediente = doc.id_expediente ")
            sbSql.Append(" AND doc.id_objeto_unico_avisable = ")
            sbSql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iObjetoUnico))
            sbSql.Append(" ")
            sbSql.Append("and id.id_incidencia = TI.id_incidencia AND TI.id_incidencia=TII.id_incidencia AND TII.id_Idioma = 2  and (id.fecha_baja is null or id.fecha_baja>=GETDATE())")
            sbSql.Append(" ")
            ' iRetiene chooses the subset. 1 keeps rows with Retiene=1. 0 keeps rows with
            ' Retiene=0, excluding the Abogacia_no_autoriza_firmar_acta_apertura type. Any other
            ' value, for example -1, adds no Retiene filter and lists every active incidence.
            If iRetiene = 1 Then
                sbSql.Append(" And Retiene=1 ")
            ElseIf iRetiene = 0 Then
                sbSql.Append(" And Retiene=0 ")
                sbSql.Append(" And id.id_incidencia<>" & Constantes.Tipos_Incidencias_Incidencias.Abogacia_no_autoriza_firmar_acta_apertura)
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sbSql.ToString)
        Catch ex As Exception
            'Liberamos la memoria
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Generic.Log.Server.LogServer.SaveErrorInLogFile(ex)

            Throw New Generic.Log.LogSavedException
        Finally

            sbSql = Nothing

        End Try

        Return dbCmd


    End Function

#End Region

End Module
