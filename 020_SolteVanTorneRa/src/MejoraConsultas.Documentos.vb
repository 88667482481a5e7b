' Builds the SELECT commands that read document-related rows from the DBCentral database: each
' function assembles SQL text in a StringBuilder and returns an unexecuted IDbCommand. Every query
' ties its target table to documentos through documentos_colegiados (alias dc) and to the
' Actualizaciones tables. It then ANDs the caller's sWhere with fixed filters: enviocompleto = 1,
' in all but one Esperando_Importacion = 0, and a modification date newer than the recorded last
' update, no recorded update, or a negative id. An empty sWhere gives WHERE 1 = 0, meaning the
' right columns and no rows. Failures are logged through LogServer and rethrown as
' LogSavedException.
Imports Generic.Databases
Imports Generic.Log
Imports Generic.Log.Server

Partial Module MejoraConsultas

    ''' <summary>
    ''' Selects the document incidents changed since the document's last recorded update. An inner
    ''' DISTINCT subquery finds the key and audit columns of each qualifying incident, and an outer
    ''' join back to Incidencias_Documentos then adds Texto, so Texto never takes part in the
    ''' DISTINCT. sWhere is pasted verbatim inside parentheses, so it must be a valid condition over
    ''' the joined tables; a Nothing sWhere fails on Length and ends as a LogSavedException.
    ''' </summary>
    Public Function m_dbCmdSelectIncidenciasDocumentos(ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As New System.Text.StringBuilder
        ' The name is fixed, so its upper-case form is INCIDENCIAS_DOCUMENTOS and the test against
        ' DOCUMENTOS below always takes the Else branch, joining documentos to dc first.
        Dim sTableName As String = "Incidencias_Documentos"
        Try
            oSB.Append(" Select I.*, Incidencias_documentos.Texto  FROM ( ")
            oSB.Append("SELECT distinct  Incidencias_DOCUMENTOS.id_expediente, Incidencias_DOCUMENTOS.id_documento, Incidencias_DOCUMENTOS.num_incidencia, Incidencias_DOCUMENTOS.id_incidencia, Incidencias_DOCUMENTOS.fecha_alta")
            oSB.Append(", Incidencias_DOCUMENTOS.fecha_baja, Incidencias_DOCUMENTOS.ultima_modificacion_fecha, Incidencias_DOCUMENTOS.ultima_modificacion_usuario")
            ' Each opening parenthesis here is closed by one of the later ") INNER JOIN" pieces;
            ' adding or removing a join means keeping those counts equal, or the SQL will not
            ' parse.
            oSB.Append(" FROM  (( ")
            If sTableName.ToUpper = "DOCUMENTOS" Then
                oSB.Append(" documentos_colegiados dc ")
            Else
                oSB.Append(" (documentos ")
                oSB.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento) ")
            End If
            ' The incidents table is matched to dc on both expediente and document, so only
            ' incidents of documents that have a documentos_colegiados row remain.
            oSB.Append(" INNER JOIN ")
            oSB.Append(sTableName)
            oSB.Append(" ON dc.id_expediente ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_expediente ")
            oSB.Append(" AND dc.id_documento ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_documento ")
            oSB.Append(") INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSB.Append(") INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_documentos.id_expediente AND ")
            oSB.Append("   documentos.id_documento = Actualizaciones_documentos.id_documento ")
            ' The extra conditions keep completed sends whose expediente is not waiting for import
            ' and whose incident changed after the document's fecha_ultima_actualizacion; a null
            ' date there lets every incident of that document through.
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oSB.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                oSB.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null )")
            Else
                ' Without a caller condition the query still runs and returns the expected columns
                ' but no rows, rather than the whole table.
                oSB.Append(" WHERE 1 = 0")
            End If
            ' Joining back on expediente, document and Num_Incidencia gives each distinct inner
            ' row its Texto.
            oSB.Append(" ) I INNER JOIN Incidencias_Documentos ON i.id_expediente = Incidencias_DOCUMENTOS.id_expediente AND ")
            oSB.Append(" i.id_documento = Incidencias_DOCUMENTOS.id_documento And I.Num_Incidencia = Incidencias_DOCUMENTOS.Num_Incidencia ")
            ' The command is only created, not executed; the returned IDbCommand goes to the
            ' caller, which has to run and dispose it.
            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            ' The error is written to the server log before the rethrow, matching the pattern
            ' where a caught LogSavedException is passed on without being logged again.
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Selects rows of sTableName for expedientes changed since the expediente's last recorded
    ''' update. Unlike the document-level queries, sTableName is joined to dc on id_expediente alone
    ''' and compared with Actualizaciones_Expedientes, so the table needs id_expediente and
    ''' Ultima_modificacion_fecha but not id_documento.
    ''' </summary>
    Public Function m_dbCmdSelectDatosExpedientes(ByVal sTableName As String, ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As New System.Text.StringBuilder
        Try
            oSB.Append("SELECT ")
            ' Joining on expediente alone repeats a row once per documentos_colegiados row of its
            ' expediente, and DISTINCT folds those repeats; Incidencias_Documentos is read without
            ' DISTINCT, so its rows can appear several times.
            If sTableName.ToUpper <> "INCIDENCIAS_DOCUMENTOS" Then
                oSB.Append(" DISTINCT ")
            End If
            ' With sTableName = "Expedientes" the text becomes SELECT DISTINCT Expedientes.* FROM
            ' ( (documentos INNER JOIN documentos_colegiados dc ON ...) INNER JOIN Expedientes ON
            ' dc.id_expediente = Expedientes.id_expediente ) INNER JOIN
            ' Actualizaciones_Expedientes ON ...
            oSB.Append(sTableName)
            oSB.Append(".* ")
            oSB.Append("FROM ( ")
            ' For Documentos the table itself supplies the documentos name used later, so only dc
            ' is placed before it; any other table gets documentos joined to dc first.
            If sTableName.ToUpper = "DOCUMENTOS" Then
                oSB.Append(" documentos_colegiados dc ")
            Else
                oSB.Append(" (documentos ")
                oSB.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento) ")
            End If
            oSB.Append(" INNER JOIN ")
            oSB.Append(sTableName)
            oSB.Append(" ON dc.id_expediente ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_expediente ")
            oSB.Append(") INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oSB.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' A negative id_expediente passes whatever the dates say, as does an expediente
                ' with no recorded update date.
                oSB.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null OR " + sTableName + ".id_expediente<0 )")

            Else
                oSB.Append(" WHERE 1 = 0")
            End If

            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Selects economic concepts, or rows of another table, attached to documents through
    ''' Conceptos_Economicos_Visado. The ON clause names conceptos_Economicos_Visado in both
    ''' branches, so when sTableName is not conceptos_economicos it has to be that visado table for
    ''' the name to resolve; the WHERE also needs ultima_modificacion_fecha and id_Concepto on
    ''' sTableName.
    ''' </summary>
    Public Function m_dbCmdSelectDocumentosConceptosEconomicos(ByVal sTableName As String, ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As New System.Text.StringBuilder
        Try
            oSB.Append("SELECT ")
            oSB.Append(" DISTINCT ")
            ' For conceptos_economicos the fourteen columns are listed one by one instead of using
            ' .*; a column added to that table is not returned until it is named here.
            If sTableName.ToLower = "conceptos_economicos" Then
                oSB.Append("conceptos_economicos.id_Concepto,conceptos_economicos.id_delegacion,conceptos_economicos.Id_Tipo_Concepto,conceptos_economicos.Id_Entidad_Emisora,conceptos_economicos.Id_Entidad_Destino,conceptos_economicos.Descripcion,conceptos_economicos.Importe,conceptos_economicos.Importe_IRPF,conceptos_economicos.Iva, conceptos_economicos.Estatus_Concepto, conceptos_economicos.Fecha, conceptos_economicos.Id_Concepto_Relacionado, conceptos_economicos.Ultima_Modificacion_Fecha, conceptos_economicos.Ultima_Modificacion_Usuario ")
            Else
                oSB.Append(sTableName)
                oSB.Append(".* ")
            End If
            ' The three openers close in turn after Actualizaciones_Expedientes, after dc and
            ' after the concept join, just before Actualizaciones_Documentos.
            oSB.Append("FROM (((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente) ")
            oSB.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento)   ")
            oSB.Append(" INNER JOIN ")
            ' This test is in upper case and the one above in lower case; both ignore casing, so
            ' any spelling of conceptos_economicos takes the matching branch in both places.
            If sTableName.ToUpper = "CONCEPTOS_ECONOMICOS" Then
                ' A concept reaches a document only through its visado row, which carries the
                ' expediente and document keys matched to dc below.
                oSB.Append("( CONCEPTOS_ECONOMICOS INNER JOIN CONCEPTOS_ECONOMICOS_VISADO ON CONCEPTOS_ECONOMICOS.id_Concepto = CONCEPTOS_ECONOMICOS_VISADO.id_Concepto )")
            Else
                oSB.Append(sTableName)
            End If
            oSB.Append(" ON dc.id_expediente ")
            oSB.Append("= ")
            oSB.Append("conceptos_Economicos_Visado.id_expediente ")
            oSB.Append(" AND dc.id_documento ")
            oSB.Append("= ")
            oSB.Append("conceptos_Economicos_Visado.id_documento ")

            oSB.Append(") INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_documentos.id_expediente AND ")
            oSB.Append("   documentos.id_documento = Actualizaciones_documentos.id_documento ")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' Concepts changed after the document's last update, concepts of documents never
                ' updated, and negative id_Concepto values are all selected.
                oSB.Append(" AND ( " + sTableName + ".ultima_modificacion_fecha > Actualizaciones_documentos.fecha_ultima_actualizacion  OR Actualizaciones_documentos.fecha_ultima_actualizacion is null  OR " + sTableName + ".id_Concepto<0)")
            Else
                oSB.Append(" WHERE 1 = 0")
            End If

            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Selects minutas linked to documents through their concept and that concept's visado row. The
    ''' FROM always joins MINUTAS, CONCEPTOS_ECONOMICOS and CONCEPTOS_ECONOMICOS_VISADO whatever
    ''' sTableName is, so sTableName only chooses whose columns are returned and dated; it must be
    ''' one of those joined tables with ultima_modificacion_fecha and id_minuta columns.
    ''' </summary>
    Public Function m_dbCmdSelectDocumentosMinutas(ByVal sTableName As String, ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As New System.Text.StringBuilder
        Try
            oSB.Append("SELECT ")
            oSB.Append(" DISTINCT ")
            oSB.Append(sTableName)
            oSB.Append(".* ")
            oSB.Append("FROM (((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente) ")
            oSB.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento)   ")
            oSB.Append(" INNER JOIN ")
            ' A minuta reaches the document keys in two steps: its id_concepto to
            ' Conceptos_economicos, then that concept's visado row, whose id_expediente and
            ' id_documento are matched to dc.
            oSB.Append("( (MINUTAS INNER JOIN CONCEPTOS_ECONOMICOS ON Minutas.id_concepto = Conceptos_economicos.id_concepto) INNER JOIN CONCEPTOS_ECONOMICOS_VISADO ON CONCEPTOS_ECONOMICOS.id_Concepto = CONCEPTOS_ECONOMICOS_VISADO.id_Concepto )")
            oSB.Append(" ON dc.id_expediente ")
            oSB.Append("= ")
            oSB.Append("conceptos_Economicos_Visado.id_expediente ")
            oSB.Append(" AND dc.id_documento ")
            oSB.Append("= ")
            oSB.Append("conceptos_Economicos_Visado.id_documento ")

            oSB.Append(") INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_documentos.id_expediente AND ")
            oSB.Append("   documentos.id_documento = Actualizaciones_documentos.id_documento ")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' A minuta dated after the document's last update, under a document never updated,
                ' or with a negative id_minuta is selected.
                oSB.Append(" AND ( " + sTableName + ".ultima_modificacion_fecha > Actualizaciones_documentos.fecha_ultima_actualizacion  OR Actualizaciones_documentos.fecha_ultima_actualizacion is null OR " + sTableName + ".id_minuta<0 )")
            Else
                oSB.Append(" WHERE 1 = 0")
            End If

            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Selects the documentos_colegiados_sociedades rows of completed documents changed since the
    ''' document's last update. It is the one function here that does not join
    ''' Actualizaciones_Expedientes, so no Esperando_Importacion filter applies and sWhere cannot
    ''' refer to that table.
    ''' </summary>
    Public Function m_dbCmdSelectDocumentosColegiadosSociedades(ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Try
            ' The 549 is only an initial capacity; the builder grows when the text is longer, so
            ' editing the SQL needs no change to it.
            oSB = New System.Text.StringBuilder(549)
            oSB.Append("SELECT DISTINCT documentos_colegiados_sociedades.*  ")
            oSB.Append("FROM ( ( documentos ")
            oSB.Append("INNER JOIN actualizaciones_documentos ON documentos.id_expediente = ")
            oSB.Append("actualizaciones_documentos.id_expediente " & _
                  " AND documentos.id_documento =actualizaciones_documentos.id_documento ) ")
            ' Sociedad rows are matched through dc rather than documentos, so they only appear for
            ' documents that also have a documentos_colegiados row.
            oSB.Append("INNER JOIN documentos_colegiados AS dc ON ( documentos.id_documento ")
            oSB.Append("= dc.id_documento ) AND ( documentos.id_expediente = dc.id_expediente ")
            oSB.Append(") ) ")
            oSB.Append("INNER JOIN documentos_colegiados_sociedades ON ( dc.id_documento = ")
            oSB.Append("DOCUMENTOS_COLEGIADOS_SOCIEDADES.ID_DOCUMENTO ) AND ( dc.id_expediente ")
            oSB.Append("= documentos_colegiados_sociedades.id_expediente ) ")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                ' Negative id_expediente rows pass regardless of the dates.
                oSB.Append(" AND (Documentos_Colegiados_Sociedades.Ultima_modificacion_fecha > Actualizaciones_documentos.fecha_ultima_actualizacion OR Actualizaciones_documentos.fecha_ultima_actualizacion is null OR Documentos_Colegiados_Sociedades.id_expediente<0)")
            Else
                oSB.Append(" WHERE 1 = 0")
            End If
            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Selects rows of sTableName for documents changed since their last update, sorted by
    ''' Id_Estructura from highest to lowest. The ORDER BY names Estructura_Documental whatever
    ''' sTableName is, so Estructura_Documental has to be the joined table for it to resolve; the
    ''' WHERE also needs id_expediente, id_documento, Ultima_modificacion_fecha and id_estructura on
    ''' that table.
    ''' </summary>
    Function m_dbCmdSelectDocumentosEstructuraDocumental(ByVal sTableName As String, ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Try
            oSB = New System.Text.StringBuilder
            oSB.Append("SELECT DISTINCT ")
            oSB.Append(sTableName)
            oSB.Append(".* ")
            oSB.Append("FROM  (( ")
            oSB.Append(" (documentos ")
            oSB.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento) ")
            oSB.Append(" INNER JOIN ")
            oSB.Append(sTableName)
            oSB.Append(" ON dc.id_expediente ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_expediente ")
            oSB.Append(" AND dc.id_documento ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_documento ")
            oSB.Append(") INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSB.Append(") INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_documentos.id_expediente AND ")
            oSB.Append("   documentos.id_documento = Actualizaciones_documentos.id_documento ")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oSB.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                oSB.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null OR " + sTableName + ".id_estructura<0 )")
            Else
                oSB.Append(" WHERE 1 = 0")
            End If

            ' The sort is appended even when sWhere is empty; WHERE 1 = 0 followed by ORDER BY is
            ' still valid and returns no rows.
            oSB.Append(" ORDER BY Estructura_Documental.Id_Estructura DESC ")
            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Selects every column of sTableName plus id_colegiado for observations of changed documents,
    ''' without DISTINCT, so each join match gives its own row. id_colegiado is unqualified, so
    ''' exactly one joined table may have a column of that name, or the database rejects the query.
    ''' </summary>
    Function m_dbCmdSelectDocumentosEstructuraDocumentalObservaciones(ByVal sTableName As String, ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Try
            oSB = New System.Text.StringBuilder
            oSB.Append("SELECT ")
            oSB.Append(sTableName)
            oSB.Append(".*,id_colegiado ")
            oSB.Append("FROM  (( ")
            oSB.Append(" (documentos ")
            oSB.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento) ")
            oSB.Append(" INNER JOIN ")
            oSB.Append(sTableName)
            oSB.Append(" ON dc.id_expediente ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_expediente ")
            oSB.Append(" AND dc.id_documento ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_documento ")
            oSB.Append(") INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSB.Append(") INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_documentos.id_expediente AND ")
            oSB.Append("   documentos.id_documento = Actualizaciones_documentos.id_documento ")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oSB.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' Any of the three ids being negative selects the row regardless of dates;
                ' freshness is judged against the document's update date, not the expediente's.
                oSB.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null OR " + sTableName + ".id_expediente<0  OR " + sTableName + ".id_estructura<0 OR " + sTableName + ".id_observacion<0 )")
            Else
                oSB.Append(" WHERE 1 = 0")
            End If

            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' General selector for tables keyed by expediente and document: it returns sTableName rows of
    ''' completed documents changed since the document's last recorded update. sTableName is joined
    ''' to dc on both id_expediente and id_documento, so the table needs both columns. Documentos
    ''' and Expedientes get fixed column lists, every other table gets .*, and only
    ''' Estructura_Documental gets a sort.
    ''' </summary>
    Function m_dbCmdSelectDocumentosExpedientes(ByVal sTableName As String, ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Try
            oSB = New System.Text.StringBuilder
            oSB.Append("SELECT ")
            ' Incidencias_Documentos is returned without DISTINCT; every other table has its
            ' duplicate rows folded.
            If sTableName.ToUpper <> "INCIDENCIAS_DOCUMENTOS" Then
                oSB.Append(" DISTINCT ")
            End If
            ' The fixed lists return only the named columns; id_tipo_rama at the end of the
            ' Documentos list is unqualified, so it has to exist in just one joined table.
            If sTableName.ToUpper = "DOCUMENTOS" Then
                oSB.Append(" documentos.Id_Expediente, documentos.Id_Documento, documentos.Id_Carpeta, documentos.Id_Tratamiento_Formato, documentos.Id_Tipo_Documento_Titulo, documentos.Id_Tipo_Trabajo, documentos.EnvioCompleto, documentos.Id_Visado_Tramite, documentos.Fecha_Entrada, documentos.Fecha_Visado, documentos.Titulo, documentos.Titulo_Complementario, documentos.Numero_Viviendas_Afectadas,  documentos.Id_Delegacion_Tramite, documentos.Id_Delegacion_Economica, documentos.Id_Objeto_Unico_WorkFlow, documentos.Id_Objeto_Unico_Avisable, documentos.Id_Elemento_Firmado, documentos.Ultima_Modificacion_Fecha, documentos.Ultima_Modificacion_Usuario, documentos.envio_administracion, id_tipo_rama ")
            ElseIf sTableName.ToUpper = "EXPEDIENTES" Then
                oSB.Append(" expedientes.Id_Expediente, expedientes.Expediente_Codigo, expedientes.Expediente_Codigo_Estudio, expedientes.Id_Clase_Encargo, expedientes.Id_Trabajo, expedientes.Id_Estatus, expedientes.Fecha_Entrada, expedientes.Fecha_Cierre, expedientes.CondConvenidas, expedientes.Titulo, expedientes.Id_Tipo_Encargante, expedientes.Id_Objeto_Unico_Avisable, expedientes.Id_Delegacion_Almacen, expedientes.Antecedente, expedientes.Ultima_Modificacion_Fecha, expedientes.Ultima_Modificacion_Usuario ")
            Else
                oSB.Append(sTableName)
                oSB.Append(".* ")
            End If
            oSB.Append("FROM  (( ")
            ' When reading Documentos, that table enters through the join below, so dc stands
            ' alone here; for other tables documentos is joined to dc first, so the later
            ' documentos references resolve.
            If sTableName.ToUpper = "DOCUMENTOS" Then
                oSB.Append(" documentos_colegiados dc ")
            Else
                oSB.Append(" (documentos ")
                oSB.Append("INNER JOIN documentos_colegiados dc ON documentos.id_expediente = dc.id_expediente and documentos.id_documento = dc.id_documento) ")
            End If
            ' For sTableName = "Estructura_Documental" this yields INNER JOIN
            ' Estructura_Documental ON dc.id_expediente = Estructura_Documental.id_expediente AND
            ' dc.id_documento = Estructura_Documental.id_documento, and the ORDER BY below is then
            ' appended.
            oSB.Append(" INNER JOIN ")
            oSB.Append(sTableName)
            oSB.Append(" ON dc.id_expediente ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_expediente ")
            oSB.Append(" AND dc.id_documento ")
            oSB.Append("= ")
            oSB.Append(sTableName)
            oSB.Append(".id_documento ")
            oSB.Append(") INNER JOIN Actualizaciones_Expedientes ON documentos.id_expediente = Actualizaciones_Expedientes.id_expediente ")
            oSB.Append(") INNER JOIN Actualizaciones_Documentos ON documentos.id_expediente = Actualizaciones_documentos.id_expediente AND ")
            oSB.Append("   documentos.id_documento = Actualizaciones_documentos.id_documento ")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oSB.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                oSB.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null OR " + sTableName + ".id_expediente<0 )")
            Else
                oSB.Append(" WHERE 1 = 0")
            End If

            ' The comparison is in upper case, so any casing of Estructura_Documental gets the
            ' same descending Id_Estructura order as m_dbCmdSelectDocumentosEstructuraDocumental.
            If sTableName.ToUpper.Equals("ESTRUCTURA_DOCUMENTAL") = True Then
                oSB.Append(" ORDER BY Estructura_Documental.Id_Estructura DESC ")
            End If
            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Builds a per-document summary for a send: a combined code, dates, titles, workflow id, the
    ''' count of incidents without a Fecha_Baja and a technical state. sTableName appears only in
    ''' the WHERE date check, so it must name a table in the FROM that has Ultima_modificacion_fecha
    ''' and id_expediente, such as Documentos or Expedientes.
    ''' </summary>
    Function m_dbCmdSelectDocumentosIncluidosEnEnvio(ByVal sTableName As String, ByVal sWhere As String) As IDbCommand
        Dim cmd As IDbCommand
        Dim oSB As System.Text.StringBuilder
        Try
            oSB = New System.Text.StringBuilder
            oSB.Append("SELECT ")
            ' Documento_Codigo joins the expediente code, a comma and the document number turned
            ' into text by CStr; for example, code A12 and document 7 give A12,7.
            oSB.Append(" Expediente_Codigo+','+CStr(Documentos.Id_Documento) AS Documento_Codigo, documentos.Fecha_Entrada, documentos.Fecha_Visado, documentos.Titulo, Expedientes.Titulo as Titulo_Expediente, ")
            oSB.Append(" Id_Objeto_unico_workflow, enviocompleto, ")
            ' Incidencias counts this document's incident rows still without a Fecha_Baja; a
            ' document with none gets 0.
            oSB.Append(" (SELECT count ( num_incidencia ) as NumIncidenciasAbiertas FROM incidencias_documentos  ")
            oSB.Append(" WHERE documentos.id_expediente = incidencias_documentos.id_Expediente AND documentos.id_documento = incidencias_documentos.id_documento ")
            oSB.Append(" AND Fecha_Baja is null ) As Incidencias,")
            ' EstadoTecnico is the highest id among the document's workflow states that equal one
            ' of the two EstadosWorkflow constants and still have no fecha_final; with no such
            ' state, MAX gives NULL. The constants are concatenated into the text, so their string
            ' form must be a value the SQL accepts.
            oSB.Append(" (SELECT max(id_Estado_documento) FROM estados_documentos " & _
                       " WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow " & _
                       "AND estados_documentos.id_estado_documento in (" & SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.PendienteModificacionTecnica & "," & _
                       SolteVan.ComponentesDeServidor.RegistroDocumental.Constantes.EstadosWorkflow.AprobadoTecnico & "  )  AND estados_documentos.fecha_final IS NULL) AS EstadoTecnico ")
            oSB.Append("FROM   ")
            ' Expedientes is joined outside the parentheses on its id, so a document appears only
            ' when its expediente row exists; with no DISTINCT, a document with several
            ' documentos_colegiados rows can appear more than once.
            oSB.Append(" Expedientes INNER JOIN (((Documentos INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) ")
            oSB.Append(" INNER JOIN Actualizaciones_Documentos ON (Documentos.Id_Expediente = Actualizaciones_Documentos.Id_Expediente) ")
            oSB.Append(" AND (Documentos.Id_Documento = Actualizaciones_Documentos.Id_documento)) INNER JOIN documentos_colegiados AS dc ")
            oSB.Append(" ON (Documentos.Id_Documento = dc.Id_Documento) AND (Documentos.Id_Expediente = dc.Id_Expediente)) ON Expedientes.Id_Expediente = Documentos.Id_Expediente ")
            If sWhere.Length > 0 Then
                oSB.Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1  ")
                oSB.Append(" AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                ' The date check uses the document's update date even when sTableName is
                ' Expedientes.
                oSB.Append(" AND (" & sTableName & ".Ultima_modificacion_fecha > Actualizaciones_Documentos.fecha_ultima_actualizacion OR Actualizaciones_Documentos.fecha_ultima_actualizacion is null OR " + sTableName + ".id_expediente<0 )")
            Else
                oSB.Append(" WHERE 1 = 0")
            End If

            cmd = Database.Item("DBCentral").NewCommand(oSB.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException
        Finally
            oSB = Nothing
        End Try
        Return cmd
    End Function

End Module
