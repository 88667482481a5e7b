' Builds, without running them, the IDbCommand objects that the server components execute against
' the "DBCentral" database. They cover a registered member's document files, document listings,
' certificate status (OCSP) checks, and the works-type and modification records of a document.
' Each builder concatenates SQL text and turns values into literals through the database's
' QueryLiteral helper; only the OCSP response bytes travel as a parameter. The OCSP functions form
' a cycle: the pending query lists files whose OCSP id is null, the insert stores a check result,
' and the two updates write an id or -1 into files so they leave that list. On error each builder
' disposes any command it holds, logs the exception and throws Log.LogSavedException, so callers
' get either a finished command, which they own and must dispose, or that exception.
Imports System.Text
Imports Generic
Imports Generic.Databases
Imports Generic.ServiceComponents

Partial Public Module Consultas
#Region "Borrado de archvios del colegiado"
    ''' <summary>
    ''' Core delete builder that every overload below calls. A non-zero iIdArchivo wins and all
    ''' other filters are ignored, so 57 gives "WHERE Documentos_Colegiados_Archivos.id_archivo =
    ''' 57". With iIdArchivo 0, the expediente and document pair is mandatory, and the member,
    ''' category and structure filters are added only when non-zero or True. For example, expediente
    ''' 10, document 3 and nothing else deletes every member file row of that document that has a
    ''' matching category row. Rows without a category row are never reached, because the join is an
    ''' INNER join.
    ''' </summary>
    Friend Function dbCmdDeleteArchivosDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdTipoArchivoCategoria As ComponentesDeServidor.Constantes.TiposCategoriasArchivos, ByVal iIdArchivo As Integer, ByVal bSoloConIdEstructura As Boolean) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sql = New StringBuilder(310)

            ' The T-SQL "DELETE table FROM join" form deletes only from
            ' Documentos_Colegiados_Archivos; Archivos_Categorias is read only to filter the rows.
            sql.Append("DELETE Documentos_Colegiados_Archivos ")
            sql.Append(" FROM  Archivos_Categorias INNER JOIN ")
            sql.Append(" Documentos_Colegiados_Archivos ON Archivos_Categorias.Id_Expediente = Documentos_Colegiados_Archivos.Id_Expediente AND  ")
            sql.Append(" Archivos_Categorias.Id_Documento = Documentos_Colegiados_Archivos.Id_Documento ")
            sql.Append(" WHERE  ")

            If iIdArchivo <> 0 Then
                sql.Append(" Documentos_Colegiados_Archivos.id_archivo = ")
                sql.Append(iIdArchivo)
                sql.Append(" ")
            Else
                sql.Append(" Archivos_Categorias.id_expediente = ")
                sql.Append(iIdExpediente)
                sql.Append(" AND Archivos_Categorias.id_documento = ")
                sql.Append(iIdDocumento)
                sql.Append(" ")

                'hay opciones que son optativas
                If iIdColegiado <> 0 Then
                    ' id_colegiado is unqualified, so it must stay a column of only one of the two
                    ' joined tables, or the statement becomes ambiguous.
                    sql.Append("AND id_colegiado = ")
                    sql.Append(iIdColegiado)
                    sql.Append(" ")
                End If

                If iIdTipoArchivoCategoria <> 0 Then
                    sql.Append(" And Archivos_Categorias.id_categoria_archivo = ")
                    sql.Append(iIdTipoArchivoCategoria)
                    sql.Append(" ")
                End If

                If bSoloConIdEstructura Then
                    ' Keeps only files whose category row is tied to a document structure.
                    sql.Append(" And Archivos_Categorias.id_estructura is not null ")
                    sql.Append(" ")
                End If
            End If

            ' Nothing after this assignment can fail in this function, so the Catch below normally
            ' finds dbCmd still Nothing; the same pattern matters in the builders that add
            ' parameters after creating the command.
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            ' The new LogSavedException is created without the original exception, so the failure
            ' details exist only in the server log.
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            ' The command already holds the finished text, so clearing the builder does not affect
            ' the result.
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    Friend Function dbCmdDeleteArchivosDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdTipoArchivoCategoria As ComponentesDeServidor.Constantes.TiposCategoriasArchivos) As IDbCommand
        Try
            ' Passing 0 for the file id makes the expediente and document filters apply, and False
            ' leaves the structure filter off.
            Return dbCmdDeleteArchivosDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, iIdTipoArchivoCategoria, 0, False)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
    ''' <summary>
    ''' This overload and the one taking ComponentesDeServidor.Constantes.TiposCategoriasArchivos differ only in the type
    ''' of the fourth argument. An Integer selects this file-id version and an enum value selects
    ''' the category version, so check the static type at each call site.
    ''' </summary>
    Friend Function dbCmdDeleteArchivosDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdColegiado As Integer, ByVal iIdArchivo As Integer) As IDbCommand
        Try
            ' Category 0 skips the category filter. A non-zero iIdArchivo alone then selects the
            ' row and the other ids are unused; a zero iIdArchivo falls back to the expediente,
            ' document and member filters.
            Return dbCmdDeleteArchivosDeColegiado(iIdExpediente, iIdDocumento, iIdColegiado, CType(0, ComponentesDeServidor.Constantes.TiposCategoriasArchivos), iIdArchivo, False)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    Friend Function dbCmdDeleteArchivosDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iIdArchivo As Integer) As IDbCommand
        Try
            ' With a non-zero file id this deletes that single file row; with 0 it deletes every
            ' member file row of the document, whatever the member or category.
            Return dbCmdDeleteArchivosDeColegiado(iIdExpediente, iIdDocumento, 0, CType(0, ComponentesDeServidor.Constantes.TiposCategoriasArchivos), iIdArchivo, False)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function

    Friend Function dbCmdDeleteArchivosDeColegiado(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal bElminarSoloConIdEsctructura As Boolean) As IDbCommand
        Try
            ' Removes every member file row of the document whose category row has a structure id,
            ' regardless of member or category.
            Return dbCmdDeleteArchivosDeColegiado(iIdExpediente, iIdDocumento, 0, CType(0, ComponentesDeServidor.Constantes.TiposCategoriasArchivos), 0, True)
        Catch ex As Exception
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
        End Try
    End Function
