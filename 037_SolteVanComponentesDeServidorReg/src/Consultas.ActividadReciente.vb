' Builds, without running them, the SQL commands for recent activity on case files and their
' documents, for web-signed documents of a member or of a member's firm, for case file owners, and
' for authenticated copies. Every function assembles a SQL string in a StringBuilder and asks the
' "DBCentral" database for an IDbCommand through NewCommand. The caller executes and disposes the
' returned command. Values are turned into SQL text through that database's QueryLiteral helpers,
' or by direct concatenation of integers. On any exception the function writes the error to the
' server log file and throws LogSavedException, so callers get that type rather than the original
' exception. Inserts and updates add the audit column fragments from Generic.Databases.Audit only
' when IsAuditColumnsPresent reports them.
Imports System.Reflection
Imports Generic
Imports Generic.Databases
Imports Generic.Databases.Database.QueryLiteral
Imports Generic.OptionCompare
Imports Generic.Log.Server
Imports Generic.Log
Imports System.Data

Imports SolteVan.Constantes
Imports Generic.Databases.Database

Partial Public Module Consultas

#Region "Métodos públicos"

#Region "Expedientes y documentacion. Consultas de actividad reciente. "


    ''' <summary>
    ''' Recuperar la actividad reciente de la delegacion 
    ''' </summary>
    ''' <param name="dtFechaInicial">Fecha inicial</param>
    ''' <param name="dtFechaFinal">Fecha final</param>
    ''' <param name="iIdDelegacionTramite">Identificador de la delegacion de tramite</param>
    ''' <returns>Comando SQL</returns>
    Public Function dbCmdSelectActividadRecienteDocumentos(dtFechaInicial As Date, dtFechaFinal As Date, iIdDelegacionTramite As Integer, ByVal sDocumentosIn As String) As IDbCommand

        Dim psSQL As Text.StringBuilder
        Dim oCmd As IDbCommand

        Try

            ' The initial capacity only sizes the buffer; the query may grow past 2000 characters
            ' without harm.
            psSQL = New Text.StringBuilder(2000)


            psSQL.Append(" Select DISTINCT  ")
            ' The document code is the case file code and the document id joined by a comma, with
            ' five leading spaces; for example a file code "A-1" and document 7 give "     A-1,7".
            psSQL.Append("  '     '+Expedientes.Expediente_Codigo+','+CONVERT(VARCHAR, Documentos.Id_Documento) AS Documento_Codigo,Expedientes.Antecedente , Expedientes.Expediente_Codigo_estudio, ")
            ' Null dates become empty strings instead of NULL, so both columns always hold text; a
            ' non-null date is shown in the server's default VARCHAR format.
            psSQL.Append(" CASE WHEN Documentos.Fecha_Entrada IS NULL THEN '' ELSE CONVERT(VARCHAR,Documentos.Fecha_Entrada) END as Fecha_Entrada,  CASE WHEN Documentos.Fecha_Visado IS NULL THEN '' ELSE CONVERT(VARCHAR,Documentos.Fecha_Visado) END As Fecha_Visado, ")
            psSQL.Append(" Documentos.Titulo AS Titulo_Documento,Expedientes.Titulo AS Titulo_Expediente,  TIPOS_Areas_Geograficas_Idiomas.Nombre AS Municipio, ")
            psSQL.Append(" ( ")
            ' The client name comes from the organisation when one exists, otherwise it is built
            ' as surname1, space, surname2, comma and first name from the person table. TOP 1
            ' keeps a single client when a document has several.
            psSQL.Append("SELECT TOP 1 (CASE WHEN datos_entidades_organismos.nombre IS NULL THEN datos_entidades_personas.apellido1+' '+datos_entidades_personas.apellido2+', '+datos_entidades_personas.nombre ELSE datos_entidades_organismos.nombre END) As Nombre ")
            psSQL.Append("FROM (Documentos_Encargantes LEFT JOIN DATOS_ENTIDADES_Personas ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Personas.Id_Entidad) LEFT JOIN DATOS_ENTIDADES_Organismos ON Documentos_Encargantes.id_Encargante = DATOS_ENTIDADES_Organismos.Id_Entidad ")
            psSQL.Append("WHERE (((Documentos_Encargantes.Id_Expediente)=[Documentos].[Id_expediente]) AND ((Documentos_Encargantes.Id_Documento)=[Documentos].[Id_documento])) ")
            psSQL.Append(") As Un_encargante, ")
            psSQL.Append(" Documentos.Id_Expediente, Documentos.Id_Documento, Documentos.Id_Objeto_Unico_WorkFlow,documentos.envioCompleto, ")
            ' Counts only incidents whose Fecha_Baja is null, that is, the ones still open; a
            ' document with none gives 0.
            psSQL.Append(" (SELECT count ( num_incidencia ) as NumIncidenciasAbiertas FROM incidencias_documentos  ")
            psSQL.Append(" WHERE documentos.id_expediente = incidencias_documentos.id_Expediente AND documentos.id_documento = incidencias_documentos.id_documento ")
            psSQL.Append(" AND Fecha_Baja is null ) As Incidencias,")
            ' Holds the id of the open state (fecha_final null) among the two technical review
            ' states, or NULL when the workflow object is in neither. The enum values are cast to
            ' Integer so the IN list holds numbers and not enum names.
            psSQL.Append(" (SELECT TOP 1 (id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & CType(Constantes.EstadosDocumentos.PendienteRevisarTecnicamente, Integer) & "," & CType(Constantes.EstadosDocumentos.RevisadoTecnicamente, Integer) & "  )  AND estados_documentos.fecha_final IS NULL) AS EstadoTecnico, ")
            ' Same pattern as the previous column, but for the two pending signature states.
            psSQL.Append(" (SELECT TOP 1 (id_Estado_documento) FROM estados_documentos  WHERE documentos.id_objeto_unico_workflow = estados_documentos.id_objeto_unico_workflow AND estados_documentos.id_estado_documento in (" & CType(Constantes.EstadosDocumentos.PendienteDeFirmar, Integer) & "," & CType(Constantes.EstadosDocumentos.PendienteDeFirmarP, Integer) & " )  AND estados_documentos.fecha_final IS NULL) AS Preparado, ")
            ' This seventeenth column is the one that the closing "order by 17" sorts on.
            psSQL.Append(" (SELECT TOP 1 (ultima_modificacion_fecha) FROM Estructura_Documental WHERE Documentos.Id_Expediente = Estructura_Documental.Id_Expediente AND Documentos.Id_Documento = Estructura_Documental.Id_Documento) as Ultima_Modificacion ")
            ' The inner joins drop documents whose case file has no address, no municipality name
            ' or no Estructura_Documental row. DISTINCT removes the duplicates that several
            ' Estructura_Documental rows per document would create.
            psSQL.Append(" FROM ((DATOS_Domicilios INNER JOIN TIPOS_Areas_Geograficas_Idiomas ON DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area) INNER JOIN ((Expedientes INNER JOIN DATOS_Objetos_Domicilios ON Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio) INNER JOIN Documentos ON Expedientes.Id_Expediente = Documentos.Id_Expediente) ")
            psSQL.Append(" ON DATOS_Domicilios.Id_Domicilio = DATOS_Objetos_Domicilios.Id_Domicilio) INNER JOIN Estructura_Documental ON (Documentos.Id_Documento = Estructura_Documental.Id_Documento) AND (Documentos.Id_Expediente = Estructura_Documental.Id_Expediente) ")
            ' Documents whose workflow object id is 0 are left out. This parenthesis stays open
            ' until the language filter closes it.
            psSQL.Append("WHERE ( ((Documentos.Id_Objeto_Unico_WorkFlow)<>0) ")
            ' An empty sDocumentosIn skips the id filter. Otherwise every comma separated part is
            ' trimmed and parsed as Long, and parts that do not parse are dropped; for example
            ' "12, x ,34" yields "IN ( 12,34)".
            If sDocumentosIn <> "" Then
                Dim lIds As New List(Of String)
                For Each sId As String In sDocumentosIn.Split(","c)
                    Dim lId As Long
                    ' Parsing and rewriting each id through Long means only digits from the input
                    ' reach the SQL text.
                    If Long.TryParse(sId.Trim, lId) Then lIds.Add(lId.ToString)
                Next
                psSQL.Append(" AND Documentos.Id_Objeto_Unico_WorkFlow in ( " & String.Join(",", lIds) & ")")
            End If
            ' Only the case file's current address link is used, the one with no end date.
            psSQL.Append("AND ((DATOS_OBJETOS_DOMICILIOS.FECHA_FINAL) IS NULL ")
            psSQL.Append(") ")
            ' Filtering on one language id keeps a single municipality name per address instead of
            ' one per language. The literal 2 is passed to Append as an integer and written as its
            ' digits.
            psSQL.Append("AND ((TIPOS_Areas_Geograficas_Idiomas.Id_Idioma) = ")
            psSQL.Append(2)
            psSQL.Append(")  ) ")
            'Filtro por fechas
            If dtFechaInicial <> Nothing Then
                psSQL.Append("AND ((Documentos.Fecha_entrada)>= ")
                psSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                psSQL.Append(") ")
            End If
            If dtFechaFinal <> Nothing Then
                psSQL.Append("AND ((Documentos.Fecha_entrada)< ")
                psSQL.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
                psSQL.Append(") ")
            End If
            ' Counting the select list, column 17 is Ultima_Modificacion, so the newest documents
            ' come first.
            psSQL.Append(" order by 17 desc ; ")

            ' The command is created last, so the Catch block below only has something to dispose
            ' if a later step were to fail.
            oCmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)

        Catch ex As Exception
            If Not oCmd Is Nothing Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            ' The original exception is kept only in the log file; the caller receives
            ' LogSavedException, which tells it that the error was already recorded.
            LogServer.SaveErrorInLogFile(ex)

            Throw New LogSavedException

        Finally
            psSQL = Nothing
        End Try


        Return oCmd

    End Function


    ''' <summary>
    ''' Lists up to iTop case files with web-signed documents where the given member appears in
    ''' Documentos_Colegiados, newest change first. Each row pairs a case file and a workflow object
    ''' with the latest Ultima_Modificacion_Fecha of their documents.
    ''' </summary>
    Public Function dbCmdSelectDocumentosRecientesWebCe(ByVal pIdPropietario As Integer, ByVal iTop As Integer) As IDbCommand
        Dim psSQL As Text.StringBuilder
        Dim cmd As IDbCommand

        Try
            psSQL = New Text.StringBuilder(153)
            ' iTop is concatenated directly, so it must be a positive integer for TOP to be valid
            ' SQL.
            psSQL.Append("SELECT TOP " & iTop & " estructura_documental.Id_Expediente, Max(estructura_documental.Ultima_Modificacion_Fecha) AS Fecha_Modificacion, documentos.id_objeto_unico_workflow ")
            psSQL.Append("FROM estructura_documental INNER JOIN documentos ON estructura_documental.Id_Expediente = documentos.Id_Expediente AND estructura_documental.Id_documento = documentos.Id_documento INNER JOIN Documentos_Colegiados on Documentos_Colegiados.Id_Expediente = Documentos.Id_Expediente AND Documentos_Colegiados.Id_Documento = Documentos.Id_Documento")
            psSQL.Append(" WHERE (Documentos_Colegiados.Id_Colegiado = " & pIdPropietario.ToString() & ")")
            ' Only documents whose format handling is FirmaWEB and that have no value in anulado
            ' are counted.
            psSQL.Append(" and id_tratamiento_formato =" & CType(TratamientoFormatos.FirmaWEB, Integer) & "")
            psSQL.Append(" and anulado is null ")
            ' Grouping by case file and workflow object makes Max give one latest change date per
            ' pair, and the ORDER BY sorts on that same aggregate.
            psSQL.Append(" GROUP BY estructura_documental.Id_Expediente,documentos.id_objeto_unico_workflow ")
            psSQL.Append(" ORDER BY Max(estructura_documental.Ultima_Modificacion_Fecha) DESC ")
            cmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                Call cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            psSQL = Nothing
        End Try
        Return (cmd)
    End Function

    ''' <summary>
    ''' Same query as dbCmdSelectDocumentosRecientesWebCe, except that the member is matched through
    ''' Documentos_Colegiados_sociedades, so it returns documents where the member acts through a
    ''' firm.
    ''' </summary>
    Public Function dbCmdSelectDocumentosRecientesWebCeEnSociedad(ByVal pIdPropietario As Integer, ByVal iTop As Integer) As IDbCommand
        Dim psSQL As Text.StringBuilder
        Dim cmd As IDbCommand

        Try
            psSQL = New Text.StringBuilder(153)
            psSQL.Append("SELECT TOP " & iTop & " estructura_documental.Id_Expediente, Max(estructura_documental.Ultima_Modificacion_Fecha) AS Fecha_Modificacion, documentos.id_objeto_unico_workflow ")
            psSQL.Append("FROM estructura_documental INNER JOIN documentos ON estructura_documental.Id_Expediente = documentos.Id_Expediente AND estructura_documental.Id_documento = documentos.Id_documento INNER JOIN Documentos_Colegiados_sociedades on Documentos_Colegiados_sociedades.Id_Expediente = Documentos.Id_Expediente AND Documentos_Colegiados_sociedades.Id_Documento = Documentos.Id_Documento")
            psSQL.Append(" WHERE (Documentos_Colegiados_sociedades.Id_Colegiado = " & pIdPropietario.ToString() & ")")
            psSQL.Append(" and id_tratamiento_formato =" & CType(TratamientoFormatos.FirmaWEB, Integer) & "")
            psSQL.Append(" and anulado is null ")
            psSQL.Append(" GROUP BY estructura_documental.Id_Expediente,documentos.id_objeto_unico_workflow ")
            psSQL.Append(" ORDER BY Max(estructura_documental.Ultima_Modificacion_Fecha) DESC ")
            cmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                Call cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            psSQL = Nothing
        End Try
        Return (cmd)
    End Function

    ''' <summary>
    ''' Builds an INSERT that links an owner entity to a case file in expedientes_propietarios, with
    ''' audit columns when the database has them.
    ''' </summary>
    Public Function dbCmdInsertExpedientesPropietarios(ByVal iIdExpediente As Integer, ByVal iIdEntidadPropietario As Integer,
                                                ByVal oAuditValues() As Object) As IDbCommand

        Dim pSQL As Text.StringBuilder
        Dim cmd As IDbCommand

        Try

            pSQL = New Text.StringBuilder()

            Dim sSqlInsertIntoAudit As String = ""
            Dim sSqlInsertValuesAudit As String = ""

            ' When audit columns are absent, both fragments stay empty and the INSERT has only the
            ' two key columns.
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sSqlInsertIntoAudit = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sSqlInsertValuesAudit = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            pSQL.Append("INSERT INTO expedientes_propietarios ( id_expediente ")
            ' The audit fragments are placed right after the last column and the last value, with
            ' no separator added here, so the text they return must carry its own separator.
            pSQL.Append(", id_entidad_propietario " & sSqlInsertIntoAudit & " ) VALUES ")
            pSQL.Append("(  " & iIdExpediente.ToString & " ," _
                        & iIdEntidadPropietario.ToString _
                        & sSqlInsertValuesAudit & ") ")


            cmd = Database.Item("DBCentral").NewCommand(pSQL.ToString)

        Catch ex As Exception

            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)
            Throw New LogSavedException

        Finally
            pSQL = Nothing
        End Try

        Return cmd

    End Function

    ''' <summary>
    ''' Selects the owners of a case file that are also found in arq_colegiados, with their member
    ''' ids. Because of the inner join, owners that are not in arq_colegiados are not returned.
    ''' </summary>
    Public Function dbCmdSelectExpedientePropietario(ByVal iIdExpediente As Integer, ByVal iIdEntidad As Integer) As IDbCommand

        Dim pSQL As Text.StringBuilder
        Dim cmd As IDbCommand

        Try
            pSQL = New Text.StringBuilder(136)
            pSQL.Append("SELECT Id_Expediente,Id_Colegiado,Id_Colegiado_Actual,Id_Entidad_Propietario ")
            pSQL.Append("FROM Expedientes_Propietarios inner join arq_colegiados on Expedientes_Propietarios.id_entidad_propietario=arq_colegiados.id_entidad")
            pSQL.Append(" WHERE Expedientes_Propietarios.id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            ' A value of 0 or less for iIdEntidad returns every such owner of the case file; a
            ' positive value narrows the result to that one entity.
            If iIdEntidad > 0 Then
                pSQL.Append(" and id_entidad_propietario = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            End If

            cmd = Database.Item("DBCentral").NewCommand(pSQL.ToString)

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw (New LogSavedException)
        Finally
            pSQL = Nothing
        End Try

        Return cmd
    End Function


    ''' <summary>
    ''' Reads only the Antecedente column of one case file; the query returns no rows when the id
    ''' does not exist.
    ''' </summary>
    Public Function dbCmdSelectExpedienteAntecedente(ByVal iIdExpediente As Integer) As IDbCommand

        Dim pSQL As Text.StringBuilder
        Dim cmd As IDbCommand

        Try
            pSQL = New Text.StringBuilder(136)
            pSQL.Append("SELECT Antecedente ")
            pSQL.Append("FROM Expedientes ")

            pSQL.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))

            cmd = Database.Item("DBCentral").NewCommand(pSQL.ToString)

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw (New LogSavedException)
        Finally
            pSQL = Nothing
        End Try

        Return cmd
    End Function


#Region "Copia autenticada"


    ''' <summary>
    ''' Builds the INSERT for a new authenticated copy record. Most registered values go into both a
    ''' column and its _Registrado twin, so a new record starts with its current values equal to the
    ''' registered ones; the update functions below then change only the current columns.
    ''' </summary>
    Friend Function dbCmdInsertDocumentacionCopiaAutenticada(iIdTipoRegistrado As Byte, iIdTipoTramitacionRegistrado As Byte, sExpedienteCodigoRegistrado As String, sCodColRegistrado As String, sNombre As String, ByVal sUsuarioCentro As String, ByVal sHash As String, ByVal bVerificado As Boolean, ByVal dtFechaRegistro As Date, ByVal dtFechaProcesado As Date, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Generic.ServiceComponents.Number, ByVal sNumeroSerieMaquina As String, ByVal iIdEstatus As Byte, ByVal oAuditValues() As Object) As IDbCommand

        Dim psSQL As Text.StringBuilder
        Dim cmd As IDbCommand
        Try
            psSQL = New Text.StringBuilder(352)

            Dim sSqlInsertIntoAudit As String = ""
            Dim sSqlInsertValuesAudit As String = ""

            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sSqlInsertIntoAudit = Generic.Databases.Audit.GetSqlInsertIntoStringForAuditColumns
                sSqlInsertValuesAudit = Generic.Databases.Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            ' The column order here must match the order of the values appended below one by one;
            ' adding a column means adding its value at the same position.
            psSQL.Append("INSERT INTO Documentacion_Copia_Autenticada ( Id_Tipo,Id_Tipo_Registrado,Id_Tipo_Tramitacion,Id_Tipo_Tramitacion_Registrado,Expediente_Codigo,Expediente_Codigo_Registrado,Cod_Col, Cod_col_registrado, Nombre,Nombre_Registrado,Usuario_Centro,Hash,Verificado,Fecha_Registro,Fecha_Procesado,Id_Expediente,Id_Documento, Numero_Serie_Maquina ,Id_Estado_copia   ")
            psSQL.Append(" " & sSqlInsertIntoAudit)
            ' The type is given through FromString here, while the next line writes the same value
            ' through FromNumber into Id_Tipo_Registrado.
            psSQL.Append(") VALUES ( " & Database.Item("DBCentral").QueryLiteral.FromString(iIdTipoRegistrado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoRegistrado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTramitacionRegistrado) & "  ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(iIdTipoTramitacionRegistrado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigoRegistrado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigoRegistrado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCodColRegistrado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sCodColRegistrado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioCentro) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sHash) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromBoolean(bVerificado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaRegistro) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaProcesado) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & " ")
            ' iIdDocumento is a Generic.ServiceComponents.Number and is passed to FromNumber like
            ' the plain integers.
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerieMaquina) & " ")
            psSQL.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatus) & " ")
            ' The audit values follow the last data value with no separator added here, as in the
            ' column list above.
            psSQL.Append(" " & sSqlInsertValuesAudit) ' AUDITORIA 
            psSQL.Append(") ")

            cmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            psSQL = Nothing
        End Try
        Return cmd
    End Function
    ''' <summary>
    ''' Builds an UPDATE that rewrites the current, non-registered columns of one authenticated copy
    ''' identified by iIdCopia, together with the change reason and, when present, the audit
    ''' columns. The _Registrado columns are not touched, so the originally registered data is kept.
    ''' </summary>
    Friend Function dbCmdUdpateDocumentacionCopiaAutenticada(ByVal iIdCopia As Integer, ByVal sNombre As String, ByVal sUsuarioCentro As String, ByVal sHash As String, ByVal bVerificado As Boolean, ByVal iiIdTipoTramitacion As Byte, ByVal dtFecha As Date, ByVal dtFechaProcesado As Date, ByVal iIdExpediente As Integer, ByVal iIdDocumento As Generic.ServiceComponents.Number, ByVal sExpedienteCodigo As String, ByVal iIdTipo As Byte, ByVal iIdTipoTramitacion As Byte, ByVal sCodCol As String, ByVal iIdEstatus As Byte, ByVal sMotivoModificaciones As String, ByVal oAuditValues() As Object) As IDbCommand

        Dim psSQL As Text.StringBuilder
        Dim cmd As IDbCommand
        Try
            psSQL = New Text.StringBuilder(352)

            Dim sSqlUpdateAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sSqlUpdateAudit = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            psSQL.Append("UPDATE Documentacion_Copia_Autenticada SET ")
            ' Id_Tipo and Id_Tipo_Tramitacion take iIdTipo and iIdTipoTramitacion.
            psSQL.Append(" Id_Tipo=" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipo) & ", ")
            psSQL.Append(" Expediente_Codigo =" & Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigo) & ", ")
            psSQL.Append(" Id_Tipo_Tramitacion =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdTipoTramitacion) & ", ")
            psSQL.Append(" Cod_Col =" & Database.Item("DBCentral").QueryLiteral.FromString(sCodCol) & ", ")
            psSQL.Append(" Nombre =" & Database.Item("DBCentral").QueryLiteral.FromString(sNombre) & ", ")
            psSQL.Append(" Usuario_Centro =" & Database.Item("DBCentral").QueryLiteral.FromString(sUsuarioCentro) & ", ")
            psSQL.Append(" Hash =" & Database.Item("DBCentral").QueryLiteral.FromString(sHash) & ", ")
            psSQL.Append(" Motivo_Modificaciones =" & Database.Item("DBCentral").QueryLiteral.FromString(sMotivoModificaciones) & ", ")
            psSQL.Append(" Verificado =" & Database.Item("DBCentral").QueryLiteral.FromBoolean(bVerificado) & ", ")
            ' Fecha_Registro is overwritten with dtFecha, so callers that want to keep the
            ' registration date must pass the stored value back.
            psSQL.Append(" Fecha_Registro =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFecha) & ", ")
            psSQL.Append(" Fecha_Procesado =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaProcesado) & ", ")
            psSQL.Append(" Id_Expediente =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ", ")
            psSQL.Append(" Id_Documento =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ", ")
            psSQL.Append(" Id_Estado_copia =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatus) & " ")
            ' The audit SET fragment follows the last assignment with no comma added here, so it
            ' must bring its own separator.
            psSQL.Append(" " & sSqlUpdateAudit)  ' AUDITORIA 
            ' Only the row with this id_copia is changed; an id that does not exist updates no
            ' rows and raises no error here.
            psSQL.Append(" where id_copia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCopia) & " ")

            cmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            psSQL = Nothing
        End Try
        Return cmd
    End Function


    ''' <summary>
    ''' Builds the UPDATE used when a copy is verified. It sets the verification flag, the matched
    ''' case file, type, processing type, codes, state, processing date and change reason.
    ''' </summary>
    Friend Function dbCmdUdpateDocumentacionCopiaAutenticadaVerificacion(ByVal iIdCopia As Integer, ByVal bVerificado As Boolean, ByVal iIdExpediente As Integer, ByVal sExpedienteCodigo As String,
        ByVal sTipo As String, ByVal stipoTramite As String, ByVal sCodcol As String, ByVal iIdEstatus As Byte, ByVal dtFechaProcesado As Date, ByVal sMotivoModificaciones As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim psSQL As Text.StringBuilder
        Dim cmd As IDbCommand
        Try
            psSQL = New Text.StringBuilder(352)

            Dim sSqlUpdateAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sSqlUpdateAudit = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            psSQL.Append("UPDATE Documentacion_Copia_Autenticada SET ")
            psSQL.Append(" Motivo_Modificaciones =" & Database.Item("DBCentral").QueryLiteral.FromString(sMotivoModificaciones) & ", ")
            ' The type and processing type arrive as strings and are converted with CType to
            ' Double. A non-numeric string throws here, and the Catch logs it and raises
            ' LogSavedException.
            psSQL.Append(" id_tipo  =" & Database.Item("DBCentral").QueryLiteral.FromNumber(CType(sTipo, Double)) & ", ")
            psSQL.Append(" id_tipo_tramitacion  =" & Database.Item("DBCentral").QueryLiteral.FromNumber(CType(stipoTramite, Double)) & ", ")
            psSQL.Append(" Expediente_Codigo  =" & Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigo) & ", ")
            psSQL.Append(" Cod_Col =" & Database.Item("DBCentral").QueryLiteral.FromString(sCodcol) & ", ")
            psSQL.Append(" Verificado  =" & Database.Item("DBCentral").QueryLiteral.FromBoolean(bVerificado) & ", ")
            psSQL.Append(" Id_Expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & ", ")
            psSQL.Append(" Id_Estado_copia  =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEstatus) & ", ")
            psSQL.Append(" Fecha_Procesado  =" & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaProcesado) & " ")
            psSQL.Append(" " & sSqlUpdateAudit) 'AUDITORIA 
            psSQL.Append(" where id_copia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCopia) & " ")

            cmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)

        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

            LogServer.SaveErrorInLogFile(ex)

            Throw (New LogSavedException)
        Finally
            psSQL = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the UPDATE that records the outcome of processing a copy: the resulting document, a
    ''' text stored as the change reason, and the new state.
    ''' </summary>
    Friend Function dbCmdUdpateDocumentacionCopiaAutenticadaProcesada(ByVal iIdCopia As Integer, ByVal iIdDocumento As Generic.ServiceComponents.Number, ByVal sTexto As String, ByVal iEstado As Constantes.CopiaAutenticadaEstatus, ByVal oAuditValues() As Object) As IDbCommand

        Dim psSQL As Text.StringBuilder
        Dim cmd As IDbCommand
        Try
            psSQL = New Text.StringBuilder(352)

            Dim sSqlUpdateAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sSqlUpdateAudit = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            psSQL.Append("UPDATE Documentacion_Copia_Autenticada SET ")
            psSQL.Append(" Id_Documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & ", ")
            psSQL.Append(" Motivo_modificaciones= " & Database.Item("DBCentral").QueryLiteral.FromString(sTexto) & ", ")
            ' The enum state is written as its numeric value.
            psSQL.Append(" Id_Estado_copia  =" & Database.Item("DBCentral").QueryLiteral.FromNumber(iEstado) & " ")
            ' The processing date is set to the server's current time only when the state is
            ' Procesada; for any other state Fecha_procesado keeps its stored value.
            If iEstado = Constantes.CopiaAutenticadaEstatus.Procesada Then
                psSQL.Append(", Fecha_procesado= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(Now) & " ")
            End If
            psSQL.Append(" " & sSqlUpdateAudit)  ' AUDITORIA 
            psSQL.Append(" where id_copia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCopia) & " ")

            cmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            psSQL = Nothing
        End Try
        Return cmd
    End Function

    ''' <summary>
    ''' Builds the UPDATE that only sets fecha_fin of one copy to dtFechaFin, plus the audit columns
    ''' when present; no other column changes.
    ''' </summary>
    Friend Function dbCmdUdpateDocumentacionFechaFin(ByVal iIdCopia As Integer, ByVal dtFechaFin As Date, ByVal oAuditValues() As Object) As IDbCommand

        Dim psSQL As Text.StringBuilder
        Dim cmd As IDbCommand
        Try
            psSQL = New Text.StringBuilder(352)

            Dim sSqlUpdateAudit As String = ""
            If Generic.Databases.Audit.IsAuditColumnsPresent = True Then
                sSqlUpdateAudit = Generic.Databases.Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            psSQL.Append("UPDATE Documentacion_Copia_Autenticada SET ")
            psSQL.Append(" fecha_fin = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFin) & " ")
            psSQL.Append(" " & sSqlUpdateAudit)  ' AUDITORIA 
            psSQL.Append(" where id_copia = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdCopia) & " ")

            cmd = Database.Item("DBCentral").NewCommand(psSQL.ToString)
        Catch ex As Exception
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw (New LogSavedException)
        Finally
            psSQL = Nothing
        End Try
        Return cmd
    End Function

#End Region
#End Region
#End Region


End Module
