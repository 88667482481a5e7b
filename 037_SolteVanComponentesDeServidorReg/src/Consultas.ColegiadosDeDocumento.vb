' Builds, without running them, the SQL commands that read a document's open workflow states, its
' workflow object id, process id and title type, the professionals and firms linked to it, and a
' member's enabled works per municipality. Each builder concatenates the SQL text in a
' StringBuilder and hands it to Database("DBCentral").NewCommand, so executing and disposing the
' returned IDbCommand is the caller's job. Public entry points check CurrentDBProvider and
' dispatch to a SqlServer builder or to an OleDB builder for every other provider. On any failure
' a builder disposes any command it has already created, logs the exception through LogServer and
' throws a LogSavedException in its place.
Imports Generic
Imports Generic.Log
Imports Generic.Log.Server
Imports Generic.Resources
Imports Generic.Databases
Imports Generic.Reports

Imports System.Text
Imports System.Data

Partial Public Module Consultas

    ''' <summary>
    ''' Returns the document's states that are still open, with state names in language iIdIdioma.
    ''' Rows come from estados_documentos joined to documentos through the shared workflow object
    ''' id, then to the per-language state names. aEstados optionally limits the result to the
    ''' listed state types.
    ''' </summary>
    Friend Function dbCmdSelectEstadosDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer, ByVal aEstados() As Constantes.EstadosDocumento) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Dim x As Integer

        Try
            ' The number is only the builder's starting capacity; the text may grow past it.
            sDBSentence = New StringBuilder(854)

            ' DISTINCT plus the language filter keep a state from appearing twice when the join
            ' yields repeated rows.
            sDBSentence.Append("Select distinct estados_documentos.id_estado_documento As Id_Estado_Documento , documentos.id_documento ")
            sDBSentence.Append(", documentos.id_expediente , tipos_estados_documento_idiomas.nombre As Nombre, Fecha_Inicial")
            sDBSentence.Append(", estados_documentos.ultima_modificacion_usuario,  tipos_estados_documento_idiomas.id_estado_documento, ")
            sDBSentence.Append(" estados_documentos.id_objeto_unico_workflow ")
            sDBSentence.Append("FROM (estados_documentos ")
            ' Documents and states are linked through id_objeto_unico_workflow, the same value
            ' that dbCmdSelectIdWorkFlowDocumento reads for a document.
            sDBSentence.Append("INNER JOIN documentos On estados_documentos.id_objeto_unico_workflow ")
            sDBSentence.Append("= documentos.id_objeto_unico_workflow) ")
            ' Without the id_idioma condition below, this join would return one row per language
            ' for each state.
            sDBSentence.Append("INNER JOIN tipos_estados_documento_idiomas On ")
            sDBSentence.Append("estados_documentos.id_estado_documento = tipos_estados_documento_idiomas.id_estado_documento ")
            sDBSentence.Append("WHERE ( documentos.id_documento = ")
            sDBSentence.Append(iIdDocumento)
            sDBSentence.Append(" ) And ( documentos.id_expediente ")
            sDBSentence.Append("= ")
            sDBSentence.Append(iIdExpediente)
            sDBSentence.Append(" ) And ( tipos_estados_documento_idiomas.id_idioma ")
            sDBSentence.Append("= ")
            sDBSentence.Append(iIdIdioma)
            ' A NULL FECHA_FINAL marks a state that has not been closed, so closed states never
            ' appear in the result.
            sDBSentence.Append(" )  And (estados_documentos.FECHA_FINAL Is NULL)")

            ' Passing Nothing leaves the state type unrestricted. Otherwise each element adds one
            ' equality and the equalities are joined with Or; for two states a and b the text
            ' becomes And (( ... = a ) Or ( ... = b )).
            If Not (aEstados Is Nothing) Then
                sDBSentence.Append(" And (")
                For x = 0 To aEstados.Length - 1
                    If x > 0 Then
                        sDBSentence.Append(" Or ")
                    End If
                    ' CStr on an enum value yields its underlying number, so the SQL compares the
                    ' column with the numeric state id.
                    sDBSentence.Append("( TIPOS_ESTADOS_DOCUMENTO_idiomas.ID_ESTADO_DOCUMENTO = " & CStr(aEstados(x)) & "  ")
                    sDBSentence.Append(" ) ")
                Next x

                sDBSentence.Append(" )")
            End If

            ' The oldest open state comes first.
            sDBSentence.Append(" order by Fecha_Inicial ")

            ' NewCommand is the last step of the Try, so in the Catch below dbCommand holds a
            ' value only if it was created before the failure.
            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)
        Catch exc As Exception

            ' Disposing here means a failing call does not leave a half-built command behind for
            ' the caller.
            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            ' The original exception is written to the log, and callers see only a
            ' LogSavedException.
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function


    ''' <summary>
    ''' Passes Nothing for the state list, so every open state of the document is returned.
    ''' </summary>
    Public Function dbCmdSelectEstadosDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer, ByVal iIdIdioma As Integer) As IDbCommand
        Try
            Return dbCmdSelectEstadosDocumento(iIdDocumento, iIdExpediente, iIdIdioma, Nothing)
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally

        End Try
    End Function

    ''' <summary>
    ''' Reads the workflow object id of one document, identified by document id together with
    ''' expediente id. That value can be passed to dbCmdSelectIdProceso and to the one-argument
    ''' dbCmdSelectIdTituloDocumento.
    ''' </summary>
    Public Function dbCmdSelectIdWorkFlowDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(259)

            sDBSentence.Append("Select id_objeto_unico_workflow ")
            sDBSentence.Append("FROM documentos ")
            sDBSentence.Append("WHERE ( id_documento = ")
            sDBSentence.Append(iIdDocumento)
            sDBSentence.Append(" ) And ( id_expediente = ")
            sDBSentence.Append("")
            sDBSentence.Append(iIdExpediente)
            sDBSentence.Append(" ) ")


            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)

        Catch exc As Exception

            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Looks up the process id linked to a workflow object in WORKFLOW_Procesos_Objetos, matching
    ''' on Id_Objeto.
    ''' </summary>
    Friend Function dbCmdSelectIdProceso(ByVal iIdObjetoUnicoWorkFlow As Integer) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(259)

            sDBSentence.Append("Select Id_Proceso ")
            sDBSentence.Append("FROM WORKFLOW_Procesos_Objetos ")
            sDBSentence.Append("WHERE ( Id_Objeto = ")
            sDBSentence.Append(iIdObjetoUnicoWorkFlow)
            sDBSentence.Append(" )")

            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)

        Catch exc As Exception

            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Reads the title type of a document located by document id plus expediente id.
    ''' </summary>
    Friend Function dbCmdSelectIdTituloDocumento(ByVal iIdDocumento As Integer, ByVal iIdExpediente As Integer) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(259)

            sDBSentence.Append("Select Id_Tipo_Documento_Titulo ")
            sDBSentence.Append("FROM documentos ")
            sDBSentence.Append("WHERE ( id_documento = ")
            sDBSentence.Append(iIdDocumento)
            sDBSentence.Append(" ) And ( id_expediente = ")
            sDBSentence.Append("")
            sDBSentence.Append(iIdExpediente)
            sDBSentence.Append(" ) ")

            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)

        Catch exc As Exception

            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Same title-type query as the two-argument overload, but it locates the document by its
    ''' workflow object id.
    ''' </summary>
    Public Function dbCmdSelectIdTituloDocumento(ByVal iIdObjetoWorkflow As Integer) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(259)

            sDBSentence.Append("Select Id_Tipo_Documento_Titulo ")
            sDBSentence.Append("FROM documentos ")
            ' Here the number is formatted through the DBCentral QueryLiteral helper instead of
            ' being appended directly.
            sDBSentence.Append("WHERE id_Objeto_unico_Workflow = " & Database("DBCentral").QueryLiteral.FromNumber(iIdObjetoWorkflow))

            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)

        Catch exc As Exception

            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Defaults to direct members only (no firm rows) by passing False to the three-argument
    ''' overload.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try

            Return dbCmdSelectColegiadosDeDocumento(iIdExpediente, iIdDocumento, False)

        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Both providers' builders for firms apply iIdColegiado; 0 or less returns every member of the
    ''' document.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bDameColegiadosSociedades As Boolean, ByVal iIdColegiado As Integer) As IDbCommand
        ' Same dispatch as the three-argument overload, but iIdColegiado is passed through to the
        ' firm builders. The non-firm builders take no member id, so iIdColegiado has no effect
        ' when bDameColegiadosSociedades is False.
        Try

            ' A SqlServer provider gets the SqlServer builders; every other provider gets the
            ' OleDB builders.
            If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                'Si el proveedor de datos es SQLServer
                If bDameColegiadosSociedades = False Then
                    Return dbCmdSelectColegiadosDeDocumentoSqlServer(iIdExpediente, iIdDocumento)
                Else
                    Return dbCmdSelectColegiadosSociedadesDeDocumentoSqlServer(iIdExpediente, iIdDocumento, iIdColegiado)
                End If

            Else
                'Si el proveedor de datos es OLEDB
                If bDameColegiadosSociedades = False Then
                    Return dbCmdSelectColegiadosDeDocumentoOleDB(iIdExpediente, iIdDocumento)
                Else
                    Return dbCmdSelectColegiadosSociedadesDeDocumentoOleDB(iIdExpediente, iIdDocumento, iIdColegiado)
                End If
            End If


        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Chooses a builder by provider and by whether firm rows are wanted. The firm builders receive
    ''' iIdColegiado 0, so no member filter is added.
    ''' </summary>
    Public Function dbCmdSelectColegiadosDeDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bDameColegiadosSociedades As Boolean) As IDbCommand
        Try
            'Según el proveedor de datos elijo la sentencia SQL
            If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                'Si el proveedor de datos es SQLServer
                If bDameColegiadosSociedades = False Then
                    Return dbCmdSelectColegiadosDeDocumentoSqlServer(iIdExpediente, iIdDocumento)
                Else
                    ' 0 fails the iIdColegiado > 0 test in the SqlServer firm builder, so all
                    ' members of the document are returned.
                    Return dbCmdSelectColegiadosSociedadesDeDocumentoSqlServer(iIdExpediente, iIdDocumento, 0)
                End If

            Else
                'Si el proveedor de datos es OLEDB
                If bDameColegiadosSociedades = False Then
                    Return dbCmdSelectColegiadosDeDocumentoOleDB(iIdExpediente, iIdDocumento)
                Else
                    Return dbCmdSelectColegiadosSociedadesDeDocumentoOleDB(iIdExpediente, iIdDocumento, 0)
                End If
            End If


        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try

    End Function

    ''' <summary>
    ''' Chooses the provider-specific query for one member on one document of an expediente.
    ''' </summary>
    Friend Function dbCmdSelectColegiadoEnDocumento(ByVal iIdColegiado As Integer, ByVal iIdExpediente As Integer,
                                           ByVal iIdDocumento As Integer) As IDbCommand
        Try
            'Según el proveedor de datos elijo la sentencia SQL
            If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                'Si el proveedor de datos es SQLServer
                Return dbCmdSelectColegiadoEnDocumentoSqlServer(iIdColegiado, iIdExpediente, iIdDocumento)
            Else
                'Si el proveedor de datos es OLEDB
                Return dbCmdSelectColegiadoEnDocumentoOleDB(iIdColegiado, iIdExpediente, iIdDocumento)
            End If
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Chooses the provider-specific query for a single document of an expediente.
    ''' </summary>
    Public Function dbCmdSelectDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Try
            'Según el proveedor de datos elijo la sentencia SQL
            If Database("DBCentral").CurrentDBProvider = Generic.Databases.Database.SupportedDBProviders.SqlServer Then
                'Si el proveedor de datos es SQLServer
                Return dbCmdSelectDocumentoSqlServer(iIdExpediente, iIdDocumento)
            Else
                'Si el proveedor de datos es OLEDB
                Return dbCmdSelectDocumentoOleDB(iIdExpediente, iIdDocumento)
            End If
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Passing Nothing gives the DateTime default value, which the three-argument overload treats
    ''' as having no start date.
    ''' </summary>
    Friend Function dbCmdSelectObrasHabilitadasColegiadoMunicipio(ByVal iIdColegiado As Integer, _
                                                                  ByVal iIdMunicipio As Integer) As IDbCommand
        Try
            Return dbCmdSelectObrasHabilitadasColegiadoMunicipio(iIdColegiado, iIdMunicipio, Nothing)
        Catch exc As Exception
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException
        End Try
    End Function

    ''' <summary>
    ''' Lists the works a member is enabled for in a municipality, newest enablement first,
    ''' optionally limited to enablements on or after dtFechaInicial.
    ''' </summary>
    Friend Function dbCmdSelectObrasHabilitadasColegiadoMunicipio(ByVal iIdColegiado As Integer, _
                                                                  ByVal iIdMunicipio As Integer, ByVal dtFechaInicial As DateTime) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(122)

            sDBSentence.Append(" Select * ")
            sDBSentence.Append(" FROM arq_obrashabilitados ")
            sDBSentence.Append("WHERE id_colegiado = " & Database("DBCentral").QueryLiteral.FromNumber(iIdColegiado) & " ")
            sDBSentence.Append(" And id_municipio = " & Database("DBCentral").QueryLiteral.FromNumber(iIdMunicipio) & " ")
            ' For a DateTime, Nothing is the default value, so the date condition is added only
            ' when a real date was supplied.
            If dtFechaInicial <> Nothing Then
                sDBSentence.Append(" And fecha_habilitacion >= " & Database("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial) & " ")
            End If
            ' DESC places the most recent fecha_habilitacion first.
            sDBSentence.Append(" Order by Fecha_habilitacion DESC")

            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)
        Catch exc As Exception

            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If

            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function


    ''' <summary>
    ''' SqlServer query for the members linked to documents of an expediente. A positive
    ''' iIdDocumento limits it to that document. 0 returns the members of every document in the
    ''' expediente.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosDeDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(986)


            ' When iIdDocumento is not positive, the per-document columns Porcentaje and
            ' id_documento are left out and DISTINCT merges rows that are identical in the
            ' remaining columns. For example, one member on documents 1 and 2 of expediente 7 with
            ' the same id_gestion_cobro gives one row.
            If iIdDocumento > 0 Then
                sDBSentence.Append("SELECT  arq_colegiados.id_colegiado as Id_Colegiado_Actual, COALESCE(datos_entidades_personas.apellido1 + ")
            Else
                sDBSentence.Append("SELECT  distinct arq_colegiados.id_colegiado as Id_Colegiado_Actual, COALESCE(datos_entidades_personas.apellido1 + ")
            End If
            ' In SQL Server, + with a NULL operand yields NULL. For an entity with no Personas row
            ' the whole person expression is NULL, and COALESCE falls back to the organism name. A
            ' person row with apellido1 P, apellido2 Q and nombre R gives "P Q, R".
            sDBSentence.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as Nombre ")
            ' Funciones, Funcion and id_funcion are returned as constants ('' and 0); no table
            ' supplies them.
            sDBSentence.Append(",  '' as Funciones ")

            If iIdDocumento > 0 Then
                sDBSentence.Append(", documentos_colegiados.Porcentaje ")
            End If

            sDBSentence.Append(", '' as Funcion, documentos_colegiados.id_gestion_cobro, arq_colegiados.Id_Entidad as Id_Entidad,0 as id_funcion,  nif, documentos_colegiados.Id_Expediente ")

            If iIdDocumento > 0 Then
                sDBSentence.Append(",  documentos_colegiados.id_documento ")
            End If

            ' The inner joins require a member row, a document row and an entity row. The two left
            ' joins keep members whose entity has only an organism row or only a person row.
            sDBSentence.Append(" FROM ((DATOS_ENTIDADES_Entidades INNER JOIN (Documentos INNER JOIN (ARQ_Colegiados INNER JOIN Documentos_Colegiados ")
            sDBSentence.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            sDBSentence.Append(" ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ")
            sDBSentence.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            sDBSentence.Append("WHERE documentos.id_expediente = ")
            sDBSentence.Append(iIdExpediente)

            ' The document filter tests <> 0, so a negative id still filters, even though the
            ' column choice above treats it like 0.
            If iIdDocumento <> 0 Then
                sDBSentence.Append(" AND documentos.id_documento = ")
                sDBSentence.Append(iIdDocumento)
            End If

            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)
        Catch exc As Exception
            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' SqlServer query that returns the document's direct members together with the members of any
    ''' firm on the document, as one UNION result. iIdColegiado &gt; 0 restricts both halves.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosSociedadesDeDocumentoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(986)

            sDBSentence.Append("SELECT arq_colegiados.id_colegiado as Id_Colegiado_Actual, COALESCE(datos_entidades_personas.apellido1 + ")
            sDBSentence.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as Nombre")
            ' Convert to decimal(10,3) fixes the percentage type and scale for this column in the
            ' combined result.
            sDBSentence.Append(",  '' as Funciones , Convert(decimal(10,3),documentos_colegiados.Porcentaje) as Porcentaje , documentos_colegiados.Firma,")
            sDBSentence.Append(" '' as Funcion, documentos_colegiados.id_gestion_cobro, arq_colegiados.Id_Entidad as Id_Entidad,0 as Id_Sociedad,arq_colegiados.Id_Tipo_Colegiado,0 as Id_Funcion, Nif, documentos_colegiados.Id_Expediente, documentos_colegiados.id_documento ")
            ' Nombre_Completo puts the given name first and trims each part. P/Q/R above give "R P
            ' Q", and an organism gives just its trimmed name.
            sDBSentence.Append(" ,cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo ")

            sDBSentence.Append(" FROM ((DATOS_ENTIDADES_Entidades INNER JOIN (Documentos INNER JOIN (ARQ_Colegiados INNER JOIN Documentos_Colegiados ")
            sDBSentence.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            sDBSentence.Append(" ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ")
            sDBSentence.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            sDBSentence.Append("WHERE documentos.id_expediente = ")
            sDBSentence.Append(iIdExpediente)

            If iIdDocumento <> 0 Then
                sDBSentence.Append(" AND documentos.id_documento = ")
                sDBSentence.Append(iIdDocumento)
            End If

            ' In this first half the filter selects the member's own row on the document.
            If iIdColegiado > 0 Then
                sDBSentence.Append(" AND documentos_colegiados.id_colegiado = ")
                sDBSentence.Append(iIdColegiado)
            End If

            ' UNION takes its column names from the first SELECT and matches the second by
            ' position. It also drops rows that are identical in both halves.
            sDBSentence.Append(" union ")

            ' The name is prefixed with "Soc. " and the firm's member id. For firm 55, a person
            ' row therefore reads "Soc. 55 P Q, R".
            sDBSentence.Append("SELECT documentos_colegiados_sociedades.id_colegiado, 'Soc. '+convert(varchar,documentos_colegiados_sociedades.id_colegiado_sociedad)+' '+COALESCE(datos_entidades_personas.apellido1 + ")
            sDBSentence.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as Nombre")
            sDBSentence.Append(", '' as Funciones, 0 , documentos_colegiados_sociedades.Firma ")
            ' By position, 0 fills Porcentaje, -1 fills id_gestion_cobro, and the firm id fills
            ' Id_Sociedad. Id_Tipo_Colegiado and Id_Funcion are -1, which sets firm rows apart
            ' from the direct rows, where both of those columns are non-negative constants or
            ' stored values.
            sDBSentence.Append(", '' as funcion , -1 , arq_colegiados.Id_Entidad,documentos_colegiados_sociedades.id_colegiado_sociedad  as id_Sociedad,-1 as id_tipo_colegiado , -1 as id_funcion, nif, documentos_colegiados_sociedades.id_Expediente, documentos_colegiados_sociedades.id_documento ")
            sDBSentence.Append(" ,'Soc. '+convert(varchar,documentos_colegiados_sociedades.id_colegiado_sociedad)+' '+cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo ")

            ' A firm row needs a Documentos_Colegiados row for the firm on the same document and
            ' expediente. It also needs a Documentos_Colegiados_Sociedades row linking the firm to
            ' a member, and that member's entity.
            sDBSentence.Append(" FROM (Documentos INNER JOIN Documentos_Colegiados ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND ")
            sDBSentence.Append(" (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) INNER JOIN ((((DATOS_ENTIDADES_Entidades INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sDBSentence.Append(" INNER JOIN Documentos_Colegiados_Sociedades ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado) ")
            sDBSentence.Append(" ON (Documentos_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado_Sociedad) AND ")
            sDBSentence.Append(" (Documentos_Colegiados.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento) AND (Documentos_Colegiados.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente) ")
            sDBSentence.Append("WHERE documentos_colegiados.id_expediente = ")
            sDBSentence.Append(iIdExpediente)

            If iIdDocumento <> 0 Then
                sDBSentence.Append(" AND documentos_colegiados.id_documento = ")
                sDBSentence.Append(iIdDocumento)
            End If

            ' In this half documentos_colegiados.id_colegiado is the firm. With iIdColegiado 55
            ' the first half returns member 55's own row, and this half returns the members of
            ' firm 55.
            If iIdColegiado > 0 Then
                sDBSentence.Append(" AND documentos_colegiados.id_colegiado = ")
                sDBSentence.Append(iIdColegiado)
            End If

            ' The ORDER BY names resolve against the first SELECT's aliases. Direct-member rows
            ' carry Id_Sociedad 0 and sort as one group, and firm rows follow, grouped by firm id.
            sDBSentence.Append(" order by id_sociedad,id_colegiado_actual,id_funcion ")

            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)
        Catch exc As Exception
            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function

    ''' <summary>
    ''' Same two-part member and firm query as dbCmdSelectColegiadosSociedadesDeDocumentoSqlServer,
    ''' but the caller supplies the WHERE condition, so one call can cover several documents. It
    ''' uses SQL Server syntax (Convert and + concatenation) and does not check the provider.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosSociedadesDeDocumentos(ByVal sFiltroDocumentos As String) As IDbCommand
        Dim sDBSentence As StringBuilder
        Dim dbCommand As IDbCommand

        Try
            sDBSentence = New StringBuilder(986)

            sDBSentence.Append("SELECT arq_colegiados.id_colegiado as Id_Colegiado_Actual, COALESCE(datos_entidades_personas.apellido1 + ")
            sDBSentence.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as Nombre")
            sDBSentence.Append(",  '' as Funciones , Convert(decimal(10,3),documentos_colegiados.Porcentaje) as Porcentaje , documentos_colegiados.Firma,")
            sDBSentence.Append(" '' as Funcion, documentos_colegiados.id_gestion_cobro, arq_colegiados.Id_Entidad as Id_Entidad,0 as Id_Sociedad,arq_colegiados.Id_Tipo_Colegiado,0 as Id_Funcion, Nif, documentos_colegiados.Id_Expediente, documentos_colegiados.id_documento ")
            sDBSentence.Append(" ,cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo ")
            sDBSentence.Append(" FROM ((DATOS_ENTIDADES_Entidades INNER JOIN (Documentos INNER JOIN (ARQ_Colegiados INNER JOIN Documentos_Colegiados ")
            sDBSentence.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            sDBSentence.Append(" ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ")
            sDBSentence.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            sDBSentence.Append("WHERE  ")

            ' The filter text goes in unchanged after WHERE. It must be a complete condition that
            ' is valid in this FROM clause and in the second one, where it is repeated.
            sDBSentence.Append(sFiltroDocumentos)
            sDBSentence.Append(" union ")

            sDBSentence.Append("SELECT documentos_colegiados_sociedades.id_colegiado, 'Soc. '+convert(varchar,documentos_colegiados_sociedades.id_colegiado_sociedad)+' '+COALESCE(datos_entidades_personas.apellido1 + ")
            sDBSentence.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as Nombre")
            sDBSentence.Append(", '' as Funciones, 0 , documentos_colegiados_sociedades.Firma ")
            sDBSentence.Append(", '' as funcion , -1 , arq_colegiados.Id_Entidad,documentos_colegiados_sociedades.id_colegiado_sociedad  as id_Sociedad,-1 as id_tipo_colegiado , -1 as id_funcion, nif, documentos_colegiados_sociedades.id_Expediente, documentos_colegiados_sociedades.id_documento ")
            sDBSentence.Append(" ,'Soc. '+convert(varchar,documentos_colegiados_sociedades.id_colegiado_sociedad)+' '+cOALESCE(RTrim(datos_entidades_personas.Nombre) + ' '+rtrim(datos_entidades_personas.Apellido1) + ' ' + rtrim(datos_entidades_personas.Apellido2), rtrim(datos_entidades_organismos.Nombre))  As Nombre_Completo ")

            sDBSentence.Append(" FROM (Documentos INNER JOIN Documentos_Colegiados ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND ")
            sDBSentence.Append(" (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) INNER JOIN ((((DATOS_ENTIDADES_Entidades INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            sDBSentence.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            sDBSentence.Append(" INNER JOIN Documentos_Colegiados_Sociedades ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado) ")
            sDBSentence.Append(" ON (Documentos_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado_Sociedad) AND ")
            sDBSentence.Append(" (Documentos_Colegiados.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento) AND (Documentos_Colegiados.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente) ")
            sDBSentence.Append("WHERE  ")
            ' Both FROM clauses contain Documentos and Documentos_Colegiados, so a condition
            ' written against those tables works in both halves.
            sDBSentence.Append(sFiltroDocumentos)

            ' Ordering matches the single-document builder: direct members first under Id_Sociedad
            ' 0, then firm members grouped by firm id.
            sDBSentence.Append(" order by id_sociedad,id_colegiado_actual,id_funcion ")

            ' As in the other builders, the command is only created here; running it is left to
            ' the caller.
            dbCommand = Database("DBCentral").NewCommand(sDBSentence.ToString)
        Catch exc As Exception
            If Not (dbCommand Is Nothing) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            LogServer.SaveErrorInLogFile(exc)
            Throw New LogSavedException

        Finally
            sDBSentence = Nothing
        End Try

        Return dbCommand
    End Function

End Module