#End Region

#Region "Consulta de documentos de un colegiado"

    ''' <summary>
    ''' Lists the documents linked to one member, with expediente code, title, entry date, current
    ''' workflow state and municipality name. Sentinel values mean "no filter": a blank code, -1 for
    ''' the document and type ids, an unset Date and state 0. For example, member 8 with code "",
    ''' document -1, type -1, no dates and state 2 returns that member's non-cancelled documents
    ''' whose current state id is 7.
    ''' </summary>
    Friend Function dbCmdSelectDocumentosDeColegiadoSegunTipo(ByVal iIdColegiado As Integer, ByVal sExpedienteCodigo As String, ByVal iIdDocumento As Integer, ByVal iIdTipoDocumento As Integer, ByVal dtFechaInicial As Date, ByVal dtFechaFinal As Date, ByVal iTipoestado As Integer) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sql = New StringBuilder(310)
            ' DISTINCT collapses identical rows that the joins can produce for one document, for
            ' example when several joined rows yield the same selected columns.
            sql.Append(" SELECT     distinct Expediente_Codigo, expedientes.titulo as Expediente_Titulo, Expedientes.Fecha_Entrada, Documentos.*, id_estado_documento, Nombre as Municipio ")
            sql.Append(" From Documentos INNER Join ")
            sql.Append("     Documentos_Colegiados On Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente And Documentos.Id_Documento = Documentos_Colegiados.Id_Documento INNER Join ")
            sql.Append(" Expedientes On Documentos.Id_Expediente = Expedientes.Id_Expediente INNER Join ")
            sql.Append(" DATOS_Objetos_Domicilios On Expedientes.Id_Expediente = DATOS_Objetos_Domicilios.id_Objeto_Con_Domicilio INNER Join ")
            sql.Append(" DATOS_Domicilios On DATOS_Objetos_Domicilios.Id_Domicilio = DATOS_Domicilios.Id_Domicilio INNER Join ")
            ' These INNER joins drop any document whose expediente has no address row, domicile or
            ' municipality-name row.
            sql.Append(" TIPOS_Areas_Geograficas_Idiomas On DATOS_Domicilios.Id_Municipio = TIPOS_Areas_Geograficas_Idiomas.Id_Area LEFT OUTER Join  ")
            ' The LEFT join keeps documents without a state row, but their state columns are then
            ' null, so the state id conditions below exclude them unless iTipoestado is an
            ' unrecognised non-zero value.
            sql.Append(" Estados_Documentos On Documentos.Id_Objeto_Unico_WorkFlow = Estados_Documentos.Id_Objeto_Unico_WorkFlow ")

            ' Only the address with no end date is used, and area names are limited to id_idioma
            ' 2; the member id is appended as plain integer text.
            sql.Append(" WHERE DATOS_Objetos_Domicilios.fecha_final is null and tipos_Areas_geograficas_idiomas.id_idioma=2 and id_colegiado = ")
            sql.Append(iIdColegiado.ToString)

            ' sExpedienteCodigo must not be Nothing, because Trim is called on it; the code itself
            ' is quoted by QueryLiteral rather than inserted raw.
            If sExpedienteCodigo.Trim <> "" Then
                sql.Append(" And expediente_codigo = ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(sExpedienteCodigo))
                sql.Append(" ")
            End If

            If iIdDocumento <> -1 Then
                sql.Append(" And documentos.id_documento = ")
                sql.Append(iIdDocumento.ToString)
                sql.Append(" ")
            End If

            If iIdTipoDocumento <> -1 Then
                sql.Append(" And id_tipo_documento_titulo = ")
                sql.Append(iIdTipoDocumento.ToString)
                sql.Append(" ")
            End If

            ' Comparing a Date with Nothing compares it with Date.MinValue, so passing Nothing or
            ' a default Date leaves that bound unset.
            If dtFechaInicial <> Nothing Then
                sql.Append(" And documentos.fecha_entrada >= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaInicial))
                sql.Append(" ")
            End If

            If dtFechaFinal <> Nothing Then
                ' No trailing space is added here, but every fragment appended next starts with a
                ' space, so the clauses still separate.
                sql.Append(" And documentos.fecha_entrada <= " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtFechaFinal))
            End If

            ' States 1, 2 and 3 map to state ids 6, 7 and 18. Any other non-zero value adds only
            ' the current-state condition, and 0 accepts all three ids.
            If iTipoestado <> 0 Then
                Select Case iTipoestado
                    Case 1 '  Anotados
                        sql.Append(" And id_estado_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(6))
                    Case 2 ' Admitido
                        sql.Append(" And id_estado_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(7))
                    Case 3 ' Validado
                        sql.Append(" And id_estado_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(18))
                End Select
                ' A null fecha_final picks the document's current state row, so documents are
                ' matched by their present state, not a past one.
                sql.Append(" And Estados_Documentos.fecha_final Is null ")
            Else
                'SI ESTADO = TODOS
                sql.Append(" And Estados_Documentos.fecha_final Is null And id_estado_Documento In ( 6, 7, 18) ")
            End If

            ' Cancelled documents, those with a non-null anulado, are excluded in every case.
            sql.Append(" And documentos.anulado Is null ")

            ' -Difeneciamos entre incorporaciones Web y Web-CE
            sql.Append(" And " & Constantes.FILTRO_EXCLUIR_BORRADORES_WEBCE & "")
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

#End Region


#Region "Comprobacion estado de certificados"

    ''' <summary>
    ''' Lists signed files that still need a certificate status check. A file qualifies when its
    ''' OCSP id is null, its signature instance has no end date and its document has
    ''' Id_Tratamiento_Formato 2. Each row carries what a check needs: file path, signer entity and
    ''' NIF, issuing authority and certificate serial number. A file with several active signature
    ''' instances appears once per instance, and the ordering keeps rows of the same expediente,
    ''' document and file adjacent.
    ''' </summary>
    Public Function dbCmdSelectArchivosPendienteComprobacionOCSP() As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sql = New StringBuilder
            sql.Append("Select Estructura_Documental.Id_Expediente, Estructura_Documental.Id_Documento, Archivos.Id_Archivo, Archivos.Ruta, Instancias_Nuevas_Firmas.Id_Elemento_Firmado, ")
            sql.Append("Instancias_Nuevas_Firmas.Id_Entidad, Instancias_Nuevas_Firmas.Id_Entidad_Certificadora, Instancias_Nuevas_Firmas.Numero_Serie, DATOS_ENTIDADES_Entidades.NIF ")
            sql.Append("FROM Estructura_Documental ")
            sql.Append("INNER JOIN Estructura_Documental_Archivos On Estructura_Documental.Id_Estructura = Estructura_Documental_Archivos.Id_Estructura ")
            sql.Append("INNER JOIN Archivos On Estructura_Documental_Archivos.Id_Archivo = Archivos.Id_Archivo ")
            sql.Append("INNER JOIN Instancias_Nuevas_Firmas On Archivos.Id_Elemento_Firmado = Instancias_Nuevas_Firmas.Id_Elemento_Firmado ")
            sql.Append("INNER JOIN DATOS_ENTIDADES_Entidades On Instancias_Nuevas_Firmas.Id_Entidad = DATOS_ENTIDADES_Entidades.Id_Entidad ")
            sql.Append("INNER JOIN Documentos On Estructura_Documental.Id_Expediente = Documentos.Id_Expediente And Estructura_Documental.Id_Documento = Documentos.Id_Documento ")
            ' Once dbCmdUpdateObjetoOCSPArchivo writes any value into Id_Objeto_Unico_OCSP,
            ' including -1, the file no longer matches this condition.
            sql.Append("WHERE (Archivos.Id_Objeto_Unico_OCSP Is NULL) And (Instancias_Nuevas_Firmas.Fecha_Final Is NULL) ")
            sql.Append("And (Documentos.Id_Tratamiento_Formato = " & Database.Item("DBCentral").QueryLiteral.FromNumber(2) & ") ")
            sql.Append("ORDER BY Estructura_Documental.Id_Expediente, Estructura_Documental.Id_Documento, Archivos.Id_Archivo ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Stores one OCSP check result for a certificate serial number and entity, with the raw
    ''' response bytes bound as a VarBinary parameter and everything else as literals. The caller
    ''' supplies iIdObjetoUnicoOCSP and uses the same id to link files through
    ''' dbCmdUpdateObjetoOCSPArchivo.
    ''' </summary>
    Public Function dbCmdInsertComprobacionOCSP(ByVal iIdObjetoUnicoOCSP As Integer, ByVal sNumeroSerie As String, ByVal RespuestaOCSP() As Byte, ByVal iIdEntidad As Integer, ByVal sNif As String, ByVal oAuditValues() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand
        Dim param As SqlClient.SqlParameter

        Try
            Dim sAuditCampos As String = ""
            Dim sAuditValores As String = ""
            ' Audit column names and values come from the same Audit state, so the column list and
            ' the VALUES list keep the same count and order.
            If Audit.IsAuditColumnsPresent() Then
                sAuditCampos = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValores = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sql = New StringBuilder
            sql.Append("INSERT OCSP_Comprobacion_Certificados (Id_Objeto_Unico_OCSP,Numero_Serie,Objeto_Respuesta_OCSP,Id_Entidad, NIF" & sAuditCampos & ") ")
            sql.Append(" VALUES ")
            sql.Append("(" & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoOCSP))
            sql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNumeroSerie))
            ' The byte array is sent through the @binario parameter added below instead of as
            ' literal text.
            sql.Append(", @binario")
            sql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdEntidad))
            sql.Append(", " & Database.Item("DBCentral").QueryLiteral.FromString(sNif))
            sql.Append(" " & sAuditValores)
            sql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)

            ' A SqlClient parameter is added to the generic command, so DBCentral must produce a
            ' SQL Server command; the name must match the placeholder in the text exactly.
            param = New SqlClient.SqlParameter("@binario", SqlDbType.VarBinary)
            param.Value = RespuestaOCSP
            dbCmd.Parameters.Add(param)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Links one file to a stored OCSP check by writing its id, which also removes the file from
    ''' the pending query. iIdArchivo is an Integer, so its concatenated text holds only digits and
    ''' an optional sign.
    ''' </summary>
    Friend Function dbCmdUpdateObjetoOCSPArchivo(ByVal iIdArchivo As Integer, ByVal iIdObjetoUnicoOCSP As Integer, ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sql = New StringBuilder
            Dim sql2 As String = ""

            If Audit.IsAuditColumnsPresent Then
                sql2 = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            sql.Append("UPDATE Archivos Set ")
            sql.Append("Id_Objeto_Unico_OCSP = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdObjetoUnicoOCSP) & " ")
            ' The audit fragment sits between the SET assignment and WHERE, so Audit must return
            ' either an empty string or a continuation of the SET list.
            sql.Append(sql2)
            sql.Append(" WHERE Id_Archivo = " & iIdArchivo)

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Writes -1 into the OCSP id of several files, taking them out of the pending query without
    ''' linking any check result. sIdsArchivos must already be a parenthesised list such as "(12,
    ''' 34)", because it follows IN directly.
    ''' </summary>
    Friend Function dbCmdUpdateObjetoOCSPArchivo(ByVal sIdsArchivos As String, ByVal oAuditUpdate() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            sql = New StringBuilder
            Dim sql2 As String = ""

            If Audit.IsAuditColumnsPresent Then
                sql2 = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditUpdate)
            End If

            'solo se admiten identificadores numericos en la lista
            Dim sIdsFiltrados As New StringBuilder
            If Not sIdsArchivos Is Nothing Then
                For Each c As Char In sIdsArchivos
                    If (c >= "0"c AndAlso c <= "9"c) OrElse "(),- ".IndexOf(c) >= 0 Then sIdsFiltrados.Append(c)
                Next
            End If

            sql.Append("UPDATE Archivos Set ")
            sql.Append("Id_Objeto_Unico_OCSP = -1 ")
            sql.Append(sql2)
            sql.Append(" WHERE Id_Archivo In " & sIdsFiltrados.ToString)

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

#End Region

#Region "documentos_tipo_obra"

    ''' <summary>
    ''' Reads the six works-type flags of one document, identified by its expediente and document
    ''' ids.
    ''' </summary>
    Public Function dbCmdSelectDocumentosTipoObra(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            sql = New StringBuilder(234)
            sql.Append("Select Id_Expediente,Id_Documento,Edificacion, Obra_Nueva, Reforma_Completa, Reforma_Parcial, Demolicion_Parcial, Cambio_Uso ")
            sql.Append(" FROM  Documentos_tipo_obra ")
            sql.Append("WHERE id_expediente = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente) & "")
            sql.Append(" And id_documento = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento) & "")
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

    ''' <summary>
    ''' Inserts the works-type flags of a document. Each Byte flag becomes a numeric literal in the
    ''' same order as the column list, and audit columns and values go at the end of their lists.
    ''' </summary>
    Public Function dbCmdInsertDocumentosTipoObra(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEdificacion As Byte, ByVal iObranueva As Byte, ByVal iReformaCompleta As Byte, ByVal iReformaParcial As Byte, ByVal iDemolicionParcial As Byte, ByVal iCambioUso As Byte, ByVal oAuditValues() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            Dim sAuditCampos As String = ""
            Dim sAuditValores As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditCampos = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValores = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sql = New StringBuilder(235)
            sql.Append(" INSERT INTO Documentos_tipo_obra  ")
            sql.Append(" (Id_expediente , Id_Documento,Edificacion,Obra_nueva,Reforma_Completa, Reforma_Parcial,Demolicion_Parcial, Cambio_Uso ")
            ' sAuditCampos sits inside the column parentheses; when audit is off it is empty and
            ' the list closes right after Cambio_Uso.
            sql.Append(" " & sAuditCampos & ")")

            ' No separating space is needed before VALUES, because the previous fragment ends with
            ' ")".
            sql.Append("VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iEdificacion))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iObranueva))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iReformaCompleta))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iReformaParcial))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iDemolicionParcial))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iCambioUso))
            sql.Append(" " & sAuditValores)
            sql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

#End Region


#Region "Traza de modificaciones"
    ''' <summary>
    ''' Inserts the modification record of a document, with iRequerimientoAdministracion filling
    ''' requerido_Administracion. The ActivarTraza setting decides whether the modified expediente
    ''' and document ids are also written. It is read and converted twice, once for the columns and
    ''' once for the values, and both tests must agree so the lists stay aligned. A non-numeric
    ''' setting makes the conversion throw, which is logged and rethrown as LogSavedException.
    ''' </summary>
    Public Function dbCmdInsertDocumentosTiposModificaciones(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iNuevoDocumento As Byte, ByVal iModificaciones As Byte, ByVal iAfectanEdificacion As Byte, ByVal iNoAfectanEdificacion As Byte, ByVal iDocumentacionAdicional As Byte, iRequerimientoAdministracion As Byte, ByVal iIdExpedienteModificado As Number, ByVal iIdDocumentoModificado As Number, ByVal oAuditValues() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand

        Try
            Dim sAuditCampos As String = ""
            Dim sAuditValores As String = ""

            If Audit.IsAuditColumnsPresent Then
                sAuditCampos = Audit.GetSqlInsertIntoStringForAuditColumns()
                sAuditValores = Audit.GetSqlInsertValuesStringForAuditColumns(oAuditValues)
            End If

            sql = New StringBuilder(235)
            sql.Append(" INSERT INTO Documentos_tipos_modificaciones  ")
            sql.Append(" (Id_expediente , Id_Documento,Nuevo_Documento, Modificaciones, Afectan_Edificacion, No_Afectan_Edificacion, Documentacion_Adicional,requerido_Administracion ")
            ' Only a setting equal to 1 adds the two extra columns.
            If CType(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Then
                sql.Append(", Id_Expediente_Modificado, Id_Documento_Modificado ")
            End If
            sql.Append(" " & sAuditCampos & ")")

            sql.Append("VALUES ( ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNuevoDocumento))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iModificaciones))
            sql.Append(" , ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iAfectanEdificacion))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iNoAfectanEdificacion))
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iDocumentacionAdicional))

            'insertamos los nuevos campos
            sql.Append(", ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iRequerimientoAdministracion))
            ' Same test as for the column list, so the two extra values appear only when their
            ' columns do.
            If CType(System.Configuration.ConfigurationSettings.AppSettings.Get("ActivarTraza"), Double) = 1 Then
                sql.Append(", ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpedienteModificado))
                sql.Append(", ")
                sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumentoModificado))
            End If

            sql.Append(" " & sAuditValores)
            sql.Append(") ")

            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function
#End Region

#Region "documento_tipo_obra"

    ''' <summary>
    ''' Rewrites all six works-type flags of an existing row found by expediente and document. Audit
    ''' uses the update fragment, appended after the last SET assignment.
    ''' </summary>
    Friend Function dbCmdUpdateDocumentoTipoObra(ByVal iIdExpediente As Integer, ByVal iIdDocumento As Integer, ByVal iEdificacion As Byte, ByVal iObranueva As Byte, ByVal iReformaCompleta As Byte, ByVal iReformaParcial As Byte, ByVal iDemolicionParcial As Byte, ByVal iCambioUso As Byte, ByVal oAuditValues() As Object) As IDbCommand
        Dim sql As StringBuilder
        Dim dbCmd As IDbCommand
        Try
            Dim sAuditCampos As String = ""
            If Audit.IsAuditColumnsPresent Then
                sAuditCampos = Audit.GetSqlUpdateValuesStringForAuditColumns(oAuditValues)
            End If

            sql = New StringBuilder(766)
            sql.Append("UPDATE documentos_tipo_obra Set edificacion = ")
            ' edificacion goes through FromString on the byte's text, while the other flags use
            ' FromNumber.
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromString(CStr(iEdificacion)))
            sql.Append(" , Obra_nueva =")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iObranueva))
            sql.Append(" , reforma_completa= ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iReformaCompleta))
            sql.Append(" ,reforma_parcial= ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iReformaParcial))
            sql.Append(" , demolicion_parcial = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iDemolicionParcial))
            sql.Append(" , Cambio_uso = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iCambioUso))
            sql.Append(" " & sAuditCampos)
            sql.Append(" ")

            ' Both key values are always applied; when no row matches, the update changes nothing.
            sql.Append("WHERE id_expediente = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdExpediente))
            sql.Append(" And id_documento = ")
            sql.Append(Database.Item("DBCentral").QueryLiteral.FromNumber(iIdDocumento))
            dbCmd = Database.Item("DBCentral").NewCommand(sql.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            Log.Server.LogServer.SaveErrorInLogFile(ex)
            Throw New Log.LogSavedException
        Finally
            sql = Nothing
        End Try

        Return dbCmd
    End Function

#End Region

End Module
