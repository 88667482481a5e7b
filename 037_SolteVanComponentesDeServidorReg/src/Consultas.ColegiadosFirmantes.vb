' Builds SQL SELECT commands against the "DBCentral" database that find the colegiados linked to
' an expediente's documents, the sociedad members acting through them, and the workflow objects
' whose documents involve given colegiados or profesionales. Each function assembles the query
' text in a StringBuilder, turns it into an IDbCommand through
' Database.Item("DBCentral").NewCommand and returns it without executing it, so the caller runs
' and disposes it. The functions share no state and can be called in any order. Most queries UNION
' a branch over direct links in Documentos_Colegiados with a branch over
' Documentos_Colegiados_Sociedades, so members of a sociedad appear beside the colegiados
' themselves. On any exception a function disposes the command it already holds, logs the error
' and throws LogSavedException.
Imports Generic
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Public Module Consultas

#Region "Colegiados"
#Region "Firmantes"
    ''' <summary>
    ''' Returns the colegiados marked Firma = 1 on any document of the expediente. The first branch
    ''' reads direct links and reports id_Sociedad as 0. The second branch finds a sociedad's own
    ''' Documentos_Colegiados row and follows it to the members in Documentos_Colegiados_Sociedades
    ''' for the same expediente and document. That branch returns the member's id_colegiado and puts
    ''' the sociedad's id in id_Sociedad.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosFirmantesDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbCmdSelectColegiados As IDbCommand
        Try
            ' 986 is only the initial capacity. The builder grows past it as the text is appended.
            strSQL = New System.Text.StringBuilder(986)

            ' If the entity has no Personas row, the person columns are null and the +
            ' concatenation yields null, so COALESCE falls back to the Organismos name. For a
            ' person, Nombre reads "apellido1 apellido2, nombre".
            strSQL.Append("SELECT arq_colegiados.id_colegiado, COALESCE(datos_entidades_personas.apellido1 + ")
            strSQL.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as Nombre")
            strSQL.Append(", documentos_colegiados.Firma,")
            ' The constant 0 for id_Sociedad keeps the column list aligned with the second branch,
            ' which fills the same position with the sociedad id. Callers can use it to tell
            ' direct rows from member rows.
            strSQL.Append(" arq_colegiados.Id_Entidad as id_entidad,0 as id_Sociedad, nif, documentos_colegiados.id_expediente, documentos_colegiados.id_documento ")
            ' The inner joins require the colegiado, its document and its entity to exist. The two
            ' LEFT JOINs keep entities that lack an Organismos or a Personas row, which is what
            ' lets the COALESCE choose between them.
            strSQL.Append(" FROM ((DATOS_ENTIDADES_Entidades INNER JOIN (Documentos INNER JOIN (ARQ_Colegiados INNER JOIN Documentos_Colegiados ")
            strSQL.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            strSQL.Append(" ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ")
            strSQL.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            ' The expediente id is written into the SQL text through the DBCentral QueryLiteral
            ' helper rather than bound as a parameter. The second branch uses the same call, so
            ' both branches filter on the same expediente.
            strSQL.Append("WHERE documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            strSQL.Append(" AND documentos_colegiados.Firma = 1 ")

            ' UNION drops rows that are identical in every column. Because id_Sociedad differs
            ' between the branches, a colegiado who signs both directly and through a sociedad
            ' still returns two rows.
            strSQL.Append(" UNION ")
            strSQL.Append("SELECT documentos_colegiados_sociedades.id_colegiado, COALESCE(datos_entidades_personas.apellido1 + ")
            strSQL.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) AS Nombre")
            strSQL.Append(", documentos_colegiados_sociedades.Firma ")
            strSQL.Append(", arq_colegiados.Id_Entidad,documentos_colegiados_sociedades.id_colegiado_sociedad AS id_Sociedad, nif, ")
            strSQL.Append("documentos_colegiados_sociedades.id_Expediente, documentos_colegiados_sociedades.id_documento ")
            ' Documentos_Colegiados here is the sociedad's own link to the document. Its
            ' Id_Colegiado is matched to Id_Colegiado_Sociedad, and ARQ_Colegiados is joined on
            ' the member's Id_Colegiado, so the names and nif belong to the member.
            strSQL.Append(" FROM (Documentos INNER JOIN Documentos_Colegiados ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND ")
            strSQL.Append(" (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) INNER JOIN ((((DATOS_ENTIDADES_Entidades INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            strSQL.Append(" INNER JOIN Documentos_Colegiados_Sociedades ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado) ")
            strSQL.Append(" ON (Documentos_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado_Sociedad) AND ")
            strSQL.Append(" (Documentos_Colegiados.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento) AND (Documentos_Colegiados.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente) ")
            ' This tests documentos_colegiados.id_expediente instead of documentos.id_expediente.
            ' The join makes the two equal.
            strSQL.Append("WHERE documentos_colegiados.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Only the member's Firma is tested. The sociedad's own Firma on Documentos_Colegiados
            ' is not checked in this branch.
            strSQL.Append(" AND documentos_colegiados_Sociedades.Firma = 1 ")

            dbCmdSelectColegiados = Database.Item("DBCentral").NewCommand(strSQL.ToString)

            Return dbCmdSelectColegiados
        Catch ex As Exception
            ' The caller never receives a command when an exception occurs, so the command is
            ' disposed here before rethrowing.
            If dbCmdSelectColegiados IsNot Nothing Then
                dbCmdSelectColegiados.Dispose()
                dbCmdSelectColegiados = Nothing
            End If
            ' The original exception goes only to the log. It is not passed to the
            ' LogSavedException that is thrown, so its details must be read from the log file.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            ' Runs on both return and throw, dropping the builder reference in either case.
            strSQL = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the colegiados of the expediente together with their functions and statuses, without
    ''' any Firma filter. Firma is only returned as a column. Documents must be of title type 219
    ''' and not Anulado. The colegiado's current record must have estatus colegial other than 2 and
    ''' estatus laboral 1 or 4. There is one row per function that has no Fecha_Final. The second
    ''' branch applies the same rules to sociedad members.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosFirmantesFuncionesDeExpediente(ByVal iIdExpediente As Integer) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbCmdSelectColegiados As IDbCommand
        Try
            strSQL = New System.Text.StringBuilder(986)

            strSQL.Append("SELECT arq_colegiados.id_colegiado, COALESCE(datos_entidades_personas.apellido1 + ")
            strSQL.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) as Nombre, arq_colegiados.Id_Tipo_Colegiado")
            strSQL.Append(", documentos_colegiados.Firma, arq_colegiados.Id_Entidad as id_entidad,0 as id_Sociedad, nif, documentos_colegiados.id_expediente, Tipos_Documentos_Funciones_Colegiados.Codigo, ")
            strSQL.Append("documentos_colegiados.id_documento, Documentos_Colegiados_Funciones.Id_Funcion, Documentos.Id_Tipo_Documento_Titulo, TIPOS_Documentos_Titulos.Ordinal_Fase, ")
            strSQL.Append("Documentos.Fecha_Visado, Tipos_Documentos_Funciones_Colegiados.Equivalencia_Nuevas_Funciones, Tipos_Documentos_Funciones_Colegiados.Equivalencia_Nuevas_Funciones,  ")
            strSQL.Append("ARQ_Estatus_Colegial.Id_Estatus_Colegial, ARQ_Estatus_Laboral.Id_Estatus_Laboral,Documentos.Titulo_complementario  ")
            ' Without parentheses, each ON binds to the innermost pending join. The ON on the next
            ' line closes ARQ_Colegiados/Documentos_Colegiados, then Documentos is joined, then
            ' DATOS_ENTIDADES_Entidades, giving the same shape as the parenthesised form in the
            ' first function.
            strSQL.Append(" FROM DATOS_ENTIDADES_Entidades INNER JOIN Documentos INNER JOIN ARQ_Colegiados INNER JOIN Documentos_Colegiados ")
            strSQL.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado ")
            strSQL.Append(" ON Documentos.Id_Documento = Documentos_Colegiados.Id_Documento AND Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente ")
            strSQL.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad ")
            ' The statuses are read through Id_Colegiado_Actual, the colegiado's current record. A
            ' colegiado with no row in either status table is dropped by these inner joins. One
            ' with several matching rows returns one row per combination.
            strSQL.Append(" INNER JOIN ARQ_Estatus_Colegial ON ARQ_Estatus_Colegial.Id_Colegiado = ARQ_Colegiados.Id_Colegiado_Actual ")
            strSQL.Append(" INNER JOIN ARQ_Estatus_Laboral ON ARQ_Estatus_Laboral.Id_Colegiado = ARQ_Colegiados.Id_Colegiado_Actual ")
            ' The outer join keeps colegiados that have no function on the document. Otherwise it
            ' produces one row per function linked to that expediente, document and colegiado.
            strSQL.Append(" left outer jOIN Documentos_Colegiados_Funciones ON Documentos_Colegiados.Id_Expediente = Documentos_Colegiados_Funciones.Id_Expediente AND ")
            strSQL.Append(" Documentos_Colegiados.Id_Documento = Documentos_Colegiados_Funciones.Id_Documento AND ")
            strSQL.Append(" Documentos_Colegiados.Id_Colegiado = Documentos_Colegiados_Funciones.Id_Colegiado ")
            strSQL.Append(" left outer join Tipos_Documentos_Funciones_Colegiados ON Documentos_Colegiados_Funciones.Id_Funcion = Tipos_Documentos_Funciones_Colegiados.id_Funcion ")
            strSQL.Append(" INNER JOIN TIPOS_Documentos_Titulos ON Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            strSQL.Append("WHERE documentos.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' Fecha_Final IS NULL also passes colegiados with no function, because the outer join
            ' leaves that column null. For example, a colegiado with one ended function and one
            ' open function returns one row, while a colegiado with no functions returns one row
            ' with null Id_Funcion and Codigo.
            strSQL.Append(" AND ARQ_Estatus_Colegial.Id_Estatus_Colegial <> 2 AND ARQ_Estatus_Laboral.Id_Estatus_Laboral in (1,4) AND (Documentos_Colegiados_Funciones.Fecha_Final IS NULL) ")
            strSQL.Append(" AND Documentos.Anulado is null  ")
            ' The title type is appended as the literal 219. The INNER JOIN to
            ' TIPOS_Documentos_Titulos also drops any document whose type has no row there.
            strSQL.Append(" AND documentos.id_tipo_documento_titulo = " & 219)

            ' Same columns as the first branch, in the same order. The member's functions come
            ' from Documentos_Colegiados_Sociedades_Funciones, keyed by the member's Id_Colegiado.
            strSQL.Append(" UNION ")
            strSQL.Append("SELECT documentos_colegiados_sociedades.id_colegiado, COALESCE(datos_entidades_personas.apellido1 + ")
            strSQL.Append("' ' + datos_entidades_personas.apellido2 + ', ' + datos_entidades_personas.nombre,datos_entidades_organismos.nombre) AS Nombre, arq_colegiados.Id_Tipo_Colegiado, documentos_colegiados_sociedades.Firma, ")
            strSQL.Append("arq_colegiados.Id_Entidad,documentos_colegiados_sociedades.id_colegiado_sociedad AS id_Sociedad, nif, documentos_colegiados_sociedades.id_Expediente, Tipos_Documentos_Funciones_Colegiados.Codigo, ")
            strSQL.Append("documentos_colegiados_sociedades.id_documento, Documentos_Colegiados_sociedades_Funciones.Id_Funcion, Documentos.Id_Tipo_Documento_Titulo,TIPOS_Documentos_Titulos.Ordinal_Fase, ")
            strSQL.Append("Documentos.Fecha_Visado, Tipos_Documentos_Funciones_Colegiados.Equivalencia_Nuevas_Funciones, Tipos_Documentos_Funciones_Colegiados.Equivalencia_Nuevas_Funciones,  ")
            strSQL.Append("ARQ_Estatus_Colegial.Id_Estatus_Colegial, ARQ_Estatus_Laboral.Id_Estatus_Laboral,Documentos.Titulo_complementario ")
            strSQL.Append(" FROM Documentos INNER JOIN Documentos_Colegiados ON Documentos.Id_Documento = Documentos_Colegiados.Id_Documento AND ")
            ' The join to DATOS_ENTIDADES_Entidades opened here stays pending through the status,
            ' entity and Documentos_Colegiados_Sociedades joins. It is closed by the ON clause
            ' that ties it back to Documentos_Colegiados.
            strSQL.Append(" Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente INNER JOIN DATOS_ENTIDADES_Entidades INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad ")
            strSQL.Append(" INNER JOIN ARQ_Estatus_Colegial ON ARQ_Estatus_Colegial.Id_Colegiado = ARQ_Colegiados.Id_Colegiado_Actual ")
            strSQL.Append(" INNER JOIN ARQ_Estatus_Laboral ON ARQ_Estatus_Laboral.Id_Colegiado = ARQ_Colegiados.Id_Colegiado_Actual ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            strSQL.Append(" INNER JOIN Documentos_Colegiados_Sociedades ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado ")
            ' This ON closes the join opened after Documentos_Colegiados. It matches the
            ' sociedad's document link to the member rows of the same document.
            strSQL.Append(" ON Documentos_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado_Sociedad AND ")
            strSQL.Append(" Documentos_Colegiados.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento AND Documentos_Colegiados.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente ")
            strSQL.Append(" left outer JOIN Documentos_Colegiados_Sociedades_Funciones ON Documentos_Colegiados_Sociedades.Id_Expediente = Documentos_Colegiados_sociedades_Funciones.Id_Expediente AND ")
            strSQL.Append(" Documentos_Colegiados_Sociedades.Id_Documento = Documentos_Colegiados_sociedades_Funciones.Id_Documento AND ")
            strSQL.Append(" Documentos_Colegiados_Sociedades.Id_Colegiado= Documentos_Colegiados_sociedades_Funciones.Id_Colegiado ")
            strSQL.Append(" left outer JOIN Tipos_Documentos_Funciones_Colegiados ON Documentos_Colegiados_sociedades_Funciones.Id_Funcion = Tipos_Documentos_Funciones_Colegiados.id_Funcion ")
            strSQL.Append(" INNER JOIN TIPOS_Documentos_Titulos ON Documentos.Id_Tipo_Documento_Titulo = TIPOS_Documentos_Titulos.Id_Tipo_Documento_Titulo ")

            strSQL.Append("WHERE documentos_colegiados.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            ' The status filters here apply to the member's current record, not to the sociedad's.
            strSQL.Append(" AND ARQ_Estatus_Colegial.Id_Estatus_Colegial <> 2 AND ARQ_Estatus_Laboral.Id_Estatus_Laboral in ( 1,4) AND (Documentos_Colegiados_sociedades_Funciones.Fecha_Final IS NULL) ")
            strSQL.Append(" AND Documentos.Anulado is null  ")
            strSQL.Append(" AND  documentos.id_tipo_documento_titulo = " & 219)
            dbCmdSelectColegiados = Database.Item("DBCentral").NewCommand(strSQL.ToString)

            Return dbCmdSelectColegiados
        Catch ex As Exception
            If dbCmdSelectColegiados IsNot Nothing Then
                dbCmdSelectColegiados.Dispose()
                dbCmdSelectColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            strSQL = Nothing
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Returns one row per colegiado recorded in Histo_Colegiados_Expediente for one document of
    ''' the expediente. DISTINCT collapses a colegiado's several function rows into one. The inner
    ''' join to Tipos_Documentos_Funciones_Colegiados drops history rows whose Id_Funcion has no
    ''' type row. Personas and Organismos are joined straight on ARQ_Colegiados.Id_Entidad.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosDeDocumentoYHistoricoSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbCmdSelectColegiados As IDbCommand
        Try
            strSQL = New System.Text.StringBuilder(986)

            strSQL.Append(" SELECT   distinct ARQ_Colegiados.Id_Colegiado AS Id_Colegiado_Actual, ")
            strSQL.Append(" COALESCE (DATOS_ENTIDADES_Personas.Apellido1 + ' ' + DATOS_ENTIDADES_Personas.Apellido2 + ', ' + DATOS_ENTIDADES_Personas.Nombre,  ")
            ' porcentaje and id_gestion_cobro are the constant -1, so rows from this query carry
            ' no real percentage or billing id.
            strSQL.Append(" DATOS_ENTIDADES_Organismos.Nombre) AS nombre, - 1 AS porcentaje,   ")
            strSQL.Append(" - 1 AS id_gestion_cobro, ARQ_Colegiados.Id_Entidad AS id_entidad,  Documentos.Id_Documento ")
            strSQL.Append(" FROM ARQ_Colegiados INNER JOIN ")
            strSQL.Append(" Histo_Colegiados_Expediente ON ARQ_Colegiados.Id_Colegiado = Histo_Colegiados_Expediente.Id_Colegiado INNER JOIN ")
            strSQL.Append(" Tipos_Documentos_Funciones_Colegiados ON ")
            strSQL.Append(" Histo_Colegiados_Expediente.Id_Funcion = Tipos_Documentos_Funciones_Colegiados.id_Funcion INNER JOIN ")
            strSQL.Append(" Documentos ON Histo_Colegiados_Expediente.Id_Expediente = Documentos.Id_Expediente AND ")
            strSQL.Append(" Histo_Colegiados_Expediente.Id_Documento = Documentos.Id_Documento LEFT OUTER JOIN ")
            strSQL.Append(" DATOS_ENTIDADES_Personas ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad LEFT OUTER JOIN ")
            strSQL.Append(" DATOS_ENTIDADES_Organismos ON ARQ_Colegiados.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            ' Both ids are appended as plain integers and are always applied. Unlike the OLE DB
            ' function below, a zero document id is not treated as "all documents".
            strSQL.Append("WHERE documentos.id_documento = ")
            strSQL.Append(iIdDocumento)
            strSQL.Append(" AND documentos.id_expediente = ")
            strSQL.Append(iIdExpediente)
            dbCmdSelectColegiados = Database.Item("DBCentral").NewCommand(strSQL.ToString)

            Return dbCmdSelectColegiados
        Catch ex As Exception
            If dbCmdSelectColegiados IsNot Nothing Then
                dbCmdSelectColegiados.Dispose()
                dbCmdSelectColegiados = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            strSQL = Nothing
        End Try
    End Function

#Region "Colegiados en documentos"
    ''' <summary>
    ''' Returns the (expediente, documento, colegiado) rows of Documentos_Colegiados for a set of
    ''' documents. The colegiado filter is optional.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosEnDocumentos(ByVal sFiltroDocumentos As String, ByVal iIdColegiado As Integer) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbOleDbCmdSelect As IDbCommand

        Try
            strSQL = New System.Text.StringBuilder(122)

            ' Recuperamos los Documentos en los que está el Colegiado
            strSQL.Append(" SELECT id_expediente, id_documento, id_colegiado ")
            strSQL.Append(" FROM documentos_colegiados ")
            ' Filtro de documentos
            strSQL.Append("WHERE convert(varchar,id_expediente)+','+convert(varchar,id_documento) in (" & sFiltroDocumentos & ") ")
            ' Filtro de colegiados
            If iIdColegiado > 0 Then
                strSQL.Append("AND id_colegiado=" & iIdColegiado.ToString)
            End If
            dbOleDbCmdSelect = Database.Item("DBCentral").NewCommand(strSQL.ToString)

            Return dbOleDbCmdSelect
        Catch ex As Exception
            If dbOleDbCmdSelect IsNot Nothing Then
                dbOleDbCmdSelect.Dispose()
                dbOleDbCmdSelect = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same lookup over Documentos_Colegiados_Sociedades, which yields the documents where the
    ''' colegiado appears as a sociedad member. Here the colegiado filter is always applied, so a
    ''' zero or negative id is compared as given rather than skipped.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosDeSociedadesEnDocumentos(ByVal sFiltroDocumentos As String, ByVal iIdColegiado As Integer) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbOleDbCmdSelect As IDbCommand

        Try
            strSQL = New System.Text.StringBuilder(122)

            ' Recuperamos los Documentos en los que está el Colegiado
            strSQL.Append(" SELECT id_expediente, id_documento, id_colegiado ")
            strSQL.Append(" FROM Documentos_Colegiados_Sociedades")
            ' Filtro de colegiados
            ' Filtro de documentos
            strSQL.Append(" WHERE id_colegiado=" & iIdColegiado.ToString & " And convert(varchar,id_expediente)+','+convert(varchar,id_documento) in (" & sFiltroDocumentos & ")")

            dbOleDbCmdSelect = Database.Item("DBCentral").NewCommand(strSQL.ToString)

            Return dbOleDbCmdSelect
        Catch ex As Exception
            If dbOleDbCmdSelect IsNot Nothing Then
                dbOleDbCmdSelect.Dispose()
                dbOleDbCmdSelect = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            strSQL = Nothing
        End Try
    End Function
#End Region

#End Region

#Region "Profesionales en documentos"
    ''' <summary>
    ''' Returns the distinct Id_Objeto_Unico_Workflow values of documents that carry at least one of
    ''' the listed colegiados, either directly or through a sociedad link. Both filters are
    ''' comma-separated lists inserted verbatim into IN (...), so each must contain at least one
    ''' item.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosDeIdWorkflowConColegiados(ByVal sFiltroDocumentosIdWorkflow As String, ByVal sFiltroColegiados As String) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbOleDbCmdSelect As IDbCommand

        Try
            strSQL = New System.Text.StringBuilder(122)

            strSQL.Append(" SELECT distinct Id_Objeto_Unico_Workflow as Id_Objeto_Unico_Workflow")
            strSQL.Append(" FROM  Documentos INNER JOIN Documentos_Colegiados ")
            strSQL.Append(" ON (Documentos_Colegiados.Id_Expediente=Documentos.Id_Expediente ")
            strSQL.Append(" AND Documentos_Colegiados.Id_documento=Documentos.Id_documento) ")
            ' Filtro de Id_Objetos_unicos_del_workflow
            strSQL.Append(" WHERE id_objeto_unico_workflow in (" & sFiltroDocumentosIdWorkflow & ")")
            ' Filtro de Colegiados
            strSQL.Append(" AND id_colegiado in (" & sFiltroColegiados & ")")

            ' UNION merges the two branches and removes duplicates, so each workflow id is
            ' returned once even when it matches in both branches.
            strSQL.Append(" union ")
            strSQL.Append(" SELECT distinct Id_Objeto_Unico_Workflow as Id_Objeto_Unico_Workflow")
            strSQL.Append(" FROM  Documentos INNER JOIN Documentos_Colegiados_sociedades ")
            strSQL.Append(" ON (Documentos_Colegiados_sociedades.Id_Expediente=Documentos.Id_Expediente ")
            strSQL.Append(" AND Documentos_Colegiados_sociedades.Id_documento=Documentos.Id_documento) ")
            ' Filtro de Id_Objetos_unicos_del_workflow
            strSQL.Append(" WHERE id_objeto_unico_workflow in (" & sFiltroDocumentosIdWorkflow & ")")
            ' Filtro de Colegiados
            strSQL.Append(" AND id_colegiado in (" & sFiltroColegiados & ")")
            ' This firma condition belongs only to the sociedad branch. Direct links in the first
            ' branch match whatever their Firma value.
            strSQL.Append(" AND firma=1 ")

            dbOleDbCmdSelect = Database.Item("DBCentral").NewCommand(strSQL.ToString)

            Return dbOleDbCmdSelect
        Catch ex As Exception
            If dbOleDbCmdSelect IsNot Nothing Then
                dbOleDbCmdSelect.Dispose()
                dbOleDbCmdSelect = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            strSQL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct workflow object ids of documents that carry any of the listed
    ''' profesionales through Documentos_profesionales. The workflow list must not be empty.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosDeIdWorkflowConProfesionales(ByVal sFiltroDocumentosIdWorkflow As String, ByVal sFiltroProfesionales As String) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbOleDbCmdSelect As IDbCommand

        Try
            strSQL = New System.Text.StringBuilder(122)

            strSQL.Append(" SELECT distinct Id_Objeto_Unico_Workflow as Id_Objeto_Unico_Workflow ")
            strSQL.Append(" FROM  Documentos INNER JOIN Documentos_profesionales ")
            strSQL.Append(" ON (Documentos_profesionales.Id_Expediente=Documentos.Id_Expediente ")
            strSQL.Append(" AND Documentos_profesionales.Id_documento=Documentos.Id_documento) ")
            ' Filtro de Id_Objetos_unicos_del_workflow
            strSQL.Append(" WHERE id_objeto_unico_workflow in (" & sFiltroDocumentosIdWorkflow & ")")
            ' Filtro de Profesionales
            If sFiltroProfesionales <> "" Then
                strSQL.Append(" AND id_profesional in (" & sFiltroProfesionales & ")")
            Else
                strSQL.Append(" AND id_profesional=-1")
            End If
            dbOleDbCmdSelect = Database.Item("DBCentral").NewCommand(strSQL.ToString)

            Return dbOleDbCmdSelect
        Catch ex As Exception
            If dbOleDbCmdSelect IsNot Nothing Then
                dbOleDbCmdSelect.Dispose()
                dbOleDbCmdSelect = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            strSQL = Nothing
        End Try
    End Function
#End Region

#Region "Colegiados y sociedades de documento"
    ''' <summary>
    ''' Lists the colegiados of an expediente, or of one document when iidDocumento is non-zero,
    ''' together with the sociedad members on the same documents. It uses the iif/isnull/CSTR
    ''' functions of an OLE DB dialect, and Nombre is built name-first. Funciones, Funcion and
    ''' id_funcion are placeholder columns ('' and -1). In member rows porcentaje is 0,
    ''' id_gestion_cobro is null and id_tipo_colegiado is -1.
    ''' </summary>
    Friend Function dbCmdSelectColegiadosSociedadesDeDocumentoOleDB(ByVal iIdExpediente As Integer, ByVal iidDocumento As Integer, ByVal iIdColegiado As Integer) As IDbCommand
        Dim strSQL As System.Text.StringBuilder
        Dim dbOleDbCmdSelect As IDbCommand

        Try
            strSQL = New System.Text.StringBuilder(2819)

            strSQL.Append("SELECT arq_colegiados.id_colegiado AS id_colegiado_actual  ")
            ' When the entity has no Organismos name, the person's "nombre apellido1 apellido2" is
            ' used. Otherwise the Organismos name is used.
            strSQL.Append(", iif ( isnull(datos_entidades_organismos.nombre),datos_entidades_personas.nombre + ' '+datos_entidades_personas.apellido1 + ' ' + datos_entidades_personas.apellido2 ")
            strSQL.Append(" , datos_entidades_organismos.nombre ")
            strSQL.Append(") AS nombre , ")
            strSQL.Append("  '' as Funciones , documentos_colegiados.porcentaje , documentos_colegiados.Firma,")
            strSQL.Append(" '' as Funcion, documentos_colegiados.id_gestion_cobro, arq_colegiados.Id_Entidad as id_entidad,0 as id_Sociedad,arq_colegiados.id_Tipo_colegiado, -1 as id_funcion, nif,documentos_colegiados.id_expediente, documentos_colegiados.id_documento ")
            strSQL.Append(" FROM ((DATOS_ENTIDADES_Entidades INNER JOIN (Documentos INNER JOIN (ARQ_Colegiados INNER JOIN Documentos_Colegiados ")
            strSQL.Append(" ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            strSQL.Append(" ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ")
            strSQL.Append(" ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad ")
            strSQL.Append("WHERE documentos.id_expediente = ")
            strSQL.Append(iIdExpediente)
            ' Only zero skips the document filter. Any other value, including a negative one,
            ' restricts the result to that document.
            If iidDocumento <> 0 Then
                strSQL.Append(" AND documentos.id_documento = ")
                strSQL.Append(iidDocumento)
            End If
            ' A positive id adds a ? marker to this branch, and the same happens in the second
            ' branch. The parameters added after NewCommand must match these markers one for one.
            If iIdColegiado > 0 Then
                strSQL.Append(" AND documentos_colegiados.id_colegiado = ?")
            End If

            strSQL.Append(" UNION ")
            strSQL.Append("SELECT documentos_colegiados_sociedades.id_colegiado  ")
            ' Member rows are labelled "SOC. " plus the sociedad id and the member's name. For
            ' example, a member of sociedad 57 reads "SOC. 57 " followed by that name.
            strSQL.Append(", 'SOC. '+CSTR ( documentos_colegiados_sociedades.id_colegiado_sociedad ")
            strSQL.Append(")+' ' +iif ( isnull(datos_entidades_organismos.nombre), DATOS_ENTIDADES_PERSONAS.NOMBRE+ ' '+ DATOS_ENTIDADES_PERSONAS.APELLIDO1+' '+datos_entidades_personas.apellido2 ")
            strSQL.Append(" , datos_entidades_organismos.nombre ")
            strSQL.Append(") , '' as Funciones , 0  , documentos_colegiados_sociedades.Firma  , '' as funcion ,null")
            strSQL.Append(", arq_colegiados.id_entidad,documentos_colegiados_sociedades.id_colegiado_sociedad as id_sociedad, -1 as id_tipo_colegiado,-1 as id_funcion,  nif,documentos_colegiados_sociedades.id_expediente, documentos_colegiados_sociedades.id_documento ")
            strSQL.Append(" FROM (Documentos INNER JOIN Documentos_Colegiados ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND ")
            strSQL.Append(" (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) INNER JOIN ((((DATOS_ENTIDADES_Entidades INNER JOIN ARQ_Colegiados ON DATOS_ENTIDADES_Entidades.Id_Entidad = ARQ_Colegiados.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Organismos ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Organismos.Id_Entidad) ")
            strSQL.Append(" LEFT JOIN DATOS_ENTIDADES_Personas ON DATOS_ENTIDADES_Entidades.Id_Entidad = DATOS_ENTIDADES_Personas.Id_Entidad) ")
            strSQL.Append(" INNER JOIN Documentos_Colegiados_Sociedades ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado) ")
            strSQL.Append(" ON (Documentos_Colegiados.Id_Colegiado = Documentos_Colegiados_Sociedades.Id_Colegiado_Sociedad) AND ")
            strSQL.Append(" (Documentos_Colegiados.Id_Documento = Documentos_Colegiados_Sociedades.Id_Documento) AND (Documentos_Colegiados.Id_Expediente = Documentos_Colegiados_Sociedades.Id_Expediente) ")
            strSQL.Append("WHERE Documentos_Colegiados.id_expediente = ")
            strSQL.Append(iIdExpediente)
            If iidDocumento <> 0 Then
                strSQL.Append(" AND Documentos_Colegiados.id_documento = ")
                strSQL.Append(iidDocumento)
            End If
            If iIdColegiado > 0 Then
                ' In this branch Documentos_Colegiados.id_colegiado is the sociedad's id. A given
                ' iIdColegiado therefore returns the members of that sociedad, not sociedades
                ' where it is a member.
                strSQL.Append(" AND Documentos_Colegiados.id_colegiado = ?")
            End If
            ' The ORDER BY applies to the whole UNION and uses the first branch's column names.
            ' Direct rows, whose id_sociedad is 0, sort ahead of member rows with positive
            ' sociedad ids, and each sociedad's members stay together.
            strSQL.Append(" order by id_sociedad,id_colegiado_actual,id_funcion ")

            dbOleDbCmdSelect = Database.Item("DBCentral").NewCommand(strSQL.ToString)
            ' The member id of each branch's ?, in their order
            If iIdColegiado > 0 Then
                ' The two parameters carry the same value and are added in the order the ? markers
                ' appear. The first is for the direct branch and the second for the sociedad
                ' branch.
                For Each sNombre As String In New String() {"@id_colegiado_1", "@id_colegiado_2"}
                    Dim oParam As IDbDataParameter = dbOleDbCmdSelect.CreateParameter()
                    oParam.ParameterName = sNombre
                    oParam.Value = iIdColegiado
                    dbOleDbCmdSelect.Parameters.Add(oParam)
                Next
            End If

            Return dbOleDbCmdSelect
        Catch ex As Exception
            If dbOleDbCmdSelect IsNot Nothing Then
                dbOleDbCmdSelect.Dispose()
                dbOleDbCmdSelect = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            strSQL = Nothing
        End Try
    End Function
#End Region
End Module
