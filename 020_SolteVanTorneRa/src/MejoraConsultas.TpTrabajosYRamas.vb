' Builds, without running them, the IDbCommand objects that a synchronisation step needs against
' the database registered as "DBCentral". Each function assembles SQL text in a StringBuilder,
' hands it to NewCommand and returns the command; the caller executes and disposes it. The select
' builders pick professional works, branches, branch documents and document-structure actions that
' have changed since the last recorded update. The update builders write those same last-update
' dates and the authorised-installation data. On any failure a function logs the exception through
' LogServer and throws LogSavedException in its place, so callers never see the original
' exception.
Option Strict Off
Option Explicit On

Imports System.Text
Imports Generic.Log.Server
Imports Generic.Databases

Partial Friend Module MejoraConsultas

#Region "Módulo de Sincronización"

    ''' <summary>
    ''' Returns the distinct document-structure actions with a negative id_accion that belong to the
    ''' listed documents. Each ArrayList item must be a string of two comma-separated integers: the
    ''' first is compared with estructura_documental.id_expediente and the second with id_documento.
    ''' For example, the items "5,12" and "5,13" produce ( ( id_expediente = 5 AND id_documento = 12
    ''' ) OR ( id_expediente = 5 AND id_documento = 13 ) ).
    ''' </summary>
    Public Function m_dbCmdSelectNuevosTpAccionesEstructuraDocumental(ByVal oArrayDocs As ArrayList) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim iFor As Integer
        Dim iTpDoc As Integer
        Dim iIdDoc As Integer
        Dim sbSelect As StringBuilder = New StringBuilder(130)
        Try
            sbSelect = New StringBuilder(684)
            sbSelect.Append("SELECT  DISTINCT Tp_Acciones_Estructura_Documental.* ")
            sbSelect.Append("FROM ( estructura_documental ")
            sbSelect.Append("INNER JOIN Tp_Acciones_Estructura_Documental ON estructura_documental.id_estructura ")
            sbSelect.Append("= Tp_Acciones_Estructura_Documental.id_estructura ) ")
            ' The two parentheses opened here and the next line are closed together by the " ) ) "
            ' appended after the loop, so the document filter stays grouped under the AND.
            sbSelect.Append("WHERE ( (  ( id_accion ) < 0  ) AND ")
            sbSelect.Append(" ( ")
            ' An empty list gives the always-false test 1 = 0. The statement stays valid SQL and
            ' returns no rows, instead of ending in a dangling AND.
            If oArrayDocs.Count = 0 Then
                sbSelect.Append(" ( 1 = 0 ) ")
            Else
                For iFor = 0 To oArrayDocs.Count - 1
                    ' " OR " is placed only between pairs, never before the first, so each pair
                    ' widens the match.
                    If iFor > 0 Then
                        sbSelect.Append(" OR ")
                    End If
                    ' Each item is parsed twice, once for each part. An item that is not a string,
                    ' has fewer than two parts, or has a part that is not an integer throws here.
                    ' The Catch block then logs it and throws LogSavedException. Because the
                    ' values are converted to Integer before being concatenated, only numbers
                    ' reach the SQL text.
                    iTpDoc = CInt(CStr(oArrayDocs.Item(iFor)).Split(",")(0))
                    iIdDoc = CInt(CStr(oArrayDocs.Item(iFor)).Split(",")(1))
                    sbSelect.Append(" ( ")
                    sbSelect.Append("( (estructura_documental.id_expediente ) = " & iTpDoc & " )")
                    sbSelect.Append(" AND ")
                    sbSelect.Append("( ( estructura_documental.id_documento ) = " & iIdDoc & " )")
                    sbSelect.Append(" ) ")
                Next iFor
            End If
            sbSelect.Append(" ) ) ")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)
        Catch ex As Exception
            ' Disposes any command that was already created before the failure, so the caller gets
            ' only the LogSavedException and no half-built command.
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        ' The result is returned by assigning to the function name. This line is not reached when
        ' the Catch block throws.
        m_dbCmdSelectNuevosTpAccionesEstructuraDocumental = dbCmd
    End Function
    ''' <summary>
    ''' Builds the same join and document-pair filter as
    ''' m_dbCmdSelectNuevosTpAccionesEstructuraDocumental, but without the id_accion &lt; 0
    ''' condition. It therefore returns every action of the listed documents, negative ids included.
    ''' An empty list again yields 1 = 0 and no rows.
    ''' </summary>
    Public Function m_dbCmdSelectModifTpAccionesEstructuraDocumental(ByVal oArrayDocs As ArrayList) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim iFor As Integer
        Dim iTpDoc As Integer
        Dim iIdDoc As Integer
        Dim sbSelect As StringBuilder = New StringBuilder(130)
        Try
            sbSelect = New StringBuilder(684)
            sbSelect.Append("SELECT  DISTINCT Tp_Acciones_Estructura_Documental.* ")
            sbSelect.Append("FROM ( estructura_documental ")
            sbSelect.Append("INNER JOIN Tp_Acciones_Estructura_Documental ON estructura_documental.id_estructura ")
            sbSelect.Append("= Tp_Acciones_Estructura_Documental.id_estructura ) ")
            ' The WHERE opens two parentheses that the closing " ) ) " after the loop matches. Any
            ' change to this grouping must keep the two in step.
            sbSelect.Append(" WHERE ")
            sbSelect.Append(" ( ")
            sbSelect.Append(" ( ")
            If oArrayDocs.Count = 0 Then
                sbSelect.Append(" ( 1 = 0 ) ")
            Else
                For iFor = 0 To oArrayDocs.Count - 1
                    If iFor > 0 Then
                        sbSelect.Append(" OR ")
                    End If
                    ' Item format and parsing failures behave exactly as in the function above:
                    ' for example, the item "8,3" gives expediente 8 and documento 3.
                    iTpDoc = CInt(CStr(oArrayDocs.Item(iFor)).Split(",")(0))
                    iIdDoc = CInt(CStr(oArrayDocs.Item(iFor)).Split(",")(1))
                    sbSelect.Append(" ( ")
                    sbSelect.Append("( (estructura_documental.id_expediente ) = " & iTpDoc & " )")
                    sbSelect.Append(" AND ")
                    sbSelect.Append("( ( estructura_documental.id_documento ) = " & iIdDoc & " )")
                    sbSelect.Append(" ) ")
                Next iFor
            End If
            sbSelect.Append(" ) ) ")
            dbCmd = Database.Item("DBCentral").NewCommand(sbSelect.ToString)
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        m_dbCmdSelectModifTpAccionesEstructuraDocumental = dbCmd
    End Function


    ''' <summary>
    ''' Returns the distinct professional-work/expediente links for expedientes that have collegiate
    ''' documents. The rows must also pass the caller's filter, have a complete submission, and have
    ''' an expediente that is not waiting for import. sWhere is inserted verbatim inside
    ''' parentheses, so it can refer to the tables in the join, including the alias dc. An empty
    ''' sWhere gives WHERE 1 = 0 and no rows. A Nothing sWhere makes .Length throw, which is logged
    ''' and rethrown as LogSavedException.
    ''' </summary>
    Public Function m_dbCmdSelectTpTrabajosProfesionalesExpedientesConDocumentosColegiados(ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSelect As New StringBuilder

        Try
            With sbSelect
                .Append(" SELECT DISTINCT Tp_Trabajos_Profesionales_Expedientes.* ")
                ' Documentos is joined to Documentos_Colegiados on both id columns. The result is
                ' tied to the link table by expediente and then to the expediente's update record.
                ' An expediente with several qualifying documents yields repeated link rows, which
                ' the DISTINCT collapses.
                .Append(" FROM (Tp_Trabajos_Profesionales_Expedientes INNER JOIN (Documentos INNER JOIN Documentos_Colegiados dc ON (Documentos.Id_Documento = dc.Id_Documento) AND (Documentos.Id_Expediente = dc.Id_Expediente)) ON Tp_Trabajos_Profesionales_Expedientes.Id_Expediente = dc.Id_Expediente) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente ")
                If sWhere.Length > 0 Then
                    .Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                    ' A row counts as pending in three cases: it was modified after the
                    ' expediente's last recorded update, the expediente has no recorded update, or
                    ' its id_expediente is negative. The explicit IS NULL test is needed because
                    ' comparing a date with NULL is never true in SQL, so without it expedientes
                    ' never updated would be skipped.
                    .Append(" AND ( Tp_Trabajos_Profesionales_Expedientes.ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null  OR Tp_Trabajos_Profesionales_Expedientes.id_expediente<0)")
                Else
                    ' With no caller filter the statement still has a valid WHERE, but it matches
                    ' nothing.
                    .Append(" WHERE 1 = 0 ")
                End If

                dbCmd = Database.Item("DBCentral").NewCommand(.ToString)
            End With
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectTpTrabajosProfesionalesExpedientesConDocumentosColegiados
    ''' <summary>
    ''' Same selection and pending-row conditions as
    ''' m_dbCmdSelectTpTrabajosProfesionalesExpedientesConDocumentosColegiados, without a caller
    ''' filter. It covers every expediente, and it names Documentos_Colegiados in full instead of
    ''' using the alias dc.
    ''' </summary>
    Public Function m_dbCmdSelectNuevosTpTrabajosProfesionalesExpedientesConDocumentosColegiados() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSelect As New StringBuilder

        Try
            With sbSelect
                .Append(" SELECT DISTINCT Tp_Trabajos_Profesionales_Expedientes.* ")
                .Append(" FROM (Tp_Trabajos_Profesionales_Expedientes INNER JOIN (Documentos INNER JOIN Documentos_Colegiados ON (Documentos.Id_Documento = Documentos_Colegiados.Id_Documento) AND (Documentos.Id_Expediente = Documentos_Colegiados.Id_Expediente)) ON Tp_Trabajos_Profesionales_Expedientes.Id_Expediente = Documentos_Colegiados.Id_Expediente) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente ")
                .Append(" WHERE  Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                .Append(" AND ( Tp_Trabajos_Profesionales_Expedientes.ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null  OR Tp_Trabajos_Profesionales_Expedientes.id_expediente<0)")
                dbCmd = Database.Item("DBCentral").NewCommand(.ToString)
            End With
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectNuevosTpTrabajosProfesionalesExpedientesConDocumentosColegiados

    ''' <summary>
    ''' Returns the distinct professional-work rows themselves, reached through the link table, for
    ''' expedientes with collegiate documents that pass the caller's filter. sWhere behaves as in
    ''' the link-table version: it is inserted verbatim, an empty value matches nothing, and Nothing
    ''' ends in LogSavedException.
    ''' </summary>
    Public Function m_dbCmdSelectTpTrabajosProfesionalesConDocumentosColegiados(ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSelect As New StringBuilder

        Try
            With sbSelect
                .Append(" SELECT DISTINCT Tp_Trabajos_Profesionales.* ")
                ' The extra join to Tp_Trabajos_Profesionales on Id_Trabajo_Profesional lets one
                ' work appear through several expedientes or documents. The DISTINCT reduces those
                ' to one row per work.
                .Append(" FROM ((Tp_Trabajos_Profesionales_Expedientes INNER JOIN (Documentos INNER JOIN Documentos_Colegiados dc ON (Documentos.Id_Documento = dc.Id_Documento) AND (Documentos.Id_Expediente = dc.Id_Expediente)) ON Tp_Trabajos_Profesionales_Expedientes.Id_Expediente = dc.Id_Expediente) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) INNER JOIN Tp_Trabajos_Profesionales ON Tp_Trabajos_Profesionales_Expedientes.Id_Trabajo_Profesional = Tp_Trabajos_Profesionales.Id_Trabajo_Profesional ")
                If sWhere.Length > 0 Then
                    .Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                    ' The modification date compared here comes from the link table, while the
                    ' negative-id test uses the work's own id_trabajo_profesional. A work is
                    ' therefore returned when its link changed after the expediente's last update,
                    ' when there is no recorded update, or when the work's id is negative.
                    .Append(" AND ( Tp_Trabajos_Profesionales_Expedientes.ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null  OR Tp_Trabajos_Profesionales.id_trabajo_profesional<0)")
                Else
                    .Append(" WHERE 1 = 0 ")
                End If

                dbCmd = Database.Item("DBCentral").NewCommand(.ToString)
            End With
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectTpTrabajosProfesionalesConDocumentosColegiados

    ''' <summary>
    ''' Unfiltered form of m_dbCmdSelectTpTrabajosProfesionalesConDocumentosColegiados. It has the
    ''' same joins and pending-row conditions, applied across all expedientes.
    ''' </summary>
    Public Function m_dbCmdSelectNuevosTpTrabajosProfesionalesConDocumentosColegiados() As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSelect As New StringBuilder

        Try
            With sbSelect
                .Append(" SELECT DISTINCT Tp_Trabajos_Profesionales.* ")
                .Append(" FROM ((Tp_Trabajos_Profesionales_Expedientes INNER JOIN (Documentos INNER JOIN Documentos_Colegiados dc ON (Documentos.Id_Documento = dc.Id_Documento) AND (Documentos.Id_Expediente = dc.Id_Expediente)) ON Tp_Trabajos_Profesionales_Expedientes.Id_Expediente = dc.Id_Expediente) INNER JOIN Actualizaciones_Expedientes ON Documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) INNER JOIN Tp_Trabajos_Profesionales ON Tp_Trabajos_Profesionales_Expedientes.Id_Trabajo_Profesional = Tp_Trabajos_Profesionales.Id_Trabajo_Profesional ")
                .Append(" WHERE Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                .Append(" AND ( Tp_Trabajos_Profesionales_Expedientes.ultima_modificacion_fecha > Actualizaciones_Expedientes.fecha_ultima_actualizacion  OR Actualizaciones_Expedientes.fecha_ultima_actualizacion is null  OR Tp_Trabajos_Profesionales.id_trabajo_profesional<0)")
                dbCmd = Database.Item("DBCentral").NewCommand(.ToString)
            End With
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectNuevosTpTrabajosProfesionalesConDocumentosColegiados
    ''' <summary>
    ''' Returns the distinct branches linked to collegiate documents that pass the caller's filter.
    ''' Unlike the professional-work queries, the change test is made per document: it uses
    ''' Actualizaciones_Documentos.fecha_ultima_actualizacion. The waiting-for-import flag is still
    ''' read per expediente from Actualizaciones_Expedientes.
    ''' </summary>
    Public Function m_dbCmdSelectTpRamas(ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSelect As New StringBuilder

        Try
            With sbSelect
                .Append("SELECT ")
                .Append(" DISTINCT Tp_Ramas.* ")
                ' Each document is joined to its expediente update record, its own update record
                ' (matched on both ids), its collegiate record (alias dc), its branch links and
                ' finally Tp_Ramas. A document without any one of these rows is excluded by the
                ' inner joins.
                .Append(" FROM ((((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) INNER JOIN Actualizaciones_Documentos ON (documentos.Id_Expediente = Actualizaciones_Documentos.Id_Expediente) AND (documentos.Id_Documento = Actualizaciones_Documentos.Id_documento)) INNER JOIN documentos_colegiados AS dc ON (documentos.Id_Documento = dc.Id_Documento) AND (documentos.Id_Expediente = dc.Id_Expediente)) INNER JOIN Tp_Ramas_Documentos ON (dc.Id_Documento = Tp_Ramas_Documentos.Id_Documento) AND (dc.Id_Expediente = Tp_Ramas_Documentos.Id_Expediente)) INNER JOIN Tp_Ramas ON Tp_Ramas_Documentos.Id_Rama = Tp_Ramas.Id_Rama ")
                If sWhere.Length > 0 Then
                    .Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                    ' A branch is pending when it was modified after the document's last update,
                    ' when the document has no recorded update, or when its id_Rama is negative.
                    ' The IS NULL test is needed because a comparison with NULL never holds.
                    .Append(" AND (Tp_Ramas.ultima_modificacion_fecha > Actualizaciones_documentos.fecha_ultima_actualizacion  OR Actualizaciones_documentos.fecha_ultima_actualizacion is null  OR Tp_Ramas.id_Rama<0)")
                Else
                    ' With no caller filter the statement still has a valid WHERE, but it matches
                    ' nothing.
                    .Append(" WHERE 1 = 0")
                End If

                dbCmd = Database.Item("DBCentral").NewCommand(.ToString)
            End With
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectTpRamas

    ''' <summary>
    ''' Same joins as m_dbCmdSelectTpRamas but stopping at Tp_Ramas_Documentos. It returns the
    ''' branch-document link rows themselves. The change test uses the link row's own
    ''' ultima_modificacion_fecha and its id_Rama against the document's last update.
    ''' </summary>
    Public Function m_dbCmdSelectTpRamasDocumentos(ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSelect As New StringBuilder

        Try
            With sbSelect
                .Append("SELECT ")
                .Append(" DISTINCT Tp_Ramas_documentos.* ")
                .Append(" FROM (((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) INNER JOIN Actualizaciones_Documentos ON (documentos.Id_Expediente = Actualizaciones_Documentos.Id_Expediente) AND (documentos.Id_Documento = Actualizaciones_Documentos.Id_documento)) INNER JOIN documentos_colegiados AS dc ON (documentos.Id_Documento = dc.Id_Documento) AND (documentos.Id_Expediente = dc.Id_Expediente)) INNER JOIN Tp_Ramas_Documentos ON (dc.Id_Documento = Tp_Ramas_Documentos.Id_Documento) AND (dc.Id_Expediente = Tp_Ramas_Documentos.Id_Expediente) ")
                If sWhere.Length > 0 Then
                    .Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                    .Append(" AND ( Tp_Ramas_documentos.ultima_modificacion_fecha > Actualizaciones_documentos.fecha_ultima_actualizacion  OR Actualizaciones_documentos.fecha_ultima_actualizacion is null  OR Tp_Ramas_documentos.id_Rama<0)")
                Else
                    .Append(" WHERE 1 = 0")
                End If

                dbCmd = Database.Item("DBCentral").NewCommand(.ToString)
            End With
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectTpRamasDocumentos

    ''' <summary>
    ''' Extends the branch join through Tp_Versiones to Tp_Acciones_Estructura_Documental. It
    ''' returns the distinct actions of every version of every branch linked to a qualifying
    ''' document. An action is pending when it was modified after the document's last update, when
    ''' the document has no recorded update, or when its id_accion is negative. An empty sWhere
    ''' gives no rows.
    ''' </summary>
    Public Function m_dbCmdSelectTpAccionesEstructuraDocumental(ByVal sWhere As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbSelect As New StringBuilder

        Try
            With sbSelect
                .Append("SELECT ")
                .Append(" DISTINCT Tp_Acciones_Estructura_Documental.* ")
                .Append("FROM ((((((documentos INNER JOIN Actualizaciones_Expedientes ON documentos.Id_Expediente = Actualizaciones_Expedientes.Id_Expediente) INNER JOIN Actualizaciones_Documentos ON (documentos.Id_Expediente = Actualizaciones_Documentos.Id_Expediente) AND (documentos.Id_Documento = Actualizaciones_Documentos.Id_documento)) INNER JOIN documentos_colegiados AS dc ON (documentos.Id_Documento = dc.Id_Documento) AND (documentos.Id_Expediente = dc.Id_Expediente)) INNER JOIN Tp_Ramas_Documentos ON (dc.Id_Documento = Tp_Ramas_Documentos.Id_Documento) AND (dc.Id_Expediente = Tp_Ramas_Documentos.Id_Expediente)) INNER JOIN Tp_Ramas ON Tp_Ramas_Documentos.Id_Rama = Tp_Ramas.Id_Rama) INNER JOIN Tp_Versiones ON Tp_Ramas.Id_Rama = Tp_Versiones.Id_Rama) INNER JOIN Tp_Acciones_Estructura_Documental ON Tp_Versiones.Id_Version = Tp_Acciones_Estructura_Documental.Id_Version ")
                If sWhere.Length > 0 Then
                    .Append(" WHERE (" & sWhere & ") AND Documentos.enviocompleto = 1 AND Actualizaciones_Expedientes.Esperando_Importacion = 0 ")
                    .Append(" AND ( Tp_Acciones_Estructura_Documental.ultima_modificacion_fecha > Actualizaciones_documentos.fecha_ultima_actualizacion  OR Actualizaciones_documentos.fecha_ultima_actualizacion is null  OR Tp_Acciones_Estructura_Documental.id_accion<0)")
                Else
                    .Append(" WHERE 1 = 0")
                End If

                dbCmd = Database.Item("DBCentral").NewCommand(.ToString)
            End With
        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbSelect = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectTpAccionesEstructuraDocumental

    ''' <summary>
    ''' Stamps the expediente update records with two dates: the one the select filters compare
    ''' against, and a server-side one. Both are turned into SQL literals by the database's
    ''' QueryLiteral helper rather than being formatted here.
    ''' </summary>
    Public Function m_dbCmdUpdateFechaUltimaModificacionExpedientes(ByVal dtUltimaFechamodificacion As Date, ByVal dtUltimaFechaModificacionServidor As Date, ByVal sListaExpedientes As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbUpdate As New StringBuilder(166)
        Try
            sbUpdate.Append("UPDATE actualizaciones_expedientes SET ")
            sbUpdate.Append(" actualizaciones_expedientes.fecha_ultima_actualizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaFechamodificacion) & ", ")
            sbUpdate.Append(" actualizaciones_expedientes.fecha_ultima_actualizacion_servidor = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaFechaModificacionServidor))
            ' A non-Nothing list is inserted verbatim into IN ( ... ), so it must already be a
            ' comma-separated id list such as "3, 7, 9". Nothing instead updates every expediente
            ' that is not waiting for import. That is the same set the select filters accept
            ' through Esperando_Importacion = 0.
            If Not sListaExpedientes Is Nothing Then
                sbUpdate.Append(" WHERE id_expediente IN ( " & sListaExpedientes & " )")
            Else
                sbUpdate.Append(" WHERE actualizaciones_expedientes.esperando_importacion = 0 ")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbUpdate.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbUpdate = Nothing
        End Try
        Return dbCmd

    End Function 'm_dbCmdUpdateFechaUltimaModificacionExpedientes
    ''' <summary>
    ''' Sets fecha_Ultima_actualizacion in the document update records. This is the column that
    ''' m_dbCmdSelectTpRamas, m_dbCmdSelectTpRamasDocumentos and
    ''' m_dbCmdSelectTpAccionesEstructuraDocumental compare against.
    ''' </summary>
    Public Function m_dbCmdUpdateFechaUltimaModificacionDocumentos(ByVal dtUlimaFechamodificacion As Date, ByVal sWhereDocumentosActualizar As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbUpdate As New StringBuilder(166)
        Try
            sbUpdate.Append("UPDATE actualizaciones_documentos SET ")
            sbUpdate.Append(" actualizaciones_documentos.fecha_Ultima_actualizacion = ")
            sbUpdate.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUlimaFechamodificacion))

            ' The condition is appended verbatim after WHERE. A blank or whitespace-only value
            ' adds no WHERE clause, so every document update row receives the new date. A Nothing
            ' value makes .Trim throw, which ends in LogSavedException.
            If Not sWhereDocumentosActualizar.Trim = "" Then
                sbUpdate.Append(" WHERE " & sWhereDocumentosActualizar)
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbUpdate.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbUpdate = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdUpdateFechaUltimaModificacionDocumentos

    ''' <summary>
    ''' The statement has no WHERE clause, so every row of arq_autorizados is updated. Both
    ''' ultima_modificacion_fecha and fecha_Ultima_Sincronizacion receive dtUltimaSincro, and the
    ''' server column receives dtUltimaSincroServidor.
    ''' </summary>
    Public Function m_dbCmdUpdateFechaUltimaModificacionAutorizado(ByVal dtUltimaSincro As Date, ByVal dtUltimaSincroServidor As Date) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbUpdate As New StringBuilder(166)
        Try
            sbUpdate.Append("UPDATE arq_autorizados SET ")
            sbUpdate.Append("ARQ_AUTORIZADOS.ultima_modificacion_fecha = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaSincro) & ", ")
            sbUpdate.Append("ARQ_AUTORIZADOS.fecha_Ultima_Sincronizacion = " & Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaSincro) & ", ")
            sbUpdate.Append("arq_autorizados.fecha_Ultima_Sincronizacion_servidor = ")
            sbUpdate.Append(Database.Item("DBCentral").QueryLiteral.FromDateTime(dtUltimaSincroServidor))

            dbCmd = Database.Item("DBCentral").NewCommand(sbUpdate.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbUpdate = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdUpdateFechaUltimaModificacionAutorizado 

    ''' <summary>
    ''' Writes sFirma into firma_instalacion for the single entity id_entidad. Both values pass
    ''' through the database's QueryLiteral helpers, FromString and FromNumber, instead of being
    ''' concatenated raw.
    ''' </summary>
    Public Function m_dbCmdUpdateFirmaInstalacionAutorizado(ByVal iIdentidad As Integer, ByVal sFirma As String) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbUpdate As New StringBuilder(166)
        Try
            sbUpdate.Append("UPDATE arq_autorizados SET ")
            sbUpdate.Append("ARQ_AUTORIZADOS.firma_instalacion = " & Database.Item("DBCentral").QueryLiteral.FromString(sFirma) & " ")
            sbUpdate.Append(" where id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentidad))
            dbCmd = Database.Item("DBCentral").NewCommand(sbUpdate.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbUpdate = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdUpdateFirmaInstalacionAutorizado

    ''' <summary>
    ''' A non-zero iIdentidad reads the signature of that entity. Zero is treated as "no entity",
    ''' and the query then returns the firma_instalacion of every row whose signature is set,
    ''' possibly several rows. The caller must therefore handle more than one result in that case.
    ''' </summary>
    Public Function m_dbCmdSelectFirmaInstalacionAutorizado(ByVal iIdentidad As Integer) As IDbCommand
        Dim dbCmd As IDbCommand
        Dim sbUpdate As New StringBuilder(166)
        Try
            sbUpdate.Append("Select  Firma_Instalacion ")
            sbUpdate.Append(" From ARQ_AUTORIZADOS ")
            ' The zero test decides the whole filter. For example, 42 gives where id_entidad = 42,
            ' while 0 gives where firma_instalacion is not null.
            If iIdentidad <> 0 Then
                sbUpdate.Append(" where id_entidad = " & Database.Item("DBCentral").QueryLiteral.FromNumber(iIdentidad))
            Else
                sbUpdate.Append(" where firma_instalacion is not null ")
            End If
            dbCmd = Database.Item("DBCentral").NewCommand(sbUpdate.ToString)

        Catch ex As Exception
            If Not dbCmd Is Nothing Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            LogServer.SaveErrorInLogFile(ex)
            Throw New Generic.Log.LogSavedException
        Finally
            sbUpdate = Nothing
        End Try
        Return dbCmd
    End Function 'm_dbCmdSelectFirmaInstalacionAutorizado

#End Region

End Module
