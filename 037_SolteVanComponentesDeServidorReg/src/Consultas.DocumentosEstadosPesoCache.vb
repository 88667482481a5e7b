' Builds the SQL text for a document listing and returns it as a command created by the
' "DBCentral" database entry's NewCommand. One function writes a SQL Server SELECT full of
' correlated subqueries; the other writes a simpler query in Jet/Access syntax (IIf, IsNull, CStr)
' for an OleDb source. Both append to a StringBuilder in a fixed order (select list, FROM joins,
' WHERE, ORDER BY), so a fragment moved out of place changes which clause it belongs to. Dates go
' through QueryLiteral.FromDateTime, and DateTime.MinValue means "no bound". Any exception is
' written to the server log and rethrown as LogSavedException.
Imports System.Text
Imports Generic.Databases
Imports System.Configuration
Imports Generic.Resources
Imports SolteVan.ComponentesDeServidor
Imports SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes
Imports Generic.Log.Server

Partial Public Module Consultas

#Region "Consultas dbCmdSelectDocumentosEstadosPesoCache"

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''     Función que devuelve un <see cref="IDbCommand">IDbCommand</see> con la
    '''     caché compuesta por los datos correspondientes a filtrar los siguientes
    '''     parámetros
    ''' </summary>
    ''' <param name="dtFechaInicial">Fecha inicial para el filtrado de documentos</param>
    ''' <param name="dtFechaFinal">Fecha final para el filtrado de documentos</param>
    ''' <param name="iIdDelegacionTramite">Delegación del Trámite</param>
    ''' <param name="iEstadosWorkflowIn">Array de estados del workflow por los que se debe filtrar</param>
    ''' <returns>Un objeto <see cref="IDbCommand">IDbCommand</see> con los datos de la caché</returns>
    ''' -----------------------------------------------------------------------------
    Friend Function dbCmdSelectDocumentosEstadosPesoCacheSqlServer(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdDelegacionTramite() As Integer, ByVal iEstadosWorkflowIn() As EstadosWorkflow, ByVal iIdEntidadvisador As Integer) As IDbCommand
        ' SQL Server variant: the caller's states decide between two modes. If AprobadoTecnico is
        ' among them, dates filter on Fecha_visado and the process is fixed to
        ' PendienteAprobadoTecnico. Otherwise dates filter on Fecha_entrada, a five-year window
        ' applies by default, and the requested states become the Id_Proceso list. The same date
        ' and visador rules are repeated inside several subqueries, so a change to one copy must
        ' be made to all of them.
        Dim StbSQL As StringBuilder
        Dim ObjDbCommand As IDbCommand
        Dim iCounter As Integer
        Dim bAprobadoTecnico As Boolean

        Try
            '--------------------------------------------------------
            StbSQL = New StringBuilder(1000)
            '-------------------------------------------------------
            ' filtrar por entrada o visado 
            '--------------------------------------------------------
            ' incorpados a gestión ? 
            '--------------------------------------------------------
            Dim iIdDelegacionVida As Integer = CInt(ConfigurationSettings.AppSettings.Get("CodDelegacionDigital"))


            ' A Nothing state array leaves bAprobadoTecnico False and, further down, adds no
            ' Id_Proceso filter at all. A single AprobadoTecnico anywhere in the array switches
            ' the whole query to the visado mode.
            If Not iEstadosWorkflowIn Is Nothing Then
                For iCounter = 0 To iEstadosWorkflowIn.Length - 1
                    If iEstadosWorkflowIn(iCounter) = EstadosWorkflow.AprobadoTecnico Then
                        bAprobadoTecnico = True
                    End If
                Next
            End If
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''''''''''''''''''''''''''''' CONSULTA PARA URGENCIAS
            StbSQL.Append("Select DISTINCT Documentos.Id_Expediente, Documentos.Id_Documento, Documentos.Id_Objeto_Unico_WorkFlow")
            StbSQL.Append(", WORKFLOW_Procesos_Objetos.Id_Proceso")
            ' Ultima_Entrega is the title of the newest (highest id_estructura) type-5 structure
            ' entry not titled 'ENTREGA'. The conditions appended up to the ORDER BY all belong to
            ' this subquery, not to the outer WHERE.
            StbSQL.Append(", (Select TOP 1 Estructura_Documental.Titulo FROM Estructura_Documental WHERE Documentos.Id_Expediente = Estructura_Documental.Id_Expediente And Documentos.Id_Documento = Estructura_Documental.Id_Documento And id_Tipo_Estructura=5 And Estructura_Documental.titulo <> 'ENTREGA' ")

            ' This condition refers to the outer Documentos row. Documents from any other
            ' delegation therefore get no row here, and Ultima_Entrega comes out NULL for them.
            StbSQL.Append(" AND Documentos.Id_Delegacion_Tramite  IN (  " & iIdDelegacionVida.ToString & ") ")

            ' agrupamos los dos tipo de consultas para evitar una ulrgencia.
            If bAprobadoTecnico Then
                ' In visado mode each date bound is added independently, and a MinValue bound is
                ' simply omitted, with no default window.
                If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                    StbSQL.Append("AND (Documentos.Fecha_visado>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    StbSQL.Append(") ")
                End If
                If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                    StbSQL.Append("AND (Documentos.Fecha_visado< ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                    StbSQL.Append(") ")
                End If
            Else
                ' In entrada mode a lower bound always exists. It is dtFechaInicial if given, else
                ' dtFechaFinal minus five years, else now minus five years. For example, with only
                ' a final day D, rows need Fecha_entrada >= D minus five years.
                If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                    StbSQL.Append("AND (Documentos.Fecha_entrada>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    StbSQL.Append(") ")
                Else
                    If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                        StbSQL.Append("AND (Documentos.Fecha_entrada>= ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal.AddYears(-5)))
                        StbSQL.Append(") ")
                    Else
                        StbSQL.Append("AND (Documentos.Fecha_entrada>= ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now.AddYears(-5)))
                        StbSQL.Append(") ")
                    End If
                End If
                If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                    ' The upper bound on Fecha_entrada is added only when dtFechaFinal's date part
                    ' is not later than today. A future final date leaves the range open at the
                    ' top.
                    If CDate(dtFechaFinal.ToShortDateString) <= (Now.ToShortDateString) Then
                        StbSQL.Append("AND (Documentos.Fecha_entrada< ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                        StbSQL.Append(") ")
                    End If
                End If
            End If

            ' Here only -1 disables the visador condition, so 0 still requires id_entidad_visador
            ' = 0. The later copies of this condition also skip it for 0.
            If (Not (iIdEntidadvisador = -1)) Then
                StbSQL.Append("AND (WORKFLOW_Titularidad_Objetos.id_entidad_visador = ")
                StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadvisador))
                StbSQL.Append(") ")
            End If
            StbSQL.Append(" order by id_estructura desc ) as Ultima_Entrega ")
            StbSQL.Append(", documentos.fecha_entrada,Documentos.Fecha_Visado ")

            ' Fecha_correccion is the latest closing date among finished Correcta states of the
            ' document's workflow object. It is NULL when none exists or when the repeated
            ' delegation, date and visador conditions exclude the outer row.
            StbSQL.Append(", (SELECT MAX(estados_documentos.fecha_final) FROM estados_documentos ")
            StbSQL.Append(" WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow")
            StbSQL.Append(" AND estados_documentos.id_estado_documento = ")
            StbSQL.Append(EstadosDocumento.Correcta)
            StbSQL.Append(" AND estados_documentos.fecha_final IS NOT NULL ")

            ' As in Ultima_Entrega, this restricts the correction date to documents of the
            ' configured delegation.
            StbSQL.Append(" AND Documentos.Id_Delegacion_Tramite  IN ( " & iIdDelegacionVida.ToString & ") ")

            ' agrupamos los dos tipo de consultas para evitar una ulrgencia.
            If bAprobadoTecnico Then
                If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                    StbSQL.Append("AND (Documentos.Fecha_visado>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    StbSQL.Append(") ")
                End If
                If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                    StbSQL.Append("AND (Documentos.Fecha_visado< ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                    StbSQL.Append(") ")
                End If
            Else
                If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                    StbSQL.Append("AND (Documentos.Fecha_entrada>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    StbSQL.Append(") ")
                Else
                    If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                        StbSQL.Append("AND (Documentos.Fecha_entrada>= ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal.AddYears(-5)))
                        StbSQL.Append(") ")
                    Else
                        StbSQL.Append("AND (Documentos.Fecha_entrada>= ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now.AddYears(-5)))
                        StbSQL.Append(") ")
                    End If
                End If
                If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                    If CDate(dtFechaFinal.ToShortDateString) <= (Now.ToShortDateString) Then
                        StbSQL.Append("AND (Documentos.Fecha_entrada< ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                        StbSQL.Append(") ")
                    End If
                End If
            End If
            ''''''''''''''''''''''''''''''si los documentos si son urgentes evita los que no han sido tratados, si no son urgentes no filtra por ellos
            If (Not (iIdEntidadvisador = -1)) And iIdEntidadvisador <> 0 Then
                StbSQL.Append("AND (WORKFLOW_Titularidad_Objetos.id_entidad_visador = ")
                StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadvisador))
                StbSQL.Append(") ")
            End If
            StbSQL.Append(") AS Fecha_correccion")

            ' The code is five spaces, then Expediente_Codigo, a comma and the document number.
            ' For example, expediente "A12" with document 3 gives "     A12,3".
            StbSQL.Append(" , '     '+Expedientes.Expediente_Codigo + ',' + CONVERT(varchar, Documentos.Id_Documento) AS Documento_Codigo")
            ' Delegation ids map to two-letter codes. Any id not listed, such as 8, yields NULL.
            StbSQL.Append(" , case id_delegacion_tramite when 1 then 'CO' when 2 then 'LU' when 3 then 'OU' when 4 then 'PO' when 5 then 'VI' when 6 then 'SA' when 7 then 'FE' when 9 then 'VD' end as CD ")
            ' Tr is 'Vi' for 0 and 'Re' for 2. Any other id_visado_tramite yields NULL.
            StbSQL.Append(", Expedientes.Antecedente AS Antecedente, case id_visado_tramite when 0 then 'Vi' when 2 then 'Re' end as Tr")
            StbSQL.Append(", Documentos.Titulo AS Titulo_Documento")
            StbSQL.Append(", Expedientes.Titulo AS Titulo_Expediente")
            StbSQL.Append(", TIPOS_Areas_Geograficas_Idiomas.Nombre  AS Emplazamiento")
            ' MAX collapses all collegiates of the document into one name. For each one it uses
            ' the organism name if present, else "Apellido1 Apellido2, Nombre".
            StbSQL.Append(", (SELECT     MAX(COALESCE (DATOS_ENTIDADES_Organismos.Nombre, DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre)) AS Nombre")
            StbSQL.Append(" FROM      Documentos_Colegiados, ARQ_Colegiados")
            StbSQL.Append(" LEFT OUTER JOIN DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad")
            StbSQL.Append(" LEFT OUTER JOIN DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad")
            StbSQL.Append(" WHERE Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente")
            StbSQL.Append(" AND Documentos.Id_Documento = Documentos_Colegiados.Id_Documento")
            StbSQL.Append(" AND Documentos_Colegiados.Id_Colegiado = ARQ_Colegiados.Id_Colegiado) AS Un_colegiado")
            StbSQL.Append(", Documentos_Peso.Peso AS Peso")
            ' In entrada mode the visador comes from the workflow ownership row, which may be NULL
            ' because that table is left-joined. In visado mode it comes from the document itself.
            If Not bAprobadoTecnico Then
                StbSQL.Append(", WORKFLOW_Titularidad_Objetos.Id_Entidad_Visador ")
            Else : StbSQL.Append(", documentos.id_visador as Id_Entidad_Visador ")
            End If

            StbSQL.Append(", documentos.envioCompleto, Null as Incidencias, ")
            If Not bAprobadoTecnico Then : StbSQL.Append(" 0 as Preparado, ")
            Else
                ' Preparado is the highest Renovada/Interterritorial state still open (no
                ' fecha_final), or NULL if none is open. In entrada mode it is the constant 0.
                StbSQL.Append(" (SELECT max(id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & EstadosDocumento.Renovada & "," & EstadosDocumento.Interterritorial & " )  AND estados_documentos.fecha_final IS NULL) AS Preparado, ")
            End If
            ' The WHERE already fixes id_estado_documento to a non-null value, so this gives 1
            ' when an open ComprobacionAdministrativa state exists and NULL when none does.
            StbSQL.Append(" (SELECT distinct case when id_estado_documento is null then 0 else 1 end  FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento = " & EstadosDocumento.ComprobacionAdministrativa & " AND estados_documentos.fecha_final IS NULL) AS Rev_Adm ,")
            StbSQL.Append(" ' - ' as CFO_Rev, ' - ' as Dilix_Infor, ")
            ' Id_domicilio is filled from DATOS_Domicilios.id_municipio, not from the domicile id.
            StbSQL.Append(" null as Ultima_Modificacion, Prioridad,Documentos.id_tipo_documento_titulo as Id_Tipo_Documento_Titulo , DATOS_Domicilios.id_municipio as Id_domicilio, id_visado_tramite ")
            StbSQL.Append(" , case En_Revision when 1 then 'Si' else '-'end  as En_Revision ")
            ' This subquery joins the observation tables so it can filter by id_motivo. It returns
            ' the title of the newest matching structure entry as
            ' Ultima_Entrega_Id_Observacion_Visado_Urgente.
            StbSQL.Append(" , (Select TOP 1 titulo  ")
            StbSQL.Append(" From Estructura_Documental left outer Join estructura_documental_observaciones On estructura_documental_observaciones.id_estructura= estructura_documental.id_estructura left outer Join Estructura_Documental_observaciones_motivos On estructura_documental_observaciones.id_estructura=Estructura_Documental_observaciones_motivos.id_estructura ")
            StbSQL.Append(" Where Documentos.Id_Expediente = Estructura_Documental.Id_Expediente And Documentos.Id_Documento = Estructura_Documental.Id_Documento ")

            StbSQL.Append(" AND Documentos.Id_Delegacion_Tramite  IN (  " & iIdDelegacionVida.ToString & ") ")

            StbSQL.Append("And id_Tipo_Estructura=5 And Estructura_Documental.titulo <> 'ENTREGA'  ")
            StbSQL.Append(" And id_motivo= " & (7).ToString & " ") ' lo vamos a traer si su ultima entrada es un visado urgente.

            ' agrupamos los dos tipo de consultas para evitar una ulrgencia.
            If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                StbSQL.Append("And (Documentos.Fecha_entrada>= ")
                StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                StbSQL.Append(") ")
            Else
                If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                    StbSQL.Append("And (Documentos.Fecha_entrada>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal.AddYears(-5)))
                    StbSQL.Append(") ")
                Else
                    StbSQL.Append("And (Documentos.Fecha_entrada>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now.AddYears(-5)))
                    StbSQL.Append(") ")
                End If
            End If

            If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                ' Same rule as before, written with Not >: the upper bound applies only when the
                ' final day is today or earlier.
                If Not CDate(dtFechaFinal.ToShortDateString) > (Now.ToShortDateString) Then
                    StbSQL.Append("And (Documentos.Fecha_entrada< ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                    StbSQL.Append(") ")
                End If
            End If

            If (Not (iIdEntidadvisador = -1)) And iIdEntidadvisador <> 0 Then
                StbSQL.Append("And (WORKFLOW_Titularidad_Objetos.id_entidad_visador = ")
                StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadvisador))
                StbSQL.Append(") ")
            End If
            StbSQL.Append(" order by Estructura_Documental.id_estructura desc ) As Ultima_Entrega_Id_Observacion_Visado_Urgente,modalidad_presentacion, interterritorial, ")
            ' Id_documento_maximo is the highest non-annulled document number below 200 in the
            ' same expediente, after the borrador exclusion filter.
            StbSQL.Append(" (SELECT max(documentos_colegiados.id_documento)  from documentos_colegiados where documentos_colegiados.id_expediente=documentos.id_expediente And anulado Is null And id_documento<200 And " & SolteVan.ComponentesDeServidor.Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & ") AS Id_documento_maximo, Id_Aplicacion_Origen ")

            '--------------------------------------------------------
            ' cuerpo de las consultar ( estados documentos, titularidad  documento, etc )
            '--------------------------------------------------------
            StbSQL.Append(" FROM         WORKFLOW_Procesos_Objetos INNER JOIN  ")

            ' The inner joins drop any document lacking a domicile link, a domicile, a
            ' municipality name or a title type. The left joins keep documents without a weight or
            ' an ownership row, and those get NULL columns.
            StbSQL.Append(" Documentos On WORKFLOW_Procesos_Objetos.Id_Objeto = Documentos.Id_Objeto_Unico_WorkFlow INNER JOIN  ")
            StbSQL.Append(" Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente INNER JOIN  ")
            StbSQL.Append(" DATOS_Objetos_Domicilios On Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio INNER JOIN  ")
            StbSQL.Append(" DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER JOIN  ")
            StbSQL.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area INNER JOIN  ")
            StbSQL.Append(" TIPOS_Documentos_Titulos On Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo LEFT OUTER JOIN  ")
            StbSQL.Append(" Documentos_Peso On Documentos.Id_Expediente = Documentos_Peso.Id_Expediente And   ")
            StbSQL.Append(" Documentos.Id_Documento = Documentos_Peso.Id_Documento LEFT OUTER JOIN  ")
            StbSQL.Append(" WORKFLOW_Titularidad_Objetos On  ")
            StbSQL.Append(" WORKFLOW_Procesos_Objetos.Id_Objeto = WORKFLOW_Titularidad_Objetos.Id_Objeto_Unico_Workflow ")

            ' The VisadoresDisponibles join is added only when the configured delegation is among
            ' the requested ones. A Nothing array throws here and ends up as LogSavedException.
            If Array.IndexOf(iIdDelegacionTramite, iIdDelegacionVida) > -1 Then
                StbSQL.Append(" LEFT OUTER JOIN VisadoresDisponibles On VisadoresDisponibles.id_entidad = WORKFLOW_Titularidad_Objetos.Id_Entidad_Visador ")
            End If

            ' condiciones
            StbSQL.Append("WHERE (Documentos.Id_Delegacion_Tramite  In ( ")
            ' The requested delegations are written as a comma-separated integer list, for example
            ' {1, 3} gives "IN ( 1, 3))".
            For iCounter = 0 To iIdDelegacionTramite.Length - 1
                If iCounter <> 0 Then : StbSQL.Append(", ") : End If
                StbSQL.Append(iIdDelegacionTramite(iCounter))
            Next
            StbSQL.Append(")) ")
            ' Without a state array no process filter is added. In visado mode the caller's states
            ' are replaced by PendienteAprobadoTecnico alone.
            If Not iEstadosWorkflowIn Is Nothing Then
                If Not bAprobadoTecnico Then
                    ' add del estados workflow 
                    StbSQL.Append("And (WORKFLOW_Procesos_Objetos.Id_Proceso In ( ")
                    For iCounter = 0 To iEstadosWorkflowIn.Length - 1
                        If iCounter <> 0 Then : StbSQL.Append(", ") : End If
                        ' Each enum value is written as its integer, so the list matches
                        ' Id_Proceso numerically.
                        StbSQL.Append(CInt(iEstadosWorkflowIn(iCounter)))
                    Next
                    StbSQL.Append(")) ")
                Else
                    StbSQL.Append("And (WORKFLOW_Procesos_Objetos.Id_Proceso In ( ")
                    StbSQL.Append(EstadosWorkflow.PendienteAprobadoTecnico)
                    StbSQL.Append(")) ")
                End If
            End If
            ' Rows with no ownership visador are kept only when they belong to a delegation other
            ' than the configured one. For example, with visador 40, a document from another
            ' delegation and no owner still appears.
            If Not (iIdEntidadvisador = -1) And iIdEntidadvisador <> 0 Then
                StbSQL.Append("And ( WORKFLOW_Titularidad_Objetos.id_entidad_visador = ")
                StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidadvisador))
                StbSQL.Append(" Or (WORKFLOW_Titularidad_Objetos.id_entidad_visador  Is null And Documentos.Id_Delegacion_Tramite<> " & iIdDelegacionVida.ToString & "))")
            End If

            ' The outer WHERE repeats the mode-dependent date window used in the subqueries, so
            ' the listed rows and their subquery columns are filtered alike.
            If bAprobadoTecnico Then
                If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                    StbSQL.Append("And (Documentos.Fecha_visado>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    StbSQL.Append(") ")
                End If
                If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                    StbSQL.Append("And (Documentos.Fecha_visado< ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                    StbSQL.Append(") ")
                End If
            Else
                If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                    StbSQL.Append("And (Documentos.Fecha_entrada>= ")
                    StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                    StbSQL.Append(") ")
                Else
                    If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                        StbSQL.Append("And (Documentos.Fecha_entrada>= ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal.AddYears(-5)))
                        StbSQL.Append(") ")
                    Else
                        StbSQL.Append("And (Documentos.Fecha_entrada>= ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(Now.AddYears(-5)))
                        StbSQL.Append(") ")
                    End If
                End If
                If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                    If Not CDate(dtFechaFinal.ToShortDateString) > (Now.ToShortDateString) Then
                        StbSQL.Append("And (Documentos.Fecha_entrada< ")
                        StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                        StbSQL.Append(") ")
                    End If
                End If
            End If

            ' Entrada mode lists only workflow process rows still open (Fecha_Final NULL). Visado
            ' mode instead demands a visado date.
            If Not bAprobadoTecnico Then
                StbSQL.Append(" And (WORKFLOW_Procesos_Objetos.Fecha_Final Is NULL) ")
            Else
                StbSQL.Append(" And (Documentos.Fecha_Visado Is Not null) ")
            End If

            ' Only the current domicile link (no FECHA_FINAL) counts, so a closed past address
            ' does not produce an extra row.
            StbSQL.Append("And (DATOS_OBJETOS_DOMICILIOS.FECHA_FINAL Is NULL ")

            StbSQL.Append(") ")
            ''''' excluimos los documentos no aceptados 
            ' evitamos los borradores 0881.  ...    IMPORTANTE NO MODIFICAR, YA QEUU ES MONTRUSO DE FRANKESTEIN NO SABE DE NI SUS PROPIAS ENTRAÑAS
            ' si quieres modificar esta query lo mejor que puedes hacer es reescribirla desde cero para no tener que llegar a tocar algo de esta monstruosidad.
            StbSQL.Append("And (TIPOS_Areas_Geograficas_Idiomas.Id_Idioma = ")
            StbSQL.Append(IdiomasBBDD.Valenciano)
            StbSQL.Append(") ")
            StbSQL.Append(" And " & SolteVan.ComponentesDeServidor.Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & "")
            ' ORDER BY uses select-list positions: 4 is Id_Proceso, 8 Fecha_correccion, 6
            ' Fecha_entrada, and 1 and 2 the document keys. Adding or moving a column before these
            ' shifts what they sort by.
            StbSQL.Append(" order by 24 desc,4,8, 6,1,2 ")
            '--------------------------------------------------------
            Return Database.Item("DBCentral").NewCommand(StbSQL.ToString)
        Catch ex As Exception
            ' Liberamos recursos
            If Not ObjDbCommand Is Nothing Then
                ' The command is returned directly from NewCommand, so this cleanup disposes only
                ' a command stored in ObjDbCommand.
                ObjDbCommand.Dispose()
                ObjDbCommand = Nothing
            End If
            ' guardamos el mensaje de error en el log del sistema
            LogServer.SaveErrorInLogFile(ex)
            ' generamos la excepción que será capturada por la capa superior
            Throw New Generic.Log.LogSavedException
        Finally
            ' The builder reference is cleared on both the success and the failure path.
            StbSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' OleDb variant: a single Jet-syntax SELECT whose rows are filtered by workflow object sign,
    ''' state-derived Fecha_Visado conditions, current domicile, Valenciano names and an optional
    ''' Fecha_entrada range. It computes fewer columns than the SQL Server query, and no five-year
    ''' default window applies here.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosEstadosPesoCacheOleDb(ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iIdDelegacionTramite As Integer, ByVal iEstadosWorkflowIn() As EstadosWorkflow, ByVal bPendientesEnvio As Boolean, ByVal iIdEntidadvisador As Integer) As IDbCommand
        Dim StbSQL As StringBuilder
        Dim ObjDbCommand As IDbCommand
        Dim iCounter As Integer
        Dim bAprobadoTecnico As Boolean
        Try
            '--------------------------------------------------------
            StbSQL = New StringBuilder(1000)
            '--------------------------------------------------------
            '--------------------------------------------------------
            StbSQL.Append(" SELECT DISTINCT Documentos.Id_Expediente, Documentos.Id_Documento, Documentos.Id_Objeto_Unico_WorkFlow, -1 as Id_Proceso  , ")
            StbSQL.Append(" '' as Ultima_Entrega, ")
            StbSQL.Append(" Documentos.Fecha_Entrada, Documentos.Fecha_Visado, ")
            StbSQL.Append(" Null AS fecha_correccion , ")
            ' IIf makes Tr 'Vi' for 0 and 'Re' for every other id_visado_tramite. The delegation
            ' comes back as its raw id rather than a two-letter code.
            StbSQL.Append("  '     '+Expedientes.Expediente_Codigo+','+CStr(Documentos.Id_Documento) AS Documento_Codigo, id_delegacion_tramite,Expedientes.Antecedente , IIf(id_visado_tramite=0,'Vi', 'Re') as Tr,Documentos.Titulo AS Titulo_Documento,Expedientes.Titulo AS Titulo_Expediente,  TIPOS_Areas_Geograficas_Idiomas.Nombre AS Emplazamiento, ")
            StbSQL.Append(" ( ")
            ' The name is taken from Documentos_Encargantes rather than collegiates. The organism
            ' name is used unless it is null, in which case the person's "Apellido1 Apellido2,
            ' Nombre" is used, and Max keeps one per document.
            StbSQL.Append("SELECT Max(IIf(IsNull(datos_entidades_organismos.nombre),datos_entidades_personas.apellido1+' '+datos_entidades_personas.apellido2+', '+datos_entidades_personas.nombre,datos_entidades_organismos.nombre)) AS Nombre ")
            StbSQL.Append("FROM (Documentos_Encargantes LEFT JOIN DATOS_ENTIDADES_Personas ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Personas.Id_Entidad) LEFT JOIN DATOS_ENTIDADES_Organismos ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            StbSQL.Append("WHERE (((Documentos_Encargantes.Id_Expediente)=[Documentos].[Id_expediente]) AND ((Documentos_Encargantes.Id_Documento)=[Documentos].[Id_documento])); ")
            StbSQL.Append(") As Un_encargante, ")
            StbSQL.Append(" Null AS Peso, Documentos.Id_Visador,documentos.envioCompleto, ")
            ' Incidencias is the highest of the two open reposición-recurso states, or Null when
            ' neither is open.
            StbSQL.Append(" (SELECT max(id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & EstadosDocumento.RecusoIncorrectoReposicion & "," & EstadosDocumento.RecursoIncorrecteReposicio & "  )  AND estados_documentos.fecha_final IS NULL) AS Incidencias, ")

            StbSQL.Append(" (SELECT max(id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & EstadosDocumento.Renovada & "," & EstadosDocumento.Interterritorial & " )  AND estados_documentos.fecha_final IS NULL) AS Preparado, ")
            ' Ultima_Modificacion is the latest modification date over the document's structure
            ' entries. Prioridad is fixed at 0.
            StbSQL.Append(" (SELECT max(ultima_modificacion_fecha) FROM Estructura_Documental WHERE Documentos.Id_Expediente = Estructura_Documental.Id_Expediente AND Documentos.Id_Documento = Estructura_Documental.Id_Documento) as Ultima_Modificacion, 0 as Prioridad,DATOS_Domicilios.id_domicilio as Id_Domicilio, Documentos.id_tipo_documento_titulo as Id_Tipo_Documento_Titulo ,  ")
            StbSQL.Append(" Expedientes.Expediente_Codigo_estudio, id_visado_tramite ")
            StbSQL.Append(" FROM ((DATOS_Domicilios INNER JOIN TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area) INNER JOIN ((Expedientes INNER JOIN DATOS_Objetos_Domicilios ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio) INNER JOIN Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente) ")
            ' The inner join to Estructura_Documental repeats a document once per structure entry,
            ' and DISTINCT folds those copies back into one row. Documents with no structure
            ' entries are excluded.
            StbSQL.Append(" ON DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio) INNER JOIN Estructura_Documental ON (Documentos.Id_Documento = Estructura_Documental.Id_Documento) AND (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente) ")

            '--------------------------------------------------------
            ' cuerpo de las consultar ( estados documentos, titularidad  documento, etc )
            '--------------------------------------------------------
            ' condiciones

            StbSQL.Append("WHERE ( ((Documentos.Id_Objeto_Unico_WorkFlow)<>0) ")
            ' Id_Objeto_Unico_WorkFlow 0 is always excluded. Negative ids survive only when
            ' bPendientesEnvio is True; otherwise only positive ids remain.
            If Not bPendientesEnvio Then
                StbSQL.Append(" AND ((Documentos.Id_Objeto_Unico_WorkFlow)>0) ")
            End If
            If Not iEstadosWorkflowIn Is Nothing Then

                ' Only IncorpadoAGestion (no Fecha_Visado) and PendienteAprobadoTecnico
                ' (Fecha_Visado set) become conditions, joined with OR. Asking for both
                ' therefore puts no limit on Fecha_Visado; the other states add nothing.
                Dim sCondiciones As New System.Collections.Generic.List(Of String)
                For iCounter = 0 To iEstadosWorkflowIn.Length - 1
                    If iEstadosWorkflowIn(iCounter) = EstadosWorkflow.IncorpadoAGestion Then
                        sCondiciones.Add(" ((Documentos.Fecha_Visado) is null) ")
                    ElseIf iEstadosWorkflowIn(iCounter) = EstadosWorkflow.PendienteAprobadoTecnico Then
                        sCondiciones.Add(" ((Documentos.Fecha_Visado) is not null) ")
                    End If
                Next
                ' The OR group is appended only when at least one condition was collected. An
                ' array with none of the two states leaves Fecha_Visado unfiltered, just like a
                ' Nothing array.
                If sCondiciones.Count > 0 Then StbSQL.Append(" AND (" & String.Join(" OR  ", sCondiciones) & " )")
            End If

            StbSQL.Append("AND ((DATOS_OBJETOS_DOMICILIOS.FECHA_FINAL) IS NULL ")
            StbSQL.Append(") ")
            StbSQL.Append("AND ((TIPOS_Areas_Geograficas_Idiomas.Id_Idioma) = ")
            StbSQL.Append(IdiomasBBDD.Valenciano)
            ' This closes the parenthesis opened at the start of the WHERE, and the date bounds
            ' are added after it as separate AND terms.
            StbSQL.Append(")  ) ")
            ''''' excluimos los documentos no aceptados 
            If Not System.DateTime.Equals(dtFechaInicial, DateTime.MinValue) Then
                StbSQL.Append("AND ((Documentos.Fecha_entrada)>= ")
                StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                StbSQL.Append(") ")
            End If
            If Not System.DateTime.Equals(dtFechaFinal, DateTime.MinValue) Then
                StbSQL.Append("AND ((Documentos.Fecha_entrada)< ")
                StbSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                StbSQL.Append(") ")
            End If
            ' Newest entries come first. The trailing semicolon ends the statement text.
            StbSQL.Append(" order by documentos.fecha_entrada desc ; ")
            '--------------------------------------------------------
            Return Database.Item("DBCentral").NewCommand(StbSQL.ToString)
        Catch ex As Exception
            ' Liberamos recursos
            If Not ObjDbCommand Is Nothing Then
                ' ObjDbCommand is never assigned in this function, so the logging and rethrow are
                ' what the caller observes.
                ObjDbCommand.Dispose()
                ObjDbCommand = Nothing
            End If
            ' guardamos el mensaje de error en el log del sistema
            LogServer.SaveErrorInLogFile(ex)
            ' generamos la excepción que será capturada por la capa superior
            Throw New Generic.Log.LogSavedException
        Finally
            ' The builder reference is cleared whether the command was returned or an exception
            ' was rethrown.
            StbSQL = Nothing
        End Try
    End Function
#End Region
End Module
