' Builds IDbCommand objects that hold SELECT text against the "DBCentral" database for economic
' concepts, fees, expediente attributes and concept types. Each function assembles the SQL in a
' StringBuilder, writes its integer or date arguments into the text as literals, and passes the
' text to NewCommand. It returns the command without running it, so the caller runs it and
' disposes of it. The functions share no state; they are linked only by a common error path and by
' the overload and dispatcher at the end, which delegate to other builders. The minuta queries
' come in pairs that read either local tables or a table in another database under the same column
' aliases, so a caller can read either result the same way.
Option Strict Off
Option Explicit On

Imports Generic.Log.Server
Imports Generic.Databases
Imports System.Text
Imports SolteVan.ComponentesDeServidor.Constantes

Partial Public Module Consultas

#Region "Consultas sql"

#Region "Select"
    ''' <summary>
    ''' Lists the concepts of one document using nested join syntax. In "LEFT OUTER JOIN A LEFT
    ''' OUTER JOIN B ON ... ON ...", the inner ON pairs the two type tables first, and the outer ON
    ''' then attaches that pair to conceptos_economicos. The INNER JOIN on arq_colegiados keeps only
    ''' concepts whose emitting entity is a colegiado.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoMinutasSqlServer(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            ' The capacity is only a starting size. The builder grows when the text is longer, so
            ' editing the SQL needs no change here.
            sbSelect = New StringBuilder(1546)
            sbSelect.Append("SELECT conceptos_economicos.id_entidad_emisora , conceptos_economicos.id_entidad_destino ")
            sbSelect.Append(", conceptos_economicos.importe , conceptos_economicos.Estatus_Concepto as Estatus")
            sbSelect.Append(", conceptos_economicos.id_concepto , conceptos_economicos.importe_irpf as Irpf")
            sbSelect.Append(", conceptos_economicos.iva , conceptos_economicos.descripcion ")
            sbSelect.Append(", conceptos_economicos.id_tipo_concepto , documentos.id_expediente , ")
            sbSelect.Append("documentos.id_documento ")
            sbSelect.Append("FROM conceptos_economicos ")
            sbSelect.Append("LEFT OUTER JOIN tipos_conceptos_economicos ")
            sbSelect.Append("LEFT OUTER JOIN tipos_conceptos_economicos_identificadores ")
            sbSelect.Append("ON tipos_conceptos_economicos.identificador = ")
            sbSelect.Append("tipos_conceptos_economicos_identificadores.identificador ON ")
            sbSelect.Append("conceptos_economicos.id_concepto = tipos_conceptos_economicos.id_tipo_concepto ")
            sbSelect.Append("LEFT OUTER JOIN conceptos_economicos_visado ON conceptos_economicos.id_concepto ")
            sbSelect.Append("= conceptos_economicos_visado.id_concepto ")
            sbSelect.Append("INNER JOIN arq_colegiados ON conceptos_economicos.id_entidad_emisora ")
            sbSelect.Append("= arq_colegiados.id_entidad ")
            ' documentos is outer-joined, but the WHERE below compares its columns to the
            ' arguments. A concept with no visado row linked to that expediente and document gets
            ' NULLs there and is dropped, so only concepts of the requested document come back.
            sbSelect.Append("LEFT OUTER JOIN documentos ON conceptos_economicos_visado.id_documento ")
            sbSelect.Append("= documentos.id_documento AND conceptos_economicos_visado.id_expediente ")
            sbSelect.Append("= documentos.id_expediente ")
            sbSelect.Append("WHERE ( documentos.id_expediente = ")
            ' Append(Integer) writes plain decimal digits, with a leading minus for negatives,
            ' straight into the SQL. For iIdExpediente = 120 the clause reads "(
            ' documentos.id_expediente = 120 )".
            sbSelect.Append(iIdExpediente)
            sbSelect.Append(" ) AND ( documentos.id_documento ")
            sbSelect.Append("= ")
            sbSelect.Append(iIdDocumento)
            sbSelect.Append(" ) ")
            ' Only the text is prepared here. The command is returned unexecuted and undisposed,
            ' so running it and disposing of it fall to the caller.
            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            ' Every builder in the module handles errors this way: the original exception goes to
            ' the log file and is replaced by LogSavedException. Callers therefore see only that
            ' type and must read the log for the cause.
            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Covers the same document as the SQL Server variant but goes through Minutas and
    ''' Documentos_Colegiados. It returns both the colegiado's IRPF id (alias Iprf_Col) and the
    ''' minuta's (Id_Irpf). Every join is INNER, so a concept missing its minuta, its type or a
    ''' colegiado link to the document is left out. DISTINCT removes repeats produced when several
    ''' Documentos_Colegiados rows match.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoMinutas(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSelect = New StringBuilder(1444)
            sbSelect.Append(" Select DISTINCT ")
            sbSelect.Append("  Conceptos_Economicos.Id_Entidad_Emisora, Conceptos_Economicos.Id_Entidad_Destino, Conceptos_Economicos.Importe,  ")
            sbSelect.Append(" Documentos_Colegiados.Id_Irpf as Iprf_Col, Conceptos_Economicos.Estatus_Concepto AS estatus, Conceptos_Economicos.id_Concepto,  ")
            sbSelect.Append(" Conceptos_Economicos.Importe_IRPF AS irpf, Conceptos_Economicos.Iva, Conceptos_Economicos.Descripcion,  ")
            sbSelect.Append(" Conceptos_Economicos.Id_Tipo_Concepto, Conceptos_Economicos_Visado.Id_Expediente, Conceptos_Economicos_Visado.Id_Documento,  ")
            sbSelect.Append(" Minutas.Id_Irpf ")
            sbSelect.Append("  FROM ((Conceptos_Economicos_Visado INNER JOIN ")
            sbSelect.Append(" (ARQ_Colegiados INNER JOIN Documentos_Colegiados ON ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado) ")
            sbSelect.Append(" ON (Conceptos_Economicos_Visado.Id_Expediente = Documentos_Colegiados.Id_Expediente) AND ")
            sbSelect.Append(" (Conceptos_Economicos_Visado.Id_Documento = Documentos_Colegiados.Id_Documento)) INNER JOIN ")
            sbSelect.Append(" (Conceptos_Economicos INNER JOIN Minutas ON Conceptos_Economicos.id_Concepto = Minutas.Id_Concepto) ")
            ' The emitting entity must equal the colegiado's entity. This ties each concept to a
            ' colegiado registered on this document, not to any colegiado.
            sbSelect.Append(" ON ARQ_Colegiados.Id_Entidad = Conceptos_Economicos.Id_Entidad_Emisora) INNER JOIN ")
            sbSelect.Append(" Tipos_Conceptos_Economicos ON Conceptos_Economicos.Id_Tipo_Concepto = Tipos_Conceptos_Economicos.id_Tipo_Concepto ")
            ' Integer.ToString yields only digits and an optional minus sign, so the concatenation
            ' cannot change the statement's structure.
            sbSelect.Append("WHERE ( conceptos_economicos_visado.id_expediente = " & iIdExpediente.ToString & " ) AND ")
            sbSelect.Append("( conceptos_economicos_visado.id_documento = " & iIdDocumento.ToString & " ) AND conceptos_economicos.id_concepto ")
            ' The IN subquery narrows the result to concepts of this expediente and document whose
            ' type has identificador 5. The unqualified id_expediente, Id_Documento and
            ' identificador resolve against the subquery's own tables c, v and t.
            sbSelect.Append("IN ( ")
            sbSelect.Append("SELECT distinct c.id_concepto ")
            sbSelect.Append(" FROM  conceptos_Economicos c,conceptos_Economicos_Visado v, tipos_Conceptos_Economicos t ")
            sbSelect.Append(" WHERE v.id_concepto = c.id_concepto ")
            sbSelect.Append(" AND t.id_tipo_concepto=c.id_tipo_Concepto ")
            sbSelect.Append(" AND id_expediente = " & iIdExpediente.ToString & " ")
            sbSelect.Append(" AND Id_Documento = " & iIdDocumento.ToString & " ")
            ' CStr(5) just renders the text "5". The parenthesis appended with it closes the IN
            ' list, so anything appended after this line would fall outside the subquery.
            sbSelect.Append(" AND identificador=  " & CStr(5) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Produces display rows for one document: concept id, both entity ids, readable names for the
    ''' colegiado (emitter) and promotor (recipient), the IRPF percentage and id, the amount and the
    ''' status. Joins and the IN filter match the previous query, plus an INNER JOIN to
    ''' TIPOS_Conceptos_Economicos_Irpf. A document whose Documentos_Colegiados.Id_Irpf has no IRPF
    ''' type row therefore returns nothing.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoMinutasWebCe(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSelect = New StringBuilder(1444)
            sbSelect.Append(" Select DISTINCT ")
            sbSelect.Append(" Conceptos_Economicos.Id_Concepto,Id_Entidad_Emisora, Id_Entidad_Destino, ")
            ' Under SQL Server's default setting, '+' with a NULL part gives NULL. COALESCE then
            ' falls back to the organism name when there is no person row or any name part is
            ' NULL. A person with Apellido1 A, Apellido2 B and Nombre N shows as "A B, N".
            sbSelect.Append(" COALESCE(Colegiados_Personas.Apellido1 + ' ' + Colegiados_Personas.Apellido2 + ', ' + Colegiados_Personas.Nombre, Colegiados_Organismos.Nombre) AS Colegiado,  ")
            sbSelect.Append(" COALESCE(Promotores_Personas.Apellido1 + ' ' + Promotores_Personas.Apellido2 + ', ' + Promotores_Personas.Nombre, Promotores_Organismos.Nombre) AS Promotor,  ")
            sbSelect.Append(" TIPOS_Conceptos_Economicos_Irpf.Porcentaje, ")
            sbSelect.Append(" Importe, Estatus_Concepto as Estatus, TIPOS_Conceptos_Economicos_Irpf.Id_Irpf   ")
            sbSelect.Append(" From Conceptos_Economicos_Visado INNER Join ")
            sbSelect.Append("    ARQ_Colegiados INNER Join ")
            sbSelect.Append(" Documentos_Colegiados On ARQ_Colegiados.Id_Colegiado = Documentos_Colegiados.Id_Colegiado ON Conceptos_Economicos_Visado.Id_Expediente = Documentos_Colegiados.Id_Expediente And  ")
            sbSelect.Append(" Conceptos_Economicos_Visado.Id_Documento = Documentos_Colegiados.Id_Documento INNER JOIN ")
            sbSelect.Append(" Conceptos_Economicos INNER JOIN ")
            sbSelect.Append(" Minutas ON Conceptos_Economicos.id_Concepto = Minutas.Id_Concepto ON ARQ_Colegiados.Id_Entidad = Conceptos_Economicos.Id_Entidad_Emisora INNER JOIN ")
            sbSelect.Append(" Tipos_Conceptos_Economicos ON Conceptos_Economicos.Id_Tipo_Concepto = Tipos_Conceptos_Economicos.id_Tipo_Concepto INNER JOIN ")
            ' The person and organism tables are outer-joined, so a missing row only blanks the
            ' name; it does not remove the concept.
            sbSelect.Append(" TIPOS_Conceptos_Economicos_Irpf ON Documentos_Colegiados.Id_Irpf = TIPOS_Conceptos_Economicos_Irpf.Id_Irpf LEFT OUTER JOIN ")
            sbSelect.Append(" DATOS_ENTIDADES_Organismos AS Promotores_Organismos ON Conceptos_Economicos.Id_Entidad_Destino = Promotores_Organismos.Id_Entidad LEFT OUTER JOIN ")
            sbSelect.Append(" DATOS_ENTIDADES_Personas AS Promotores_Personas ON Conceptos_Economicos.Id_Entidad_Destino = Promotores_Personas.Id_Entidad LEFT OUTER JOIN ")
            sbSelect.Append(" DATOS_ENTIDADES_Personas AS Colegiados_Personas ON Conceptos_Economicos.Id_Entidad_Emisora = Colegiados_Personas.Id_Entidad LEFT OUTER JOIN ")
            sbSelect.Append(" DATOS_ENTIDADES_Organismos AS Colegiados_Organismos ON Conceptos_Economicos.Id_Entidad_Emisora = Colegiados_Organismos.Id_Entidad ")
            sbSelect.Append("WHERE ( conceptos_economicos_visado.id_expediente = " & iIdExpediente.ToString & " ) And ")
            sbSelect.Append("( conceptos_economicos_visado.id_documento = " & iIdDocumento.ToString & " ) And conceptos_economicos.id_concepto ")
            sbSelect.Append("In ( ")
            sbSelect.Append("Select distinct c.id_concepto ")
            sbSelect.Append(" FROM  conceptos_Economicos c,conceptos_Economicos_Visado v, tipos_Conceptos_Economicos t ")
            sbSelect.Append(" WHERE v.id_concepto = c.id_concepto ")
            sbSelect.Append(" And t.id_tipo_concepto=c.id_tipo_Concepto ")
            sbSelect.Append(" And id_expediente = " & iIdExpediente.ToString & " ")
            sbSelect.Append(" And Id_Documento = " & iIdDocumento.ToString & " ")
            sbSelect.Append(" And identificador=  " & CStr(5) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gives the same result shape as the second query, with aliases such as Id_Entidad_Emisora,
    ''' irpf, iva and Id_Irpf. The data comes from a table in another database, so code can read
    ''' either result by the same column names. That table supplies no colegiado IRPF, so Iprf_Col
    ''' is the constant 0.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoMinutasNavision(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSelect = New StringBuilder(444)
            sbSelect.Append(" Select DISTINCT ")
            ' The square brackets are needed because these column names contain spaces and
            ' accented letters. The AS aliases map them onto the underscore names the other
            ' queries use.
            sbSelect.Append("  c.[Id Entidad Emisora] As Id_Entidad_Emisora, c.[Id Entidad Destino] As Id_Entidad_Destino, c.Importe,  ")
            sbSelect.Append(" 0 As Iprf_Col, c.[Estatus Concepto] As estatus, c.[Id Concepto Económico] As id_Concepto,  ")
            sbSelect.Append(" c.[Importe IRPF] As irpf, c.[Importe IVA] As iva , c.Descripción As Descripcion,  ")
            sbSelect.Append(" c.[Id Tipo Concepto] As Id_Tipo_Concepto, [Id Expediente] As Id_Expediente, [Id Documento] As Id_Documento  ,  ")
            sbSelect.Append(" [Id Irpf] As Id_Irpf ")
            ' In a database..table name the empty middle part means that database's default
            ' schema. The table is reached through the DBCentral connection, so that database must
            ' be reachable from it.
            sbSelect.Append(" FROM dynamicsnav..[TORTAFEN$TORTAFEN File Concept] c ")
            sbSelect.Append("WHERE ( [Id Expediente] = " & iIdExpediente.ToString & " ) And ")
            sbSelect.Append("( [Id Documento] = " & iIdDocumento.ToString & " ) ")
            sbSelect.Append(" And [Identificador Concepto]=  " & CStr(5) & "")
            ' The IN list is built from the same table with the same expediente, document and
            ' identifier filters. It is closed by the parenthesis appended with the last filter.
            sbSelect.Append(" And c.[Id Concepto Económico]")
            sbSelect.Append("In ( ")
            sbSelect.Append("Select distinct c.[Id Concepto Económico] ")
            sbSelect.Append(" FROM  dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")
            sbSelect.Append(" WHERE ")
            sbSelect.Append("  [Id Expediente] = " & iIdExpediente.ToString & " ")
            sbSelect.Append(" And [Id Documento] = " & iIdDocumento.ToString & " ")
            sbSelect.Append(" And [Identificador Concepto]=  " & CStr(5) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Web-display counterpart of the previous query, with the same columns as the other WebCe
    ''' query. The IRPF type is matched through the concept's own [Id IRPF] column, and that INNER
    ''' JOIN drops concepts with no matching IRPF type. Names come from local person and organism
    ''' tables outer-joined on the concept's emitter and recipient ids.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoMinutasNavisionWebCe(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            sbSelect = New StringBuilder(444)
            sbSelect.Append(" Select DISTINCT ")
            sbSelect.Append("  c.[Id Concepto Económico] As Id_Concepto,c.[Id Entidad Emisora] As Id_Entidad_Emisora, c.[Id Entidad Destino] As Id_Entidad_Destino, ")
            ' Uses the same fallback as the local WebCe query: the full person name when the
            ' person row and all its parts exist, otherwise the organism name, otherwise NULL.
            sbSelect.Append(" COALESCE(Colegiados_Personas.Apellido1 + ' ' + Colegiados_Personas.Apellido2 + ', ' + Colegiados_Personas.Nombre, Colegiados_Organismos.Nombre) AS Colegiado,  ")
            sbSelect.Append(" COALESCE(Promotores_Personas.Apellido1 + ' ' + Promotores_Personas.Apellido2 + ', ' + Promotores_Personas.Nombre, Promotores_Organismos.Nombre) AS Promotor,  ")
            sbSelect.Append(" TIPOS_Conceptos_Economicos_Irpf.Porcentaje, ")
            sbSelect.Append("  c.Importe, c.[Estatus Concepto] AS Estatus, TIPOS_Conceptos_Economicos_Irpf.Id_Irpf   ")
            sbSelect.Append(" From TIPOS_Conceptos_Economicos_Irpf INNER Join ")
            sbSelect.Append(" dynamicsnav..[TORTAFEN$TORTAFEN File Concept] AS c ON TIPOS_Conceptos_Economicos_Irpf.Id_Irpf = c.[Id IRPF] LEFT OUTER Join ")
            sbSelect.Append(" DATOS_ENTIDADES_Organismos As Colegiados_Organismos On c.[Id Entidad Emisora] = Colegiados_Organismos.Id_Entidad LEFT OUTER Join ")
            sbSelect.Append(" DATOS_ENTIDADES_Personas As Colegiados_Personas On c.[Id Entidad Emisora] = Colegiados_Personas.Id_Entidad LEFT OUTER Join ")
            sbSelect.Append(" DATOS_ENTIDADES_Organismos As Promotores_Organismos On c.[Id Entidad Destino] = Promotores_Organismos.Id_Entidad LEFT OUTER Join ")
            sbSelect.Append(" DATOS_ENTIDADES_Personas As Promotores_Personas On c.[Id Entidad Destino] = Promotores_Personas.Id_Entidad ")
            sbSelect.Append("Where ( [Id Expediente] = " & iIdExpediente.ToString & " ) And ")
            sbSelect.Append("( [Id Documento] = " & iIdDocumento.ToString & " ) ")
            sbSelect.Append(" And [Identificador Concepto]=  " & CStr(5) & "")
            sbSelect.Append(" And c.[Id Concepto Económico]")
            sbSelect.Append("IN ( ")
            sbSelect.Append("Select distinct c.[Id Concepto Económico] ")
            sbSelect.Append(" FROM  dynamicsnav..[TORTAFEN$TORTAFEN File Concept]")
            sbSelect.Append(" WHERE ")
            sbSelect.Append("  [Id Expediente] = " & iIdExpediente.ToString & " ")
            sbSelect.Append(" And [Id Documento] = " & iIdDocumento.ToString & " ")
            sbSelect.Append(" And [Identificador Concepto]=  " & CStr(5) & ")")

            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns only the concept ids of one document. Both flags and the identifier list only narrow
    ''' the result. A False flag leaves that column unfiltered rather than requiring 0, and an empty
    ''' string adds no identificador condition.
    ''' </summary>
    Public Function dbCmdSelectDocumentoConceptosEconomicos(ByVal idExpediente As Integer, ByVal IdDocumento As Integer, ByVal bAutomaticos As Boolean, ByVal bEditables As Boolean, Optional ByVal sidentificadores As String = "") As IDbCommand
        Dim strSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            strSelect = New StringBuilder(274)
            strSelect.Append("Select c.id_concepto ")
            strSelect.Append(" FROM conceptos_Economicos c, conceptos_economicos_visado v, tipos_conceptos_economicos t")
            strSelect.Append(" WHERE v.id_concepto = c.id_concepto ")
            strSelect.Append(" And t.id_tipo_concepto = c.id_tipo_concepto ")
            ' QueryLiteral.FromNumber renders the number in the DBCentral provider's literal form,
            ' unlike the earlier queries, which append raw ToString text.
            strSelect.Append(" And v.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            strSelect.Append(" And v.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            If bAutomaticos = True Then
                strSelect.Append(" And T.AUTOMATICO = 1")
            End If

            If bEditables = True Then
                strSelect.Append(" And T.EDITABLE = 1")
            End If

            If sidentificadores <> "" Then
                Dim lstIdentificadores As New List(Of String)
                ' Each comma-separated entry is trimmed and reparsed as an integer, so " 3, 5"
                ' becomes "3,5" in the IN list. An empty entry, as in "3,,5", or any non-numeric
                ' text makes Integer.Parse throw, which ends in the logged LogSavedException
                ' below.
                For Each sIdentificador As String In sidentificadores.Split(","c)
                    lstIdentificadores.Add(Integer.Parse(sIdentificador.Trim).ToString)
                Next
                strSelect.Append(" And identificador In ( " & String.Join(",", lstIdentificadores) & ")")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(strSelect.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            strSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches fee figures plus entry and visado dates for one document by joining honorarios to
    ''' documentos on expediente and document. The join is implicit and inner, so a document with no
    ''' honorarios row returns no rows. One with several rows returns one row for each.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosInfoHonorarios(ByVal idExpediente As Integer, ByVal IdDocumento As Integer) As IDbCommand
        Dim strSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            strSelect = New StringBuilder(274)
            strSelect.Append("Select d.id_expediente , d.id_documento , Honorarios_Referencia,Honorarios_Finales, Honorarios_reales,precio_final,id_motivo,fecha_entrada,fecha_visado ")
            strSelect.Append(" FROM honorarios h, documentos d ")
            strSelect.Append(" WHERE d.id_expediente = h.id_expediente ")
            strSelect.Append(" And d.id_documento = h.id_documento ")
            strSelect.Append(" And d.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(idExpediente))
            strSelect.Append(" And d.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(IdDocumento))

            dbCmd = Database.Item("DBCentral").NewCommand(strSelect.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            strSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns every concept column plus the expediente code for one document's concepts. It keeps
    ''' only types with the given identificador and a recipient entity (id_entidad_destino, not the
    ''' emitter used elsewhere) that belongs to the given colegiado. All joins are implicit inner
    ''' joins in the WHERE list, so every condition must hold for a row to appear.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosIdentificadorColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdentificador As Integer) As IDbCommand
        Dim strSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            strSelect = New StringBuilder(442)
            strSelect.Append(" Select  c.*,v.id_Expediente,v.id_documento,e.Expediente_Codigo ")
            strSelect.Append(" FROM Conceptos_Economicos c, Tipos_Conceptos_Economicos T, arq_Colegiados a, conceptos_Economicos_visado v, expedientes e")
            strSelect.Append(" WHERE t.identificador = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentificador))
            strSelect.Append(" And c.id_tipo_concepto = t.id_tipo_concepto And c.id_entidad_destino = a.id_entidad And v.id_Concepto = c.id_concepto And e.id_Expediente = v.id_Expediente ")
            strSelect.Append(" And v.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            strSelect.Append(" And v.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            strSelect.Append(" And v.id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            strSelect.Append(" And a.id_colegiado = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdColegiado))

            dbCmd = Database.Item("DBCentral").NewCommand(strSelect.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            strSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads one attribute value of an expediente. The query sets no limit on matching rows, so the
    ''' caller must cope with zero or several.
    ''' </summary>
    Public Function dbCmdSelectExpedienteAtributoValor(ByVal iIdExpediente As Integer, ByVal iIdAtributo As Integer) As IDbCommand
        Dim strSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing
        Try
            strSelect = New StringBuilder(206)
            strSelect.Append("Select id_expediente , id_atributo , valor ")
            strSelect.Append(" FROM expedientes_atributos ")
            strSelect.Append(" WHERE ")
            strSelect.Append(" id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            strSelect.Append(" And id_atributo = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdAtributo))

            dbCmd = Database.Item("DBCentral").NewCommand(strSelect.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            strSelect = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Selects one delegation's editable concept types in force on dtFecha. fecha_inicial must be
    ''' on or before dtFecha, and fecha_final must be NULL or on or after it. Both ends are
    ''' inclusive, so a type whose fecha_final equals dtFecha still qualifies.
    ''' </summary>
    Public Function dbCmdSelectTiposConceptosEconomicosEditablesVigentes(ByVal dtFecha As Date, ByVal iIdDelegacion As Integer) As IDbCommand
        Dim strSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            strSelect = New StringBuilder(497)
            strSelect.Append("Select tipos_conceptos_economicos.* ")
            strSelect.Append("FROM tipos_conceptos_economicos ")
            strSelect.Append("WHERE ( ( ( tipos_conceptos_economicos.editable ) = 1 ) And ( ( ")
            strSelect.Append("TIPOS_CONCEPTOS_ECONOMICOS.ID_DELEGACION ) = ")
            strSelect.Append(iIdDelegacion)
            strSelect.Append(" ) And ")
            strSelect.Append("( ( tipos_conceptos_economicos.fecha_inicial ) <= ")
            ' FromDateTime formats the date in the DBCentral provider's literal syntax. The same
            ' literal is used for both bounds.
            strSelect.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            strSelect.Append(" ) And ")
            strSelect.Append("( ( ( tipos_conceptos_economicos.fecha_final ) Is NULL ) Or ( ")
            strSelect.Append("( tipos_conceptos_economicos.fecha_final ) >= ")
            strSelect.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha))
            ' This statement ends with a semicolon, unlike the other queries in the module.
            strSelect.Append(" ) ) ) ; ")
            strSelect.Append("")

            dbCmd = Database.Item("DBCentral").NewCommand(strSelect.ToString)

            Return dbCmd
        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            strSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns open-ended concept types (FECHA_FINAL Is NULL) for one identificador, year and
    ''' delegation. When a format is given, rows with that format or with no format both match, so
    ''' generic types come back alongside format-specific ones.
    ''' </summary>
    Public Function dbCmdSelectTiposConceptosEconomicos(ByVal iIdIdentificador As Integer, ByVal iAno As Integer, ByVal iId_DelegacionEconomica As Integer, ByVal iIdTratamientoFormato As TiposFormatos) As IDbCommand
        Dim sbSelect As StringBuilder
        Dim dbCmd As IDbCommand = Nothing

        Try
            sbSelect = New StringBuilder(442)
            sbSelect.Append(" Select ID_TIPO_CONCEPTO,DESCRIPCION,SIGNO,PORCENTAJE,PORCENTAJEIVA,PORCENTAJEIRPF,FECHA_INICIAL,FECHA_FINAL,descripcionmov  ")
            sbSelect.Append(" FROM TIPOS_CONCEPTOS_ECONOMICOS ")
            sbSelect.Append(" WHERE ")
            sbSelect.Append(" IDENTIFICADOR= " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdIdentificador))
            sbSelect.Append(" And ANO=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iAno))
            sbSelect.Append(" And ID_DELEGACION=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iId_DelegacionEconomica))
            sbSelect.Append(" And FECHA_FINAL Is NULL ")

            ' -1 means "no format filter". Any other value, for example 3, adds "(
            ' Id_Tratamiento_Formato = 3 Or Id_Tratamiento_Formato Is NULL )".
            If iIdTratamientoFormato <> -1 Then
                sbSelect.Append(" And  ")
                sbSelect.Append(" ( Id_Tratamiento_Formato = " & Database.Item("DBCentral").QueryLiteral.FromNumber(CInt(iIdTratamientoFormato)) & " Or Id_Tratamiento_Formato Is NULL )")
            End If

            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)

            Return dbCmd

        Catch ex As Exception
            If dbCmd IsNot Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If

            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Overload without a format: it passes -1 cast to TiposFormatos, so the format condition is
    ''' left out.
    ''' </summary>
    Public Function dbCmdSelectTiposConceptosEconomicos(ByVal iIdIdentificador As Integer, ByVal iAno As Integer, ByVal iId_DelegacionEconomica As Integer) As IDbCommand
        Try
            Return dbCmdSelectTiposConceptosEconomicos(iIdIdentificador, iAno, iId_DelegacionEconomica, CType(-1, TiposFormatos))
        Catch ex As Exception
            ' A LogSavedException thrown by the inner call is caught here as well, so it is logged
            ' again and replaced by a new one.
            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Picks the query builder by the provider configured for DBCentral. The SqlServer provider
    ''' gets the SqlServerNav builder and any other provider gets the OleDB builder; the four
    ''' arguments pass through unchanged.
    ''' </summary>
    Public Function dbCmdSelectConceptosEconomicosDocumento(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bSoloAutomaticos As Boolean, ByVal bSoloEditables As Boolean) As IDbCommand
        Try
            If Database.Item("DBCentral").CurrentDBProvider = Database.SupportedDBProviders.SqlServer Then
                Return dbCmdSelectConceptosEconomicosDocumentoSqlServerNav(iIdExpediente, iIdDocumento, bSoloAutomaticos, bSoloEditables)
            Else
                Return dbCmdSelectConceptosEconomicosDocumentoOleDB(iIdExpediente, iIdDocumento, bSoloAutomaticos, bSoloEditables)
            End If
        Catch ex As Exception
            Call SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        End Try
    End Function

#End Region

#End Region

End Module
